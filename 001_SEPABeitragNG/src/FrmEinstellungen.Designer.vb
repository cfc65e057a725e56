<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEinstellungen
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEinstellungen))
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.bbiClose = New DevExpress.XtraBars.BarButtonItem()
        Me.btnProtokollBerichtsdesign = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCoreSpeichern = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCoreBearbeiten = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiCoreClose = New DevExpress.XtraBars.BarButtonItem()
        Me.btnDesignExportProtokoll = New DevExpress.XtraBars.BarButtonItem()
        Me.btnDesignExportProtocol = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiMailEditor = New DevExpress.XtraBars.BarButtonItem()
        Me.BarLinkContainerItem1 = New DevExpress.XtraBars.BarLinkContainerItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgAktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgClose = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.additionalFeatures = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.additionalActions = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ucpcSEPARechnungsbelege = New WfpControlLibCore.ucPathChooser()
        Me.ucpcSEPAExportPfad = New WfpControlLibCore.ucPathChooser()
        Me.ucpcSEPASicherungspfad = New WfpControlLibCore.ucPathChooser()
        Me.tbBeiträge = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.Staffelung = New DevExpress.XtraTab.XtraTabPage()
        Me.grpControl = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txtMWST = New DevExpress.XtraEditors.TextEdit()
        Me.chkBrutto = New DevExpress.XtraEditors.CheckEdit()
        Me.grpFBG = New DevExpress.XtraEditors.GroupControl()
        Me.chkFBGZuordnungVorhanden = New DevExpress.XtraEditors.CheckEdit()
        Me.grpBeiträge = New DevExpress.XtraEditors.GroupControl()
        Me.gcSteuer = New DevExpress.XtraGrid.GridControl()
        Me.gvSteuer = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.grpSEPAZusammenfassung = New DevExpress.XtraEditors.GroupControl()
        Me.chkGebuehrenZusammenfassen = New DevExpress.XtraEditors.CheckEdit()
        Me.grpPDFEinzeln = New DevExpress.XtraEditors.GroupControl()
        Me.chkPDFAutoVersand = New DevExpress.XtraEditors.CheckEdit()
        Me.chkPDFInDBSpeichern = New DevExpress.XtraEditors.CheckEdit()
        Me.chkEinzelPDF_proBeleg = New DevExpress.XtraEditors.CheckEdit()
        Me.RibbonPageGroup3 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.grpAllgemeineSettings = New DevExpress.XtraEditors.GroupControl()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbEncoding = New System.Windows.Forms.ComboBox()
        Me.chkDisableExportProtocol = New DevExpress.XtraEditors.CheckEdit()
        Me.chkVerwendungszweck = New DevExpress.XtraEditors.CheckEdit()
        Me.ucpcSEPAXRechnungPfad = New WfpControlLibCore.ucPathChooser()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbBeiträge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbBeiträge.SuspendLayout()
        CType(Me.grpControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpControl.SuspendLayout()
        CType(Me.txtMWST.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkBrutto.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpFBG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpFBG.SuspendLayout()
        CType(Me.chkFBGZuordnungVorhanden.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpBeiträge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBeiträge.SuspendLayout()
        CType(Me.gcSteuer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSteuer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpSEPAZusammenfassung, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSEPAZusammenfassung.SuspendLayout()
        CType(Me.chkGebuehrenZusammenfassen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpPDFEinzeln, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPDFEinzeln.SuspendLayout()
        CType(Me.chkPDFAutoVersand.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkPDFInDBSpeichern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEinzelPDF_proBeleg.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpAllgemeineSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAllgemeineSettings.SuspendLayout()
        CType(Me.chkDisableExportProtocol.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkVerwendungszweck.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 661)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(1197, 24)
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.bbiClose, Me.btnProtokollBerichtsdesign, Me.bbiCoreSpeichern, Me.bbiCoreBearbeiten, Me.bbiCoreClose, Me.btnDesignExportProtokoll, Me.btnDesignExportProtocol, Me.bbiMailEditor, Me.BarLinkContainerItem1})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 14
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1, Me.additionalFeatures})
        Me.RibbonControl.Size = New System.Drawing.Size(1197, 158)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'bbiClose
        '
        Me.bbiClose.Caption = "Schließen"
        Me.bbiClose.Id = 3
        Me.bbiClose.ImageOptions.SvgImage = CType(resources.GetObject("bbiClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiClose.Name = "bbiClose"
        '
        'btnProtokollBerichtsdesign
        '
        Me.btnProtokollBerichtsdesign.Id = 5
        Me.btnProtokollBerichtsdesign.Name = "btnProtokollBerichtsdesign"
        '
        'bbiCoreSpeichern
        '
        Me.bbiCoreSpeichern.Caption = "Speichern"
        Me.bbiCoreSpeichern.Id = 6
        Me.bbiCoreSpeichern.ImageOptions.SvgImage = CType(resources.GetObject("bbiCoreSpeichern.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiCoreSpeichern.Name = "bbiCoreSpeichern"
        '
        'bbiCoreBearbeiten
        '
        Me.bbiCoreBearbeiten.Caption = "Bearbeiten"
        Me.bbiCoreBearbeiten.Id = 7
        Me.bbiCoreBearbeiten.ImageOptions.SvgImage = CType(resources.GetObject("bbiCoreBearbeiten.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiCoreBearbeiten.Name = "bbiCoreBearbeiten"
        '
        'bbiCoreClose
        '
        Me.bbiCoreClose.Caption = "Schließen"
        Me.bbiCoreClose.Id = 8
        Me.bbiCoreClose.ImageOptions.SvgImage = CType(resources.GetObject("bbiCoreClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiCoreClose.Name = "bbiCoreClose"
        '
        'btnDesignExportProtokoll
        '
        Me.btnDesignExportProtokoll.Caption = "Export-Protokoll bearbeiten"
        Me.btnDesignExportProtokoll.Id = 9
        Me.btnDesignExportProtokoll.Name = "btnDesignExportProtokoll"
        '
        'btnDesignExportProtocol
        '
        Me.btnDesignExportProtocol.Caption = "Export-Protokoll bearbeiten"
        Me.btnDesignExportProtocol.Id = 10
        Me.btnDesignExportProtocol.ImageOptions.SvgImage = CType(resources.GetObject("btnDesignExportProtocol.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnDesignExportProtocol.Name = "btnDesignExportProtocol"
        '
        'bbiMailEditor
        '
        Me.bbiMailEditor.Caption = "Mailschablone"
        Me.bbiMailEditor.Id = 11
        Me.bbiMailEditor.ImageOptions.SvgImage = CType(resources.GetObject("bbiMailEditor.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiMailEditor.Name = "bbiMailEditor"
        '
        'BarLinkContainerItem1
        '
        Me.BarLinkContainerItem1.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.BarLinkContainerItem1.Caption = "BarLinkContainerItem1"
        Me.BarLinkContainerItem1.Id = 13
        Me.BarLinkContainerItem1.Name = "BarLinkContainerItem1"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgAktionen, Me.rpgClose})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Einstellungen"
        '
        'rpgAktionen
        '
        Me.rpgAktionen.ItemLinks.Add(Me.bbiCoreBearbeiten)
        Me.rpgAktionen.ItemLinks.Add(Me.bbiCoreSpeichern)
        Me.rpgAktionen.Name = "rpgAktionen"
        Me.rpgAktionen.Text = "Aktionen"
        '
        'rpgClose
        '
        Me.rpgClose.ItemLinks.Add(Me.bbiCoreClose)
        Me.rpgClose.Name = "rpgClose"
        Me.rpgClose.Text = "Schließen"
        '
        'additionalFeatures
        '
        Me.additionalFeatures.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.additionalActions})
        Me.additionalFeatures.Name = "additionalFeatures"
        Me.additionalFeatures.Text = "Weitere Aktionen"
        '
        'additionalActions
        '
        Me.additionalActions.ItemLinks.Add(Me.btnDesignExportProtocol)
        Me.additionalActions.ItemLinks.Add(Me.bbiMailEditor)
        Me.additionalActions.Name = "additionalActions"
        Me.additionalActions.Text = "Weitere Aktionen"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        '
        'ucpcSEPARechnungsbelege
        '
        Me.ucpcSEPARechnungsbelege.Location = New System.Drawing.Point(13, 186)
        Me.ucpcSEPARechnungsbelege.Margin = New System.Windows.Forms.Padding(0)
        Me.ucpcSEPARechnungsbelege.Name = "ucpcSEPARechnungsbelege"
        Me.ucpcSEPARechnungsbelege.Size = New System.Drawing.Size(360, 20)
        Me.ucpcSEPARechnungsbelege.TabIndex = 2
        Me.ucpcSEPARechnungsbelege.ValueCaption = "PDF Export Pfad"
        Me.ucpcSEPARechnungsbelege.ValueFileDialogFilter = ""
        '
        'ucpcSEPAExportPfad
        '
        Me.ucpcSEPAExportPfad.Location = New System.Drawing.Point(13, 166)
        Me.ucpcSEPAExportPfad.Margin = New System.Windows.Forms.Padding(0)
        Me.ucpcSEPAExportPfad.Name = "ucpcSEPAExportPfad"
        Me.ucpcSEPAExportPfad.Size = New System.Drawing.Size(360, 20)
        Me.ucpcSEPAExportPfad.TabIndex = 5
        Me.ucpcSEPAExportPfad.ValueCaption = "SEPA Exportpfad"
        Me.ucpcSEPAExportPfad.ValueFileDialogFilter = ""
        '
        'ucpcSEPASicherungspfad
        '
        Me.ucpcSEPASicherungspfad.Location = New System.Drawing.Point(13, 226)
        Me.ucpcSEPASicherungspfad.Margin = New System.Windows.Forms.Padding(0)
        Me.ucpcSEPASicherungspfad.Name = "ucpcSEPASicherungspfad"
        Me.ucpcSEPASicherungspfad.Size = New System.Drawing.Size(360, 20)
        Me.ucpcSEPASicherungspfad.TabIndex = 9
        Me.ucpcSEPASicherungspfad.ValueCaption = "SEPA Sicherungspfad"
        Me.ucpcSEPASicherungspfad.ValueFileDialogFilter = ""
        Me.ucpcSEPASicherungspfad.Visible = False
        '
        'tbBeiträge
        '
        Me.tbBeiträge.Location = New System.Drawing.Point(12, 517)
        Me.tbBeiträge.Name = "tbBeiträge"
        Me.tbBeiträge.SelectedTabPage = Me.XtraTabPage1
        Me.tbBeiträge.Size = New System.Drawing.Size(936, 135)
        Me.tbBeiträge.TabIndex = 12
        Me.tbBeiträge.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.Staffelung})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(934, 110)
        Me.XtraTabPage1.Text = "Steuer und Standardtexte"
        '
        'Staffelung
        '
        Me.Staffelung.Name = "Staffelung"
        Me.Staffelung.Size = New System.Drawing.Size(934, 110)
        Me.Staffelung.Text = "Staffelung"
        '
        'grpControl
        '
        Me.grpControl.Controls.Add(Me.LabelControl1)
        Me.grpControl.Controls.Add(Me.txtMWST)
        Me.grpControl.Controls.Add(Me.chkBrutto)
        Me.grpControl.Location = New System.Drawing.Point(972, 499)
        Me.grpControl.Name = "grpControl"
        Me.grpControl.Size = New System.Drawing.Size(213, 110)
        Me.grpControl.TabIndex = 16
        Me.grpControl.Text = "Steuer Mitgliedsbeitrag"
        Me.grpControl.Visible = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(5, 52)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl1.TabIndex = 18
        Me.LabelControl1.Text = "MwSt:"
        '
        'txtMWST
        '
        Me.txtMWST.Location = New System.Drawing.Point(41, 49)
        Me.txtMWST.MenuManager = Me.RibbonControl
        Me.txtMWST.Name = "txtMWST"
        Me.txtMWST.Properties.DisplayFormat.FormatString = "MaskType = Numeric, EditMask = 'P'"
        Me.txtMWST.Properties.EditFormat.FormatString = "MaskType = Numeric, EditMask = 'P'"
        Me.txtMWST.Properties.Mask.EditMask = "P"
        Me.txtMWST.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.txtMWST.Size = New System.Drawing.Size(52, 20)
        Me.txtMWST.TabIndex = 17
        '
        'chkBrutto
        '
        Me.chkBrutto.Location = New System.Drawing.Point(5, 26)
        Me.chkBrutto.MenuManager = Me.RibbonControl
        Me.chkBrutto.Name = "chkBrutto"
        Me.chkBrutto.Properties.Caption = "hinterlegte Preis sind inklusive Steuer"
        Me.chkBrutto.Size = New System.Drawing.Size(214, 20)
        Me.chkBrutto.TabIndex = 16
        '
        'grpFBG
        '
        Me.grpFBG.Controls.Add(Me.chkFBGZuordnungVorhanden)
        Me.grpFBG.Location = New System.Drawing.Point(12, 363)
        Me.grpFBG.Name = "grpFBG"
        Me.grpFBG.Size = New System.Drawing.Size(361, 60)
        Me.grpFBG.TabIndex = 19
        Me.grpFBG.Text = "FBG oder Org Einheit "
        '
        'chkFBGZuordnungVorhanden
        '
        Me.chkFBGZuordnungVorhanden.Location = New System.Drawing.Point(5, 26)
        Me.chkFBGZuordnungVorhanden.MenuManager = Me.RibbonControl
        Me.chkFBGZuordnungVorhanden.Name = "chkFBGZuordnungVorhanden"
        Me.chkFBGZuordnungVorhanden.Properties.Caption = "Die beim WB zugeordnete FBG wird gefiltert"
        Me.chkFBGZuordnungVorhanden.Size = New System.Drawing.Size(355, 20)
        Me.chkFBGZuordnungVorhanden.TabIndex = 16
        '
        'grpBeiträge
        '
        Me.grpBeiträge.Controls.Add(Me.gcSteuer)
        Me.grpBeiträge.Location = New System.Drawing.Point(395, 166)
        Me.grpBeiträge.Name = "grpBeiträge"
        Me.grpBeiträge.Size = New System.Drawing.Size(553, 257)
        Me.grpBeiträge.TabIndex = 22
        Me.grpBeiträge.Text = "Steuer Beiträge"
        '
        'gcSteuer
        '
        Me.gcSteuer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcSteuer.EmbeddedNavigator.Buttons.Append.Visible = False
        Me.gcSteuer.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
        Me.gcSteuer.EmbeddedNavigator.Buttons.Edit.Visible = False
        Me.gcSteuer.EmbeddedNavigator.Buttons.EndEdit.Visible = False
        Me.gcSteuer.EmbeddedNavigator.Buttons.Remove.Visible = False
        Me.gcSteuer.EmbeddedNavigator.TextStringFormat = "Satz {0} von {1}"
        Me.gcSteuer.Location = New System.Drawing.Point(2, 23)
        Me.gcSteuer.MainView = Me.gvSteuer
        Me.gcSteuer.Name = "gcSteuer"
        Me.gcSteuer.Size = New System.Drawing.Size(549, 232)
        Me.gcSteuer.TabIndex = 49
        Me.gcSteuer.UseEmbeddedNavigator = True
        Me.gcSteuer.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSteuer})
        '
        'gvSteuer
        '
        Me.gvSteuer.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.gvSteuer.GridControl = Me.gcSteuer
        Me.gvSteuer.Name = "gvSteuer"
        Me.gvSteuer.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvSteuer.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvSteuer.OptionsBehavior.AutoSelectAllInEditor = False
        Me.gvSteuer.OptionsBehavior.Editable = False
        Me.gvSteuer.OptionsCustomization.AllowColumnMoving = False
        Me.gvSteuer.OptionsCustomization.AllowColumnResizing = False
        Me.gvSteuer.OptionsCustomization.AllowFilter = False
        Me.gvSteuer.OptionsCustomization.AllowGroup = False
        Me.gvSteuer.OptionsFilter.AllowAutoFilterConditionChange = DevExpress.Utils.DefaultBoolean.[False]
        Me.gvSteuer.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvSteuer.OptionsFilter.AllowFilterEditor = False
        Me.gvSteuer.OptionsFilter.AllowFilterIncrementalSearch = False
        Me.gvSteuer.OptionsFilter.AllowMRUFilterList = False
        Me.gvSteuer.OptionsFilter.InHeaderSearchMode = DevExpress.XtraGrid.Views.Grid.GridInHeaderSearchMode.Disabled
        Me.gvSteuer.OptionsFind.AllowFindPanel = False
        Me.gvSteuer.OptionsFind.AllowMruItems = False
        Me.gvSteuer.OptionsFind.ShowFindButton = False
        Me.gvSteuer.OptionsFind.ShowSearchNavButtons = False
        Me.gvSteuer.OptionsMenu.EnableGroupPanelMenu = False
        Me.gvSteuer.OptionsMenu.EnableGroupRowMenu = True
        Me.gvSteuer.OptionsNavigation.EnterMoveNextColumn = True
        Me.gvSteuer.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvSteuer.OptionsView.ShowGroupPanel = False
        '
        'grpSEPAZusammenfassung
        '
        Me.grpSEPAZusammenfassung.Controls.Add(Me.chkGebuehrenZusammenfassen)
        Me.grpSEPAZusammenfassung.Location = New System.Drawing.Point(12, 429)
        Me.grpSEPAZusammenfassung.Name = "grpSEPAZusammenfassung"
        Me.grpSEPAZusammenfassung.Size = New System.Drawing.Size(361, 82)
        Me.grpSEPAZusammenfassung.TabIndex = 25
        Me.grpSEPAZusammenfassung.Text = "FBG oder Org Einheit "
        '
        'chkGebuehrenZusammenfassen
        '
        Me.chkGebuehrenZusammenfassen.Location = New System.Drawing.Point(5, 26)
        Me.chkGebuehrenZusammenfassen.MenuManager = Me.RibbonControl
        Me.chkGebuehrenZusammenfassen.Name = "chkGebuehrenZusammenfassen"
        Me.chkGebuehrenZusammenfassen.Properties.Caption = "Gebühren für SEPA Einzug pro WB zusammenfassen"
        Me.chkGebuehrenZusammenfassen.Size = New System.Drawing.Size(355, 20)
        Me.chkGebuehrenZusammenfassen.TabIndex = 16
        '
        'grpPDFEinzeln
        '
        Me.grpPDFEinzeln.Controls.Add(Me.chkPDFAutoVersand)
        Me.grpPDFEinzeln.Controls.Add(Me.chkPDFInDBSpeichern)
        Me.grpPDFEinzeln.Controls.Add(Me.chkEinzelPDF_proBeleg)
        Me.grpPDFEinzeln.Location = New System.Drawing.Point(12, 249)
        Me.grpPDFEinzeln.Name = "grpPDFEinzeln"
        Me.grpPDFEinzeln.Size = New System.Drawing.Size(361, 108)
        Me.grpPDFEinzeln.TabIndex = 20
        Me.grpPDFEinzeln.Text = "PDF Ablage"
        '
        'chkPDFAutoVersand
        '
        Me.chkPDFAutoVersand.Location = New System.Drawing.Point(39, 78)
        Me.chkPDFAutoVersand.MenuManager = Me.RibbonControl
        Me.chkPDFAutoVersand.Name = "chkPDFAutoVersand"
        Me.chkPDFAutoVersand.Properties.Caption = "PDF automatisch versenden"
        Me.chkPDFAutoVersand.Size = New System.Drawing.Size(321, 20)
        Me.chkPDFAutoVersand.TabIndex = 18
        '
        'chkPDFInDBSpeichern
        '
        Me.chkPDFInDBSpeichern.Location = New System.Drawing.Point(39, 52)
        Me.chkPDFInDBSpeichern.MenuManager = Me.RibbonControl
        Me.chkPDFInDBSpeichern.Name = "chkPDFInDBSpeichern"
        Me.chkPDFInDBSpeichern.Properties.Caption = "PDF automatisch in Datenbank speichern"
        Me.chkPDFInDBSpeichern.Size = New System.Drawing.Size(321, 20)
        Me.chkPDFInDBSpeichern.TabIndex = 17
        '
        'chkEinzelPDF_proBeleg
        '
        Me.chkEinzelPDF_proBeleg.Location = New System.Drawing.Point(5, 26)
        Me.chkEinzelPDF_proBeleg.MenuManager = Me.RibbonControl
        Me.chkEinzelPDF_proBeleg.Name = "chkEinzelPDF_proBeleg"
        Me.chkEinzelPDF_proBeleg.Properties.Caption = "Für jede Belegnummer einzelne PDF speichern"
        Me.chkEinzelPDF_proBeleg.Size = New System.Drawing.Size(355, 20)
        Me.chkEinzelPDF_proBeleg.TabIndex = 16
        '
        'RibbonPageGroup3
        '
        Me.RibbonPageGroup3.Name = "RibbonPageGroup3"
        Me.RibbonPageGroup3.Text = "Reports"
        '
        'grpAllgemeineSettings
        '
        Me.grpAllgemeineSettings.Controls.Add(Me.Label1)
        Me.grpAllgemeineSettings.Controls.Add(Me.cmbEncoding)
        Me.grpAllgemeineSettings.Controls.Add(Me.chkDisableExportProtocol)
        Me.grpAllgemeineSettings.Controls.Add(Me.chkVerwendungszweck)
        Me.grpAllgemeineSettings.Location = New System.Drawing.Point(395, 429)
        Me.grpAllgemeineSettings.Name = "grpAllgemeineSettings"
        Me.grpAllgemeineSettings.Size = New System.Drawing.Size(553, 82)
        Me.grpAllgemeineSettings.TabIndex = 26
        Me.grpAllgemeineSettings.Text = "Allgemeine Einstellungen"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(286, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Encoding für SEPA"
        '
        'cmbEncoding
        '
        Me.cmbEncoding.FormattingEnabled = True
        Me.cmbEncoding.Items.AddRange(New Object() {"UTF-8", "UTF-8 mit BOM", "UTF-16"})
        Me.cmbEncoding.Location = New System.Drawing.Point(387, 25)
        Me.cmbEncoding.Name = "cmbEncoding"
        Me.cmbEncoding.Size = New System.Drawing.Size(148, 21)
        Me.cmbEncoding.TabIndex = 18
        '
        'chkDisableExportProtocol
        '
        Me.chkDisableExportProtocol.Location = New System.Drawing.Point(5, 52)
        Me.chkDisableExportProtocol.MenuManager = Me.RibbonControl
        Me.chkDisableExportProtocol.Name = "chkDisableExportProtocol"
        Me.chkDisableExportProtocol.Properties.Caption = "Export Protokoll deaktivieren"
        Me.chkDisableExportProtocol.Size = New System.Drawing.Size(522, 20)
        Me.chkDisableExportProtocol.TabIndex = 17
        '
        'chkVerwendungszweck
        '
        Me.chkVerwendungszweck.Location = New System.Drawing.Point(5, 26)
        Me.chkVerwendungszweck.MenuManager = Me.RibbonControl
        Me.chkVerwendungszweck.Name = "chkVerwendungszweck"
        Me.chkVerwendungszweck.Properties.Caption = "Verwendungszweck bei Programmstart laden"
        Me.chkVerwendungszweck.Size = New System.Drawing.Size(264, 20)
        Me.chkVerwendungszweck.TabIndex = 16
        '
        'ucpcSEPAXRechnungPfad
        '
        Me.ucpcSEPAXRechnungPfad.Location = New System.Drawing.Point(13, 206)
        Me.ucpcSEPAXRechnungPfad.Margin = New System.Windows.Forms.Padding(0)
        Me.ucpcSEPAXRechnungPfad.Name = "ucpcSEPAXRechnungPfad"
        Me.ucpcSEPAXRechnungPfad.Size = New System.Drawing.Size(360, 20)
        Me.ucpcSEPAXRechnungPfad.TabIndex = 29
        Me.ucpcSEPAXRechnungPfad.ValueCaption = "XRechnung Export Pfad"
        Me.ucpcSEPAXRechnungPfad.ValueFileDialogFilter = ""
        '
        'FrmEinstellungen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1197, 685)
        Me.Controls.Add(Me.ucpcSEPAXRechnungPfad)
        Me.Controls.Add(Me.grpAllgemeineSettings)
        Me.Controls.Add(Me.grpControl)
        Me.Controls.Add(Me.grpPDFEinzeln)
        Me.Controls.Add(Me.grpSEPAZusammenfassung)
        Me.Controls.Add(Me.grpBeiträge)
        Me.Controls.Add(Me.grpFBG)
        Me.Controls.Add(Me.tbBeiträge)
        Me.Controls.Add(Me.ucpcSEPASicherungspfad)
        Me.Controls.Add(Me.ucpcSEPAExportPfad)
        Me.Controls.Add(Me.ucpcSEPARechnungsbelege)
        Me.Controls.Add(Me.RibbonControl)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.IconOptions.SvgImage = CType(resources.GetObject("FrmEinstellungen.IconOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Name = "FrmEinstellungen"
        Me.Ribbon = Me.RibbonControl
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "Einstellungen"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbBeiträge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbBeiträge.ResumeLayout(False)
        CType(Me.grpControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpControl.ResumeLayout(False)
        Me.grpControl.PerformLayout()
        CType(Me.txtMWST.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkBrutto.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpFBG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpFBG.ResumeLayout(False)
        CType(Me.chkFBGZuordnungVorhanden.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpBeiträge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBeiträge.ResumeLayout(False)
        CType(Me.gcSteuer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSteuer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpSEPAZusammenfassung, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSEPAZusammenfassung.ResumeLayout(False)
        CType(Me.chkGebuehrenZusammenfassen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpPDFEinzeln, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPDFEinzeln.ResumeLayout(False)
        CType(Me.chkPDFAutoVersand.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkPDFInDBSpeichern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEinzelPDF_proBeleg.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpAllgemeineSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAllgemeineSettings.ResumeLayout(False)
        Me.grpAllgemeineSettings.PerformLayout()
        CType(Me.chkDisableExportProtocol.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkVerwendungszweck.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents bbiSpeichern As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBearbeiten As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ucpcSEPARechnungsbelege As WfpControlLibCore.ucPathChooser
    Friend WithEvents ucpcSEPAExportPfad As WfpControlLibCore.ucPathChooser
    Friend WithEvents ucpcSEPASicherungspfad As WfpControlLibCore.ucPathChooser
    Friend WithEvents tbBeiträge As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Staffelung As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents grpControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkBrutto As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents txtMWST As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents grpFBG As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkFBGZuordnungVorhanden As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents grpBeiträge As DevExpress.XtraEditors.GroupControl
    Friend WithEvents gcSteuer As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvSteuer As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents grpSEPAZusammenfassung As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkGebuehrenZusammenfassen As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpPDFEinzeln As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkEinzelPDF_proBeleg As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkPDFInDBSpeichern As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkPDFAutoVersand As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup3 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents bbiClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnProtokollBerichtsdesign As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCoreSpeichern As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCoreBearbeiten As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCoreClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnDesignExportProtokoll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnDesignExportProtocol As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgAktionen As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgClose As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents additionalFeatures As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents additionalActions As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents bbiMailEditor As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarLinkContainerItem1 As DevExpress.XtraBars.BarLinkContainerItem
    Friend WithEvents grpAllgemeineSettings As DevExpress.XtraEditors.GroupControl
    Friend WithEvents chkVerwendungszweck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ucpcSEPAXRechnungPfad As WfpControlLibCore.ucPathChooser
    Friend WithEvents chkDisableExportProtocol As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Label1 As Label
    Friend WithEvents cmbEncoding As ComboBox
End Class
