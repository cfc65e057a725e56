' Stand-in for the DevExpress report engine (DevExpress, not served by any registry): a plain renderer that lays
' a report's bands out into pages for the rows of its data source. Coordinates are hundredths of an inch.
' Text: [FIELD] / [table.FIELD] is the row's value, [FIELD:format] formatted (e.g. [BETRAG:N2]),
' [Parameters.name] or [?name] a report parameter, [Sum(FIELD)] / Count / Avg / Min / Max over the rows of the
' enclosing report or detail report, [Name(arg, ...)] a function registered with CriteriaOperator (args are
' fields, 'text' or numbers). A field that is not there prints as nothing.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting

Namespace DevExpress.XtraReports.UI

    Friend Enum RepItemKind
        Box
        Line
        Image
    End Enum

    ''' <summary>One printed element at its place on a page: a box (background, borders, text lines), a line or an image.</summary>
    Friend Class RepItem
        Public Kind As RepItemKind = RepItemKind.Box
        Public Bounds As RectangleF
        Public Lines As New List(Of String)
        Public Font As DXFont
        Public Align As TextAlignment = TextAlignment.TopLeft
        Public ForeColor As Color = Color.Black
        Public BackColor As Color = Color.Empty
        Public Borders As BorderSide
        Public BorderWidth As Single = 1
        Public BorderColor As Color = Color.Black
        Public DashStyle As BorderDashStyle
        Public Padding As PaddingInfo
        Public ImageBytes As Byte()
        Public Sizing As ImageSizeMode
        ''' <summary>Page info: the text is formatted with page number and page count when painted.</summary>
        Public PageInfoFormat As String

        Public Function Offset(dx As Single, dy As Single) As RepItem
            Dim c As RepItem = CType(MemberwiseClone(), RepItem)
            c.Bounds = New RectangleF(Bounds.X + dx, Bounds.Y + dy, Bounds.Width, Bounds.Height)
            Return c
        End Function
    End Class

    Friend Class RepPage
        Public Width As Single
        Public Height As Single
        Public ReadOnly Items As New List(Of RepItem)
    End Class

    Friend Class RepDocument
        Public ReadOnly Pages As New List(Of RepPage)
    End Class

    ''' <summary>A band laid out for one row: its items relative to the band's top, its height, the Y of page breaks.</summary>
    Friend Class BandLayout
        Public ReadOnly Items As New List(Of RepItem)
        Public Height As Single
        Public ReadOnly Breaks As New List(Of Single)
    End Class

    ''' <summary>Rows of one report or detail report being printed (for aggregates and outer fields).</summary>
    Friend Class RepScope
        Public Rows As IList(Of DataRow)
        Public Current As DataRow
    End Class

    Friend Class RepLayout
        Private ReadOnly report As XtraReport
        Private ReadOnly doc As New RepDocument()
        Private ReadOnly scopes As New List(Of RepScope)
        Private ReadOnly repeatHeaders As New List(Of GroupHeaderBand)
        Private page As RepPage
        Private y As Single
        Private contentTop As Single
        Private contentBottom As Single
        Private pendingBreak As Boolean
        Private pageW As Single, pageH As Single

        Public Sub New(report As XtraReport)
            Me.report = report
        End Sub

        Public Function Run() As RepDocument
            pageW = If(report.Landscape, report.PageHeight, report.PageWidth)
            pageH = If(report.Landscape, report.PageWidth, report.PageHeight)
            NewPage()
            PrintContainer(report, Nothing)
            ClosePage()
            Return doc
        End Function

        ' ---- pages ----

        Private Function Bands(Of T As Band)(container As XtraReportBase) As List(Of T)
            Return container.Bands.OfType(Of T)().Where(Function(b) b.Visible).ToList()
        End Function

        Private Sub NewPage()
            If page IsNot Nothing Then ClosePage()
            page = New RepPage With {.Width = pageW, .Height = pageH}
            doc.Pages.Add(page)
            pendingBreak = False
            Dim row As DataRow = CurrentRow()
            For Each b As TopMarginBand In Bands(Of TopMarginBand)(report)
                Place(LayoutBand(b, row), report.Margins.Left, 0)
            Next
            y = report.Margins.Top
            Dim footerH As Single = Bands(Of PageFooterBand)(report).Sum(Function(b) b.HeightF)
            contentBottom = pageH - report.Margins.Bottom - footerH
            For Each b As PageHeaderBand In Bands(Of PageHeaderBand)(report)
                Dim bl As BandLayout = LayoutBand(b, row)
                Place(bl, report.Margins.Left, y)
                y += bl.Height
            Next
            contentTop = y
            For Each gh As GroupHeaderBand In repeatHeaders.ToList()
                PrintBand(gh, row, False, False)
            Next
            contentTop = y
        End Sub

        Private Sub ClosePage()
            Dim row As DataRow = CurrentRow()
            Dim fy As Single = contentBottom
            For Each b As PageFooterBand In Bands(Of PageFooterBand)(report)
                Dim bl As BandLayout = LayoutBand(b, row)
                Place(bl, report.Margins.Left, fy)
                fy += b.HeightF
            Next
            For Each b As BottomMarginBand In Bands(Of BottomMarginBand)(report)
                Place(LayoutBand(b, row), report.Margins.Left, pageH - report.Margins.Bottom)
            Next
        End Sub

        Private Sub Place(bl As BandLayout, x As Single, top As Single)
            For Each it As RepItem In bl.Items
                page.Items.Add(it.Offset(x, top))
            Next
        End Sub

        ' ---- data ----

        Private Function CurrentRow() As DataRow
            For i As Integer = scopes.Count - 1 To 0 Step -1
                If scopes(i).Current IsNot Nothing Then Return scopes(i).Current
            Next
            Return Nothing
        End Function

        Private Shared Function DataSetOf(source As Object) As DataSet
            Dim sds As DataAccess.Sql.SqlDataSource = TryCast(source, DataAccess.Sql.SqlDataSource)
            If sds IsNot Nothing Then Return sds.Result
            Return TryCast(source, DataSet)
        End Function

        ''' <summary>The rows of a report / detail report, or Nothing when it has no data source (printed once).</summary>
        Private Function RowsOf(container As XtraReportBase, parentRow As DataRow) As IList(Of DataRow)
            Dim source As Object = container.DataSource
            Dim member As String = If(container.DataMember, "")
            Dim c As XRControl = container.Parent
            While source Is Nothing AndAlso c IsNot Nothing
                If TypeOf c Is XtraReportBase Then source = CType(c, XtraReportBase).DataSource
                c = c.Parent
            End While
            If source Is Nothing Then Return Nothing
            If TypeOf source Is DataTable Then Return Live(CType(source, DataTable).Rows.Cast(Of DataRow)())
            If TypeOf source Is DataView Then Return Live(CType(source, DataView).Cast(Of DataRowView)().Select(Function(v) v.Row))
            Dim ds As DataSet = DataSetOf(source)
            If ds Is Nothing Then Return Nothing
            If parentRow IsNot Nothing AndAlso member.Contains(".") Then
                Dim rel As String = member.Substring(member.LastIndexOf("."c) + 1)
                If parentRow.Table.ChildRelations.Contains(rel) Then Return Live(parentRow.GetChildRows(rel))
            End If
            Dim table As DataTable = If(member = "", If(ds.Tables.Count > 0, ds.Tables(0), Nothing), ds.Tables(member))
            If table Is Nothing AndAlso member.Contains(".") Then table = ds.Tables(member.Substring(member.LastIndexOf("."c) + 1))
            If table Is Nothing Then Return New List(Of DataRow)
            Return Live(table.Rows.Cast(Of DataRow)())
        End Function

        Private Shared Function Live(rows As IEnumerable(Of DataRow)) As IList(Of DataRow)
            Return rows.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.RowState <> DataRowState.Detached).ToList()
        End Function

        ' ---- bands ----

        Private Sub PrintContainer(container As XtraReportBase, parentRow As DataRow)
            Dim rows As IList(Of DataRow) = RowsOf(container, parentRow)
            Dim scope As New RepScope With {.Rows = If(rows, New List(Of DataRow)), .Current = If(rows Is Nothing, parentRow, rows.FirstOrDefault())}
            scopes.Add(scope)
            Dim headers As List(Of GroupHeaderBand) = Bands(Of GroupHeaderBand)(container)
            Dim details As List(Of DetailReportBand) = Bands(Of DetailReportBand)(container).OrderBy(Function(b) b.Level).ToList()
            For Each b As ReportHeaderBand In Bands(Of ReportHeaderBand)(container)
                PrintBand(b, scope.Current, True, False)
            Next
            Dim passes As Integer = If(rows Is Nothing, 1, rows.Count)
            For i As Integer = 0 To passes - 1
                If rows IsNot Nothing Then scope.Current = rows(i)
                If i = 0 Then
                    ' Each group header prints only once, before the first row, and never again at
                    ' a later row. This stub has no group fields, whereas in DevExpress a group
                    ' header with group fields prints again each time their values change.
                    For Each gh As GroupHeaderBand In headers
                        PrintBand(gh, scope.Current, True, False)
                        If gh.RepeatEveryPage Then repeatHeaders.Add(gh)
                    Next
                End If
                For Each b As DetailBand In Bands(Of DetailBand)(container)
                    PrintBand(b, scope.Current, i = 0, i = passes - 1)
                Next
                For Each dr As DetailReportBand In details
                    PrintContainer(dr, scope.Current)
                Next
            Next
            For Each gh As GroupHeaderBand In headers
                repeatHeaders.Remove(gh)
            Next
            For Each b As ReportFooterBand In Bands(Of ReportFooterBand)(container)
                PrintBand(b, scope.Current, False, True)
            Next
            scopes.Remove(scope)
        End Sub

        Private Sub PrintBand(band As Band, row As DataRow, first As Boolean, last As Boolean)
            Dim e As New CancelEventArgs()
            band.OnBeforePrint(e)
            If e.Cancel Then Return
            If band.PageBreak = PageBreak.BeforeBand OrElse (band.PageBreak = PageBreak.BeforeBandExceptFirstEntry AndAlso Not first) Then
                If y > contentTop Then pendingBreak = True
            End If
            If pendingBreak Then NewPage()
            Dim bl As BandLayout = LayoutBand(band, row)
            Dim cuts As New List(Of Single)(bl.Breaks.Where(Function(b) b > 0 AndAlso b < bl.Height).OrderBy(Function(b) b))
            cuts.Add(bl.Height)
            Dim segTop As Single = 0
            For Each cut As Single In cuts
                Dim seg As New BandLayout With {.Height = cut - segTop}
                seg.Items.AddRange(bl.Items.Where(Function(it) it.Bounds.Y >= segTop - 0.01F AndAlso (it.Bounds.Y < cut OrElse cut = bl.Height)).Select(Function(it) it.Offset(0, -segTop)))
                If segTop > 0 Then NewPage()
                If y + seg.Height > contentBottom AndAlso y > contentTop Then NewPage()
                Place(seg, report.Margins.Left, y)
                y += seg.Height
                segTop = cut
            Next
            If band.PageBreak = PageBreak.AfterBand OrElse (band.PageBreak = PageBreak.AfterBandExceptLastEntry AndAlso Not last) Then pendingBreak = True
        End Sub

        ''' <summary>Lays a band's controls out for one row; a control that grows pushes down what lies below it.</summary>
        Private Function LayoutBand(band As Band, row As DataRow) As BandLayout
            Dim bl As New BandLayout()
            Dim ctrls As List(Of XRControl) = band.Controls.Where(Function(c) c.Visible).OrderBy(Function(c) c.TopF).ToList()
            Dim placed As New List(Of Tuple(Of XRControl, Single, Single)) ' control, shift, actual height
            Dim maxBottom As Single = 0, designBottom As Single = 0
            For Each c As XRControl In ctrls
                Dim shift As Single = 0
                For Each p In placed
                    If p.Item1.TopF + p.Item1.HeightF <= c.TopF + 0.01F Then shift = Math.Max(shift, p.Item2 + p.Item3 - p.Item1.HeightF)
                Next
                designBottom = Math.Max(designBottom, c.TopF + c.HeightF)
                If TypeOf c Is XRPageBreak Then
                    bl.Breaks.Add(c.TopF + shift)
                    placed.Add(Tuple.Create(c, shift, c.HeightF))
                    Continue For
                End If
                Dim items As New List(Of RepItem)
                Dim h As Single = LayoutControl(c, row, items)
                If h < 0 Then Continue For
                For Each it As RepItem In items
                    bl.Items.Add(it.Offset(c.LeftF, c.TopF + shift))
                Next
                placed.Add(Tuple.Create(c, shift, h))
                maxBottom = Math.Max(maxBottom, c.TopF + shift + h)
            Next
            bl.Height = Math.Max(band.HeightF + (maxBottom - designBottom), maxBottom)
            If ctrls.Count = 0 Then bl.Height = band.HeightF
            Return bl
        End Function

        ''' <summary>Adds the control's items (relative to its top-left) and returns its printed height (-1: not printed).</summary>
        Private Function LayoutControl(c As XRControl, row As DataRow, items As List(Of RepItem)) As Single
            If TypeOf c Is XRTable Then Return LayoutTable(CType(c, XRTable), row, items)
            If TypeOf c Is XRLine Then
                Dim ln As XRLine = CType(c, XRLine)
                Dim it As RepItem = NewBox(c, New RectangleF(0, 0, c.WidthF, c.HeightF))
                it.Kind = RepItemKind.Line
                it.BorderWidth = ln.LineWidth
                it.BorderColor = c.ForeColor
                it.Align = If(ln.LineDirection = LineDirection.Vertical, TextAlignment.TopCenter, TextAlignment.MiddleLeft)
                items.Add(it)
                Return c.HeightF
            End If
            If TypeOf c Is XRPictureBox Then
                Dim pb As XRPictureBox = CType(c, XRPictureBox)
                Dim it As RepItem = NewBox(c, New RectangleF(0, 0, c.WidthF, c.HeightF))
                it.Kind = RepItemKind.Image
                it.Sizing = pb.Sizing
                If pb.ImageSource IsNot Nothing Then
                    it.ImageBytes = pb.ImageSource.Bytes
                ElseIf pb.ImageUrl <> "" AndAlso IO.File.Exists(pb.ImageUrl) Then
                    it.ImageBytes = IO.File.ReadAllBytes(pb.ImageUrl)
                End If
                items.Add(it)
                Return c.HeightF
            End If
            Dim saved As String = c.Text
            Dim rich As XRRichText = TryCast(c, XRRichText)
            Dim savedRtf As String = If(rich Is Nothing, Nothing, rich.Rtf)
            Try
                c.Text = EvalText(c, row)
                Dim e As New CancelEventArgs()
                c.OnBeforePrint(e)
                If e.Cancel Then Return -1
                Dim box As RepItem = TextBox(c, c.WidthF, c.HeightF, c.Text)
                If TypeOf c Is XRPageInfo Then
                    Dim pi As XRPageInfo = CType(c, XRPageInfo)
                    Select Case pi.PageInfo
                        Case PageInfo.DateTime
                            box.Lines = Wrap(String.Format(CultureInfo.CurrentCulture, If(pi.TextFormatString = "", "{0}", pi.TextFormatString), Date.Now), box)
                        Case PageInfo.Number, PageInfo.NumberOfTotal
                            box.PageInfoFormat = If(pi.TextFormatString <> "", pi.TextFormatString, If(pi.PageInfo = PageInfo.Number, "{0}", "{0} / {1}"))
                    End Select
                End If
                If box.Bounds.Height <= 0 Then Return 0 ' shrunk away (CanShrink, no text)
                items.Add(box)
                Return box.Bounds.Height
            Finally
                c.Text = saved
                If rich IsNot Nothing AndAlso savedRtf IsNot Nothing Then rich.Rtf = savedRtf
            End Try
        End Function

        Private Function NewBox(c As XRControl, bounds As RectangleF) As RepItem
            Return New RepItem With {.Bounds = bounds, .Font = c.Font, .Align = c.TextAlignment, .ForeColor = c.ForeColor,
                .BackColor = c.BackColor, .Borders = c.Borders, .BorderWidth = c.BorderWidth, .BorderColor = c.BorderColor,
                .DashStyle = c.BorderDashStyle, .Padding = c.Padding}
        End Function

        ''' <summary>A text box of the control's look; CanGrow/CanShrink set its height to the text.</summary>
        Private Function TextBox(c As XRControl, w As Single, h As Single, text As String) As RepItem
            Dim it As RepItem = NewBox(c, New RectangleF(0, 0, w, h))
            it.Lines = Wrap(text, it, c.WordWrap)
            Dim p As PaddingInfo = it.Padding
            Dim needed As Single = p.Units(p.Top) + p.Units(p.Bottom) + it.Lines.Count * RepFonts.LineHeight(it.Font)
            If it.Lines.Count = 0 Then needed = 0
            If (c.CanGrow AndAlso needed > h) OrElse (c.CanShrink AndAlso needed < h) Then it.Bounds = New RectangleF(0, 0, w, needed)
            Return it
        End Function

        Private Shared Function Wrap(text As String, it As RepItem, Optional wordWrap As Boolean = True) As List(Of String)
            Dim p As PaddingInfo = it.Padding
            Return RepFonts.Wrap(text, it.Font, it.Bounds.Width - p.Units(p.Left) - p.Units(p.Right), wordWrap)
        End Function

        Private Function LayoutTable(t As XRTable, row As DataRow, items As List(Of RepItem)) As Single
            Dim rows As List(Of XRTableRow) = t.Rows.Where(Function(r) r.Visible).ToList()
            Dim sumW As Double = rows.Sum(Function(r) r.Weight)
            Dim ty As Single = 0
            For Each r As XRTableRow In rows
                Dim rh As Single = If(t.HeightF > 0 AndAlso sumW > 0, CSng(t.HeightF * r.Weight / sumW), r.HeightF)
                Dim cells As List(Of XRTableCell) = r.Cells.Where(Function(c) c.Visible).ToList()
                Dim cellW As Double = cells.Sum(Function(c) c.Weight)
                Dim boxes As New List(Of RepItem)
                Dim x As Single = 0
                For Each c As XRTableCell In cells
                    Dim w As Single = If(cellW > 0, CSng(t.WidthF * c.Weight / cellW), 0)
                    Dim saved As String = c.Text
                    Try
                        c.Text = EvalText(c, row)
                        Dim e As New CancelEventArgs()
                        c.OnBeforePrint(e)
                        Dim box As RepItem = TextBox(c, w, rh, If(e.Cancel, "", c.Text))
                        box.Bounds = New RectangleF(x, 0, w, Math.Max(box.Bounds.Height, If(c.CanShrink, 0, rh)))
                        boxes.Add(box)
                    Finally
                        c.Text = saved
                    End Try
                    x += w
                Next
                Dim actual As Single = If(boxes.Count = 0, rh, boxes.Max(Function(b) b.Bounds.Height))
                For Each b As RepItem In boxes
                    b.Bounds = New RectangleF(b.Bounds.X, ty, b.Bounds.Width, actual)
                    items.Add(b)
                Next
                ty += actual
            Next
            Return ty
        End Function

        ' ---- text ----

        Private Shared ReadOnly Placeholder As New Regex("\[([^\[\]]+)\]")

        ''' <summary>The control's text for this row: its Text binding, or its Text with the placeholders filled in.</summary>
        Private Function EvalText(c As XRControl, row As DataRow) As String
            Dim fmt As String = If(TypeOf c Is XRLabel, CType(c, XRLabel).TextFormatString, "")
            Dim b As XRBinding = c.DataBindings("Text")
            If b IsNot Nothing Then Return FormatValue(FieldValue(b.DataMember, row), If(String.IsNullOrEmpty(b.FormatString), fmt, b.FormatString))
            Dim text As String = If(c.Text, "")
            Dim m As Match = Placeholder.Match(text)
            If fmt <> "" AndAlso m.Success AndAlso m.Length = text.Length Then Return FormatValue(Evaluate(m.Groups(1).Value, row), fmt)
            Return Placeholder.Replace(text, Function(x) FormatValue(Evaluate(x.Groups(1).Value, row), ""))
        End Function

        Private Shared Function FormatValue(value As Object, fmt As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If Not String.IsNullOrEmpty(fmt) Then
                If Not fmt.Contains("{") Then fmt = "{0:" & fmt & "}"
                Return String.Format(CultureInfo.CurrentCulture, fmt, value)
            End If
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function

        Private Shared ReadOnly Aggregates As String() = {"SUM", "COUNT", "AVG", "MIN", "MAX"}

        Private Function Evaluate(expr As String, row As DataRow) As Object
            expr = expr.Trim()
            Dim depth As Integer = 0, quoted As Boolean = False
            For i As Integer = 0 To expr.Length - 1
                Select Case expr(i)
                    Case "'"c : quoted = Not quoted
                    Case "("c : If Not quoted Then depth += 1
                    Case ")"c : If Not quoted Then depth -= 1
                    Case ":"c
                        If Not quoted AndAlso depth = 0 AndAlso i > 0 Then Return FormatValue(Evaluate(expr.Substring(0, i), row), expr.Substring(i + 1))
                End Select
            Next
            If expr.StartsWith("?") Then Return ParameterValue(expr.Substring(1))
            If expr.StartsWith("Parameters.", StringComparison.OrdinalIgnoreCase) Then Return ParameterValue(expr.Substring(11))
            Dim fnCall As Match = Regex.Match(expr, "^(\w+)\s*\((.*)\)$")
            If fnCall.Success Then
                Dim fn As String = fnCall.Groups(1).Value
                Dim args As String() = SplitArgs(fnCall.Groups(2).Value)
                If Aggregates.Contains(fn.ToUpperInvariant()) Then Return Aggregate(fn.ToUpperInvariant(), If(args.Length > 0, args(0), ""))
                Dim f As Data.Filtering.ICustomFunctionOperator = Data.Filtering.CriteriaOperator.GetCustomFunction(fn)
                If f Is Nothing Then Return Nothing
                Return f.Evaluate(args.Select(Function(a) ArgValue(a, row)).ToArray())
            End If
            Return FieldValue(expr, row)
        End Function

        Private Shared Function SplitArgs(s As String) As String()
            If s.Trim() = "" Then Return New String() {}
            Return Regex.Split(s, ",(?=(?:[^']*'[^']*')*[^']*$)").Select(Function(a) a.Trim()).ToArray()
        End Function

        Private Function ArgValue(a As String, row As DataRow) As Object
            If a.StartsWith("'") AndAlso a.EndsWith("'") AndAlso a.Length >= 2 Then Return a.Substring(1, a.Length - 2).Replace("''", "'")
            Dim d As Decimal
            If Decimal.TryParse(a, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then Return d
            Return Evaluate(a.Trim("["c, "]"c), row)
        End Function

        Private Function Aggregate(fn As String, field As String) As Object
            Dim rows As IList(Of DataRow) = If(scopes.Count > 0, scopes(scopes.Count - 1).Rows, New List(Of DataRow))
            field = field.Trim("["c, "]"c)
            Dim values As List(Of Object) = rows.Select(Function(r) FieldValue(field, r)).Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()
            If fn = "COUNT" Then Return If(field = "", rows.Count, values.Count)
            If values.Count = 0 Then Return Nothing
            Dim nums As List(Of Decimal) = values.Select(Function(v) Convert.ToDecimal(v, CultureInfo.InvariantCulture)).ToList()
            Select Case fn
                Case "SUM" : Return nums.Sum()
                Case "AVG" : Return nums.Average()
                Case "MIN" : Return nums.Min()
                Case Else : Return nums.Max()
            End Select
        End Function

        Private Function ParameterValue(name As String) As Object
            Dim p As Parameters.Parameter = report.Parameters(name.Trim())
            If p Is Nothing Then Return Nothing
            Dim list As IEnumerable = TryCast(p.Value, IEnumerable)
            If list IsNot Nothing AndAlso Not TypeOf p.Value Is String Then Return String.Join(", ", list.Cast(Of Object)())
            Return p.Value
        End Function

        ''' <summary>"COL" or "table.COL": the row's value, else an outer row's, else the first row of that table.</summary>
        Private Function FieldValue(member As String, row As DataRow) As Object
            If String.IsNullOrEmpty(member) Then Return Nothing
            Dim table As String = "", col As String = member
            Dim dot As Integer = member.LastIndexOf("."c)
            If dot > 0 Then table = member.Substring(0, dot) : col = member.Substring(dot + 1)
            Dim candidates As New List(Of DataRow)
            If row IsNot Nothing Then candidates.Add(row)
            For i As Integer = scopes.Count - 1 To 0 Step -1
                If scopes(i).Current IsNot Nothing Then candidates.Add(scopes(i).Current)
            Next
            For Each r As DataRow In candidates
                If r.Table.Columns.Contains(col) AndAlso (table = "" OrElse TableMatches(r.Table, table)) Then Return r(col)
            Next
            If table <> "" Then
                Dim ds As DataSet = DataSetOf(report.DataSource)
                Dim t As DataTable = If(ds Is Nothing, Nothing, ds.Tables(table.Substring(table.LastIndexOf("."c) + 1)))
                If t IsNot Nothing AndAlso t.Columns.Contains(col) AndAlso t.Rows.Count > 0 Then Return t.Rows(0)(col)
                For Each r As DataRow In candidates
                    If r.Table.Columns.Contains(col) Then Return r(col)
                Next
            End If
            Return Nothing
        End Function

        Private Shared Function TableMatches(t As DataTable, name As String) As Boolean
            Dim last As String = name.Substring(name.LastIndexOf("."c) + 1)
            If String.Equals(t.TableName, last, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(t.TableName, name, StringComparison.OrdinalIgnoreCase) Then Return True
            Return t.ParentRelations.Cast(Of DataRelation)().Any(Function(r) String.Equals(r.RelationName, last, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>Plain text of an RTF string: paragraphs, tabs and \'hh / \uN characters kept, control words and groups dropped.</summary>
    Friend Module RtfText
        Public Function ToPlainText(rtf As String) As String
            If Not rtf.TrimStart().StartsWith("{\rtf") Then Return rtf
            Dim sb As New System.Text.StringBuilder()
            Dim skipDepth As New Stack(Of Boolean)
            Dim skipping As Boolean = False
            Dim i As Integer = 0
            While i < rtf.Length
                Dim ch As Char = rtf(i)
                If ch = "{"c Then
                    skipDepth.Push(skipping)
                    Dim m As Match = Regex.Match(rtf.Substring(i, Math.Min(40, rtf.Length - i)), "^\{\\(\*|fonttbl|colortbl|stylesheet|info|pict|header|footer|listtable|listoverridetable|rsidtbl|generator|themedata|latentstyles|datastore|xmlnstbl)")
                    If m.Success Then skipping = True
                    i += 1
                ElseIf ch = "}"c Then
                    skipping = If(skipDepth.Count > 0, skipDepth.Pop(), False)
                    i += 1
                ElseIf ch = "\"c Then
                    Dim m As Match = Regex.Match(rtf.Substring(i, Math.Min(40, rtf.Length - i)), "^\\(?:([a-zA-Z]+)(-?\d+)? ?|'([0-9a-fA-F]{2})|(.))")
                    i += m.Length
                    If skipping Then Continue While
                    If m.Groups(3).Success Then
                        sb.Append(System.Text.Encoding.GetEncoding(1252).GetString({Convert.ToByte(m.Groups(3).Value, 16)}))
                    ElseIf m.Groups(4).Success Then
                        If "\{}".Contains(m.Groups(4).Value) Then sb.Append(m.Groups(4).Value)
                    Else
                        Select Case m.Groups(1).Value
                            Case "par", "line" : sb.Append(vbLf)
                            Case "tab" : sb.Append(vbTab)
                            Case "u"
                                Dim n As Integer = CInt(m.Groups(2).Value)
                                sb.Append(ChrW(If(n < 0, n + 65536, n)))
                                If i < rtf.Length AndAlso rtf(i) = "?"c Then i += 1
                        End Select
                    End If
                Else
                    If Not skipping AndAlso ch <> vbCr AndAlso ch <> vbLf Then sb.Append(ch)
                    i += 1
                End If
            End While
            Return sb.ToString().TrimEnd(ControlChars.Lf)
        End Function
    End Module

End Namespace
