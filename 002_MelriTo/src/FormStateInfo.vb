' Saved state of a form: its inherited geometry, its window state and a list of child control
' records. The list element type is the base class, so derived records can all sit in one list.
Imports System.Windows.Forms

<Serializable>
Public Class FormStateInfo
    Inherits ControlStateInfo
    Private myChildControlInfos As List(Of ControlStateInfo)
    Public Property ChildControlInfos() As List(Of ControlStateInfo)
        Get
            Return myChildControlInfos
        End Get
        Set(ByVal value As List(Of ControlStateInfo))
            myChildControlInfos = value
        End Set
    End Property

    Private myWindowState As Windows.Forms.FormWindowState
    Public Property WindowState() As Windows.Forms.FormWindowState
        Get
            Return myWindowState
        End Get
        Set(ByVal value As Windows.Forms.FormWindowState)
            myWindowState = value
        End Set
    End Property


    ''' <summary>
    ''' Starts with an empty list so a new instance never returns Nothing; the setter can still
    ''' replace or clear it.
    ''' </summary>
    Sub New()
        myChildControlInfos = New List(Of ControlStateInfo)()
    End Sub
End Class
