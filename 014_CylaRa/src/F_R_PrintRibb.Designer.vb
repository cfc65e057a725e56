<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class F_R_PrintRibb
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If _printTool IsNot Nothing Then _printTool.Dispose()
                If components IsNot Nothing Then components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.bbiEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.rpgEdit = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.pnlPreview = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'bbiEdit
        '
        Me.bbiEdit.Caption = "Report Editor"
        Me.bbiEdit.Name = "bbiEdit"
        '
        'rpgEdit
        '
        Me.rpgEdit.ItemLinks.Add(Me.bbiEdit)
        Me.rpgEdit.Name = "rpgEdit"
        Me.rpgEdit.Text = "Editieren"
        '
        'pnlPreview
        '
        Me.pnlPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPreview.Name = "pnlPreview"
        '
        'F_R_PrintRibb
        '
        Me.ClientSize = New System.Drawing.Size(1000, 860)
        Me.Controls.Add(Me.pnlPreview)
        Me.Name = "F_R_PrintRibb"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Druckvorschau"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents bbiEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents rpgEdit As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents pnlPreview As System.Windows.Forms.Panel
End Class
