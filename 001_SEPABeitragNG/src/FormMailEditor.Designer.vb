<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormMailEditor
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
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FormMailEditor))
        RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        bbiSpeichern = New DevExpress.XtraBars.BarButtonItem()
        UndoItem1 = New DevExpress.XtraRichEdit.UI.UndoItem()
        RedoItem1 = New DevExpress.XtraRichEdit.UI.RedoItem()
        FileNewItem1 = New DevExpress.XtraRichEdit.UI.FileNewItem()
        FileOpenItem1 = New DevExpress.XtraRichEdit.UI.FileOpenItem()
        FileSaveItem1 = New DevExpress.XtraRichEdit.UI.FileSaveItem()
        FileSaveAsItem1 = New DevExpress.XtraRichEdit.UI.FileSaveAsItem()
        QuickPrintItem1 = New DevExpress.XtraRichEdit.UI.QuickPrintItem()
        PrintItem1 = New DevExpress.XtraRichEdit.UI.PrintItem()
        PrintPreviewItem1 = New DevExpress.XtraRichEdit.UI.PrintPreviewItem()
        EncryptDocumentItem1 = New DevExpress.XtraRichEdit.UI.EncryptDocumentItem()
        ShowDocumentPropertiesFormItem1 = New DevExpress.XtraRichEdit.UI.ShowDocumentPropertiesFormItem()
        InsertMergeFieldItem1 = New DevExpress.XtraRichEdit.UI.InsertMergeFieldItem()
        ShowAllFieldCodesItem1 = New DevExpress.XtraRichEdit.UI.ShowAllFieldCodesItem()
        ShowAllFieldResultsItem1 = New DevExpress.XtraRichEdit.UI.ShowAllFieldResultsItem()
        ToggleViewMergedDataItem1 = New DevExpress.XtraRichEdit.UI.ToggleViewMergedDataItem()
        bbiBearbeiten = New DevExpress.XtraBars.BarButtonItem()
        bbiSchliessen = New DevExpress.XtraBars.BarButtonItem()
        RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Aktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        rtMailInhalt = New DevExpress.XtraRichEdit.RichEditControl()
        RichEditBarController1 = New DevExpress.XtraRichEdit.UI.RichEditBarController(components)
        textBetreff = New DevExpress.XtraEditors.TextEdit()
        Label1 = New Label()
        CType(RibbonControl, ComponentModel.ISupportInitialize).BeginInit()
        CType(RichEditBarController1, ComponentModel.ISupportInitialize).BeginInit()
        CType(textBetreff.Properties, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' RibbonControl
        ' 
        RibbonControl.ExpandCollapseItem.Id = 0
        RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {RibbonControl.ExpandCollapseItem, bbiSpeichern, UndoItem1, RedoItem1, FileNewItem1, FileOpenItem1, FileSaveItem1, FileSaveAsItem1, QuickPrintItem1, PrintItem1, PrintPreviewItem1, EncryptDocumentItem1, ShowDocumentPropertiesFormItem1, InsertMergeFieldItem1, ShowAllFieldCodesItem1, ShowAllFieldResultsItem1, ToggleViewMergedDataItem1, bbiBearbeiten, bbiSchliessen})
        RibbonControl.Location = New Point(0, 0)
        RibbonControl.MaxItemId = 20
        RibbonControl.Name = "RibbonControl"
        RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {RibbonPage1})
        RibbonControl.Size = New Size(873, 158)
        RibbonControl.StatusBar = RibbonStatusBar
        ' 
        ' bbiSpeichern
        ' 
        bbiSpeichern.Caption = "Speichern"
        bbiSpeichern.Id = 2
        bbiSpeichern.ImageOptions.SvgImage = CType(resources.GetObject("bbiSpeichern.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiSpeichern.Name = "bbiSpeichern"
        ' 
        ' UndoItem1
        ' 
        UndoItem1.Id = 3
        UndoItem1.Name = "UndoItem1"
        ' 
        ' RedoItem1
        ' 
        RedoItem1.Id = 4
        RedoItem1.Name = "RedoItem1"
        ' 
        ' FileNewItem1
        ' 
        FileNewItem1.Id = 5
        FileNewItem1.Name = "FileNewItem1"
        ' 
        ' FileOpenItem1
        ' 
        FileOpenItem1.Id = 6
        FileOpenItem1.Name = "FileOpenItem1"
        ' 
        ' FileSaveItem1
        ' 
        FileSaveItem1.Id = 7
        FileSaveItem1.Name = "FileSaveItem1"
        ' 
        ' FileSaveAsItem1
        ' 
        FileSaveAsItem1.Id = 8
        FileSaveAsItem1.Name = "FileSaveAsItem1"
        ' 
        ' QuickPrintItem1
        ' 
        QuickPrintItem1.Id = 9
        QuickPrintItem1.Name = "QuickPrintItem1"
        ' 
        ' PrintItem1
        ' 
        PrintItem1.Id = 10
        PrintItem1.Name = "PrintItem1"
        ' 
        ' PrintPreviewItem1
        ' 
        PrintPreviewItem1.Id = 11
        PrintPreviewItem1.Name = "PrintPreviewItem1"
        ' 
        ' EncryptDocumentItem1
        ' 
        EncryptDocumentItem1.Id = 12
        EncryptDocumentItem1.Name = "EncryptDocumentItem1"
        ' 
        ' ShowDocumentPropertiesFormItem1
        ' 
        ShowDocumentPropertiesFormItem1.Id = 13
        ShowDocumentPropertiesFormItem1.Name = "ShowDocumentPropertiesFormItem1"
        ' 
        ' InsertMergeFieldItem1
        ' 
        InsertMergeFieldItem1.Id = 14
        InsertMergeFieldItem1.Name = "InsertMergeFieldItem1"
        ' 
        ' ShowAllFieldCodesItem1
        ' 
        ShowAllFieldCodesItem1.Id = 15
        ShowAllFieldCodesItem1.Name = "ShowAllFieldCodesItem1"
        ' 
        ' ShowAllFieldResultsItem1
        ' 
        ShowAllFieldResultsItem1.Id = 16
        ShowAllFieldResultsItem1.Name = "ShowAllFieldResultsItem1"
        ' 
        ' ToggleViewMergedDataItem1
        ' 
        ToggleViewMergedDataItem1.Id = 17
        ToggleViewMergedDataItem1.Name = "ToggleViewMergedDataItem1"
        ' 
        ' bbiBearbeiten
        ' 
        bbiBearbeiten.Caption = "Bearbeiten"
        bbiBearbeiten.Id = 18
        bbiBearbeiten.ImageOptions.SvgImage = CType(resources.GetObject("bbiBearbeiten.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiBearbeiten.Name = "bbiBearbeiten"
        ' 
        ' bbiSchliessen
        ' 
        bbiSchliessen.Caption = "Schließen"
        bbiSchliessen.Id = 19
        bbiSchliessen.ImageOptions.SvgImage = CType(resources.GetObject("bbiSchliessen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiSchliessen.Name = "bbiSchliessen"
        ' 
        ' RibbonPage1
        ' 
        RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Aktionen, RibbonPageGroup1})
        RibbonPage1.Name = "RibbonPage1"
        RibbonPage1.Text = "Einstellungen"
        ' 
        ' Aktionen
        ' 
        Aktionen.ItemLinks.Add(bbiBearbeiten)
        Aktionen.ItemLinks.Add(bbiSpeichern)
        Aktionen.Name = "Aktionen"
        Aktionen.Text = "Aktionen"
        ' 
        ' RibbonPageGroup1
        ' 
        RibbonPageGroup1.ItemLinks.Add(bbiSchliessen)
        RibbonPageGroup1.Name = "RibbonPageGroup1"
        RibbonPageGroup1.Text = "Schließen"
        ' 
        ' RibbonStatusBar
        ' 
        RibbonStatusBar.Location = New Point(0, 609)
        RibbonStatusBar.Name = "RibbonStatusBar"
        RibbonStatusBar.Ribbon = RibbonControl
        RibbonStatusBar.Size = New Size(873, 24)
        ' 
        ' rtMailInhalt
        ' 
        rtMailInhalt.Location = New Point(9, 201)
        rtMailInhalt.MenuManager = RibbonControl
        rtMailInhalt.Name = "rtMailInhalt"
        rtMailInhalt.Options.DocumentSaveOptions.CurrentFormat = DevExpress.XtraRichEdit.DocumentFormat.PlainText
        rtMailInhalt.Size = New Size(846, 389)
        rtMailInhalt.TabIndex = 8
        ' 
        ' RichEditBarController1
        ' 
        RichEditBarController1.BarItems.Add(UndoItem1)
        RichEditBarController1.BarItems.Add(RedoItem1)
        RichEditBarController1.BarItems.Add(FileNewItem1)
        RichEditBarController1.BarItems.Add(FileOpenItem1)
        RichEditBarController1.BarItems.Add(FileSaveItem1)
        RichEditBarController1.BarItems.Add(FileSaveAsItem1)
        RichEditBarController1.BarItems.Add(QuickPrintItem1)
        RichEditBarController1.BarItems.Add(PrintItem1)
        RichEditBarController1.BarItems.Add(PrintPreviewItem1)
        RichEditBarController1.BarItems.Add(EncryptDocumentItem1)
        RichEditBarController1.BarItems.Add(ShowDocumentPropertiesFormItem1)
        RichEditBarController1.BarItems.Add(InsertMergeFieldItem1)
        RichEditBarController1.BarItems.Add(ShowAllFieldCodesItem1)
        RichEditBarController1.BarItems.Add(ShowAllFieldResultsItem1)
        RichEditBarController1.BarItems.Add(ToggleViewMergedDataItem1)
        RichEditBarController1.Control = rtMailInhalt
        ' 
        ' textBetreff
        ' 
        textBetreff.Location = New Point(56, 169)
        textBetreff.MenuManager = RibbonControl
        textBetreff.Name = "textBetreff"
        textBetreff.Size = New Size(363, 20)
        textBetreff.TabIndex = 11
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(12, 172)
        Label1.Name = "Label1"
        Label1.Size = New Size(41, 13)
        Label1.TabIndex = 12
        Label1.Text = "Betreff"
        ' 
        ' FormMailEditor
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(873, 633)
        Controls.Add(Label1)
        Controls.Add(textBetreff)
        Controls.Add(rtMailInhalt)
        Controls.Add(RibbonControl)
        Controls.Add(RibbonStatusBar)
        IconOptions.Image = CType(resources.GetObject("FormMailEditor.IconOptions.Image"), Image)
        Name = "FormMailEditor"
        Ribbon = RibbonControl
        StatusBar = RibbonStatusBar
        Text = "Mailschablone"
        CType(RibbonControl, ComponentModel.ISupportInitialize).EndInit()
        CType(RichEditBarController1, ComponentModel.ISupportInitialize).EndInit()
        CType(textBetreff.Properties, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents rtMailInhalt As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents UcText1 As WfpControlLibCore.ucText
    Friend WithEvents BarButtonItem1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSpeichern As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Aktionen As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents UndoItem1 As DevExpress.XtraRichEdit.UI.UndoItem
    Friend WithEvents RedoItem1 As DevExpress.XtraRichEdit.UI.RedoItem
    Friend WithEvents FileNewItem1 As DevExpress.XtraRichEdit.UI.FileNewItem
    Friend WithEvents FileOpenItem1 As DevExpress.XtraRichEdit.UI.FileOpenItem
    Friend WithEvents FileSaveItem1 As DevExpress.XtraRichEdit.UI.FileSaveItem
    Friend WithEvents FileSaveAsItem1 As DevExpress.XtraRichEdit.UI.FileSaveAsItem
    Friend WithEvents QuickPrintItem1 As DevExpress.XtraRichEdit.UI.QuickPrintItem
    Friend WithEvents PrintItem1 As DevExpress.XtraRichEdit.UI.PrintItem
    Friend WithEvents PrintPreviewItem1 As DevExpress.XtraRichEdit.UI.PrintPreviewItem
    Friend WithEvents EncryptDocumentItem1 As DevExpress.XtraRichEdit.UI.EncryptDocumentItem
    Friend WithEvents ShowDocumentPropertiesFormItem1 As DevExpress.XtraRichEdit.UI.ShowDocumentPropertiesFormItem
    Friend WithEvents InsertMergeFieldItem1 As DevExpress.XtraRichEdit.UI.InsertMergeFieldItem
    Friend WithEvents ShowAllFieldCodesItem1 As DevExpress.XtraRichEdit.UI.ShowAllFieldCodesItem
    Friend WithEvents ShowAllFieldResultsItem1 As DevExpress.XtraRichEdit.UI.ShowAllFieldResultsItem
    Friend WithEvents ToggleViewMergedDataItem1 As DevExpress.XtraRichEdit.UI.ToggleViewMergedDataItem
    Friend WithEvents RichEditBarController1 As DevExpress.XtraRichEdit.UI.RichEditBarController
    Friend WithEvents Label1 As Label
    Friend WithEvents bbiBearbeiten As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents textBetreff As DevExpress.XtraEditors.TextEdit
    Friend WithEvents bbiSchliessen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
End Class
