Imports System.Globalization
Imports DevExpress.XtraPrinting
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class R_Vertrag_Selektionen
    Inherits DevExpress.XtraReports.UI.XtraReport

    'XtraReport overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the XtraReports designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the XtraReports designer
    'It can be modified using the XtraReports designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(R_Vertrag_Selektionen))
        Me.dbKopf = New DevExpress.XtraReports.UI.DetailBand()
        Me.xrlMandantName = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlMandantAdress = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlMandantORT = New DevExpress.XtraReports.UI.XRLabel()
        Me.XrLine3 = New DevExpress.XtraReports.UI.XRLine()
        Me.xrlNUMMER = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlVertragsdatum = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlKundeNAME = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlKundeSTRASSE = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlKundeORT = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlKundeFIX = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrlVertragsdatumFIX = New DevExpress.XtraReports.UI.XRLabel()
        Me.xrtZustext1 = New DevExpress.XtraReports.UI.XRRichText()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.xrpbLogo = New DevExpress.XtraReports.UI.XRPictureBox()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.DsVertrag_Selektionen1 = New CylaRa.dsVertrag_Selektionen()
        Me.TaWfp_REP_VERTRAG_KOPF_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_KOPF_SEL()
        Me.drbMengen = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.dbMengen = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTable1 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow1 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell1 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell2 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell3 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.xrtcMengenSelektion = New DevExpress.XtraReports.UI.XRTableCell()
        Me.rhbMengen = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLabel2 = New DevExpress.XtraReports.UI.XRLabel()
        Me.ghbMengen = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTable2 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow2 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell4 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell5 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell6 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell7 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.TaWfp_REP_VERTRAG_MENGEN_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_MENGEN_SEL()
        Me.PageFooter = New DevExpress.XtraReports.UI.PageFooterBand()
        Me.XrPageInfo2 = New DevExpress.XtraReports.UI.XRPageInfo()
        Me.drbPreis = New DevExpress.XtraReports.UI.DetailReportBand()
        Me.dbPreis = New DevExpress.XtraReports.UI.DetailBand()
        Me.XrTable4 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow4 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell13 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell14 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell15 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.xrtcPreisSelektion = New DevExpress.XtraReports.UI.XRTableCell()
        Me.rhbPreis = New DevExpress.XtraReports.UI.ReportHeaderBand()
        Me.XrLabel1 = New DevExpress.XtraReports.UI.XRLabel()
        Me.ghbPreis = New DevExpress.XtraReports.UI.GroupHeaderBand()
        Me.XrTable3 = New DevExpress.XtraReports.UI.XRTable()
        Me.XrTableRow3 = New DevExpress.XtraReports.UI.XRTableRow()
        Me.XrTableCell9 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell10 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell11 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.XrTableCell12 = New DevExpress.XtraReports.UI.XRTableCell()
        Me.rfbPreis = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.XrPageBreak1 = New DevExpress.XtraReports.UI.XRPageBreak()
        Me.TaWfp_REP_VERTRAG_PREIS_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_PREIS_SEL()
        Me.ReportFooter = New DevExpress.XtraReports.UI.ReportFooterBand()
        Me.xrtZustext2 = New DevExpress.XtraReports.UI.XRRichText()
        Me.TaWfp_REP_ADR_Mandant_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_ADR_Mandant_SEL()
        Me.TaCust_wfp_REP_VERTRAG_KOPF_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taCust_wfp_REP_VERTRAG_KOPF_SEL()
        Me.TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL()
        Me.TaWfp_REP_VERTRAG_ABSCHLAG_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_ABSCHLAG_SEL()
        Me.TaWfp_REP_VERTRAG_WAREN_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_WAREN_SEL()
        Me.TaWfp_REP_VERTRAG_ZERT_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_ZERT_SEL()
        Me.TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_ZUGEORDNETE_SEL()
        Me.TaWfp_REP_ADR_KUNDE_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taWfp_REP_ADR_KUNDE_SEL()
        Me.TaCust_wfp_REP_VERTRAG_MENGEN_SEL = New CylaRa.dsVertrag_SelektionenTableAdapters.taCust_wfp_REP_VERTRAG_MENGEN_SEL()
        CType(Me.xrtZustext1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsVertrag_Selektionen1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.xrtZustext2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'dbKopf
        '
        Me.dbKopf.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.xrlMandantName, Me.xrlMandantAdress, Me.xrlMandantORT, Me.XrLine3, Me.xrlNUMMER, Me.xrlVertragsdatum, Me.xrlKundeNAME, Me.xrlKundeSTRASSE, Me.xrlKundeORT, Me.xrlKundeFIX, Me.xrlVertragsdatumFIX, Me.xrtZustext1})
        Me.dbKopf.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 9.75!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.dbKopf.HeightF = 356.25!
        Me.dbKopf.Name = "dbKopf"
        Me.dbKopf.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.dbKopf.StylePriority.UseFont = False
        Me.dbKopf.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'xrlMandantName
        '
        Me.xrlMandantName.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.NAME_MANDANT")})
        Me.xrlMandantName.Font = New DevExpress.Drawing.DXFont("Arial", 18.0!, DevExpress.Drawing.DXFontStyle.Bold Or DevExpress.Drawing.DXFontStyle.Italic)
        Me.xrlMandantName.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 24.31072!)
        Me.xrlMandantName.Name = "xrlMandantName"
        Me.xrlMandantName.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlMandantName.SizeF = New System.Drawing.SizeF(484.1087!, 28.20833!)
        Me.xrlMandantName.StylePriority.UseFont = False
        '
        'xrlMandantAdress
        '
        Me.xrlMandantAdress.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.STRASSE_MANDANT")})
        Me.xrlMandantAdress.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold Or DevExpress.Drawing.DXFontStyle.Italic)
        Me.xrlMandantAdress.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 52.51904!)
        Me.xrlMandantAdress.Name = "xrlMandantAdress"
        Me.xrlMandantAdress.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlMandantAdress.SizeF = New System.Drawing.SizeF(484.1087!, 22.99999!)
        Me.xrlMandantAdress.StylePriority.UseFont = False
        Me.xrlMandantAdress.StylePriority.UseTextAlignment = False
        Me.xrlMandantAdress.TextAlignment = DevExpress.XtraPrinting.TextAlignment.BottomLeft
        '
        'xrlMandantORT
        '
        Me.xrlMandantORT.Font = New DevExpress.Drawing.DXFont("Arial", 12.0!, DevExpress.Drawing.DXFontStyle.Bold Or DevExpress.Drawing.DXFontStyle.Italic)
        Me.xrlMandantORT.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 75.51902!)
        Me.xrlMandantORT.Name = "xrlMandantORT"
        Me.xrlMandantORT.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlMandantORT.SizeF = New System.Drawing.SizeF(484.1088!, 22.99999!)
        Me.xrlMandantORT.StylePriority.UseFont = False
        Me.xrlMandantORT.StylePriority.UseTextAlignment = False
        Me.xrlMandantORT.Text = "[PLZ_MANDANT] [ORT_MANDANT]"
        Me.xrlMandantORT.TextAlignment = DevExpress.XtraPrinting.TextAlignment.BottomLeft
        '
        'XrLine3
        '
        Me.XrLine3.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 98.51904!)
        Me.XrLine3.Name = "XrLine3"
        Me.XrLine3.SizeF = New System.Drawing.SizeF(699.0001!, 10.50002!)
        '
        'xrlNUMMER
        '
        Me.xrlNUMMER.Font = New DevExpress.Drawing.DXFont("Arial", 12.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlNUMMER.LocationFloat = New DevExpress.Utils.PointFloat(199.3371!, 168.7499!)
        Me.xrlNUMMER.Name = "xrlNUMMER"
        Me.xrlNUMMER.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlNUMMER.SizeF = New System.Drawing.SizeF(301.7339!, 23.0!)
        Me.xrlNUMMER.StylePriority.UseFont = False
        Me.xrlNUMMER.StylePriority.UseTextAlignment = False
        Me.xrlNUMMER.Text = "Vertrag [NUMMER]"
        Me.xrlNUMMER.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        '
        'xrlVertragsdatum
        '
        Me.xrlVertragsdatum.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        Me.xrlVertragsdatum.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrlVertragsdatum.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.DATUM_VERTRAG", "{0:dd.MM.yyyy}")})
        Me.xrlVertragsdatum.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlVertragsdatum.LocationFloat = New DevExpress.Utils.PointFloat(130.2916!, 210.5!)
        Me.xrlVertragsdatum.Name = "xrlVertragsdatum"
        Me.xrlVertragsdatum.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlVertragsdatum.SizeF = New System.Drawing.SizeF(248.88!, 18.0!)
        Me.xrlVertragsdatum.StylePriority.UseBorderDashStyle = False
        Me.xrlVertragsdatum.StylePriority.UseBorders = False
        Me.xrlVertragsdatum.StylePriority.UseFont = False
        '
        'xrlKundeNAME
        '
        Me.xrlKundeNAME.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        Me.xrlKundeNAME.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrlKundeNAME.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlKundeNAME.LocationFloat = New DevExpress.Utils.PointFloat(130.2917!, 228.5!)
        Me.xrlKundeNAME.Name = "xrlKundeNAME"
        Me.xrlKundeNAME.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlKundeNAME.SizeF = New System.Drawing.SizeF(248.88!, 18.0!)
        Me.xrlKundeNAME.StylePriority.UseBorderDashStyle = False
        Me.xrlKundeNAME.StylePriority.UseBorders = False
        Me.xrlKundeNAME.StylePriority.UseFont = False
        Me.xrlKundeNAME.Text = "[VORNAME_KUNDE] [NAME_KUNDE]"
        '
        'xrlKundeSTRASSE
        '
        Me.xrlKundeSTRASSE.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        Me.xrlKundeSTRASSE.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrlKundeSTRASSE.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.STRASSE_KUNDE")})
        Me.xrlKundeSTRASSE.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlKundeSTRASSE.LocationFloat = New DevExpress.Utils.PointFloat(130.2917!, 246.5!)
        Me.xrlKundeSTRASSE.Name = "xrlKundeSTRASSE"
        Me.xrlKundeSTRASSE.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlKundeSTRASSE.SizeF = New System.Drawing.SizeF(248.88!, 18.0!)
        Me.xrlKundeSTRASSE.StylePriority.UseBorderDashStyle = False
        Me.xrlKundeSTRASSE.StylePriority.UseBorders = False
        Me.xrlKundeSTRASSE.StylePriority.UseFont = False
        '
        'xrlKundeORT
        '
        Me.xrlKundeORT.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        Me.xrlKundeORT.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrlKundeORT.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlKundeORT.LocationFloat = New DevExpress.Utils.PointFloat(130.2917!, 264.4999!)
        Me.xrlKundeORT.Name = "xrlKundeORT"
        Me.xrlKundeORT.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlKundeORT.SizeF = New System.Drawing.SizeF(248.88!, 18.0!)
        Me.xrlKundeORT.StylePriority.UseBorderDashStyle = False
        Me.xrlKundeORT.StylePriority.UseBorders = False
        Me.xrlKundeORT.StylePriority.UseFont = False
        Me.xrlKundeORT.Text = "[PLZ_KUNDE] [ORT_KUNDE]"
        '
        'xrlKundeFIX
        '
        Me.xrlKundeFIX.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        Me.xrlKundeFIX.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrlKundeFIX.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlKundeFIX.LocationFloat = New DevExpress.Utils.PointFloat(9.458287!, 228.5!)
        Me.xrlKundeFIX.Name = "xrlKundeFIX"
        Me.xrlKundeFIX.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlKundeFIX.SizeF = New System.Drawing.SizeF(120.8333!, 53.99995!)
        Me.xrlKundeFIX.StylePriority.UseBorderDashStyle = False
        Me.xrlKundeFIX.StylePriority.UseBorders = False
        Me.xrlKundeFIX.StylePriority.UseFont = False
        Me.xrlKundeFIX.Text = "Kunde:"
        '
        'xrlVertragsdatumFIX
        '
        Me.xrlVertragsdatumFIX.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Solid
        Me.xrlVertragsdatumFIX.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrlVertragsdatumFIX.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrlVertragsdatumFIX.LocationFloat = New DevExpress.Utils.PointFloat(9.458287!, 210.5!)
        Me.xrlVertragsdatumFIX.Name = "xrlVertragsdatumFIX"
        Me.xrlVertragsdatumFIX.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.xrlVertragsdatumFIX.SizeF = New System.Drawing.SizeF(120.8333!, 18.0!)
        Me.xrlVertragsdatumFIX.StylePriority.UseBorderDashStyle = False
        Me.xrlVertragsdatumFIX.StylePriority.UseBorders = False
        Me.xrlVertragsdatumFIX.StylePriority.UseFont = False
        Me.xrlVertragsdatumFIX.Text = "Vertragsdatum:"
        '
        'xrtZustext1
        '
        Me.xrtZustext1.CanShrink = True
        Me.xrtZustext1.Font = New DevExpress.Drawing.DXFont("Arial Narrow", 9.75!, DevExpress.Drawing.DXFontStyle.Regular, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.xrtZustext1.LocationFloat = New DevExpress.Utils.PointFloat(10.00001!, 310.3333!)
        Me.xrtZustext1.Name = "xrtZustext1"
        Me.xrtZustext1.SerializableRtfString = resources.GetString("xrtZustext1.SerializableRtfString")
        Me.xrtZustext1.SizeF = New System.Drawing.SizeF(680.0!, 23.0!)
        '
        'TopMargin
        '
        Me.TopMargin.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.xrpbLogo})
        Me.TopMargin.HeightF = 148.6666!
        Me.TopMargin.Name = "TopMargin"
        Me.TopMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.TopMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'xrpbLogo
        '
        Me.xrpbLogo.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.xrpbLogo.ImageSource = New DevExpress.XtraPrinting.Drawing.ImageSource("img", resources.GetString("xrpbLogo.ImageSource"))
        Me.xrpbLogo.LocationFloat = New DevExpress.Utils.PointFloat(466.6667!, 34.37502!)
        Me.xrpbLogo.Name = "xrpbLogo"
        Me.xrpbLogo.SizeF = New System.Drawing.SizeF(138.7503!, 114.2916!)
        Me.xrpbLogo.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
        Me.xrpbLogo.StylePriority.UseBorders = False
        '
        'BottomMargin
        '
        Me.BottomMargin.HeightF = 46.875!
        Me.BottomMargin.Name = "BottomMargin"
        Me.BottomMargin.Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0, 100.0!)
        Me.BottomMargin.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopLeft
        '
        'DsVertrag_Selektionen1
        '
        Me.DsVertrag_Selektionen1.DataSetName = "dsVertrag_Selektionen"
        Me.DsVertrag_Selektionen1.EnforceConstraints = False
        Me.DsVertrag_Selektionen1.Locale = New System.Globalization.CultureInfo("de")
        Me.DsVertrag_Selektionen1.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'TaWfp_REP_VERTRAG_KOPF_SEL
        '
        Me.TaWfp_REP_VERTRAG_KOPF_SEL.ClearBeforeFill = True
        '
        'drbMengen
        '
        Me.drbMengen.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.dbMengen, Me.rhbMengen, Me.ghbMengen})
        Me.drbMengen.DataAdapter = Me.TaWfp_REP_VERTRAG_MENGEN_SEL
        Me.drbMengen.DataMember = "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_MENGEN_SE" &
    "L"
        Me.drbMengen.DataSource = Me.DsVertrag_Selektionen1
        Me.drbMengen.Level = 0
        Me.drbMengen.Name = "drbMengen"
        '
        'dbMengen
        '
        Me.dbMengen.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable1})
        Me.dbMengen.HeightF = 18.0!
        Me.dbMengen.Name = "dbMengen"
        '
        'XrTable1
        '
        Me.XrTable1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTable1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTable1.Name = "XrTable1"
        Me.XrTable1.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow1})
        Me.XrTable1.SizeF = New System.Drawing.SizeF(699.0!, 18.0!)
        Me.XrTable1.StylePriority.UseBorders = False
        '
        'XrTableRow1
        '
        Me.XrTableRow1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableRow1.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell1, Me.XrTableCell2, Me.XrTableCell3, Me.xrtcMengenSelektion})
        Me.XrTableRow1.Name = "XrTableRow1"
        Me.XrTableRow1.StylePriority.UseBorders = False
        Me.XrTableRow1.Weight = 1.0R
        '
        'XrTableCell1
        '
        Me.XrTableCell1.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell1.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_MENGEN_" &
                "SEL.BEZEICHNUNG")})
        Me.XrTableCell1.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.XrTableCell1.Name = "XrTableCell1"
        Me.XrTableCell1.StylePriority.UseBorders = False
        Me.XrTableCell1.StylePriority.UseFont = False
        Me.XrTableCell1.Weight = 0.723896819948668R
        '
        'XrTableCell2
        '
        Me.XrTableCell2.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell2.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_MENGEN_" &
                "SEL.MENGE")})
        Me.XrTableCell2.Name = "XrTableCell2"
        Me.XrTableCell2.StylePriority.UseBorders = False
        Me.XrTableCell2.StylePriority.UseTextAlignment = False
        Me.XrTableCell2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrTableCell2.Weight = 0.77538767943263646R
        '
        'XrTableCell3
        '
        Me.XrTableCell3.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell3.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_MENGEN_" &
                "SEL.KURZ")})
        Me.XrTableCell3.Name = "XrTableCell3"
        Me.XrTableCell3.StylePriority.UseBorders = False
        Me.XrTableCell3.Weight = 0.64960897567630189R
        '
        'xrtcMengenSelektion
        '
        Me.xrtcMengenSelektion.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.xrtcMengenSelektion.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_MENGEN_" &
                "SEL.SELEKTION_NG")})
        Me.xrtcMengenSelektion.Multiline = True
        Me.xrtcMengenSelektion.Name = "xrtcMengenSelektion"
        Me.xrtcMengenSelektion.StylePriority.UseBorders = False
        Me.xrtcMengenSelektion.Weight = 0.85110652494239359R
        '
        'rhbMengen
        '
        Me.rhbMengen.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel2})
        Me.rhbMengen.HeightF = 57.29167!
        Me.rhbMengen.Name = "rhbMengen"
        '
        'XrLabel2
        '
        Me.XrLabel2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel2.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.XrLabel2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 27.08333!)
        Me.XrLabel2.Name = "XrLabel2"
        Me.XrLabel2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel2.SizeF = New System.Drawing.SizeF(100.0!, 16.75!)
        Me.XrLabel2.StylePriority.UseBorders = False
        Me.XrLabel2.StylePriority.UseFont = False
        Me.XrLabel2.Text = "Positionen"
        '
        'ghbMengen
        '
        Me.ghbMengen.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable2})
        Me.ghbMengen.HeightF = 18.0!
        Me.ghbMengen.Name = "ghbMengen"
        Me.ghbMengen.RepeatEveryPage = True
        '
        'XrTable2
        '
        Me.XrTable2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTable2.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrTable2.Name = "XrTable2"
        Me.XrTable2.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow2})
        Me.XrTable2.SizeF = New System.Drawing.SizeF(699.0!, 18.0!)
        Me.XrTable2.StylePriority.UseBorders = False
        '
        'XrTableRow2
        '
        Me.XrTableRow2.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableRow2.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell4, Me.XrTableCell5, Me.XrTableCell6, Me.XrTableCell7})
        Me.XrTableRow2.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.XrTableRow2.Name = "XrTableRow2"
        Me.XrTableRow2.StylePriority.UseBorders = False
        Me.XrTableRow2.StylePriority.UseFont = False
        Me.XrTableRow2.Weight = 1.0R
        '
        'XrTableCell4
        '
        Me.XrTableCell4.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell4.Name = "XrTableCell4"
        Me.XrTableCell4.StylePriority.UseBorders = False
        Me.XrTableCell4.Text = "Pos. - Bezeichnung"
        Me.XrTableCell4.Weight = 0.7238968490841987R
        '
        'XrTableCell5
        '
        Me.XrTableCell5.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell5.Name = "XrTableCell5"
        Me.XrTableCell5.StylePriority.UseBorders = False
        Me.XrTableCell5.Text = "Pos. - Menge"
        Me.XrTableCell5.Weight = 0.7753877560157209R
        '
        'XrTableCell6
        '
        Me.XrTableCell6.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell6.Name = "XrTableCell6"
        Me.XrTableCell6.StylePriority.UseBorders = False
        Me.XrTableCell6.Text = "Pos. - Einheit"
        Me.XrTableCell6.Weight = 0.64960895587446346R
        '
        'XrTableCell7
        '
        Me.XrTableCell7.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell7.Name = "XrTableCell7"
        Me.XrTableCell7.StylePriority.UseBorders = False
        Me.XrTableCell7.Text = "Selektion"
        Me.XrTableCell7.Weight = 0.85110643902561691R
        '
        'TaWfp_REP_VERTRAG_MENGEN_SEL
        '
        Me.TaWfp_REP_VERTRAG_MENGEN_SEL.ClearBeforeFill = True
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageInfo2})
        Me.PageFooter.HeightF = 52.08333!
        Me.PageFooter.Name = "PageFooter"
        '
        'XrPageInfo2
        '
        Me.XrPageInfo2.LocationFloat = New DevExpress.Utils.PointFloat(532.2917!, 29.08331!)
        Me.XrPageInfo2.Name = "XrPageInfo2"
        Me.XrPageInfo2.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrPageInfo2.SizeF = New System.Drawing.SizeF(143.0127!, 23.0!)
        Me.XrPageInfo2.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrPageInfo2.TextFormatString = "Seite {0}/{1}"
        '
        'drbPreis
        '
        Me.drbPreis.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.dbPreis, Me.rhbPreis, Me.ghbPreis, Me.rfbPreis})
        Me.drbPreis.DataAdapter = Me.TaWfp_REP_VERTRAG_PREIS_SEL
        Me.drbPreis.DataMember = "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_PREIS_SEL"
        Me.drbPreis.DataSource = Me.DsVertrag_Selektionen1
        Me.drbPreis.Expanded = False
        Me.drbPreis.Level = 1
        Me.drbPreis.Name = "drbPreis"
        '
        'dbPreis
        '
        Me.dbPreis.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable4})
        Me.dbPreis.HeightF = 18.0!
        Me.dbPreis.Name = "dbPreis"
        '
        'XrTable4
        '
        Me.XrTable4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTable4.LocationFloat = New DevExpress.Utils.PointFloat(1.000023!, 0.0!)
        Me.XrTable4.Name = "XrTable4"
        Me.XrTable4.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow4})
        Me.XrTable4.SizeF = New System.Drawing.SizeF(699.0!, 18.0!)
        Me.XrTable4.StylePriority.UseBorders = False
        '
        'XrTableRow4
        '
        Me.XrTableRow4.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableRow4.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell13, Me.XrTableCell14, Me.XrTableCell15, Me.xrtcPreisSelektion})
        Me.XrTableRow4.Name = "XrTableRow4"
        Me.XrTableRow4.StylePriority.UseBorders = False
        Me.XrTableRow4.Weight = 1.0R
        '
        'XrTableCell13
        '
        Me.XrTableCell13.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell13.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_PREIS_SE" &
                "L.BEZEICHNUNG")})
        Me.XrTableCell13.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.XrTableCell13.Name = "XrTableCell13"
        Me.XrTableCell13.StylePriority.UseBorders = False
        Me.XrTableCell13.StylePriority.UseFont = False
        Me.XrTableCell13.Weight = 0.723896819948668R
        '
        'XrTableCell14
        '
        Me.XrTableCell14.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell14.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_PREIS_SE" &
                "L.PREIS")})
        Me.XrTableCell14.Name = "XrTableCell14"
        Me.XrTableCell14.StylePriority.UseBorders = False
        Me.XrTableCell14.StylePriority.UseTextAlignment = False
        Me.XrTableCell14.TextAlignment = DevExpress.XtraPrinting.TextAlignment.TopRight
        Me.XrTableCell14.Weight = 0.77538767943263646R
        '
        'XrTableCell15
        '
        Me.XrTableCell15.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell15.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_PREIS_SE" &
                "L.KURZ")})
        Me.XrTableCell15.Name = "XrTableCell15"
        Me.XrTableCell15.StylePriority.UseBorders = False
        Me.XrTableCell15.Weight = 0.64960897567630189R
        '
        'xrtcPreisSelektion
        '
        Me.xrtcPreisSelektion.Borders = CType(((DevExpress.XtraPrinting.BorderSide.Left Or DevExpress.XtraPrinting.BorderSide.Right) Or DevExpress.XtraPrinting.BorderSide.Bottom), DevExpress.XtraPrinting.BorderSide)
        Me.xrtcPreisSelektion.DataBindings.AddRange(New DevExpress.XtraReports.UI.XRBinding() {New DevExpress.XtraReports.UI.XRBinding("Text", Nothing, "wfp_REP_VERTRAG_KOPF_SEL.wfp_REP_VERTRAG_KOPF_SEL_wfp_REP_VERTRAG_PREIS_SE" &
                "L.SELEKTION_NG")})
        Me.xrtcPreisSelektion.Multiline = True
        Me.xrtcPreisSelektion.Name = "xrtcPreisSelektion"
        Me.xrtcPreisSelektion.StylePriority.UseBorders = False
        Me.xrtcPreisSelektion.Weight = 0.85110652494239359R
        '
        'rhbPreis
        '
        Me.rhbPreis.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrLabel1})
        Me.rhbPreis.HeightF = 59.375!
        Me.rhbPreis.Name = "rhbPreis"
        '
        'XrLabel1
        '
        Me.XrLabel1.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrLabel1.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.XrLabel1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 25.0!)
        Me.XrLabel1.Name = "XrLabel1"
        Me.XrLabel1.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, 100.0!)
        Me.XrLabel1.SizeF = New System.Drawing.SizeF(100.0!, 18.0!)
        Me.XrLabel1.StylePriority.UseBorders = False
        Me.XrLabel1.StylePriority.UseFont = False
        Me.XrLabel1.Text = "Preise"
        '
        'ghbPreis
        '
        Me.ghbPreis.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrTable3})
        Me.ghbPreis.HeightF = 18.0!
        Me.ghbPreis.Name = "ghbPreis"
        Me.ghbPreis.RepeatEveryPage = True
        '
        'XrTable3
        '
        Me.XrTable3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTable3.LocationFloat = New DevExpress.Utils.PointFloat(1.000023!, 0.0!)
        Me.XrTable3.Name = "XrTable3"
        Me.XrTable3.Rows.AddRange(New DevExpress.XtraReports.UI.XRTableRow() {Me.XrTableRow3})
        Me.XrTable3.SizeF = New System.Drawing.SizeF(699.0!, 18.0!)
        Me.XrTable3.StylePriority.UseBorders = False
        '
        'XrTableRow3
        '
        Me.XrTableRow3.Borders = DevExpress.XtraPrinting.BorderSide.None
        Me.XrTableRow3.Cells.AddRange(New DevExpress.XtraReports.UI.XRTableCell() {Me.XrTableCell9, Me.XrTableCell10, Me.XrTableCell11, Me.XrTableCell12})
        Me.XrTableRow3.Font = New DevExpress.Drawing.DXFont("Arial", 9.75!, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXGraphicsUnit.Point, New DevExpress.Drawing.DXFontAdditionalProperty() {New DevExpress.Drawing.DXFontAdditionalProperty("GdiCharSet", CType(238, Byte))})
        Me.XrTableRow3.Name = "XrTableRow3"
        Me.XrTableRow3.StylePriority.UseBorders = False
        Me.XrTableRow3.StylePriority.UseFont = False
        Me.XrTableRow3.Weight = 1.0R
        '
        'XrTableCell9
        '
        Me.XrTableCell9.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell9.Name = "XrTableCell9"
        Me.XrTableCell9.StylePriority.UseBorders = False
        Me.XrTableCell9.Text = "Preis - Bezeichnung"
        Me.XrTableCell9.Weight = 0.7238968490841987R
        '
        'XrTableCell10
        '
        Me.XrTableCell10.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell10.Name = "XrTableCell10"
        Me.XrTableCell10.StylePriority.UseBorders = False
        Me.XrTableCell10.Text = "Preis  - Preis"
        Me.XrTableCell10.Weight = 0.7753877560157209R
        '
        'XrTableCell11
        '
        Me.XrTableCell11.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell11.Name = "XrTableCell11"
        Me.XrTableCell11.StylePriority.UseBorders = False
        Me.XrTableCell11.Text = "Preis  - Einheit"
        Me.XrTableCell11.Weight = 0.64960895587446346R
        '
        'XrTableCell12
        '
        Me.XrTableCell12.Borders = CType((((DevExpress.XtraPrinting.BorderSide.Top Or DevExpress.XtraPrinting.BorderSide.Bottom) Or DevExpress.XtraPrinting.BorderSide.Left) Or DevExpress.XtraPrinting.BorderSide.Right), DevExpress.XtraPrinting.BorderSide)
        Me.XrTableCell12.Name = "XrTableCell12"
        Me.XrTableCell12.StylePriority.UseBorders = False
        Me.XrTableCell12.Text = "Selektion"
        Me.XrTableCell12.Weight = 0.85110643902561691R
        '
        'rfbPreis
        '
        Me.rfbPreis.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.XrPageBreak1})
        Me.rfbPreis.HeightF = 2.0!
        Me.rfbPreis.Name = "rfbPreis"
        '
        'XrPageBreak1
        '
        Me.XrPageBreak1.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, 0.0!)
        Me.XrPageBreak1.Name = "XrPageBreak1"
        '
        'TaWfp_REP_VERTRAG_PREIS_SEL
        '
        Me.TaWfp_REP_VERTRAG_PREIS_SEL.ClearBeforeFill = True
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New DevExpress.XtraReports.UI.XRControl() {Me.xrtZustext2})
        Me.ReportFooter.HeightF = 43.75!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'xrtZustext2
        '
        Me.xrtZustext2.CanShrink = True
        Me.xrtZustext2.Font = New DevExpress.Drawing.DXFont("Times New Roman", 9.75!)
        Me.xrtZustext2.LocationFloat = New DevExpress.Utils.PointFloat(1.000023!, 9.999974!)
        Me.xrtZustext2.Name = "xrtZustext2"
        Me.xrtZustext2.SerializableRtfString = resources.GetString("xrtZustext2.SerializableRtfString")
        Me.xrtZustext2.SizeF = New System.Drawing.SizeF(698.0!, 23.0!)
        '
        'TaWfp_REP_ADR_Mandant_SEL
        '
        Me.TaWfp_REP_ADR_Mandant_SEL.ClearBeforeFill = True
        '
        'TaCust_wfp_REP_VERTRAG_KOPF_SEL
        '
        Me.TaCust_wfp_REP_VERTRAG_KOPF_SEL.ClearBeforeFill = True
        '
        'TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL
        '
        Me.TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL.ClearBeforeFill = True
        '
        'TaWfp_REP_VERTRAG_ABSCHLAG_SEL
        '
        Me.TaWfp_REP_VERTRAG_ABSCHLAG_SEL.ClearBeforeFill = True
        '
        'TaWfp_REP_VERTRAG_WAREN_SEL
        '
        Me.TaWfp_REP_VERTRAG_WAREN_SEL.ClearBeforeFill = True
        '
        'TaWfp_REP_VERTRAG_ZERT_SEL
        '
        Me.TaWfp_REP_VERTRAG_ZERT_SEL.ClearBeforeFill = True
        '
        'TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL
        '
        Me.TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL.ClearBeforeFill = True
        '
        'TaWfp_REP_ADR_KUNDE_SEL
        '
        Me.TaWfp_REP_ADR_KUNDE_SEL.ClearBeforeFill = True
        '
        'TaCust_wfp_REP_VERTRAG_MENGEN_SEL
        '
        Me.TaCust_wfp_REP_VERTRAG_MENGEN_SEL.ClearBeforeFill = True
        '
        'R_Vertrag_Selektionen
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.dbKopf, Me.TopMargin, Me.BottomMargin, Me.drbMengen, Me.PageFooter, Me.drbPreis, Me.ReportFooter})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.DsVertrag_Selektionen1})
        Me.DataAdapter = Me.TaWfp_REP_VERTRAG_KOPF_SEL
        Me.DataMember = "wfp_REP_VERTRAG_KOPF_SEL"
        Me.DataSource = Me.DsVertrag_Selektionen1
        Me.Margins = New DevExpress.Drawing.DXMargins(83.0!, 67.0!, 149.0!, 47.0!)
        Me.ScriptLanguage = DevExpress.XtraReports.ScriptLanguage.VisualBasic
        Me.Version = "22.1"
        CType(Me.xrtZustext1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsVertrag_Selektionen1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XrTable3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.xrtZustext2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents dbKopf As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents DsVertrag_Selektionen1 As dsVertrag_Selektionen
    Friend WithEvents TaWfp_REP_VERTRAG_KOPF_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_KOPF_SEL

    Friend WithEvents drbMengen As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents dbMengen As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents PageFooter As DevExpress.XtraReports.UI.PageFooterBand
    Friend WithEvents rhbMengen As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents ghbMengen As DevExpress.XtraReports.UI.GroupHeaderBand
    Private WithEvents xrpbLogo As DevExpress.XtraReports.UI.XRPictureBox
    Friend WithEvents xrlMandantName As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlMandantAdress As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlMandantORT As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLine3 As DevExpress.XtraReports.UI.XRLine
    Friend WithEvents xrlNUMMER As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlVertragsdatum As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlKundeNAME As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlKundeSTRASSE As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlKundeORT As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlKundeFIX As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents xrlVertragsdatumFIX As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrLabel2 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents XrTable2 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow2 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell4 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell5 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell6 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell7 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable1 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow1 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell1 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell2 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell3 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents xrtcMengenSelektion As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageInfo2 As DevExpress.XtraReports.UI.XRPageInfo
    Friend WithEvents drbPreis As DevExpress.XtraReports.UI.DetailReportBand
    Friend WithEvents dbPreis As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents XrLabel1 As DevExpress.XtraReports.UI.XRLabel
    Friend WithEvents rhbPreis As DevExpress.XtraReports.UI.ReportHeaderBand
    Friend WithEvents ghbPreis As DevExpress.XtraReports.UI.GroupHeaderBand
    Friend WithEvents rfbPreis As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents XrTable3 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow3 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell9 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell10 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell11 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell12 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTable4 As DevExpress.XtraReports.UI.XRTable
    Friend WithEvents XrTableRow4 As DevExpress.XtraReports.UI.XRTableRow
    Friend WithEvents XrTableCell13 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell14 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrTableCell15 As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents xrtcPreisSelektion As DevExpress.XtraReports.UI.XRTableCell
    Friend WithEvents XrPageBreak1 As DevExpress.XtraReports.UI.XRPageBreak
    Friend WithEvents TaWfp_REP_VERTRAG_MENGEN_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_MENGEN_SEL
    Friend WithEvents TaWfp_REP_VERTRAG_PREIS_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_PREIS_SEL
    Friend WithEvents xrtZustext1 As DevExpress.XtraReports.UI.XRRichText
    Friend WithEvents ReportFooter As DevExpress.XtraReports.UI.ReportFooterBand
    Friend WithEvents xrtZustext2 As DevExpress.XtraReports.UI.XRRichText
    Friend WithEvents TaWfp_REP_ADR_Mandant_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_ADR_Mandant_SEL
    Friend WithEvents TaCust_wfp_REP_VERTRAG_KOPF_SEL As dsVertrag_SelektionenTableAdapters.taCust_wfp_REP_VERTRAG_KOPF_SEL
    Friend WithEvents TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL As dsVertrag_SelektionenTableAdapters.taCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL
    Friend WithEvents TaWfp_REP_VERTRAG_ABSCHLAG_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_ABSCHLAG_SEL
    Friend WithEvents TaWfp_REP_VERTRAG_WAREN_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_WAREN_SEL
    Friend WithEvents TaWfp_REP_VERTRAG_ZERT_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_ZERT_SEL
    Friend WithEvents TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_VERTRAG_ZUGEORDNETE_SEL
    Friend WithEvents TaWfp_REP_ADR_KUNDE_SEL As dsVertrag_SelektionenTableAdapters.taWfp_REP_ADR_KUNDE_SEL
    Friend WithEvents TaCust_wfp_REP_VERTRAG_MENGEN_SEL As dsVertrag_SelektionenTableAdapters.taCust_wfp_REP_VERTRAG_MENGEN_SEL
End Class
