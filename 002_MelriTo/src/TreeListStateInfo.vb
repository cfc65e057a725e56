' Saved state of a tree list: inherited geometry, a list of per-column records, and a memory
' stream holding further layout data.
Imports System.IO

<Serializable>
Public Class TreeListStateInfo
    Inherits ControlStateInfo


    ''' <summary>
    ''' Despite the field name, it holds full ColumnStateInfo records and is exposed as Columns.
    ''' </summary>
    Private myColumnWidths As List(Of ColumnStateInfo)
    Public Property Columns() As List(Of ColumnStateInfo)
        Get
            Return myColumnWidths
        End Get
        Set(ByVal value As List(Of ColumnStateInfo))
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
    ''' Both members start empty so a fresh instance returns neither as Nothing.
    ''' </summary>
    Public Sub New()
        Me.myColumnWidths = New List(Of ColumnStateInfo)()
        Me._ms = New MemoryStream()

    End Sub

End Class
