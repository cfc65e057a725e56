Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows


''' <summary>
''' Interaction logic for ucWpfInkCanvas.xaml
''' </summary>
Public Class ucWpfInkCanvas

    ''' <summary>
    ''' Returns the live canvas, so host changes alter the displayed ink.
    ''' </summary>
    Public ReadOnly Property CanvasInk As InkCanvas
        Get
            Return inkSignCanvas
        End Get
    End Property
End Class
