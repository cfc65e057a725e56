' Adds two DevExpress tree-list fields to the ribbon form, a column and a tree, both declared
' WithEvents.
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


#Region "Properties"
    Private WithEvents TreeListColumn1 As DevExpress.XtraTreeList.Columns.TreeListColumn
    Private WithEvents tlRechJournal As DevExpress.XtraTreeList.TreeList
#End Region
End Class
