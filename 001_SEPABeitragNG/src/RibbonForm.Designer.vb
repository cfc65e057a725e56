<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RibbonForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.rcControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.bsiCoreRepTemplate = New DevExpress.XtraBars.BarSubItem()
        Me.bbiPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExport = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        CType(Me.rcControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rcControl
        '
        '
        '
        '
        Me.rcControl.ExpandCollapseItem.Id = 0
        Me.rcControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.rcControl.ExpandCollapseItem, Me.bsiCoreRepTemplate, Me.bbiPreview, Me.bbiExport})
        Me.rcControl.Location = New System.Drawing.Point(0, 0)
        Me.rcControl.MaxItemId = 4
        Me.rcControl.Name = "rcControl"
        Me.rcControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.rcControl.Size = New System.Drawing.Size(442, 158)
        Me.rcControl.StatusBar = Me.RibbonStatusBar
        '
        'bsiCoreRepTemplate
        '
        Me.bsiCoreRepTemplate.Caption = "Templates"
        Me.bsiCoreRepTemplate.Id = 1
        Me.bsiCoreRepTemplate.Name = "bsiCoreRepTemplate"
        '
        'bbiPreview
        '
        Me.bbiPreview.Caption = "Preview"
        Me.bbiPreview.Id = 2
        Me.bbiPreview.Name = "bbiPreview"
        '
        'bbiExport
        '
        Me.bbiExport.Caption = "Export to PDF"
        Me.bbiExport.Id = 3
        Me.bbiExport.Name = "bbiExport"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "RibbonPage1"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.bsiCoreRepTemplate)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.bbiPreview)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.bbiExport)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "RibbonPageGroup1"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 425)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.rcControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(442, 24)
        '
        'RibbonForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 449)
        Me.Controls.Add(Me.rcControl)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Name = "RibbonForm"
        Me.Ribbon = Me.rcControl
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "RibbonForm"
        CType(Me.rcControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rcControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents bsiCoreRepTemplate As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiPreview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExport As DevExpress.XtraBars.BarButtonItem
End Class
