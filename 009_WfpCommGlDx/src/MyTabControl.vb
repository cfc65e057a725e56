' XtraTabControl subclass whose constructor turns on the ContainerControl style flag.
Imports DevExpress.XtraTab
Public Class MyTabControl
    Inherits XtraTabControl

    Public Sub New()
        MyBase.New()
        MyBase.SetStyle(ControlStyles.ContainerControl, True)
    End Sub
End Class
