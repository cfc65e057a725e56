<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmEinstellungen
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEinstellungen))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.bbiSpeichern = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiBearbeiten = New DevExpress.XtraBars.BarButtonItem()
        Me.bbiClose = New DevExpress.XtraBars.BarButtonItem()
        Me.btnProtokollBerichtsdesign = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.rpgAktionen = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.rpgClose = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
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
        Me.chkPDFInDBSpeichern = New DevExpress.XtraEditors.CheckEdit()
        Me.chkEinzelPDF_proBeleg = New DevExpress.XtraEditors.CheckEdit()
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
        CType(Me.chkPDFInDBSpeichern.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEinzelPDF_proBeleg.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem, Me.bbiSpeichern, Me.bbiBearbeiten, Me.bbiClose, Me.btnProtokollBerichtsdesign})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 5
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(961, 158)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'bbiSpeichern
        '
        Me.bbiSpeichern.Caption = "Speichern"
        Me.bbiSpeichern.Id = 1
        Me.bbiSpeichern.ImageOptions.SvgImage = CType(resources.GetObject("bbiSpeichern.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiSpeichern.Name = "bbiSpeichern"
        '
        'bbiBearbeiten
        '
        Me.bbiBearbeiten.Caption = "Bearbeiten"
        Me.bbiBearbeiten.Id = 2
        Me.bbiBearbeiten.ImageOptions.SvgImage = CType(resources.GetObject("bbiBearbeiten.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.bbiBearbeiten.Name = "bbiBearbeiten"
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
        Me.btnProtokollBerichtsdesign.Caption = "Protokoll Berichtsdesign"
        Me.btnProtokollBerichtsdesign.Id = 4
        Me.btnProtokollBerichtsdesign.Name = "btnProtokollBerichtsdesign"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.rpgAktionen, Me.RibbonPageGroup1, Me.rpgClose})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Einstellungen"
        '
        'rpgAktionen
        '
        Me.rpgAktionen.ItemLinks.Add(Me.bbiBearbeiten)
        Me.rpgAktionen.ItemLinks.Add(Me.bbiSpeichern)
        Me.rpgAktionen.Name = "rpgAktionen"
        Me.rpgAktionen.Text = "Aktionen"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.btnProtokollBerichtsdesign)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Export Protokoll"
        '
        'rpgClose
        '
        Me.rpgClose.ItemLinks.Add(Me.bbiClose)
        Me.rpgClose.Name = "rpgClose"
        Me.rpgClose.Text = "Schließen$"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 594)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(961, 24)
        '
        'ucpcSEPARechnungsbelege
        '
        Me.ucpcSEPARechnungsbelege.Location = New System.Drawing.Point(13, 206)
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
        Me.ucpcSEPASicherungspfad.Location = New System.Drawing.Point(13, 186)
        Me.ucpcSEPASicherungspfad.Margin = New System.Windows.Forms.Padding(0)
        Me.ucpcSEPASicherungspfad.Name = "ucpcSEPASicherungspfad"
        Me.ucpcSEPASicherungspfad.Size = New System.Drawing.Size(360, 20)
        Me.ucpcSEPASicherungspfad.TabIndex = 9
        Me.ucpcSEPASicherungspfad.ValueCaption = "SEPA Sicherungspfad"
        Me.ucpcSEPASicherungspfad.ValueFileDialogFilter = ""
        '
        'tbBeiträge
        '
        Me.tbBeiträge.Location = New System.Drawing.Point(13, 449)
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
        Me.XtraTabPage1.Text = "Steuer und Standadtexte"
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
        Me.grpControl.Location = New System.Drawing.Point(396, 359)
        Me.grpControl.Name = "grpControl"
        Me.grpControl.Size = New System.Drawing.Size(553, 60)
        Me.grpControl.TabIndex = 16
        Me.grpControl.Text = "Steuer Mitgliedsbeitrag"
        Me.grpControl.Visible = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(295, 29)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl1.TabIndex = 18
        Me.LabelControl1.Text = "MwSt:"
        '
        'txtMWST
        '
        Me.txtMWST.Location = New System.Drawing.Point(331, 26)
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
        Me.grpFBG.Location = New System.Drawing.Point(13, 317)
        Me.grpFBG.Name = "grpFBG"
        Me.grpFBG.Size = New System.Drawing.Size(360, 60)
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
        Me.grpBeiträge.Location = New System.Drawing.Point(396, 166)
        Me.grpBeiträge.Name = "grpBeiträge"
        Me.grpBeiträge.Size = New System.Drawing.Size(553, 187)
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
        Me.gcSteuer.Size = New System.Drawing.Size(549, 162)
        Me.gcSteuer.TabIndex = 49
        Me.gcSteuer.UseEmbeddedNavigator = True
        Me.gcSteuer.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSteuer})
        '
        'gvSteuer
        '
        Me.gvSteuer.FocusRectStyle = CType(1, DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle)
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
        Me.gvSteuer.OptionsFilter.InHeaderSearchMode = CType(1, DevExpress.XtraGrid.Views.Grid.GridInHeaderSearchMode)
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
        Me.grpSEPAZusammenfassung.Location = New System.Drawing.Point(13, 383)
        Me.grpSEPAZusammenfassung.Name = "grpSEPAZusammenfassung"
        Me.grpSEPAZusammenfassung.Size = New System.Drawing.Size(360, 60)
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
        Me.grpPDFEinzeln.Controls.Add(Me.chkPDFInDBSpeichern)
        Me.grpPDFEinzeln.Controls.Add(Me.chkEinzelPDF_proBeleg)
        Me.grpPDFEinzeln.Location = New System.Drawing.Point(13, 229)
        Me.grpPDFEinzeln.Name = "grpPDFEinzeln"
        Me.grpPDFEinzeln.Size = New System.Drawing.Size(360, 82)
        Me.grpPDFEinzeln.TabIndex = 20
        Me.grpPDFEinzeln.Text = "PDF Ablage"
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
        Me.chkEinzelPDF_proBeleg.Properties.Caption = "Für jede Belgnummer einzelne PDF speichern"
        Me.chkEinzelPDF_proBeleg.Size = New System.Drawing.Size(355, 20)
        Me.chkEinzelPDF_proBeleg.TabIndex = 16
        '
        'FrmEinstellungen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(961, 618)
        Me.Controls.Add(Me.grpPDFEinzeln)
        Me.Controls.Add(Me.grpSEPAZusammenfassung)
        Me.Controls.Add(Me.grpBeiträge)
        Me.Controls.Add(Me.grpFBG)
        Me.Controls.Add(Me.grpControl)
        Me.Controls.Add(Me.tbBeiträge)
        Me.Controls.Add(Me.ucpcSEPASicherungspfad)
        Me.Controls.Add(Me.ucpcSEPAExportPfad)
        Me.Controls.Add(Me.ucpcSEPARechnungsbelege)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.RibbonControl)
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
        CType(Me.chkPDFInDBSpeichern.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEinzelPDF_proBeleg.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
