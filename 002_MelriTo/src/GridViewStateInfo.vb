' Saved state of a grid: inherited geometry, a list of column widths, and a memory stream holding
' further layout data.
Imports System.IO

<Serializable>
Public Class GridViewStateInfo
    Inherits ControlStateInfo

    Private myColumnWidths As List(Of Integer)
    Public Property ColumnWidths() As List(Of Integer)
        Get
            Return myColumnWidths
        End Get
        Set(ByVal value As List(Of Integer))
            myColumnWidths = value
        End Set
    End Property

    Private _ms As MemoryStream
    Public Property ms() As MemoryStream
        Get
            Return _ms
        End Get
        Set(ByVal value As MemoryStream)
            _ms = value
        End Set
    End Property


    ''' <summary>
    ''' Both members start empty rather than Nothing, so readers can use them without a null check.
    ''' </summary>
    Public Sub New()
        Me.myColumnWidths = New List(Of Integer)()
        Me._ms = New MemoryStream()
    End Sub
End Class
