Imports System.ComponentModel
Imports SEPA_Beitrag_NG.ClsMain_Temp
Imports DevExpress.XtraBars

Partial Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Hinweis: Die folgende Prozedur ist für den Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem8 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem10 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip11 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem11 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip12 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipItem12 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipItem13 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipItem14 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip13 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem15 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip14 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem14 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem16 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        bbiUberleiten = New DevExpress.XtraBars.BarButtonItem()
        bbiBearbeiten = New DevExpress.XtraBars.BarButtonItem()
        bbiSpeichern = New DevExpress.XtraBars.BarButtonItem()
        bbiAbbrechen = New DevExpress.XtraBars.BarButtonItem()
        bbiAuswahl = New DevExpress.XtraBars.BarButtonItem()
        btsiUbergeleitet = New DevExpress.XtraBars.BarToggleSwitchItem()
        bbiClose = New DevExpress.XtraBars.BarButtonItem()
        bbiPrintPreview = New DevExpress.XtraBars.BarButtonItem()
        bbiExport = New DevExpress.XtraBars.BarButtonItem()
        bbiEinstellungen = New DevExpress.XtraBars.BarButtonItem()
        btsiTest = New DevExpress.XtraBars.BarToggleSwitchItem()
        bbiErstellen = New DevExpress.XtraBars.BarButtonItem()
        bbiLöschen = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem1 = New DevExpress.XtraBars.BarButtonItem()
        bsiRepTemplate = New DevExpress.XtraBars.BarSubItem()
        bbiPreview = New DevExpress.XtraBars.BarButtonItem()
        bbiExportPDF = New DevExpress.XtraBars.BarButtonItem()
        bbiEdit = New DevExpress.XtraBars.BarButtonItem()
        bbiZahldatumSetzen = New DevExpress.XtraBars.BarButtonItem()
        dtZahldatum = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemDateEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        beBelegnummerStart = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        deBelegdatum = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemDateEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        deFaelligkeit = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemDateEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        btnBelegNummerNeuVergeben = New DevExpress.XtraBars.BarButtonItem()
        bsiZahlart = New DevExpress.XtraBars.BarSubItem()
        BarButtonItem2 = New DevExpress.XtraBars.BarButtonItem()
        BarButtonItem3 = New DevExpress.XtraBars.BarButtonItem()
        BarStaticItem1 = New DevExpress.XtraBars.BarStaticItem()
        BarStaticItem2 = New DevExpress.XtraBars.BarStaticItem()
        BarStaticItem3 = New DevExpress.XtraBars.BarStaticItem()
        BarHeaderItem1 = New DevExpress.XtraBars.BarHeaderItem()
        BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        BarSubItem2 = New DevExpress.XtraBars.BarSubItem()
        BarSubItem3 = New DevExpress.XtraBars.BarSubItem()
        BarListItem1 = New DevExpress.XtraBars.BarListItem()
        BarEditItem2 = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemCheckedComboBoxEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit()
        BarEditItem3 = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        beiErstellenFuerZahlart = New DevExpress.XtraBars.BarEditItem()
        RepositoryItemComboBox2 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        rpMainMenu = New DevExpress.XtraBars.Ribbon.RibbonPage()
        rpgAktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        rpgErstellen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        rpgSpecialAktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        rpgDrucken = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonPageGroupRechnung = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        rbgZahldatum = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        rpgClose = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        rpExport = New DevExpress.XtraBars.Ribbon.RibbonPage()
        rpgExport = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        PopupMenu1 = New DevExpress.XtraBars.PopupMenu(components)
        GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        grpMandantInfo = New DevExpress.XtraEditors.GroupControl()
        txtVerwendungszweck = New DevExpress.XtraEditors.TextEdit()
        LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        txtGlaubID = New DevExpress.XtraEditors.TextEdit()
        LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        txtIBAN = New DevExpress.XtraEditors.TextEdit()
        LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        txtBIC = New DevExpress.XtraEditors.TextEdit()
        LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        txtBank = New DevExpress.XtraEditors.TextEdit()
        LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        txtPLZOrt = New DevExpress.XtraEditors.TextEdit()
        LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        txtStrasse = New DevExpress.XtraEditors.TextEdit()
        LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        txtMandant = New DevExpress.XtraEditors.TextEdit()
        LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        tlRechJournal = New DevExpress.XtraTreeList.TreeList()
        TreeListColumn1 = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        ID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        gcJournal = New DevExpress.XtraGrid.GridControl()
        gvJournal = New DevExpress.XtraGrid.Views.Grid.GridView()
        GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        gcBMD = New DevExpress.XtraGrid.GridControl()
        gvBMD = New DevExpress.XtraGrid.Views.Grid.GridView()
        grpControlStatus = New DevExpress.XtraEditors.GroupControl()
        lblStatus = New DevExpress.XtraEditors.LabelControl()
        prgBar = New DevExpress.XtraEditors.ProgressBarControl()
        deMonthYear = New DevExpress.XtraEditors.DateEdit()
        lcMonatszeitraum = New DevExpress.XtraEditors.LabelControl()
        BarEditItem1 = New DevExpress.XtraBars.BarEditItem()
        GalleryDropDown1 = New DevExpress.XtraBars.Ribbon.GalleryDropDown(components)
        BackgroundWorker1 = New BackgroundWorker()
        BarButtonItem4 = New DevExpress.XtraBars.BarButtonItem()
        bbiAktualisieren = New DevExpress.XtraBars.BarButtonItem()
        bbiBezahltZuruecksetzen = New DevExpress.XtraBars.BarButtonItem()
        CType(RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemDateEdit1.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemDateEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemDateEdit2.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemDateEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemDateEdit3.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemCheckedComboBoxEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryItemComboBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        GroupControl1.SuspendLayout()
        CType(grpMandantInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        grpMandantInfo.SuspendLayout()
        CType(txtVerwendungszweck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtGlaubID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtIBAN.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtBIC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtBank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtPLZOrt.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtStrasse.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtMandant.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        GroupControl3.SuspendLayout()
        CType(tlRechJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(gcJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(gvJournal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(gcBMD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(gvBMD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(grpControlStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        grpControlStatus.SuspendLayout()
        CType(prgBar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(deMonthYear.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(deMonthYear.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(GalleryDropDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' RibbonControl
        ' 
        RibbonControl.ExpandCollapseItem.Id = 0
        RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {RibbonControl.ExpandCollapseItem, bbiUberleiten, bbiBearbeiten, bbiSpeichern, bbiAbbrechen, bbiAuswahl, btsiUbergeleitet, bbiClose, bbiPrintPreview, bbiExport, bbiEinstellungen, btsiTest, bbiErstellen, bbiLöschen, BarButtonItem1, bsiRepTemplate, bbiPreview, bbiExportPDF, bbiEdit, bbiZahldatumSetzen, dtZahldatum, beBelegnummerStart, deBelegdatum, deFaelligkeit, btnBelegNummerNeuVergeben, bsiZahlart, BarStaticItem1, BarStaticItem2, BarStaticItem3, BarHeaderItem1, BarSubItem1, BarSubItem2, BarButtonItem2, BarButtonItem3, BarSubItem3, BarListItem1, BarEditItem2, BarEditItem3, beiErstellenFuerZahlart, bbiAktualisieren, bbiBezahltZuruecksetzen})
        RibbonControl.Location = New System.Drawing.Point(0, 0)
        RibbonControl.MaxItemId = 41
        RibbonControl.Name = "RibbonControl"
        RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {rpMainMenu, rpExport})
        RibbonControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {RepositoryItemDateEdit1, RepositoryItemTextEdit1, RepositoryItemDateEdit2, RepositoryItemDateEdit3, RepositoryItemCheckedComboBoxEdit1, RepositoryItemComboBox1, RepositoryItemComboBox2})
        RibbonControl.Size = New System.Drawing.Size(1357, 158)
        RibbonControl.StatusBar = RibbonStatusBar
        ' 
        ' bbiUberleiten
        ' 
        bbiUberleiten.Caption = "SEPA Export"
        bbiUberleiten.Id = 1
        bbiUberleiten.ImageOptions.Image = CType(resources.GetObject("bbiUberleiten.ImageOptions.Image"), System.Drawing.Image)
        bbiUberleiten.ImageOptions.LargeImage = CType(resources.GetObject("bbiUberleiten.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiUberleiten.Name = "bbiUberleiten"
        ToolTipTitleItem1.Text = "SEPA Export"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Die gewählten Beiträge werden entweder als SEPA Datensatz exportiert. Es werden nur jene in die SEPA Datei geschrieben, welche die ZAHLART  ""Bankeinzug"" besitzen. "
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        bbiUberleiten.SuperTip = SuperToolTip1
        ' 
        ' bbiBearbeiten
        ' 
        bbiBearbeiten.Caption = "Bearbeiten$"
        bbiBearbeiten.Enabled = False
        bbiBearbeiten.Id = 2
        bbiBearbeiten.ImageOptions.LargeImage = CType(resources.GetObject("bbiBearbeiten.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiBearbeiten.Name = "bbiBearbeiten"
        ToolTipTitleItem2.Text = "Bearbeiten der FBG Bankverbindung"
        SuperToolTip2.Items.Add(ToolTipTitleItem2)
        SuperToolTip2.Items.Add(ToolTipItem2)
        bbiBearbeiten.SuperTip = SuperToolTip2
        ' 
        ' bbiSpeichern
        ' 
        bbiSpeichern.Caption = "Speichern$"
        bbiSpeichern.Id = 3
        bbiSpeichern.ImageOptions.LargeImage = CType(resources.GetObject("bbiSpeichern.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiSpeichern.Name = "bbiSpeichern"
        ' 
        ' bbiAbbrechen
        ' 
        bbiAbbrechen.Caption = "Abbrechen$"
        bbiAbbrechen.Id = 4
        bbiAbbrechen.ImageOptions.LargeImage = CType(resources.GetObject("bbiAbbrechen.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiAbbrechen.Name = "bbiAbbrechen"
        ' 
        ' bbiAuswahl
        ' 
        bbiAuswahl.Caption = "Auswahl$"
        bbiAuswahl.Id = 5
        bbiAuswahl.ImageOptions.LargeImage = CType(resources.GetObject("bbiAuswahl.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiAuswahl.Name = "bbiAuswahl"
        ' 
        ' btsiUbergeleitet
        ' 
        btsiUbergeleitet.Caption = "Übergeleitet"
        btsiUbergeleitet.Id = 6
        btsiUbergeleitet.Name = "btsiUbergeleitet"
        btsiUbergeleitet.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        ' 
        ' bbiClose
        ' 
        bbiClose.Caption = "Schließen$"
        bbiClose.Id = 7
        bbiClose.ImageOptions.LargeImage = CType(resources.GetObject("bbiClose.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiClose.Name = "bbiClose"
        ' 
        ' bbiPrintPreview
        ' 
        bbiPrintPreview.Caption = "Ansicht Drucken"
        bbiPrintPreview.Id = 8
        bbiPrintPreview.LargeWidth = 150
        bbiPrintPreview.Name = "bbiPrintPreview"
        bbiPrintPreview.SmallWithoutTextWidth = 150
        bbiPrintPreview.SmallWithTextWidth = 150
        ' 
        ' bbiExport
        ' 
        bbiExport.ActAsDropDown = True
        bbiExport.ButtonStyle = DevExpress.XtraBars.BarButtonStyle.DropDown
        bbiExport.Caption = "Excel Export"
        bbiExport.Id = 9
        bbiExport.Name = "bbiExport"
        ' 
        ' bbiEinstellungen
        ' 
        bbiEinstellungen.Caption = "Einstellungen"
        bbiEinstellungen.Id = 10
        bbiEinstellungen.ImageOptions.LargeImage = CType(resources.GetObject("bbiEinstellungen.ImageOptions.LargeImage"), System.Drawing.Image)
        bbiEinstellungen.Name = "bbiEinstellungen"
        ' 
        ' btsiTest
        ' 
        btsiTest.Caption = "Testexport  "
        btsiTest.Id = 11
        btsiTest.Name = "btsiTest"
        btsiTest.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        ' 
        ' bbiErstellen
        ' 
        bbiErstellen.Caption = "Beitrag erstellen"
        bbiErstellen.Id = 12
        bbiErstellen.ImageOptions.SvgImage = CType(resources.GetObject("bbiErstellen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiErstellen.Name = "bbiErstellen"
        ToolTipTitleItem3.Text = "Beitrag erstellen"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Erstellen Sie erst die Beiträge für das gewünschte Jahr und den gewählten Beitragstyp." & vbCrLf & "Anschließend können Sie den SEPA Export und die Ausdrucke erzeugen."
        SuperToolTip3.Items.Add(ToolTipTitleItem3)
        SuperToolTip3.Items.Add(ToolTipItem3)
        bbiErstellen.SuperTip = SuperToolTip3
        ' 
        ' bbiLöschen
        ' 
        bbiLöschen.Caption = "Beitrag löschen"
        bbiLöschen.Id = 13
        bbiLöschen.ImageOptions.SvgImage = CType(resources.GetObject("bbiLöschen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiLöschen.Name = "bbiLöschen"
        ToolTipTitleItem4.Text = "Beitrag löschen"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Mit dieser Schaltfläche wird der gewählte Betragstyp für das gewünschte Jahr gelö" &
    "scht." & vbCrLf & "Wenn Sie enzelne Zeilen anhaken, werden nur die angehakten Beiträge ge" &
    "löscht. "
        SuperToolTip4.Items.Add(ToolTipTitleItem4)
        SuperToolTip4.Items.Add(ToolTipItem4)
        bbiLöschen.SuperTip = SuperToolTip4
        ' 
        ' BarButtonItem1
        ' 
        BarButtonItem1.Caption = "BarButtonItem1"
        BarButtonItem1.Id = 14
        BarButtonItem1.Name = "BarButtonItem1"
        ' 
        ' bsiRepTemplate
        ' 
        bsiRepTemplate.Caption = "Vorlage"
        bsiRepTemplate.Id = 15
        bsiRepTemplate.ImageOptions.SvgImage = CType(resources.GetObject("bsiRepTemplate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bsiRepTemplate.Name = "bsiRepTemplate"
        ToolTipTitleItem5.Text = "Berichtsvorlage wählen"
        SuperToolTip5.Items.Add(ToolTipTitleItem5)
        SuperToolTip5.Items.Add(ToolTipItem5)
        bsiRepTemplate.SuperTip = SuperToolTip5
        ' 
        ' bbiPreview
        ' 
        bbiPreview.Caption = "Druckvorschau"
        bbiPreview.Id = 16
        bbiPreview.ImageOptions.SvgImage = CType(resources.GetObject("bbiPreview.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiPreview.Name = "bbiPreview"
        ToolTipTitleItem6.Text = "Ausdruck Vorschau"
        ToolTipItem6.Text = "Erzeugen Sie die Ausdrucksvorschau der gewählten Beiträge und kontrollieren Sie di" &
    "e exportierten Daten." & vbCrLf & "ACHTUNG: Es werden nur jene gedruckt, die in der Sp" &
    "alte BELEG ""Ja"" haben."
        SuperToolTip6.Items.Add(ToolTipTitleItem6)
        SuperToolTip6.Items.Add(ToolTipItem6)
        bbiPreview.SuperTip = SuperToolTip6
        ' 
        ' bbiExportPDF
        ' 
        bbiExportPDF.Caption = "PDF Export"
        bbiExportPDF.Id = 17
        bbiExportPDF.ImageOptions.SvgImage = CType(resources.GetObject("bbiExportPDF.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiExportPDF.Name = "bbiExportPDF"
        ToolTipTitleItem7.Text = "PDF Export"
        ToolTipItem7.Text = "Mit dieser Schaltfläche können Sie den Ausdruck aus der Vorschau direkt in eine PDF" &
    " umleiten."
        SuperToolTip7.Items.Add(ToolTipTitleItem7)
        SuperToolTip7.Items.Add(ToolTipItem7)
        bbiExportPDF.SuperTip = SuperToolTip7
        ' 
        ' bbiEdit
        ' 
        bbiEdit.Caption = "Design"
        bbiEdit.Id = 18
        bbiEdit.ImageOptions.SvgImage = CType(resources.GetObject("bbiEdit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiEdit.Name = "bbiEdit"
        ToolTipTitleItem8.Text = "Editieren der Druckvorlage"
        ToolTipItem8.Text = "Hier können Sie die gewählte Druckvorlage ändern." & vbCrLf & "Ihr Vertriebspartner unt" &
    "erstützt Sie hier gerne."
        SuperToolTip8.Items.Add(ToolTipTitleItem8)
        SuperToolTip8.Items.Add(ToolTipItem8)
        bbiEdit.SuperTip = SuperToolTip8
        ' 
        ' bbiZahldatumSetzen
        ' 
        bbiZahldatumSetzen.Caption = "Bezahlt setzen"
        bbiZahldatumSetzen.Id = 19
        bbiZahldatumSetzen.ImageOptions.SvgImage = CType(resources.GetObject("bbiZahldatumSetzen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiZahldatumSetzen.Name = "bbiZahldatumSetzen"
        ToolTipTitleItem9.Text = "Beleg ""bezahlt"" setzen"
        ToolTipItem9.Text = "Markierte Belege werden mit dem eingestellten Zahldatum als bezahlt markiert." & vbCrLf
        SuperToolTip9.Items.Add(ToolTipTitleItem9)
        SuperToolTip9.Items.Add(ToolTipItem9)
        bbiZahldatumSetzen.SuperTip = SuperToolTip9
        ' 
        ' dtZahldatum
        ' 
        dtZahldatum.Caption = "Zahldatum"
        dtZahldatum.Edit = RepositoryItemDateEdit1
        dtZahldatum.EditWidth = 85
        dtZahldatum.Id = 20
        dtZahldatum.Name = "dtZahldatum"
        ToolTipTitleItem10.Text = "Zahldatum setzen"
        ToolTipItem10.Text = "Stellen Sie hier das Datum ein, mit dem sie die gewählten Belege als ""bezahlt"" ma" &
    "rkieren möchten. " & vbCrLf
        SuperToolTip10.Items.Add(ToolTipTitleItem10)
        SuperToolTip10.Items.Add(ToolTipItem10)
        dtZahldatum.SuperTip = SuperToolTip10
        ' 
        ' RepositoryItemDateEdit1
        ' 
        RepositoryItemDateEdit1.AutoHeight = False
        RepositoryItemDateEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemDateEdit1.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemDateEdit1.Name = "RepositoryItemDateEdit1"
        ' 
        ' beBelegnummerStart
        ' 
        beBelegnummerStart.Caption = "Start BelegNr."
        beBelegnummerStart.Edit = RepositoryItemTextEdit1
        beBelegnummerStart.EditWidth = 85
        beBelegnummerStart.Id = 21
        beBelegnummerStart.Name = "beBelegnummerStart"
        ' 
        ' RepositoryItemTextEdit1
        ' 
        RepositoryItemTextEdit1.AutoHeight = False
        RepositoryItemTextEdit1.DisplayFormat.FormatString = "n0"
        RepositoryItemTextEdit1.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        RepositoryItemTextEdit1.EditFormat.FormatString = "n0"
        RepositoryItemTextEdit1.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        RepositoryItemTextEdit1.MaskSettings.Set("MaskManagerType", GetType(DevExpress.Data.Mask.NumericMaskManager))
        RepositoryItemTextEdit1.MaskSettings.Set("mask", "n0")
        RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        ' 
        ' deBelegdatum
        ' 
        deBelegdatum.Caption = "Belegdatum"
        deBelegdatum.Edit = RepositoryItemDateEdit2
        deBelegdatum.EditWidth = 85
        deBelegdatum.Id = 22
        deBelegdatum.Name = "deBelegdatum"
        ' 
        ' RepositoryItemDateEdit2
        ' 
        RepositoryItemDateEdit2.AutoHeight = False
        RepositoryItemDateEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemDateEdit2.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemDateEdit2.Name = "RepositoryItemDateEdit2"
        ' 
        ' deFaelligkeit
        ' 
        deFaelligkeit.Caption = "Fälligkeitsdatum"
        deFaelligkeit.Edit = RepositoryItemDateEdit3
        deFaelligkeit.EditWidth = 85
        deFaelligkeit.Id = 23
        deFaelligkeit.Name = "deFaelligkeit"
        ' 
        ' RepositoryItemDateEdit3
        ' 
        RepositoryItemDateEdit3.AutoHeight = False
        RepositoryItemDateEdit3.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemDateEdit3.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemDateEdit3.Name = "RepositoryItemDateEdit3"
        ' 
        ' btnBelegNummerNeuVergeben
        ' 
        btnBelegNummerNeuVergeben.Caption = "Neuvergabe Belegnummer"
        btnBelegNummerNeuVergeben.Id = 24
        btnBelegNummerNeuVergeben.Name = "btnBelegNummerNeuVergeben"
        ToolTipTitleItem11.Text = "Belegnummern neu vergeben"
        SuperToolTip11.Items.Add(ToolTipTitleItem11)
        SuperToolTip11.Items.Add(ToolTipItem11)
        btnBelegNummerNeuVergeben.SuperTip = SuperToolTip11
        ' 
        ' bsiZahlart
        ' 
        bsiZahlart.Caption = "erstellen für:"
        bsiZahlart.Id = 25
        bsiZahlart.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(BarButtonItem2), New DevExpress.XtraBars.LinkPersistInfo(BarButtonItem3)})
        bsiZahlart.Name = "bsiZahlart"
        ToolTipItem12.Text = "ALLE"
        ToolTipItem13.Text = "RECHNUNG"
        ToolTipItem14.Text = "BANKEINZUG"
        SuperToolTip12.Items.Add(ToolTipItem12)
        SuperToolTip12.Items.Add(ToolTipItem13)
        SuperToolTip12.Items.Add(ToolTipItem14)
        bsiZahlart.SuperTip = SuperToolTip12
        ' 
        ' BarButtonItem2
        ' 
        BarButtonItem2.Caption = "Test"
        BarButtonItem2.Id = 32
        BarButtonItem2.Name = "BarButtonItem2"
        ' 
        ' BarButtonItem3
        ' 
        BarButtonItem3.Caption = "test4"
        BarButtonItem3.Id = 33
        BarButtonItem3.Name = "BarButtonItem3"
        ' 
        ' BarStaticItem1
        ' 
        BarStaticItem1.Caption = "ALLE"
        BarStaticItem1.Id = 26
        BarStaticItem1.Name = "BarStaticItem1"
        ' 
        ' BarStaticItem2
        ' 
        BarStaticItem2.Caption = "BANKEINZUG"
        BarStaticItem2.Id = 27
        BarStaticItem2.Name = "BarStaticItem2"
        ' 
        ' BarStaticItem3
        ' 
        BarStaticItem3.Caption = "RECHNUNG"
        BarStaticItem3.Id = 28
        BarStaticItem3.Name = "BarStaticItem3"
        ' 
        ' BarHeaderItem1
        ' 
        BarHeaderItem1.Caption = "BarHeaderItem1"
        BarHeaderItem1.Id = 29
        BarHeaderItem1.Name = "BarHeaderItem1"
        ' 
        ' BarSubItem1
        ' 
        BarSubItem1.Caption = "ALLE"
        BarSubItem1.Id = 30
        BarSubItem1.Name = "BarSubItem1"
        ' 
        ' BarSubItem2
        ' 
        BarSubItem2.Caption = "BANKEINZUG"
        BarSubItem2.Id = 31
        BarSubItem2.Name = "BarSubItem2"
        ' 
        ' BarSubItem3
        ' 
        BarSubItem3.Caption = "BarSubItem3"
        BarSubItem3.Id = 34
        BarSubItem3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(BarListItem1)})
        BarSubItem3.Name = "BarSubItem3"
        ' 
        ' BarListItem1
        ' 
        BarListItem1.Caption = "trert"
        BarListItem1.Id = 35
        BarListItem1.Name = "BarListItem1"
        ' 
        ' BarEditItem2
        ' 
        BarEditItem2.Caption = "erstellen für"
        BarEditItem2.Edit = RepositoryItemCheckedComboBoxEdit1
        BarEditItem2.EditWidth = 85
        BarEditItem2.Id = 36
        BarEditItem2.Name = "BarEditItem2"
        ' 
        ' RepositoryItemCheckedComboBoxEdit1
        ' 
        RepositoryItemCheckedComboBoxEdit1.AllowMultiSelect = True
        RepositoryItemCheckedComboBoxEdit1.AutoHeight = False
        RepositoryItemCheckedComboBoxEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemCheckedComboBoxEdit1.Items.AddRange(New DevExpress.XtraEditors.Controls.CheckedListBoxItem() {New DevExpress.XtraEditors.Controls.CheckedListBoxItem("ALLE"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("BANKEINZUNG"), New DevExpress.XtraEditors.Controls.CheckedListBoxItem("RECHNUNG")})
        RepositoryItemCheckedComboBoxEdit1.Name = "RepositoryItemCheckedComboBoxEdit1"
        RepositoryItemCheckedComboBoxEdit1.SelectAllItemVisible = False
        ' 
        ' BarEditItem3
        ' 
        BarEditItem3.Caption = "BarEditItem3"
        BarEditItem3.Edit = RepositoryItemComboBox1
        BarEditItem3.Id = 37
        BarEditItem3.Name = "BarEditItem3"
        ' 
        ' RepositoryItemComboBox1
        ' 
        RepositoryItemComboBox1.AutoHeight = False
        RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemComboBox1.Items.AddRange(New Object() {"Test", "werwerwe", "werwerwer"})
        RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        ' 
        ' beiErstellenFuerZahlart
        ' 
        beiErstellenFuerZahlart.Caption = "für Zahlart"
        beiErstellenFuerZahlart.Edit = RepositoryItemComboBox2
        beiErstellenFuerZahlart.EditWidth = 95
        beiErstellenFuerZahlart.Id = 38
        beiErstellenFuerZahlart.Name = "beiErstellenFuerZahlart"
        ' 
        ' RepositoryItemComboBox2
        ' 
        RepositoryItemComboBox2.AutoHeight = False
        RepositoryItemComboBox2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        RepositoryItemComboBox2.Items.AddRange(New Object() {"ALLE", "BANKEINZUG", "RECHNUNG"})
        RepositoryItemComboBox2.Name = "RepositoryItemComboBox2"
        ' 
        ' rpMainMenu
        ' 
        rpMainMenu.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {rpgAktionen, rpgErstellen, RibbonPageGroupRechnung, rpgDrucken, rbgZahldatum, rpgSpecialAktionen, rpgClose})
        rpMainMenu.Name = "rpMainMenu"
        rpMainMenu.Text = "Hauptmenü$"
        ' 
        ' rpgAktionen
        ' 
        rpgAktionen.ItemLinks.Add(bbiUberleiten)
        rpgAktionen.ItemLinks.Add(bbiBearbeiten)
        rpgAktionen.ItemLinks.Add(bbiSpeichern)
        rpgAktionen.ItemLinks.Add(bbiAbbrechen)
        rpgAktionen.Name = "rpgAktionen"
        rpgAktionen.Text = "Aktionen$"
        ' 
        ' rpgErstellen
        ' 
        rpgErstellen.ItemLinks.Add(beiErstellenFuerZahlart)
        rpgErstellen.ItemLinks.Add(bbiErstellen)
        rpgErstellen.ItemLinks.Add(bbiAktualisieren)
        rpgErstellen.ItemLinks.Add(bbiLöschen)
        rpgErstellen.Name = "rpgErstellen"
        rpgErstellen.Text = "Beiträge erstellen"
        ' 
        ' rpgSpecialAktionen
        ' 
        rpgSpecialAktionen.ItemLinks.Add(bbiAuswahl)
        rpgSpecialAktionen.ItemLinks.Add(btsiUbergeleitet)
        rpgSpecialAktionen.ItemLinks.Add(btsiTest)
        rpgSpecialAktionen.ItemLinks.Add(bbiEinstellungen)
        rpgSpecialAktionen.Name = "rpgSpecialAktionen"
        rpgSpecialAktionen.Text = "SpecialAktionen$"
        ' 
        ' rpgDrucken
        ' 
        rpgDrucken.ItemLinks.Add(bsiRepTemplate)
        rpgDrucken.ItemLinks.Add(bbiPreview)
        rpgDrucken.ItemLinks.Add(bbiExportPDF)
        rpgDrucken.ItemLinks.Add(bbiEdit)
        rpgDrucken.Name = "rpgDrucken"
        rpgDrucken.Text = "Ausdruck"
        ' 
        ' RibbonPageGroupRechnung
        ' 
        RibbonPageGroupRechnung.ItemLinks.Add(beBelegnummerStart)
        RibbonPageGroupRechnung.ItemLinks.Add(deBelegdatum)
        RibbonPageGroupRechnung.ItemLinks.Add(btnBelegNummerNeuVergeben)
        RibbonPageGroupRechnung.ItemLinks.Add(deFaelligkeit)
        RibbonPageGroupRechnung.Name = "RibbonPageGroupRechnung"
        RibbonPageGroupRechnung.State = DevExpress.XtraBars.Ribbon.RibbonPageGroupState.Expanded
        RibbonPageGroupRechnung.Text = "Belege"
        ' 
        ' rbgZahldatum
        ' 
        rbgZahldatum.ItemLinks.Add(bbiZahldatumSetzen)
        rbgZahldatum.ItemLinks.Add(dtZahldatum)
        rbgZahldatum.ItemLinks.Add(bbiBezahltZuruecksetzen)
        rbgZahldatum.Name = "rbgZahldatum"
        rbgZahldatum.State = DevExpress.XtraBars.Ribbon.RibbonPageGroupState.Expanded
        rbgZahldatum.Text = "Zahldatum setzen"
        ' 
        ' rpgClose
        ' 
        rpgClose.ItemLinks.Add(bbiClose)
        rpgClose.Name = "rpgClose"
        rpgClose.Text = "Beenden$"
        ' 
        ' rpExport
        ' 
        rpExport.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {rpgExport})
        rpExport.Name = "rpExport"
        rpExport.Text = "Druck und Export der Tabelle"
        ' 
        ' rpgExport
        ' 
        rpgExport.AllowTextClipping = False
        rpgExport.ItemLinks.Add(bbiPrintPreview)
        rpgExport.ItemLinks.Add(bbiExport)
        rpgExport.Name = "rpgExport"
        rpgExport.Text = "Druck und Export der Tabelle"
        ' 
        ' RibbonStatusBar
        ' 
        RibbonStatusBar.Location = New System.Drawing.Point(0, 721)
        RibbonStatusBar.Name = "RibbonStatusBar"
        RibbonStatusBar.Ribbon = RibbonControl
        RibbonStatusBar.Size = New System.Drawing.Size(1357, 24)
        ' 
        ' PopupMenu1
        ' 
        PopupMenu1.Name = "PopupMenu1"
        PopupMenu1.Ribbon = RibbonControl
        ' 
        ' GroupControl1
        ' 
        GroupControl1.Controls.Add(grpMandantInfo)
        GroupControl1.Controls.Add(GroupControl3)
        GroupControl1.Controls.Add(gcJournal)
        GroupControl1.Controls.Add(gcBMD)
        GroupControl1.Controls.Add(grpControlStatus)
        GroupControl1.Dock = DockStyle.Fill
        GroupControl1.Location = New System.Drawing.Point(0, 158)
        GroupControl1.Name = "GroupControl1"
        GroupControl1.ShowCaption = False
        GroupControl1.Size = New System.Drawing.Size(1357, 563)
        GroupControl1.TabIndex = 15
        GroupControl1.Text = "GroupControl1"
        ' 
        ' grpMandantInfo
        ' 
        grpMandantInfo.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        grpMandantInfo.ContentImageAlignment = System.Drawing.ContentAlignment.MiddleLeft
        grpMandantInfo.Controls.Add(txtVerwendungszweck)
        grpMandantInfo.Controls.Add(LabelControl8)
        grpMandantInfo.Controls.Add(txtGlaubID)
        grpMandantInfo.Controls.Add(LabelControl9)
        grpMandantInfo.Controls.Add(txtIBAN)
        grpMandantInfo.Controls.Add(LabelControl4)
        grpMandantInfo.Controls.Add(txtBIC)
        grpMandantInfo.Controls.Add(LabelControl5)
        grpMandantInfo.Controls.Add(txtBank)
        grpMandantInfo.Controls.Add(LabelControl6)
        grpMandantInfo.Controls.Add(txtPLZOrt)
        grpMandantInfo.Controls.Add(LabelControl3)
        grpMandantInfo.Controls.Add(txtStrasse)
        grpMandantInfo.Controls.Add(LabelControl2)
        grpMandantInfo.Controls.Add(txtMandant)
        grpMandantInfo.Controls.Add(LabelControl1)
        grpMandantInfo.Location = New System.Drawing.Point(930, 41)
        grpMandantInfo.Name = "grpMandantInfo"
        grpMandantInfo.ShowCaption = False
        grpMandantInfo.Size = New System.Drawing.Size(422, 170)
        grpMandantInfo.TabIndex = 6
        ' 
        ' txtVerwendungszweck
        ' 
        txtVerwendungszweck.Location = New System.Drawing.Point(73, 128)
        txtVerwendungszweck.MenuManager = RibbonControl
        txtVerwendungszweck.Name = "txtVerwendungszweck"
        txtVerwendungszweck.Size = New System.Drawing.Size(335, 20)
        txtVerwendungszweck.TabIndex = 15
        ' 
        ' LabelControl8
        ' 
        LabelControl8.Location = New System.Drawing.Point(8, 131)
        LabelControl8.Name = "LabelControl8"
        LabelControl8.Size = New System.Drawing.Size(58, 13)
        LabelControl8.TabIndex = 14
        LabelControl8.Text = "Verw.Zweck"
        ' 
        ' txtGlaubID
        ' 
        txtGlaubID.Enabled = False
        txtGlaubID.Location = New System.Drawing.Point(282, 71)
        txtGlaubID.MenuManager = RibbonControl
        txtGlaubID.Name = "txtGlaubID"
        txtGlaubID.Size = New System.Drawing.Size(126, 20)
        txtGlaubID.TabIndex = 13
        ' 
        ' LabelControl9
        ' 
        LabelControl9.Location = New System.Drawing.Point(217, 74)
        LabelControl9.Name = "LabelControl9"
        LabelControl9.Size = New System.Drawing.Size(59, 13)
        LabelControl9.TabIndex = 12
        LabelControl9.Text = "Gläubiger ID"
        ' 
        ' txtIBAN
        ' 
        txtIBAN.Enabled = False
        txtIBAN.Location = New System.Drawing.Point(73, 109)
        txtIBAN.MenuManager = RibbonControl
        txtIBAN.Name = "txtIBAN"
        txtIBAN.Size = New System.Drawing.Size(335, 20)
        txtIBAN.TabIndex = 11
        ' 
        ' LabelControl4
        ' 
        LabelControl4.Location = New System.Drawing.Point(8, 112)
        LabelControl4.Name = "LabelControl4"
        LabelControl4.Size = New System.Drawing.Size(24, 13)
        LabelControl4.TabIndex = 10
        LabelControl4.Text = "IBAN"
        ' 
        ' txtBIC
        ' 
        txtBIC.Enabled = False
        txtBIC.Location = New System.Drawing.Point(73, 90)
        txtBIC.MenuManager = RibbonControl
        txtBIC.Name = "txtBIC"
        txtBIC.Size = New System.Drawing.Size(126, 20)
        txtBIC.TabIndex = 9
        ' 
        ' LabelControl5
        ' 
        LabelControl5.Location = New System.Drawing.Point(8, 93)
        LabelControl5.Name = "LabelControl5"
        LabelControl5.Size = New System.Drawing.Size(17, 13)
        LabelControl5.TabIndex = 8
        LabelControl5.Text = "BIC"
        ' 
        ' txtBank
        ' 
        txtBank.Enabled = False
        txtBank.Location = New System.Drawing.Point(73, 71)
        txtBank.MenuManager = RibbonControl
        txtBank.Name = "txtBank"
        txtBank.Size = New System.Drawing.Size(126, 20)
        txtBank.TabIndex = 7
        ' 
        ' LabelControl6
        ' 
        LabelControl6.Location = New System.Drawing.Point(8, 74)
        LabelControl6.Name = "LabelControl6"
        LabelControl6.Size = New System.Drawing.Size(23, 13)
        LabelControl6.TabIndex = 6
        LabelControl6.Text = "Bank"
        ' 
        ' txtPLZOrt
        ' 
        txtPLZOrt.Enabled = False
        txtPLZOrt.Location = New System.Drawing.Point(73, 43)
        txtPLZOrt.MenuManager = RibbonControl
        txtPLZOrt.Name = "txtPLZOrt"
        txtPLZOrt.Size = New System.Drawing.Size(126, 20)
        txtPLZOrt.TabIndex = 5
        ' 
        ' LabelControl3
        ' 
        LabelControl3.Location = New System.Drawing.Point(8, 46)
        LabelControl3.Name = "LabelControl3"
        LabelControl3.Size = New System.Drawing.Size(36, 13)
        LabelControl3.TabIndex = 4
        LabelControl3.Text = "PLZ Ort"
        ' 
        ' txtStrasse
        ' 
        txtStrasse.Enabled = False
        txtStrasse.Location = New System.Drawing.Point(73, 24)
        txtStrasse.MenuManager = RibbonControl
        txtStrasse.Name = "txtStrasse"
        txtStrasse.Size = New System.Drawing.Size(126, 20)
        txtStrasse.TabIndex = 3
        ' 
        ' LabelControl2
        ' 
        LabelControl2.Location = New System.Drawing.Point(8, 27)
        LabelControl2.Name = "LabelControl2"
        LabelControl2.Size = New System.Drawing.Size(32, 13)
        LabelControl2.TabIndex = 2
        LabelControl2.Text = "Straße"
        ' 
        ' txtMandant
        ' 
        txtMandant.Enabled = False
        txtMandant.Location = New System.Drawing.Point(73, 5)
        txtMandant.MenuManager = RibbonControl
        txtMandant.Name = "txtMandant"
        txtMandant.Size = New System.Drawing.Size(335, 20)
        txtMandant.TabIndex = 1
        ' 
        ' LabelControl1
        ' 
        LabelControl1.Location = New System.Drawing.Point(8, 8)
        LabelControl1.Name = "LabelControl1"
        LabelControl1.Size = New System.Drawing.Size(42, 13)
        LabelControl1.TabIndex = 0
        LabelControl1.Text = "Mandant"
        ' 
        ' GroupControl3
        ' 
        GroupControl3.Controls.Add(tlRechJournal)
        GroupControl3.Location = New System.Drawing.Point(5, 41)
        GroupControl3.Name = "GroupControl3"
        GroupControl3.ShowCaption = False
        GroupControl3.Size = New System.Drawing.Size(248, 170)
        GroupControl3.TabIndex = 5
        GroupControl3.Text = "GroupControl3"
        ' 
        ' tlRechJournal
        ' 
        tlRechJournal.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {TreeListColumn1, ID})
        tlRechJournal.Location = New System.Drawing.Point(5, 5)
        tlRechJournal.Name = "tlRechJournal"
        tlRechJournal.OptionsBehavior.AutoChangeParent = False
        tlRechJournal.OptionsBehavior.AutoNodeHeight = False
        tlRechJournal.OptionsBehavior.AutoSelectAllInEditor = False
        tlRechJournal.OptionsBehavior.CloseEditorOnLostFocus = False
        tlRechJournal.OptionsBehavior.ResizeNodes = False
        tlRechJournal.OptionsBehavior.SmartMouseHover = False
        tlRechJournal.OptionsMenu.EnableColumnMenu = False
        tlRechJournal.OptionsMenu.EnableFooterMenu = False
        tlRechJournal.OptionsPrint.PrintHorzLines = False
        tlRechJournal.OptionsPrint.PrintVertLines = False
        tlRechJournal.OptionsSelection.EnableAppearanceFocusedCell = False
        tlRechJournal.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
        tlRechJournal.OptionsView.ShowColumns = False
        tlRechJournal.OptionsView.ShowHorzLines = False
        tlRechJournal.OptionsView.ShowVertLines = False
        tlRechJournal.Size = New System.Drawing.Size(238, 159)
        tlRechJournal.TabIndex = 0
        ' 
        ' TreeListColumn1
        ' 
        TreeListColumn1.Caption = "Module$"
        TreeListColumn1.FieldName = "Module$"
        TreeListColumn1.Name = "TreeListColumn1"
        TreeListColumn1.OptionsColumn.AllowEdit = False
        TreeListColumn1.OptionsColumn.AllowMove = False
        TreeListColumn1.OptionsColumn.AllowSort = False
        TreeListColumn1.OptionsColumn.ReadOnly = True
        TreeListColumn1.SummaryFooterStrFormat = "Count keys = {0}"
        TreeListColumn1.Visible = True
        TreeListColumn1.VisibleIndex = 0
        TreeListColumn1.Width = 183
        ' 
        ' ID
        ' 
        ID.Caption = "ID"
        ID.FieldName = "ID"
        ID.Name = "ID"
        ID.Visible = True
        ID.VisibleIndex = 1
        ' 
        ' gcJournal
        ' 
        gcJournal.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        gcJournal.EmbeddedNavigator.Buttons.Append.Visible = False
        gcJournal.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        gcJournal.EmbeddedNavigator.Buttons.Edit.Visible = False
        gcJournal.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        gcJournal.EmbeddedNavigator.Buttons.Remove.Visible = False
        gcJournal.EmbeddedNavigator.TextStringFormat = "Satz {0} von {1}"
        gcJournal.Location = New System.Drawing.Point(5, 217)
        gcJournal.MainView = gvJournal
        gcJournal.MenuManager = RibbonControl
        gcJournal.Name = "gcJournal"
        gcJournal.Size = New System.Drawing.Size(1347, 341)
        gcJournal.TabIndex = 3
        gcJournal.UseEmbeddedNavigator = True
        gcJournal.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {gvJournal, GridView1})
        ' 
        ' gvJournal
        ' 
        gvJournal.GridControl = gcJournal
        gvJournal.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        gvJournal.Name = "gvJournal"
        gvJournal.OptionsDetail.AllowExpandEmptyDetails = True
        gvJournal.OptionsSelection.MultiSelect = True
        gvJournal.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        gvJournal.OptionsView.ColumnAutoWidth = False
        gvJournal.ScrollStyle = DevExpress.XtraGrid.Views.Grid.ScrollStyleFlags.None
        ' 
        ' GridView1
        ' 
        GridView1.GridControl = gcJournal
        GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        GridView1.Name = "GridView1"
        ' 
        ' gcBMD
        ' 
        gcBMD.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        gcBMD.EmbeddedNavigator.Buttons.Append.Visible = False
        gcBMD.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        gcBMD.EmbeddedNavigator.Buttons.Edit.Visible = False
        gcBMD.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        gcBMD.EmbeddedNavigator.Buttons.Remove.Visible = False
        gcBMD.EmbeddedNavigator.TextStringFormat = "Satz {0} von {1}"
        gcBMD.Location = New System.Drawing.Point(259, 41)
        gcBMD.MainView = gvBMD
        gcBMD.MenuManager = RibbonControl
        gcBMD.Name = "gcBMD"
        gcBMD.Size = New System.Drawing.Size(665, 170)
        gcBMD.TabIndex = 2
        gcBMD.UseEmbeddedNavigator = True
        gcBMD.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {gvBMD})
        ' 
        ' gvBMD
        ' 
        gvBMD.GridControl = gcBMD
        gvBMD.Name = "gvBMD"
        ' 
        ' grpControlStatus
        ' 
        grpControlStatus.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        grpControlStatus.Controls.Add(lblStatus)
        grpControlStatus.Controls.Add(prgBar)
        grpControlStatus.Controls.Add(deMonthYear)
        grpControlStatus.Controls.Add(lcMonatszeitraum)
        grpControlStatus.Location = New System.Drawing.Point(5, 5)
        grpControlStatus.Name = "grpControlStatus"
        grpControlStatus.ShowCaption = False
        grpControlStatus.Size = New System.Drawing.Size(1347, 30)
        grpControlStatus.TabIndex = 0
        grpControlStatus.Text = "GroupControl2"
        ' 
        ' lblStatus
        ' 
        lblStatus.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        lblStatus.Appearance.Options.UseTextOptions = True
        lblStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        lblStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblStatus.Location = New System.Drawing.Point(497, 12)
        lblStatus.Name = "lblStatus"
        lblStatus.Size = New System.Drawing.Size(422, 13)
        lblStatus.TabIndex = 3
        lblStatus.Text = "Status:"
        lblStatus.Visible = False
        ' 
        ' prgBar
        ' 
        prgBar.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        prgBar.EditValue = 50
        prgBar.Location = New System.Drawing.Point(925, 7)
        prgBar.MenuManager = RibbonControl
        prgBar.Name = "prgBar"
        prgBar.Size = New System.Drawing.Size(407, 18)
        prgBar.TabIndex = 2
        prgBar.Visible = False
        ' 
        ' deMonthYear
        ' 
        deMonthYear.EditValue = Nothing
        deMonthYear.Location = New System.Drawing.Point(91, 5)
        deMonthYear.MenuManager = RibbonControl
        deMonthYear.Name = "deMonthYear"
        deMonthYear.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        deMonthYear.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        deMonthYear.Properties.DisplayFormat.FormatString = "yyyy"
        deMonthYear.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        deMonthYear.Properties.EditFormat.FormatString = "yyyy"
        deMonthYear.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        deMonthYear.Properties.Mask.EditMask = "yyyy"
        deMonthYear.Properties.VistaCalendarInitialViewStyle = DevExpress.XtraEditors.VistaCalendarInitialViewStyle.YearsGroupView
        deMonthYear.Properties.VistaCalendarViewStyle = DevExpress.XtraEditors.VistaCalendarViewStyle.YearsGroupView
        deMonthYear.Size = New System.Drawing.Size(100, 20)
        deMonthYear.TabIndex = 1
        ' 
        ' lcMonatszeitraum
        ' 
        lcMonatszeitraum.Location = New System.Drawing.Point(8, 8)
        lcMonatszeitraum.Name = "lcMonatszeitraum"
        lcMonatszeitraum.Size = New System.Drawing.Size(21, 13)
        lcMonatszeitraum.TabIndex = 0
        lcMonatszeitraum.Text = "Jahr"
        ' 
        ' BarEditItem1
        ' 
        BarEditItem1.Caption = "Datum Beleg:"
        BarEditItem1.Edit = RepositoryItemDateEdit1
        BarEditItem1.EditWidth = 85
        BarEditItem1.Id = 20
        BarEditItem1.Name = "BarEditItem1"
        ToolTipTitleItem13.Text = "Zahldatum setzen"
        ToolTipItem15.Text = "Stellen Sie hier das Datum ein, mit dem sie die gewählten Belege als ""bezahlt"" ma" &
    "rkieren möchten. " & vbCrLf
        SuperToolTip13.Items.Add(ToolTipTitleItem13)
        SuperToolTip13.Items.Add(ToolTipItem15)
        BarEditItem1.SuperTip = SuperToolTip13
        ' 
        ' GalleryDropDown1
        ' 
        GalleryDropDown1.Name = "GalleryDropDown1"
        GalleryDropDown1.Ribbon = RibbonControl
        ' 
        ' BarButtonItem4
        ' 
        BarButtonItem4.Caption = "Beitrag erstellen"
        BarButtonItem4.Id = 12
        BarButtonItem4.ImageOptions.SvgImage = CType(resources.GetObject("BarButtonItem4.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BarButtonItem4.Name = "BarButtonItem4"
        ToolTipTitleItem14.Text = "Beitrag erstellen"
        ToolTipItem16.LeftIndent = 6
        ToolTipItem16.Text = "Erstellen Sie erst die Beiträge für das gewünschte Jahr und den gewählten Beitrags" &
    "typ." & vbCrLf & "Anschließend können Sie den SEPA Export und die Ausdrucke erzeugen."
        SuperToolTip14.Items.Add(ToolTipTitleItem14)
        SuperToolTip14.Items.Add(ToolTipItem16)
        BarButtonItem4.SuperTip = SuperToolTip14
        ' 
        ' bbiAktualisieren
        ' 
        bbiAktualisieren.Caption = "selekt. Aktualisieren"
        bbiAktualisieren.Id = 39
        bbiAktualisieren.ImageOptions.SvgImage = CType(resources.GetObject("bbiAktualisieren.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiAktualisieren.Name = "bbiAktualisieren"
        ' 
        ' bbiBezahltZuruecksetzen
        ' 
        bbiBezahltZuruecksetzen.Caption = "Zurücksetzen"
        bbiBezahltZuruecksetzen.CausesValidation = True
        bbiBezahltZuruecksetzen.Id = 40
        bbiBezahltZuruecksetzen.ImageOptions.SvgImage = CType(resources.GetObject("bbiBezahltZuruecksetzen.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        bbiBezahltZuruecksetzen.Name = "bbiBezahltZuruecksetzen"
        ' 
        ' FrmMain
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(1357, 745)
        Controls.Add(GroupControl1)
        Controls.Add(RibbonStatusBar)
        Controls.Add(RibbonControl)
        IconOptions.Icon = CType(resources.GetObject("FrmMain.IconOptions.Icon"), System.Drawing.Icon)
        Name = "FrmMain"
        Ribbon = RibbonControl
        StatusBar = RibbonStatusBar
        Text = "SEPA Beitrag NG"
        CType(RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemDateEdit1.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemDateEdit2.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemDateEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemDateEdit3.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemDateEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemCheckedComboBoxEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryItemComboBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        GroupControl1.ResumeLayout(False)
        CType(grpMandantInfo, System.ComponentModel.ISupportInitialize).EndInit()
        grpMandantInfo.ResumeLayout(False)
        grpMandantInfo.PerformLayout()
        CType(txtVerwendungszweck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtGlaubID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtIBAN.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtBIC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtBank.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtPLZOrt.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtStrasse.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtMandant.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        GroupControl3.ResumeLayout(False)
        CType(tlRechJournal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(gcJournal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(gvJournal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(gcBMD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(gvBMD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(grpControlStatus, System.ComponentModel.ISupportInitialize).EndInit()
        grpControlStatus.ResumeLayout(False)
        grpControlStatus.PerformLayout()
        CType(prgBar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(deMonthYear.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(deMonthYear.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(GalleryDropDown1, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
