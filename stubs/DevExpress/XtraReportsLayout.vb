' Stand-in for the DevExpress report layout files (DevExpress, not served by any registry). XtraReport.LoadLayout
' and SaveLayout read and write the stand-in's own plain .repx format (not the vendor's):
'
' <Report Name="..." DisplayName="..." PaperKind="A4" Landscape="false" Margins="left,right,top,bottom"
'         Font="Arial,9.75" DataMember="query">                 sizes in hundredths of an inch; all optional
'   <Parameter Name="pID" Type="Int32" Value="0" Description="..." Visible="false" MultiValue="false" />
'   <DataSource Name="..." ConnectionName="..." ConnectionString="...">   (no ConnectionString: set by the code)
'     <Query Name="query"><Sql>SELECT ... WHERE ID_ACL = @pID_ACL</Sql>
'       <Parameter Name="ID" Value="?pID" /></Query>   @name takes the report parameter of that name, unless a
'                                                    Parameter maps it ("?param" or a constant)
'     <Relation Master="Kopf" Detail="Pos" MasterColumn="ID" DetailColumn="ID_KOPF" />  (relation "KopfPos": a
'                                                    DetailReport with DataMember="Kopf.KopfPos" prints a Kopf row's Pos rows)
'   </DataSource>
'   <TopMargin|PageHeader|ReportHeader|GroupHeader|Detail|ReportFooter|PageFooter|BottomMargin Height="50"
'       PageBreak="AfterBand" RepeatEveryPage="true">
'     controls: <Label X="0" Y="0" Width="300" Height="20" Text="[NAME] [VORNAME]" Format="{0:N2}" Font="Arial,10,Bold"
'                 TextAlignment="MiddleRight" Borders="Top, Bottom" BorderWidth="1" BorderDashStyle="Dot" Padding="2,2,0,0"
'                 CanGrow="true" CanShrink="false" WordWrap="true" Multiline="true" ForeColor="#000000" BackColor="#E0E0E0"
'                 Binding="table.COLUMN" BindingFormat="{0:dd.MM.yyyy}" />
'               <Table X Y Width Height><Row Weight="1"><Cell Weight="2" Text="[X]" ... /></Row></Table>
'               <Line X Y Width Height LineWidth="1" LineDirection="Horizontal" />   <PageBreak Y="..." />
'               <PageInfo X Y Width Height Format="Seite {0} von {1}" PageInfo="NumberOfTotal" />
'               <Picture X Y Width Height Sizing="ZoomImage" Image="base64 of the image file" Url="path" />
'               <RichText X Y Width Height Rtf="{\rtf1 ...}" />
'   </Detail>
'   <DetailReport DataMember="query.relation" Level="0"> (bands as above, nested) </DetailReport>
' </Report>
' Text placeholders ([FIELD], [FIELD:format], [?param], [Sum(FIELD)] ...) are described in XtraReportsDocument.vb.
Imports System.Globalization
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting

Namespace DevExpress.XtraReports.UI

    Partial Public Class XtraReport

        ''' <summary>
        ''' The file name is passed through Configuration.Settings.ResolvePath before it is opened,
        ''' and the full path is kept in LayoutPath afterwards; DevExpress's own LoadLayout opens
        ''' the file name it is given.
        ''' </summary>
        Public Sub LoadLayout(fileName As String)
            Dim path As String = Configuration.Settings.ResolvePath(fileName)
            Using fs As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
                LoadLayout(fs)
            End Using
            LayoutPath = IO.Path.GetFullPath(path)
        End Sub

        Public Sub LoadLayout(stream As IO.Stream)
            RepxFormat.Read(Me, XDocument.Load(stream).Root)
            document = Nothing
        End Sub

        ''' <summary>
        ''' As with loading, the name goes through Configuration.Settings.ResolvePath first. Only
        ''' the properties that Write emits are saved, whereas a DevExpress SaveLayout serializes
        ''' the whole report definition.
        ''' </summary>
        Public Sub SaveLayout(fileName As String)
            Dim path As String = Configuration.Settings.ResolvePath(fileName)
            Using fs As New IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write)
                SaveLayout(fs)
            End Using
            LayoutPath = IO.Path.GetFullPath(path)
        End Sub

        Public Sub SaveLayout(stream As IO.Stream)
            Call New XDocument(RepxFormat.Write(Me)).Save(stream)
        End Sub
    End Class

    Friend Module RepxFormat
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Private ReadOnly BandTypes As New Dictionary(Of String, Type) From {
            {"TopMargin", GetType(TopMarginBand)}, {"BottomMargin", GetType(BottomMarginBand)}, {"PageHeader", GetType(PageHeaderBand)},
            {"PageFooter", GetType(PageFooterBand)}, {"ReportHeader", GetType(ReportHeaderBand)}, {"ReportFooter", GetType(ReportFooterBand)},
            {"GroupHeader", GetType(GroupHeaderBand)}, {"Detail", GetType(DetailBand)}, {"DetailReport", GetType(DetailReportBand)}}

        ' Order matters for writing: derived types before their bases.
        Private ReadOnly ControlTypes As New List(Of KeyValuePair(Of String, Type)) From {
            New KeyValuePair(Of String, Type)("PageInfo", GetType(XRPageInfo)), New KeyValuePair(Of String, Type)("RichText", GetType(XRRichText)),
            New KeyValuePair(Of String, Type)("Cell", GetType(XRTableCell)), New KeyValuePair(Of String, Type)("Label", GetType(XRLabel)),
            New KeyValuePair(Of String, Type)("Table", GetType(XRTable)), New KeyValuePair(Of String, Type)("Row", GetType(XRTableRow)),
            New KeyValuePair(Of String, Type)("Line", GetType(XRLine)), New KeyValuePair(Of String, Type)("PageBreak", GetType(XRPageBreak)),
            New KeyValuePair(Of String, Type)("Picture", GetType(XRPictureBox))}

        Private ReadOnly TypeNames As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase) From {
            {"String", GetType(String)}, {"Int32", GetType(Integer)}, {"Int64", GetType(Long)}, {"Int16", GetType(Short)},
            {"Decimal", GetType(Decimal)}, {"Double", GetType(Double)}, {"Boolean", GetType(Boolean)}, {"DateTime", GetType(Date)},
            {"Guid", GetType(Guid)}}

        ' ---- reading ----

        Private Function Attr(el As XElement, name As String) As String
            Dim a As XAttribute = el.Attribute(name)
            Return If(a Is Nothing, Nothing, a.Value)
        End Function

        Private Function Num(el As XElement, name As String, fallback As Single) As Single
            Dim s As String = Attr(el, name)
            Return If(s Is Nothing, fallback, Single.Parse(s, Inv))
        End Function

        Private Function Bool(el As XElement, name As String, fallback As Boolean) As Boolean
            Dim s As String = Attr(el, name)
            Return If(s Is Nothing, fallback, Boolean.Parse(s))
        End Function

        Private Function EnumOf(Of T As Structure)(s As String) As T
            Return CType([Enum].Parse(GetType(T), s, True), T)
        End Function

        Private Function ColorOf(s As String) As Color
            Return ColorTranslator.FromHtml(s)
        End Function

        ''' <summary>Replaces the report's bands, data source queries and page setup with the file's; parameters and
        ''' the SqlDataSource object already on the report are kept and updated (so code holding them still works).</summary>
        Public Sub Read(r As XtraReport, root As XElement)
            If root.Name.LocalName <> "Report" Then Throw New FormatException("Not a report layout of the stand-in format (root element must be <Report>).")
            If Attr(root, "Name") IsNot Nothing Then r.Name = Attr(root, "Name")
            If Attr(root, "DisplayName") IsNot Nothing Then r.DisplayName = Attr(root, "DisplayName")
            If Attr(root, "PaperKind") IsNot Nothing Then r.PaperKind = EnumOf(Of Printing.DXPaperKind)(Attr(root, "PaperKind"))
            If Attr(root, "PageWidth") IsNot Nothing Then r.PageWidth = CInt(Num(root, "PageWidth", 827))
            If Attr(root, "PageHeight") IsNot Nothing Then r.PageHeight = CInt(Num(root, "PageHeight", 1169))
            r.Landscape = Bool(root, "Landscape", r.Landscape)
            If Attr(root, "Margins") IsNot Nothing Then
                Dim m As Single() = Attr(root, "Margins").Split(","c).Select(Function(s) Single.Parse(s.Trim(), Inv)).ToArray()
                r.Margins = New DXMargins(m(0), m(1), m(2), m(3))
            End If
            If Attr(root, "Font") IsNot Nothing Then r.Font = DXFont.Parse(Attr(root, "Font"))

            For Each pe As XElement In root.Elements("Parameter")
                Dim p As Parameters.Parameter = r.Parameters(Attr(pe, "Name"))
                If p Is Nothing Then
                    p = New Parameters.Parameter With {.Name = Attr(pe, "Name")}
                    r.Parameters.Add(p)
                End If
                If Attr(pe, "Type") IsNot Nothing Then p.Type = If(TypeNames.ContainsKey(Attr(pe, "Type")), TypeNames(Attr(pe, "Type")), Type.GetType(Attr(pe, "Type"), True))
                If Attr(pe, "Value") IsNot Nothing Then p.ValueInfo = Attr(pe, "Value")
                If Attr(pe, "Description") IsNot Nothing Then p.Description = Attr(pe, "Description")
                p.Visible = Bool(pe, "Visible", p.Visible)
                p.MultiValue = Bool(pe, "MultiValue", p.MultiValue)
                p.AllowNull = Bool(pe, "AllowNull", p.AllowNull)
            Next

            Dim dse As XElement = root.Element("DataSource")
            If dse IsNot Nothing Then
                Dim sds As SqlDataSource = If(TryCast(r.DataSource, SqlDataSource), New SqlDataSource())
                If Attr(dse, "Name") IsNot Nothing Then sds.Name = Attr(dse, "Name")
                If Attr(dse, "ConnectionName") IsNot Nothing Then sds.ConnectionName = Attr(dse, "ConnectionName")
                sds.LayoutConnectionString = Attr(dse, "ConnectionString")
                If Attr(dse, "ConnectionString") IsNot Nothing Then
                    sds.ConnectionParameters = New CustomStringConnectionParameters(Attr(dse, "ConnectionString"))
                ElseIf sds.ConnectionParameters Is Nothing Then
                    sds.ConnectionParameters = New CustomStringConnectionParameters()
                End If
                sds.Queries.Clear()
                For Each qe As XElement In dse.Elements("Query")
                    Dim q As New CustomSqlQuery(Attr(qe, "Name"), If(qe.Element("Sql")?.Value, ""))
                    For Each pe As XElement In qe.Elements("Parameter")
                        Dim t As Type = If(Attr(pe, "Type") Is Nothing, GetType(String), TypeNames(Attr(pe, "Type")))
                        q.Parameters.Add(New QueryParameter(Attr(pe, "Name"), t, Attr(pe, "Value")))
                    Next
                    sds.Queries.Add(q)
                Next
                sds.Relations.Clear()
                For Each re As XElement In dse.Elements("Relation")
                    sds.Relations.Add(New MasterDetailInfo(Attr(re, "Master"), Attr(re, "Detail"), Attr(re, "MasterColumn"), Attr(re, "DetailColumn")))
                Next
                r.DataSource = sds
                r.DataMember = If(Attr(root, "DataMember"), If(sds.Queries.Count > 0, sds.Queries(0).Name, ""))
            ElseIf Attr(root, "DataMember") IsNot Nothing Then
                r.DataMember = Attr(root, "DataMember")
            End If

            r.Bands.Clear()
            ReadBands(r, root)
        End Sub

        Private Sub ReadBands(container As XtraReportBase, el As XElement)
            For Each be As XElement In el.Elements().Where(Function(x) BandTypes.ContainsKey(x.Name.LocalName))
                Dim band As Band = CType(Activator.CreateInstance(BandTypes(be.Name.LocalName)), Band)
                ReadCommon(band, be)
                band.HeightF = Num(be, "Height", band.HeightF)
                If Attr(be, "PageBreak") IsNot Nothing Then band.PageBreak = EnumOf(Of PageBreak)(Attr(be, "PageBreak"))
                If TypeOf band Is GroupHeaderBand Then CType(band, GroupHeaderBand).RepeatEveryPage = Bool(be, "RepeatEveryPage", False)
                container.Bands.Add(band)
                If TypeOf band Is DetailReportBand Then
                    Dim dr As DetailReportBand = CType(band, DetailReportBand)
                    dr.DataMember = If(Attr(be, "DataMember"), "")
                    dr.Level = CInt(Num(be, "Level", 0))
                    ReadBands(dr, be)
                Else
                    ReadControls(band.Controls, be)
                End If
            Next
        End Sub

        Private Sub ReadControls(target As XRControlCollection, el As XElement)
            For Each ce As XElement In el.Elements()
                Dim kv = ControlTypes.FirstOrDefault(Function(x) x.Key = ce.Name.LocalName)
                ' Only the nine control names in ControlTypes are accepted, and Row and Cell are
                ' accepted only inside a Table. Any other element under a band raises a
                ' FormatException. DevExpress layouts can also hold controls such as check boxes,
                ' barcodes, charts or subreports, and none of these can be read by this stub.
                If kv.Value Is Nothing OrElse kv.Key = "Row" OrElse kv.Key = "Cell" Then Throw New FormatException("Unknown control <" & ce.Name.LocalName & "> in a band.")
                Dim c As XRControl = CType(Activator.CreateInstance(kv.Value), XRControl)
                ReadControl(c, ce)
                target.Add(c)
            Next
        End Sub

        Private Sub ReadCommon(c As XRControl, el As XElement)
            If Attr(el, "Name") IsNot Nothing Then c.Name = Attr(el, "Name")
            c.Visible = Bool(el, "Visible", True)
            If Attr(el, "Font") IsNot Nothing Then c.Font = DXFont.Parse(Attr(el, "Font"))
            If Attr(el, "TextAlignment") IsNot Nothing Then c.TextAlignment = EnumOf(Of TextAlignment)(Attr(el, "TextAlignment"))
            If Attr(el, "Padding") IsNot Nothing Then c.Padding = PaddingInfo.Parse(Attr(el, "Padding"))
            If Attr(el, "Borders") IsNot Nothing Then c.Borders = EnumOf(Of BorderSide)(Attr(el, "Borders"))
            If Attr(el, "BorderWidth") IsNot Nothing Then c.BorderWidth = Num(el, "BorderWidth", 1)
            If Attr(el, "BorderDashStyle") IsNot Nothing Then c.BorderDashStyle = EnumOf(Of BorderDashStyle)(Attr(el, "BorderDashStyle"))
            If Attr(el, "BorderColor") IsNot Nothing Then c.BorderColor = ColorOf(Attr(el, "BorderColor"))
            If Attr(el, "ForeColor") IsNot Nothing Then c.ForeColor = ColorOf(Attr(el, "ForeColor"))
            If Attr(el, "BackColor") IsNot Nothing Then c.BackColor = ColorOf(Attr(el, "BackColor"))
        End Sub

        Private Sub ReadControl(c As XRControl, el As XElement)
            ReadCommon(c, el)
            c.LeftF = Num(el, "X", 0)
            c.TopF = Num(el, "Y", 0)
            c.WidthF = Num(el, "Width", c.WidthF)
            c.HeightF = Num(el, "Height", c.HeightF)
            If Attr(el, "Text") IsNot Nothing Then c.Text = Attr(el, "Text")
            c.CanGrow = Bool(el, "CanGrow", c.CanGrow)
            c.CanShrink = Bool(el, "CanShrink", c.CanShrink)
            c.WordWrap = Bool(el, "WordWrap", c.WordWrap)
            If Attr(el, "Binding") IsNot Nothing Then c.DataBindings.Add(New XRBinding("Text", Nothing, Attr(el, "Binding"), If(Attr(el, "BindingFormat"), "")))
            Dim lbl As XRLabel = TryCast(c, XRLabel)
            If lbl IsNot Nothing Then
                lbl.Multiline = Bool(el, "Multiline", lbl.Multiline)
                If Attr(el, "Format") IsNot Nothing Then lbl.TextFormatString = Attr(el, "Format")
            End If
            If TypeOf c Is XRTableCell Then CType(c, XRTableCell).Weight = Num(el, "Weight", 1)
            If TypeOf c Is XRPageInfo AndAlso Attr(el, "PageInfo") IsNot Nothing Then CType(c, XRPageInfo).PageInfo = EnumOf(Of PageInfo)(Attr(el, "PageInfo"))
            If TypeOf c Is XRRichText AndAlso Attr(el, "Rtf") IsNot Nothing Then CType(c, XRRichText).Rtf = Attr(el, "Rtf")
            If TypeOf c Is XRLine Then
                CType(c, XRLine).LineWidth = Num(el, "LineWidth", 1)
                If Attr(el, "LineDirection") IsNot Nothing Then CType(c, XRLine).LineDirection = EnumOf(Of LineDirection)(Attr(el, "LineDirection"))
            End If
            If TypeOf c Is XRPictureBox Then
                Dim pb As XRPictureBox = CType(c, XRPictureBox)
                If Attr(el, "Image") IsNot Nothing Then pb.ImageSource = New XtraPrinting.Drawing.ImageSource("img", Attr(el, "Image"))
                If Attr(el, "Url") IsNot Nothing Then pb.ImageUrl = Attr(el, "Url")
                If Attr(el, "Sizing") IsNot Nothing Then pb.Sizing = EnumOf(Of ImageSizeMode)(Attr(el, "Sizing"))
            End If
            If TypeOf c Is XRTable Then
                For Each re As XElement In el.Elements("Row")
                    Dim row As New XRTableRow()
                    ReadCommon(row, re)
                    row.Weight = Num(re, "Weight", 1)
                    row.HeightF = Num(re, "Height", row.HeightF)
                    For Each ce As XElement In re.Elements("Cell")
                        Dim cell As New XRTableCell()
                        ReadControl(cell, ce)
                        row.Cells.Add(cell)
                    Next
                    CType(c, XRTable).Rows.Add(row)
                Next
            End If
        End Sub

        ' ---- writing ----

        Private Function F(v As Single) As String
            Return v.ToString("0.###", Inv)
        End Function

        Private Function Html(c As Color) As String
            Return If(c.IsNamedColor, c.Name, String.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B))
        End Function

        Public Function Write(r As XtraReport) As XElement
            Dim root As New XElement("Report", New XAttribute("Name", If(r.Name, "")))
            If r.DisplayName <> "" Then root.Add(New XAttribute("DisplayName", r.DisplayName))
            root.Add(New XAttribute("PaperKind", r.PaperKind.ToString()))
            If r.PaperKind = Printing.DXPaperKind.Custom Then root.Add(New XAttribute("PageWidth", r.PageWidth), New XAttribute("PageHeight", r.PageHeight))
            If r.Landscape Then root.Add(New XAttribute("Landscape", "true"))
            root.Add(New XAttribute("Margins", r.Margins.ToString()), New XAttribute("Font", r.Font.ToString()))
            If r.DataMember <> "" Then root.Add(New XAttribute("DataMember", r.DataMember))
            For Each p As Parameters.Parameter In r.Parameters
                Dim pe As New XElement("Parameter", New XAttribute("Name", If(p.Name, "")))
                Dim tn As String = TypeNames.FirstOrDefault(Function(x) x.Value Is p.Type).Key
                pe.Add(New XAttribute("Type", If(tn, p.Type.FullName)))
                If p.Value IsNot Nothing AndAlso Not TypeOf p.Value Is IEnumerable OrElse TypeOf p.Value Is String Then
                    pe.Add(New XAttribute("Value", Convert.ToString(p.Value, Inv)))
                ElseIf p.ValueInfo IsNot Nothing Then
                    pe.Add(New XAttribute("Value", p.ValueInfo))
                End If
                If p.Description <> "" Then pe.Add(New XAttribute("Description", p.Description))
                If Not p.Visible Then pe.Add(New XAttribute("Visible", "false"))
                If p.MultiValue Then pe.Add(New XAttribute("MultiValue", "true"))
                If p.AllowNull Then pe.Add(New XAttribute("AllowNull", "true"))
                root.Add(pe)
            Next
            Dim sds As SqlDataSource = TryCast(r.DataSource, SqlDataSource)
            If sds IsNot Nothing Then
                Dim dse As New XElement("DataSource")
                If sds.Name <> "" Then dse.Add(New XAttribute("Name", sds.Name))
                If sds.ConnectionName <> "" Then dse.Add(New XAttribute("ConnectionName", sds.ConnectionName))
                If sds.LayoutConnectionString IsNot Nothing Then dse.Add(New XAttribute("ConnectionString", sds.LayoutConnectionString))
                For Each q As CustomSqlQuery In sds.Queries
                    Dim qe As New XElement("Query", New XAttribute("Name", If(q.Name, "")), New XElement("Sql", q.Sql))
                    For Each qp As QueryParameter In q.Parameters
                        qe.Add(New XElement("Parameter", New XAttribute("Name", qp.Name), New XAttribute("Value", Convert.ToString(qp.Value, Inv))))
                    Next
                    dse.Add(qe)
                Next
                For Each rel As MasterDetailInfo In sds.Relations
                    dse.Add(New XElement("Relation", New XAttribute("Master", rel.MasterQueryName), New XAttribute("Detail", rel.DetailQueryName),
                                         New XAttribute("MasterColumn", rel.MasterKeyColumn), New XAttribute("DetailColumn", rel.DetailKeyColumn)))
                Next
                root.Add(dse)
            End If
            WriteBands(r, root)
            Return root
        End Function

        Private Sub WriteBands(container As XtraReportBase, el As XElement)
            For Each band As Band In container.Bands
                Dim be As New XElement(BandTypes.First(Function(x) x.Value Is band.GetType() OrElse band.GetType().IsSubclassOf(x.Value)).Key)
                WriteCommon(band, be)
                be.Add(New XAttribute("Height", F(band.HeightF)))
                If band.PageBreak <> PageBreak.None Then be.Add(New XAttribute("PageBreak", band.PageBreak.ToString()))
                If TypeOf band Is GroupHeaderBand AndAlso CType(band, GroupHeaderBand).RepeatEveryPage Then be.Add(New XAttribute("RepeatEveryPage", "true"))
                If TypeOf band Is DetailReportBand Then
                    Dim dr As DetailReportBand = CType(band, DetailReportBand)
                    If dr.DataMember <> "" Then be.Add(New XAttribute("DataMember", dr.DataMember))
                    If dr.Level <> 0 Then be.Add(New XAttribute("Level", dr.Level))
                    WriteBands(dr, be)
                Else
                    For Each c As XRControl In band.Controls
                        be.Add(WriteControl(c))
                    Next
                End If
                el.Add(be)
            Next
        End Sub

        Private Sub WriteCommon(c As XRControl, el As XElement)
            If c.Name <> "" Then el.Add(New XAttribute("Name", c.Name))
            If Not c.Visible Then el.Add(New XAttribute("Visible", "false"))
            If c._font IsNot Nothing Then el.Add(New XAttribute("Font", c._font.ToString()))
            If c._textAlignment.HasValue Then el.Add(New XAttribute("TextAlignment", c._textAlignment.Value.ToString()))
            If c._padding.HasValue Then el.Add(New XAttribute("Padding", c._padding.Value.ToString()))
            If c._borders.HasValue Then el.Add(New XAttribute("Borders", c._borders.Value.ToString()))
            If c._borderWidth.HasValue Then el.Add(New XAttribute("BorderWidth", F(c._borderWidth.Value)))
            If c._borderDashStyle.HasValue Then el.Add(New XAttribute("BorderDashStyle", c._borderDashStyle.Value.ToString()))
            If c._borderColor.HasValue Then el.Add(New XAttribute("BorderColor", Html(c._borderColor.Value)))
            If c._foreColor.HasValue Then el.Add(New XAttribute("ForeColor", Html(c._foreColor.Value)))
            If Not c.BackColor.IsEmpty Then el.Add(New XAttribute("BackColor", Html(c.BackColor)))
        End Sub

        Private Function WriteControl(c As XRControl) As XElement
            Dim el As New XElement(ControlTypes.First(Function(x) x.Value.IsInstanceOfType(c)).Key)
            WriteCommon(c, el)
            If Not TypeOf c Is XRTableCell Then
                el.Add(New XAttribute("X", F(c.LeftF)), New XAttribute("Y", F(c.TopF)), New XAttribute("Width", F(c.WidthF)), New XAttribute("Height", F(c.HeightF)))
            Else
                el.Add(New XAttribute("Weight", F(CSng(CType(c, XRTableCell).Weight))))
            End If
            If TypeOf c Is XRRichText Then
                If Not String.IsNullOrEmpty(CType(c, XRRichText).Rtf) Then el.Add(New XAttribute("Rtf", CType(c, XRRichText).Rtf))
            ElseIf c.Text <> "" Then
                el.Add(New XAttribute("Text", c.Text))
            End If
            If Not c.CanGrow Then el.Add(New XAttribute("CanGrow", "false"))
            If c.CanShrink Then el.Add(New XAttribute("CanShrink", "true"))
            If Not c.WordWrap Then el.Add(New XAttribute("WordWrap", "false"))
            Dim b As XRBinding = c.DataBindings("Text")
            If b IsNot Nothing Then
                el.Add(New XAttribute("Binding", b.DataMember))
                If b.FormatString <> "" Then el.Add(New XAttribute("BindingFormat", b.FormatString))
            End If
            Dim lbl As XRLabel = TryCast(c, XRLabel)
            If lbl IsNot Nothing Then
                If lbl.Multiline Then el.Add(New XAttribute("Multiline", "true"))
                If lbl.TextFormatString <> "" Then el.Add(New XAttribute("Format", lbl.TextFormatString))
            End If
            If TypeOf c Is XRPageInfo Then el.Add(New XAttribute("PageInfo", CType(c, XRPageInfo).PageInfo.ToString()))
            If TypeOf c Is XRLine Then
                el.Add(New XAttribute("LineWidth", F(CType(c, XRLine).LineWidth)))
                If CType(c, XRLine).LineDirection <> LineDirection.Horizontal Then el.Add(New XAttribute("LineDirection", CType(c, XRLine).LineDirection.ToString()))
            End If
            If TypeOf c Is XRPictureBox Then
                Dim pb As XRPictureBox = CType(c, XRPictureBox)
                If pb.ImageSource IsNot Nothing Then el.Add(New XAttribute("Image", Convert.ToBase64String(pb.ImageSource.Bytes)))
                If pb.ImageUrl <> "" Then el.Add(New XAttribute("Url", pb.ImageUrl))
                el.Add(New XAttribute("Sizing", pb.Sizing.ToString()))
            End If
            If TypeOf c Is XRTable Then
                For Each row As XRTableRow In CType(c, XRTable).Rows
                    Dim re As New XElement("Row")
                    WriteCommon(row, re)
                    re.Add(New XAttribute("Weight", F(CSng(row.Weight))))
                    For Each cell As XRTableCell In row.Cells
                        re.Add(WriteControl(cell))
                    Next
                    el.Add(re)
                Next
            End If
            Return el
        End Function
    End Module

End Namespace
