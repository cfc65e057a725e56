Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

End Class
