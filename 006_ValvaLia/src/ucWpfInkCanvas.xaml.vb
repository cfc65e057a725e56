' Gives outside code read-only access to the control's ink canvas.
Imports System.Windows.Controls
Imports System.Windows.Ink

Public Class ucWpfInkCanvas

    ''' <summary>
    ''' Returns the same canvas object, so callers' changes appear in this control.
    ''' </summary>
    Public ReadOnly Property CanvasInk As InkCanvas
        Get
            Return Me.inkSignCanvas
        End Get
    End Property
End Class
