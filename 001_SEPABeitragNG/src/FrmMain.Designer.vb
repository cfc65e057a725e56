Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.bbiUberleiten = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBearbeiten = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiSpeichern = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAbbrechen = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiAuswahl = New DevExpress.XtraBars.BarButtonItem()
        Me.btsiUbergeleitet = New DevExpress.XtraBars.BarToggleSwitchItem()
        Me.bbiClose = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiPrintPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExport = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEinstellungen = New DevExpress.XtraBars.BarButtonItem()
        Me.btsiTest = New DevExpress.XtraBars.BarToggleSwitchItem()
        Me.bbiErstellen = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiLöschen = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiRepTemplate = New DevExpress.XtraBars.BarSubItem()
        Me.bbiPreview = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportPDF = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiZahldatumSetzen = New DevExpress.XtraBars.BarButtonItem()
        Me.dtZahldatum = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemDateEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.beBelegnummerStart = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.deBelegdatum = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemDateEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.deFaelligkeit = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemDateEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.btnBelegNummerNeuVergeben = New DevExpress.XtraBars.BarButtonItem()
        Me.bsiZahlart = New DevExpress.XtraBars.BarSubItem()
        Me.BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem2 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarStaticItem3 = New DevExpress.XtraBars.BarStaticItem()
        Me.BarHeaderItem1 = New DevExpress.XtraBars.BarHeaderItem()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.BarSubItem2 = New DevExpress.XtraBars.BarSubItem()
        Me.BarSubItem3 = New DevExpress.XtraBars.BarSubItem()
        Me.BarListItem1 = New DevExpress.XtraBars.BarListItem()
        Me.BarEditItem2 = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemCheckedComboBoxEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit()
        Me.BarEditItem3 = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.beiErstellenFuerZahlart = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemComboBox2 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.bbiAktualisieren = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBezahltZuruecksetzen = New DevExpress.XtraBars.BarButtonItem()
        Me.btsiCoreUbergeleitet = New DevExpress.XtraBars.BarToggleSwitchItem()
        Me.btsiCoreTest = New DevExpress.XtraBars.BarToggleSwitchItem()
        Me.bsiCoreRepTemplate = New DevExpress.XtraBars.BarSubItem()
        Me.BarSubItem4 = New DevExpress.XtraBars.BarSubItem()
        Me.bePrefix = New DevExpress.XtraBars.BarEditItem()
        Me.bePraefix = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemTextEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.BarEditItem5 = New DevExpress.XtraBars.BarEditItem()
        Me.RepositoryItemTextEdit4 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.bbiSendMail = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiOpenMail = New DevExpress.XtraBars.BarButtonItem()
        Me.Mail = New DevExpress.XtraBars.BarButtonItem()
        Me.btnDesignReport = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiExportXRech = New DevExpress.XtraBars.BarButtonItem()
        Me.rpMainMenu = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgAktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgErstellen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroupRechnung = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgDrucken = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rbgZahldatum = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgSpecialAktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgClose = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpExport = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgExport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.Mailversand = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RepositoryItemTextEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.PopupMenu1 = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.grpMandantInfo = New DevExpress.XtraEditors.GroupControl()
        Me.txtVerwendungszweck = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.txtGlaubID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.txtIBAN = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.txtBIC = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.txtBank = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.txtPLZOrt = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.txtStrasse = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtMandant = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.tlRechJournal = New DevExpress.XtraTreeList.TreeList()
        Me.TreeListColumn1 = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.ID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.gcJournal = New DevExpress.XtraGrid.GridControl()
        Me.gvJournal = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.gcBMD = New DevExpress.XtraGrid.GridControl()
        Me.gvBMD = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grpControlStatus = New DevExpress.XtraEditors.GroupControl()
        Me.lblStatus = New DevExpress.XtraEditors.LabelControl()
        Me.prgBar = New DevExpress.XtraEditors.ProgressBarControl()
        Me.deMonthYear = New DevExpress.XtraEditors.DateEdit()
        Me.lcMonatszeitraum = New DevExpress.XtraEditors.LabelControl()
        Me.BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        Me.GalleryDropDown1 = New DevExpress.XtraBars.Ribbon.GalleryDropDown(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        Me.BarEditItem4 = New DevExpress.XtraBars.BarEditItem()
        Me.BarEditItem6 = New DevExpress.XtraBars.BarEditItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit1.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit2.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit3.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckedComboBoxEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.grpMandantInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMandantInfo.SuspendLayout()
        CType(Me.txtVerwendungszweck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGlaubID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIBAN.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBIC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPLZOrt.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStrasse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMandant.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.tlRechJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gcBMD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvBMD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpControlStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpControlStatus.SuspendLayout()
        CType(Me.prgBar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.deMonthYear.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.deMonthYear.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GalleryDropDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.bbiUberleiten, Me.bbiBearbeiten, Me.bbiSpeichern, Me.bbiAbbrechen, Me.bbiAuswahl, Me.btsiUbergeleitet, Me.bbiClose, Me.bbiPrintPreview, Me.bbiExport, Me.bbiEinstellungen, Me.btsiTest, Me.bbiErstellen, Me.bbiLöschen, Me.BarButtonItem1, Me.bsiRepTemplate, Me.bbiPreview, Me.bbiExportPDF, Me.bbiEdit, Me.bbiZahldatumSetzen, Me.dtZahldatum, Me.beBelegnummerStart, Me.deBelegdatum, Me.deFaelligkeit, Me.btnBelegNummerNeuVergeben, Me.bsiZahlart, Me.BarStaticItem1, Me.BarStaticItem2, Me.BarStaticItem3, Me.BarHeaderItem1, Me.BarSubItem1, Me.BarSubItem2, Me.BarButtonItem2, Me.BarButtonItem3, Me.BarSubItem3, Me.BarListItem1, Me.BarEditItem2, Me.BarEditItem3, Me.beiErstellenFuerZahlart, Me.bbiAktualisieren, Me.bbiBezahltZuruecksetzen, Me.btsiCoreUbergeleitet, Me.btsiCoreTest, Me.bsiCoreRepTemplate, Me.BarSubItem4, Me.bePrefix, Me.bePraefix, Me.BarEditItem5, Me.bbiSendMail, Me.bbiOpenMail, Me.Mail, Me.btnDesignReport, Me.bbiExportXRech})
        resources.ApplyResources(Me.RibbonControl, "RibbonControl")
        Me.RibbonControl.MaxItemId = 53
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.rpMainMenu, Me.rpExport})
        Me.RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemDateEdit1, Me.RepositoryItemTextEdit1, Me.RepositoryItemDateEdit2, Me.RepositoryItemDateEdit3, Me.RepositoryItemCheckedComboBoxEdit1, Me.RepositoryItemComboBox1, Me.RepositoryItemComboBox2, Me.RepositoryItemTextEdit2, Me.RepositoryItemTextEdit3, Me.RepositoryItemTextEdit4})
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'bbiUberleiten
        '
        resources.ApplyResources(Me.bbiUberleiten, "bbiUberleiten")
        Me.bbiUberleiten.Id = 1
        Me.bbiUberleiten.ImageOptions.Image = CType(resources.GetObject("bbiUberleiten.ImageOptions.Image"), System.Drawing.Image)
        Me.bbiUberleiten.ImageOptions.LargeImage = CType(resources.GetObject("bbiUberleiten.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.bbiUberleiten.Name = "bbiUberleiten"
        '
        'bbiBearbeiten
        '
        resources.ApplyResources(Me.bbiBearbeiten, "bbiBearbeiten")
        Me.bbiBearbeiten.Enabled = False
        Me.bbiBearbeiten.Id = 2
        Me.bbiBearbeiten.ImageOptions.Image = CType(resources.GetObject("bbiBearbeiten.ImageOptions.Image"), System.Drawing.Image)
        Me.bbiBearbeiten.ImageOptions.LargeImage = CType(resources.GetObject("bbiBearbeiten.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.bbiBearbeiten.Name = "bbiBearbeiten"
        '
        'bbiSpeichern
        '
        resources.ApplyResources(Me.bbiSpeichern, "bbiSpeichern")
        Me.bbiSpeichern.Id = 3
        Me.bbiSpeichern.ImageOptions.SvgImage = CType(resources.GetObject("bbiSpeichern.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiSpeichern.Name = "bbiSpeichern"
        '
        'bbiAbbrechen
        '
        resources.ApplyResources(Me.bbiAbbrechen, "bbiAbbrechen")
        Me.bbiAbbrechen.Id = 4
        Me.bbiAbbrechen.ImageOptions.SvgImage = CType(resources.GetObject("bbiAbbrechen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiAbbrechen.Name = "bbiAbbrechen"
        '
        'bbiAuswahl
        '
        resources.ApplyResources(Me.bbiAuswahl, "bbiAuswahl")
        Me.bbiAuswahl.Id = 5
        Me.bbiAuswahl.ImageOptions.SvgImage = CType(resources.GetObject("bbiAuswahl.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiAuswahl.Name = "bbiAuswahl"
        '
        'btsiUbergeleitet
        '
        resources.ApplyResources(Me.btsiUbergeleitet, "btsiUbergeleitet")
        Me.btsiUbergeleitet.Id = 6
        Me.btsiUbergeleitet.Name = "btsiUbergeleitet"
        Me.btsiUbergeleitet.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'bbiClose
        '
        resources.ApplyResources(Me.bbiClose, "bbiClose")
        Me.bbiClose.Id = 7
        Me.bbiClose.ImageOptions.Image = CType(resources.GetObject("bbiClose.ImageOptions.Image"), System.Drawing.Image)
        Me.bbiClose.ImageOptions.LargeImage = CType(resources.GetObject("bbiClose.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.bbiClose.Name = "bbiClose"
        '
        'bbiPrintPreview
        '
        resources.ApplyResources(Me.bbiPrintPreview, "bbiPrintPreview")
        Me.bbiPrintPreview.Id = 8
        Me.bbiPrintPreview.ImageOptions.SvgImage = CType(resources.GetObject("bbiPrintPreview.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiPrintPreview.Name = "bbiPrintPreview"
        '
        'bbiExport
        '
        resources.ApplyResources(Me.bbiExport, "bbiExport")
        Me.bbiExport.DropDownEnabled = False
        Me.bbiExport.Id = 9
        Me.bbiExport.ImageOptions.SvgImage = CType(resources.GetObject("bbiExport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiExport.Name = "bbiExport"
        '
        'bbiEinstellungen
        '
        resources.ApplyResources(Me.bbiEinstellungen, "bbiEinstellungen")
        Me.bbiEinstellungen.Id = 10
        Me.bbiEinstellungen.ImageOptions.SvgImage = CType(resources.GetObject("bbiEinstellungen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiEinstellungen.Name = "bbiEinstellungen"
        '
        'btsiTest
        '
        resources.ApplyResources(Me.btsiTest, "btsiTest")
        Me.btsiTest.Id = 11
        Me.btsiTest.Name = "btsiTest"
        Me.btsiTest.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'bbiErstellen
        '
        resources.ApplyResources(Me.bbiErstellen, "bbiErstellen")
        Me.bbiErstellen.Id = 12
        Me.bbiErstellen.ImageOptions.SvgImage = CType(resources.GetObject("bbiErstellen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiErstellen.Name = "bbiErstellen"
        '
        'bbiLöschen
        '
        resources.ApplyResources(Me.bbiLöschen, "bbiLöschen")
        Me.bbiLöschen.Id = 13
        Me.bbiLöschen.ImageOptions.SvgImage = CType(resources.GetObject("bbiLöschen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiLöschen.Name = "bbiLöschen"
        '
        'BarButtonItem1
        '
        resources.ApplyResources(Me.BarButtonItem1, "BarButtonItem1")
        Me.BarButtonItem1.Id = 14
        Me.BarButtonItem1.Name = "BarButtonItem1"
        '
        'bsiRepTemplate
        '
        resources.ApplyResources(Me.bsiRepTemplate, "bsiRepTemplate")
        Me.bsiRepTemplate.Id = 15
        Me.bsiRepTemplate.ImageOptions.SvgImage = CType(resources.GetObject("bsiRepTemplate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bsiRepTemplate.Name = "bsiRepTemplate"
        '
        'bbiPreview
        '
        resources.ApplyResources(Me.bbiPreview, "bbiPreview")
        Me.bbiPreview.Id = 16
        Me.bbiPreview.ImageOptions.SvgImage = CType(resources.GetObject("bbiPreview.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiPreview.Name = "bbiPreview"
        Me.bbiPreview.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiExportPDF
        '
        resources.ApplyResources(Me.bbiExportPDF, "bbiExportPDF")
        Me.bbiExportPDF.Id = 17
        Me.bbiExportPDF.ImageOptions.SvgImage = CType(resources.GetObject("bbiExportPDF.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiExportPDF.Name = "bbiExportPDF"
        Me.bbiExportPDF.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiEdit
        '
        resources.ApplyResources(Me.bbiEdit, "bbiEdit")
        Me.bbiEdit.Id = 18
        Me.bbiEdit.ImageOptions.SvgImage = CType(resources.GetObject("bbiEdit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiEdit.Name = "bbiEdit"
        '
        'bbiZahldatumSetzen
        '
        resources.ApplyResources(Me.bbiZahldatumSetzen, "bbiZahldatumSetzen")
        Me.bbiZahldatumSetzen.Id = 19
        Me.bbiZahldatumSetzen.ImageOptions.SvgImage = CType(resources.GetObject("bbiZahldatumSetzen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiZahldatumSetzen.Name = "bbiZahldatumSetzen"
        '
        'dtZahldatum
        '
        resources.ApplyResources(Me.dtZahldatum, "dtZahldatum")
        Me.dtZahldatum.Edit = Me.RepositoryItemDateEdit1
        Me.dtZahldatum.Id = 20
        Me.dtZahldatum.Name = "dtZahldatum"
        '
        'RepositoryItemDateEdit1
        '
        resources.ApplyResources(Me.RepositoryItemDateEdit1, "RepositoryItemDateEdit1")
        Me.RepositoryItemDateEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemDateEdit1.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemDateEdit1.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemDateEdit1.CalendarTimeProperties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemDateEdit1.Name = "RepositoryItemDateEdit1"
        '
        'beBelegnummerStart
        '
        resources.ApplyResources(Me.beBelegnummerStart, "beBelegnummerStart")
        Me.beBelegnummerStart.Edit = Me.RepositoryItemTextEdit1
        Me.beBelegnummerStart.Id = 21
        Me.beBelegnummerStart.Name = "beBelegnummerStart"
        Me.beBelegnummerStart.Tag = CType(0, Long)
        '
        'RepositoryItemTextEdit1
        '
        resources.ApplyResources(Me.RepositoryItemTextEdit1, "RepositoryItemTextEdit1")
        Me.RepositoryItemTextEdit1.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.RepositoryItemTextEdit1.EditFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'deBelegdatum
        '
        resources.ApplyResources(Me.deBelegdatum, "deBelegdatum")
        Me.deBelegdatum.Edit = Me.RepositoryItemDateEdit2
        Me.deBelegdatum.Id = 22
        Me.deBelegdatum.Name = "deBelegdatum"
        '
        'RepositoryItemDateEdit2
        '
        resources.ApplyResources(Me.RepositoryItemDateEdit2, "RepositoryItemDateEdit2")
        Me.RepositoryItemDateEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemDateEdit2.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemDateEdit2.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemDateEdit2.CalendarTimeProperties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemDateEdit2.Name = "RepositoryItemDateEdit2"
        '
        'deFaelligkeit
        '
        resources.ApplyResources(Me.deFaelligkeit, "deFaelligkeit")
        Me.deFaelligkeit.Edit = Me.RepositoryItemDateEdit3
        Me.deFaelligkeit.Id = 23
        Me.deFaelligkeit.Name = "deFaelligkeit"
        '
        'RepositoryItemDateEdit3
        '
        resources.ApplyResources(Me.RepositoryItemDateEdit3, "RepositoryItemDateEdit3")
        Me.RepositoryItemDateEdit3.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemDateEdit3.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemDateEdit3.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemDateEdit3.CalendarTimeProperties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemDateEdit3.Name = "RepositoryItemDateEdit3"
        '
        'btnBelegNummerNeuVergeben
        '
        resources.ApplyResources(Me.btnBelegNummerNeuVergeben, "btnBelegNummerNeuVergeben")
        Me.btnBelegNummerNeuVergeben.Id = 24
        Me.btnBelegNummerNeuVergeben.Name = "btnBelegNummerNeuVergeben"
        '
        'bsiZahlart
        '
        resources.ApplyResources(Me.bsiZahlart, "bsiZahlart")
        Me.bsiZahlart.Id = 25
        Me.bsiZahlart.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarButtonItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.BarButtonItem3)})
        Me.bsiZahlart.Name = "bsiZahlart"
        '
        'BarButtonItem2
        '
        resources.ApplyResources(Me.BarButtonItem2, "BarButtonItem2")
        Me.BarButtonItem2.Id = 32
        Me.BarButtonItem2.Name = "BarButtonItem2"
        '
        'BarButtonItem3
        '
        resources.ApplyResources(Me.BarButtonItem3, "BarButtonItem3")
        Me.BarButtonItem3.Id = 33
        Me.BarButtonItem3.Name = "BarButtonItem3"
        '
        'BarStaticItem1
        '
        resources.ApplyResources(Me.BarStaticItem1, "BarStaticItem1")
        Me.BarStaticItem1.Id = 26
        Me.BarStaticItem1.Name = "BarStaticItem1"
        '
        'BarStaticItem2
        '
        resources.ApplyResources(Me.BarStaticItem2, "BarStaticItem2")
        Me.BarStaticItem2.Id = 27
        Me.BarStaticItem2.Name = "BarStaticItem2"
        '
        'BarStaticItem3
        '
        resources.ApplyResources(Me.BarStaticItem3, "BarStaticItem3")
        Me.BarStaticItem3.Id = 28
        Me.BarStaticItem3.Name = "BarStaticItem3"
        '
        'BarHeaderItem1
        '
        resources.ApplyResources(Me.BarHeaderItem1, "BarHeaderItem1")
        Me.BarHeaderItem1.Id = 29
        Me.BarHeaderItem1.Name = "BarHeaderItem1"
        '
        'BarSubItem1
        '
        resources.ApplyResources(Me.BarSubItem1, "BarSubItem1")
        Me.BarSubItem1.Id = 30
        Me.BarSubItem1.Name = "BarSubItem1"
        '
        'BarSubItem2
        '
        resources.ApplyResources(Me.BarSubItem2, "BarSubItem2")
        Me.BarSubItem2.Id = 31
        Me.BarSubItem2.Name = "BarSubItem2"
        '
        'BarSubItem3
        '
        resources.ApplyResources(Me.BarSubItem3, "BarSubItem3")
        Me.BarSubItem3.Id = 34
        Me.BarSubItem3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarListItem1)})
        Me.BarSubItem3.Name = "BarSubItem3"
        '
        'BarListItem1
        '
        resources.ApplyResources(Me.BarListItem1, "BarListItem1")
        Me.BarListItem1.Id = 35
        Me.BarListItem1.Name = "BarListItem1"
        '
        'BarEditItem2
        '
        resources.ApplyResources(Me.BarEditItem2, "BarEditItem2")
        Me.BarEditItem2.Edit = Me.RepositoryItemCheckedComboBoxEdit1
        Me.BarEditItem2.Id = 36
        Me.BarEditItem2.Name = "BarEditItem2"
        '
        'RepositoryItemCheckedComboBoxEdit1
        '
        Me.RepositoryItemCheckedComboBoxEdit1.AllowMultiSelect = True
        resources.ApplyResources(Me.RepositoryItemCheckedComboBoxEdit1, "RepositoryItemCheckedComboBoxEdit1")
        Me.RepositoryItemCheckedComboBoxEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemCheckedComboBoxEdit1.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemCheckedComboBoxEdit1.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem(resources.GetString("RepositoryItemCheckedComboBoxEdit1.Items")), New DevExpress.XtraEditors.Controls.CheckedListBoxItem(resources.GetString("RepositoryItemCheckedComboBoxEdit1.Items1")), New DevExpress.XtraEditors.Controls.CheckedListBoxItem(resources.GetString("RepositoryItemCheckedComboBoxEdit1.Items2"))})
        Me.RepositoryItemCheckedComboBoxEdit1.Name = "RepositoryItemCheckedComboBoxEdit1"
        Me.RepositoryItemCheckedComboBoxEdit1.SelectAllItemVisible = False
        '
        'BarEditItem3
        '
        resources.ApplyResources(Me.BarEditItem3, "BarEditItem3")
        Me.BarEditItem3.Edit = Me.RepositoryItemComboBox1
        Me.BarEditItem3.Id = 37
        Me.BarEditItem3.Name = "BarEditItem3"
        '
        'RepositoryItemComboBox1
        '
        resources.ApplyResources(Me.RepositoryItemComboBox1, "RepositoryItemComboBox1")
        Me.RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemComboBox1.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemComboBox1.Items.AddRange(New Object() {resources.GetString("RepositoryItemComboBox1.Items"), resources.GetString("RepositoryItemComboBox1.Items1"), resources.GetString("RepositoryItemComboBox1.Items2")})
        Me.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        '
        'beiErstellenFuerZahlart
        '
        resources.ApplyResources(Me.beiErstellenFuerZahlart, "beiErstellenFuerZahlart")
        Me.beiErstellenFuerZahlart.Edit = Me.RepositoryItemComboBox2
        Me.beiErstellenFuerZahlart.Id = 38
        Me.beiErstellenFuerZahlart.Name = "beiErstellenFuerZahlart"
        '
        'RepositoryItemComboBox2
        '
        resources.ApplyResources(Me.RepositoryItemComboBox2, "RepositoryItemComboBox2")
        Me.RepositoryItemComboBox2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("RepositoryItemComboBox2.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.RepositoryItemComboBox2.Items.AddRange(New Object() {resources.GetString("RepositoryItemComboBox2.Items"), resources.GetString("RepositoryItemComboBox2.Items1"), resources.GetString("RepositoryItemComboBox2.Items2")})
        Me.RepositoryItemComboBox2.Name = "RepositoryItemComboBox2"
        '
        'bbiAktualisieren
        '
        resources.ApplyResources(Me.bbiAktualisieren, "bbiAktualisieren")
        Me.bbiAktualisieren.Id = 39
        Me.bbiAktualisieren.ImageOptions.SvgImage = CType(resources.GetObject("bbiAktualisieren.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiAktualisieren.Name = "bbiAktualisieren"
        '
        'bbiBezahltZuruecksetzen
        '
        resources.ApplyResources(Me.bbiBezahltZuruecksetzen, "bbiBezahltZuruecksetzen")
        Me.bbiBezahltZuruecksetzen.CausesValidation = True
        Me.bbiBezahltZuruecksetzen.Id = 40
        Me.bbiBezahltZuruecksetzen.ImageOptions.SvgImage = CType(resources.GetObject("bbiBezahltZuruecksetzen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiBezahltZuruecksetzen.Name = "bbiBezahltZuruecksetzen"
        '
        'btsiCoreUbergeleitet
        '
        Me.btsiCoreUbergeleitet.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        resources.ApplyResources(Me.btsiCoreUbergeleitet, "btsiCoreUbergeleitet")
        Me.btsiCoreUbergeleitet.Id = 41
        Me.btsiCoreUbergeleitet.Name = "btsiCoreUbergeleitet"
        Me.btsiCoreUbergeleitet.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'btsiCoreTest
        '
        Me.btsiCoreTest.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        resources.ApplyResources(Me.btsiCoreTest, "btsiCoreTest")
        Me.btsiCoreTest.Id = 42
        Me.btsiCoreTest.Name = "btsiCoreTest"
        Me.btsiCoreTest.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'bsiCoreRepTemplate
        '
        resources.ApplyResources(Me.bsiCoreRepTemplate, "bsiCoreRepTemplate")
        Me.bsiCoreRepTemplate.Id = 43
        Me.bsiCoreRepTemplate.ImageOptions.SvgImage = CType(resources.GetObject("bsiCoreRepTemplate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bsiCoreRepTemplate.Name = "bsiCoreRepTemplate"
        '
        'BarSubItem4
        '
        resources.ApplyResources(Me.BarSubItem4, "BarSubItem4")
        Me.BarSubItem4.Id = 44
        Me.BarSubItem4.Name = "BarSubItem4"
        '
        'bePrefix
        '
        Me.bePrefix.Edit = Me.RepositoryItemDateEdit2.CalendarTimeProperties
        Me.bePrefix.Id = 45
        Me.bePrefix.IEBehavior = False
        Me.bePrefix.Name = "bePrefix"
        '
        'bePraefix
        '
        resources.ApplyResources(Me.bePraefix, "bePraefix")
        Me.bePraefix.Edit = Me.RepositoryItemTextEdit3
        Me.bePraefix.Id = 46
        Me.bePraefix.Name = "bePraefix"
        Me.bePraefix.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'RepositoryItemTextEdit3
        '
        Me.RepositoryItemTextEdit3.Name = "RepositoryItemTextEdit3"
        Me.RepositoryItemTextEdit3.UseAdvancedMode = DevExpress.Utils.DefaultBoolean.[False]
        '
        'BarEditItem5
        '
        Me.BarEditItem5.Edit = Me.RepositoryItemTextEdit4
        Me.BarEditItem5.Id = 47
        Me.BarEditItem5.Name = "BarEditItem5"
        '
        'RepositoryItemTextEdit4
        '
        Me.RepositoryItemTextEdit4.Name = "RepositoryItemTextEdit4"
        '
        'bbiSendMail
        '
        resources.ApplyResources(Me.bbiSendMail, "bbiSendMail")
        Me.bbiSendMail.Id = 48
        Me.bbiSendMail.ImageOptions.SvgImage = CType(resources.GetObject("bbiSendMail.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiSendMail.Name = "bbiSendMail"
        '
        'bbiOpenMail
        '
        resources.ApplyResources(Me.bbiOpenMail, "bbiOpenMail")
        Me.bbiOpenMail.Id = 49
        Me.bbiOpenMail.ImageOptions.SvgImage = CType(resources.GetObject("bbiOpenMail.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiOpenMail.Name = "bbiOpenMail"
        '
        'Mail
        '
        resources.ApplyResources(Me.Mail, "Mail")
        Me.Mail.Id = 50
        Me.Mail.Name = "Mail"
        '
        'btnDesignReport
        '
        resources.ApplyResources(Me.btnDesignReport, "btnDesignReport")
        Me.btnDesignReport.Id = 51
        Me.btnDesignReport.ImageOptions.SvgImage = CType(resources.GetObject("btnDesignReport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnDesignReport.Name = "btnDesignReport"
        Me.btnDesignReport.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.SmallWithText
        '
        'bbiExportXRech
        '
        resources.ApplyResources(Me.bbiExportXRech, "bbiExportXRech")
        Me.bbiExportXRech.Id = 52
        Me.bbiExportXRech.ImageOptions.Image = CType(resources.GetObject("bbiExportXRech.ImageOptions.Image"), System.Drawing.Image)
        Me.bbiExportXRech.ImageOptions.LargeImage = CType(resources.GetObject("bbiExportXRech.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.bbiExportXRech.Name = "bbiExportXRech"
        Me.bbiExportXRech.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'rpMainMenu
        '
        Me.rpMainMenu.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgAktionen, Me.rpgErstellen, Me.RibbonPageGroupRechnung, Me.rpgDrucken, Me.rbgZahldatum, Me.rpgSpecialAktionen, Me.rpgClose})
        Me.rpMainMenu.Name = "rpMainMenu"
        resources.ApplyResources(Me.rpMainMenu, "rpMainMenu")
        '
        'rpgAktionen
        '
        Me.rpgAktionen.ItemLinks.Add(Me.bbiUberleiten)
        Me.rpgAktionen.ItemLinks.Add(Me.bbiExportXRech)
        Me.rpgAktionen.ItemLinks.Add(Me.bbiBearbeiten)
        Me.rpgAktionen.ItemLinks.Add(Me.bbiSpeichern)
        Me.rpgAktionen.ItemLinks.Add(Me.bbiAbbrechen)
        Me.rpgAktionen.Name = "rpgAktionen"
        resources.ApplyResources(Me.rpgAktionen, "rpgAktionen")
        '
        'rpgErstellen
        '
        Me.rpgErstellen.ItemLinks.Add(Me.beiErstellenFuerZahlart)
        Me.rpgErstellen.ItemLinks.Add(Me.bbiErstellen)
        Me.rpgErstellen.ItemLinks.Add(Me.bbiAktualisieren)
        Me.rpgErstellen.ItemLinks.Add(Me.bbiLöschen)
        Me.rpgErstellen.Name = "rpgErstellen"
        resources.ApplyResources(Me.rpgErstellen, "rpgErstellen")
        '
        'RibbonPageGroupRechnung
        '
        Me.RibbonPageGroupRechnung.CaptionButtonVisible = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonPageGroupRechnung.ItemLinks.Add(Me.bePraefix)
        Me.RibbonPageGroupRechnung.ItemLinks.Add(Me.beBelegnummerStart)
        Me.RibbonPageGroupRechnung.ItemLinks.Add(Me.btnBelegNummerNeuVergeben)
        Me.RibbonPageGroupRechnung.ItemLinks.Add(Me.deBelegdatum)
        Me.RibbonPageGroupRechnung.ItemLinks.Add(Me.deFaelligkeit)
        Me.RibbonPageGroupRechnung.Name = "RibbonPageGroupRechnung"
        Me.RibbonPageGroupRechnung.State = DevExpress.XtraBars.Ribbon.RibbonPageGroupState.Expanded
        resources.ApplyResources(Me.RibbonPageGroupRechnung, "RibbonPageGroupRechnung")
        '
        'rpgDrucken
        '
        Me.rpgDrucken.ItemLinks.Add(Me.bsiRepTemplate)
        Me.rpgDrucken.ItemLinks.Add(Me.btnDesignReport)
        Me.rpgDrucken.ItemLinks.Add(Me.bbiPreview)
        Me.rpgDrucken.ItemLinks.Add(Me.bbiExportPDF)
        Me.rpgDrucken.Name = "rpgDrucken"
        Me.rpgDrucken.State = DevExpress.XtraBars.Ribbon.RibbonPageGroupState.Expanded
        resources.ApplyResources(Me.rpgDrucken, "rpgDrucken")
        '
        'rbgZahldatum
        '
        Me.rbgZahldatum.ItemLinks.Add(Me.bbiZahldatumSetzen)
        Me.rbgZahldatum.ItemLinks.Add(Me.dtZahldatum)
        Me.rbgZahldatum.ItemLinks.Add(Me.bbiBezahltZuruecksetzen)
        Me.rbgZahldatum.Name = "rbgZahldatum"
        Me.rbgZahldatum.State = DevExpress.XtraBars.Ribbon.RibbonPageGroupState.Expanded
        resources.ApplyResources(Me.rbgZahldatum, "rbgZahldatum")
        '
        'rpgSpecialAktionen
        '
        Me.rpgSpecialAktionen.ItemLinks.Add(Me.bbiAuswahl)
        Me.rpgSpecialAktionen.ItemLinks.Add(Me.btsiCoreTest)
        Me.rpgSpecialAktionen.ItemLinks.Add(Me.btsiCoreUbergeleitet)
        Me.rpgSpecialAktionen.ItemLinks.Add(Me.bbiEinstellungen)
        Me.rpgSpecialAktionen.Name = "rpgSpecialAktionen"
        resources.ApplyResources(Me.rpgSpecialAktionen, "rpgSpecialAktionen")
        '
        'rpgClose
        '
        Me.rpgClose.ItemLinks.Add(Me.bbiClose)
        Me.rpgClose.Name = "rpgClose"
        resources.ApplyResources(Me.rpgClose, "rpgClose")
        '
        'rpExport
        '
        Me.rpExport.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgExport, Me.Mailversand})
        Me.rpExport.Name = "rpExport"
        resources.ApplyResources(Me.rpExport, "rpExport")
        '
        'rpgExport
        '
        Me.rpgExport.AllowTextClipping = False
        Me.rpgExport.ItemLinks.Add(Me.bbiPrintPreview)
        Me.rpgExport.ItemLinks.Add(Me.bbiExport)
        Me.rpgExport.Name = "rpgExport"
        resources.ApplyResources(Me.rpgExport, "rpgExport")
        '
        'Mailversand
        '
        Me.Mailversand.ItemLinks.Add(Me.bbiOpenMail)
        Me.Mailversand.ItemLinks.Add(Me.bbiSendMail)
        Me.Mailversand.Name = "Mailversand"
        resources.ApplyResources(Me.Mailversand, "Mailversand")
        '
        'RepositoryItemTextEdit2
        '
        Me.RepositoryItemTextEdit2.Name = "RepositoryItemTextEdit2"
        '
        'RibbonStatusBar
        '
        resources.ApplyResources(Me.RibbonStatusBar, "RibbonStatusBar")
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        '
        'PopupMenu1
        '
        Me.PopupMenu1.Name = "PopupMenu1"
        Me.PopupMenu1.Ribbon = Me.RibbonControl
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.grpMandantInfo)
        Me.GroupControl1.Controls.Add(Me.GroupControl3)
        Me.GroupControl1.Controls.Add(Me.gcJournal)
        Me.GroupControl1.Controls.Add(Me.gcBMD)
        Me.GroupControl1.Controls.Add(Me.grpControlStatus)
        resources.ApplyResources(Me.GroupControl1, "GroupControl1")
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        '
        'grpMandantInfo
        '
        resources.ApplyResources(Me.grpMandantInfo, "grpMandantInfo")
        Me.grpMandantInfo.ContentImageAlignment = System.Drawing.ContentAlignment.MiddleLeft
        Me.grpMandantInfo.Controls.Add(Me.txtVerwendungszweck)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl8)
        Me.grpMandantInfo.Controls.Add(Me.txtGlaubID)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl9)
        Me.grpMandantInfo.Controls.Add(Me.txtIBAN)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl4)
        Me.grpMandantInfo.Controls.Add(Me.txtBIC)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl5)
        Me.grpMandantInfo.Controls.Add(Me.txtBank)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl6)
        Me.grpMandantInfo.Controls.Add(Me.txtPLZOrt)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl3)
        Me.grpMandantInfo.Controls.Add(Me.txtStrasse)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl2)
        Me.grpMandantInfo.Controls.Add(Me.txtMandant)
        Me.grpMandantInfo.Controls.Add(Me.LabelControl1)
        Me.grpMandantInfo.Name = "grpMandantInfo"
        Me.grpMandantInfo.ShowCaption = False
        '
        'txtVerwendungszweck
        '
        resources.ApplyResources(Me.txtVerwendungszweck, "txtVerwendungszweck")
        Me.txtVerwendungszweck.MenuManager = Me.RibbonControl
        Me.txtVerwendungszweck.Name = "txtVerwendungszweck"
        '
        'LabelControl8
        '
        resources.ApplyResources(Me.LabelControl8, "LabelControl8")
        Me.LabelControl8.Name = "LabelControl8"
        '
        'txtGlaubID
        '
        resources.ApplyResources(Me.txtGlaubID, "txtGlaubID")
        Me.txtGlaubID.MenuManager = Me.RibbonControl
        Me.txtGlaubID.Name = "txtGlaubID"
        '
        'LabelControl9
        '
        resources.ApplyResources(Me.LabelControl9, "LabelControl9")
        Me.LabelControl9.Name = "LabelControl9"
        '
        'txtIBAN
        '
        resources.ApplyResources(Me.txtIBAN, "txtIBAN")
        Me.txtIBAN.MenuManager = Me.RibbonControl
        Me.txtIBAN.Name = "txtIBAN"
        '
        'LabelControl4
        '
        resources.ApplyResources(Me.LabelControl4, "LabelControl4")
        Me.LabelControl4.Name = "LabelControl4"
        '
        'txtBIC
        '
        resources.ApplyResources(Me.txtBIC, "txtBIC")
        Me.txtBIC.MenuManager = Me.RibbonControl
        Me.txtBIC.Name = "txtBIC"
        '
        'LabelControl5
        '
        resources.ApplyResources(Me.LabelControl5, "LabelControl5")
        Me.LabelControl5.Name = "LabelControl5"
        '
        'txtBank
        '
        resources.ApplyResources(Me.txtBank, "txtBank")
        Me.txtBank.MenuManager = Me.RibbonControl
        Me.txtBank.Name = "txtBank"
        '
        'LabelControl6
        '
        resources.ApplyResources(Me.LabelControl6, "LabelControl6")
        Me.LabelControl6.Name = "LabelControl6"
        '
        'txtPLZOrt
        '
        resources.ApplyResources(Me.txtPLZOrt, "txtPLZOrt")
        Me.txtPLZOrt.MenuManager = Me.RibbonControl
        Me.txtPLZOrt.Name = "txtPLZOrt"
        '
        'LabelControl3
        '
        resources.ApplyResources(Me.LabelControl3, "LabelControl3")
        Me.LabelControl3.Name = "LabelControl3"
        '
        'txtStrasse
        '
        resources.ApplyResources(Me.txtStrasse, "txtStrasse")
        Me.txtStrasse.MenuManager = Me.RibbonControl
        Me.txtStrasse.Name = "txtStrasse"
        '
        'LabelControl2
        '
        resources.ApplyResources(Me.LabelControl2, "LabelControl2")
        Me.LabelControl2.Name = "LabelControl2"
        '
        'txtMandant
        '
        resources.ApplyResources(Me.txtMandant, "txtMandant")
        Me.txtMandant.MenuManager = Me.RibbonControl
        Me.txtMandant.Name = "txtMandant"
        '
        'LabelControl1
        '
        resources.ApplyResources(Me.LabelControl1, "LabelControl1")
        Me.LabelControl1.Name = "LabelControl1"
        '
        'GroupControl3
        '
        Me.GroupControl3.Controls.Add(Me.tlRechJournal)
        resources.ApplyResources(Me.GroupControl3, "GroupControl3")
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.ShowCaption = False
        '
        'tlRechJournal
        '
        Me.tlRechJournal.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.TreeListColumn1, Me.ID})
        resources.ApplyResources(Me.tlRechJournal, "tlRechJournal")
        Me.tlRechJournal.Name = "tlRechJournal"
        Me.tlRechJournal.OptionsBehavior.AutoChangeParent = False
        Me.tlRechJournal.OptionsBehavior.AutoNodeHeight = False
        Me.tlRechJournal.OptionsBehavior.AutoSelectAllInEditor = False
        Me.tlRechJournal.OptionsBehavior.CloseEditorOnLostFocus = False
        Me.tlRechJournal.OptionsBehavior.ResizeNodes = False
        Me.tlRechJournal.OptionsBehavior.SmartMouseHover = False
        Me.tlRechJournal.OptionsMenu.EnableColumnMenu = False
        Me.tlRechJournal.OptionsMenu.EnableFooterMenu = False
        Me.tlRechJournal.OptionsPrint.PrintHorzLines = False
        Me.tlRechJournal.OptionsPrint.PrintVertLines = False
        Me.tlRechJournal.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.tlRechJournal.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
        Me.tlRechJournal.OptionsView.ShowColumns = False
        Me.tlRechJournal.OptionsView.ShowHorzLines = False
        Me.tlRechJournal.OptionsView.ShowVertLines = False
        '
        'TreeListColumn1
        '
        resources.ApplyResources(Me.TreeListColumn1, "TreeListColumn1")
        Me.TreeListColumn1.FieldName = "Module$"
        Me.TreeListColumn1.Name = "TreeListColumn1"
        Me.TreeListColumn1.OptionsColumn.AllowEdit = False
        Me.TreeListColumn1.OptionsColumn.AllowMove = False
        Me.TreeListColumn1.OptionsColumn.AllowSort = False
        Me.TreeListColumn1.OptionsColumn.ReadOnly = True
        '
        'ID
        '
        resources.ApplyResources(Me.ID, "ID")
        Me.ID.FieldName = "ID"
        Me.ID.Name = "ID"
        '
        'gcJournal
        '
        resources.ApplyResources(Me.gcJournal, "gcJournal")
        Me.gcJournal.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.gcJournal.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.gcJournal.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.gcJournal.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.gcJournal.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.gcJournal.EmbeddedNavigator.TextStringFormat = resources.GetString("gcJournal.EmbeddedNavigator.TextStringFormat")
        Me.gcJournal.MainView = Me.gvJournal
        Me.gcJournal.MenuManager = Me.RibbonControl
        Me.gcJournal.Name = "gcJournal"
        Me.gcJournal.UseEmbeddedNavigator = True
        Me.gcJournal.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvJournal, Me.GridView1})
        '
        'gvJournal
        '
        Me.gvJournal.GridControl = Me.gcJournal
        Me.gvJournal.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        Me.gvJournal.Name = "gvJournal"
        Me.gvJournal.OptionsDetail.AllowExpandEmptyDetails = True
        Me.gvJournal.OptionsSelection.MultiSelect = True
        Me.gvJournal.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.gvJournal.OptionsView.ColumnAutoWidth = False
        Me.gvJournal.ScrollStyle = DevExpress.XtraGrid.Views.Grid.ScrollStyleFlags.None
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.gcJournal
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        Me.GridView1.Name = "GridView1"
        '
        'gcBMD
        '
        resources.ApplyResources(Me.gcBMD, "gcBMD")
        Me.gcBMD.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.gcBMD.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.gcBMD.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.gcBMD.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.gcBMD.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.gcBMD.EmbeddedNavigator.TextStringFormat = resources.GetString("gcBMD.EmbeddedNavigator.TextStringFormat")
        Me.gcBMD.MainView = Me.gvBMD
        Me.gcBMD.MenuManager = Me.RibbonControl
        Me.gcBMD.Name = "gcBMD"
        Me.gcBMD.UseEmbeddedNavigator = True
        Me.gcBMD.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvBMD})
        '
        'gvBMD
        '
        Me.gvBMD.GridControl = Me.gcBMD
        Me.gvBMD.Name = "gvBMD"
        '
        'grpControlStatus
        '
        resources.ApplyResources(Me.grpControlStatus, "grpControlStatus")
        Me.grpControlStatus.Controls.Add(Me.lblStatus)
        Me.grpControlStatus.Controls.Add(Me.prgBar)
        Me.grpControlStatus.Controls.Add(Me.deMonthYear)
        Me.grpControlStatus.Controls.Add(Me.lcMonatszeitraum)
        Me.grpControlStatus.Name = "grpControlStatus"
        Me.grpControlStatus.ShowCaption = False
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.Appearance.Options.UseTextOptions = True
        Me.lblStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblStatus.Name = "lblStatus"
        '
        'prgBar
        '
        resources.ApplyResources(Me.prgBar, "prgBar")
        Me.prgBar.MenuManager = Me.RibbonControl
        Me.prgBar.Name = "prgBar"
        '
        'deMonthYear
        '
        resources.ApplyResources(Me.deMonthYear, "deMonthYear")
        Me.deMonthYear.MenuManager = Me.RibbonControl
        Me.deMonthYear.Name = "deMonthYear"
        Me.deMonthYear.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("deMonthYear.Properties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.deMonthYear.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(resources.GetObject("deMonthYear.Properties.CalendarTimeProperties.Buttons"), DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.deMonthYear.Properties.DisplayFormat.FormatString = "yyyy"
        Me.deMonthYear.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.deMonthYear.Properties.EditFormat.FormatString = "yyyy"
        Me.deMonthYear.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.deMonthYear.Properties.MaskSettings.Set("mask", "yyyy")
        Me.deMonthYear.Properties.VistaCalendarInitialViewStyle = DevExpress.XtraEditors.VistaCalendarInitialViewStyle.YearsGroupView
        Me.deMonthYear.Properties.VistaCalendarViewStyle = DevExpress.XtraEditors.VistaCalendarViewStyle.YearsGroupView
        '
        'lcMonatszeitraum
        '
        resources.ApplyResources(Me.lcMonatszeitraum, "lcMonatszeitraum")
        Me.lcMonatszeitraum.Name = "lcMonatszeitraum"
        '
        'BarEditItem1
        '
        resources.ApplyResources(Me.BarEditItem1, "BarEditItem1")
        Me.BarEditItem1.Edit = Me.RepositoryItemDateEdit1
        Me.BarEditItem1.Id = 20
        Me.BarEditItem1.Name = "BarEditItem1"
        '
        'GalleryDropDown1
        '
        Me.GalleryDropDown1.Name = "GalleryDropDown1"
        Me.GalleryDropDown1.Ribbon = Me.RibbonControl
        '
        'BackgroundWorker1
        '
        '
        'BarButtonItem4
        '
        resources.ApplyResources(Me.BarButtonItem4, "BarButtonItem4")
        Me.BarButtonItem4.Id = 12
        Me.BarButtonItem4.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem4.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarButtonItem4.Name = "BarButtonItem4"
        '
        'BarEditItem4
        '
        Me.BarEditItem4.Edit = Me.RepositoryItemTextEdit1
        Me.BarEditItem4.Id = 21
        Me.BarEditItem4.Name = "BarEditItem4"
        Me.BarEditItem4.Tag = CType(0, Long)
        '
        'BarEditItem6
        '
        Me.BarEditItem6.Edit = Me.RepositoryItemTextEdit1
        Me.BarEditItem6.Id = 21
        Me.BarEditItem6.Name = "BarEditItem6"
        Me.BarEditItem6.Tag = CType(0, Long)
        '
        'FrmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.RibbonControl)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.IconOptions.Icon = CType(resources.GetObject("FrmMain.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.Ribbon = Me.RibbonControl
        Me.StatusBar = Me.RibbonStatusBar
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit1.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit2.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit3.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckedComboBoxEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.grpMandantInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMandantInfo.ResumeLayout(False)
        Me.grpMandantInfo.PerformLayout()
        CType(Me.txtVerwendungszweck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGlaubID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIBAN.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBIC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPLZOrt.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStrasse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMandant.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.tlRechJournal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcJournal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvJournal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gcBMD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvBMD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpControlStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpControlStatus.ResumeLayout(False)
        Me.grpControlStatus.PerformLayout()
        CType(Me.prgBar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.deMonthYear.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.deMonthYear.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GalleryDropDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
