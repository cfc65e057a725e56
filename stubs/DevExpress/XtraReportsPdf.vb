' Stand-in for the DevExpress report export (DevExpress, not served by any registry): paints the laid-out pages
' into a PDF with PDFsharp 6.2.4, or into bitmaps for the preview window. Fonts come from the machine's
' TrueType files (Linux font folders, the Windows font folder); a family that is not installed (Arial, Times New
' Roman ...) is printed with DejaVu Sans / Serif / Sans Mono.
Imports System.Drawing.Drawing2D
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace DevExpress.XtraReports.UI

    ''' <summary>Finds a TrueType file for a family name by reading the name table of every font file found.</summary>
    Friend Class RepFontResolver
        Implements IFontResolver

        Private Class Face
            Public Family As String
            Public Style As String
            Public Path As String
            Public ReadOnly Property Bold As Boolean
                Get
                    Return Style.IndexOf("Bold", StringComparison.OrdinalIgnoreCase) >= 0
                End Get
            End Property
            Public ReadOnly Property Italic As Boolean
                Get
                    Return Style.IndexOf("Italic", StringComparison.OrdinalIgnoreCase) >= 0 OrElse Style.IndexOf("Oblique", StringComparison.OrdinalIgnoreCase) >= 0
                End Get
            End Property
            Public ReadOnly Property Plain As Boolean
                Get
                    Dim s As String = Style.Replace("Bold", "").Replace("Italic", "").Replace("Oblique", "").Trim()
                    Return s = "" OrElse {"Regular", "Book", "Roman", "Normal", "Medium"}.Contains(s, StringComparer.OrdinalIgnoreCase)
                End Get
            End Property
        End Class

        Private ReadOnly faces As New List(Of Face)
        Private ReadOnly bytes As New Dictionary(Of String, Byte())

        Public Sub New()
            Dim home As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
            Dim dirs As String() = {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts",
                System.IO.Path.Combine(home, ".fonts"), System.IO.Path.Combine(home, ".local/share/fonts")}
            For Each d As String In dirs.Where(Function(x) x <> "" AndAlso System.IO.Directory.Exists(x)).Distinct()
                For Each f As String In FilesBelow(d)
                    Try
                        AddFile(f)
                    Catch ex As Exception
                        ' not a readable TrueType file
                    End Try
                Next
            Next
        End Sub

        Private Shared Iterator Function FilesBelow(dir As String) As IEnumerable(Of String)
            Dim files As String() = {}, subs As String() = {}
            Try
                files = System.IO.Directory.GetFiles(dir)
                subs = System.IO.Directory.GetDirectories(dir)
            Catch ex As Exception
            End Try
            For Each f As String In files.Where(Function(x) x.EndsWith(".ttf", StringComparison.OrdinalIgnoreCase)).OrderBy(Function(x) x)
                Yield f
            Next
            For Each s As String In subs.OrderBy(Function(x) x)
                For Each f As String In FilesBelow(s)
                    Yield f
                Next
            Next
        End Function

        ''' <summary>Reads name IDs 1/2 (family/style) and 16/17 (typographic family/style) of a .ttf file.</summary>
        Private Sub AddFile(path As String)
            Dim data As Byte() = System.IO.File.ReadAllBytes(path)
            Dim u16 = Function(o As Integer) CInt(data(o)) << 8 Or data(o + 1)
            Dim u32 = Function(o As Integer) CLng(u16(o)) << 16 Or u16(o + 2)
            Dim numTables As Integer = u16(4)
            Dim nameOff As Integer = -1
            For t As Integer = 0 To numTables - 1
                Dim rec As Integer = 12 + 16 * t
                If System.Text.Encoding.ASCII.GetString(data, rec, 4) = "name" Then nameOff = CInt(u32(rec + 8))
            Next
            If nameOff < 0 Then Return
            Dim count As Integer = u16(nameOff + 2), strOff As Integer = nameOff + u16(nameOff + 4)
            Dim names As New Dictionary(Of Integer, String)
            For r As Integer = 0 To count - 1
                Dim rec As Integer = nameOff + 6 + 12 * r
                Dim platform As Integer = u16(rec), lang As Integer = u16(rec + 4), id As Integer = u16(rec + 6)
                Dim len As Integer = u16(rec + 8), off As Integer = strOff + u16(rec + 10)
                If id <> 1 AndAlso id <> 2 AndAlso id <> 16 AndAlso id <> 17 Then Continue For
                If platform = 3 AndAlso (lang = &H409 OrElse Not names.ContainsKey(id)) Then
                    names(id) = System.Text.Encoding.BigEndianUnicode.GetString(data, off, len)
                ElseIf platform = 1 AndAlso Not names.ContainsKey(id) Then
                    names(id) = System.Text.Encoding.ASCII.GetString(data, off, len)
                End If
            Next
            If names.ContainsKey(1) Then faces.Add(New Face With {.Family = names(1), .Style = If(names.ContainsKey(2), names(2), ""), .Path = path})
            If names.ContainsKey(16) Then faces.Add(New Face With {.Family = names(16), .Style = If(names.ContainsKey(17), names(17), If(names.ContainsKey(2), names(2), "")), .Path = path})
        End Sub

        Private Function HasFamily(name As String) As Boolean
            Return faces.Any(Function(f) String.Equals(f.Family, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The installed family for a name: itself, else DejaVu (or any installed family) of the same kind.</summary>
        Private Function FamilyFor(name As String) As String
            If HasFamily(name) Then Return name
            Dim n As String = name.ToLowerInvariant()
            Dim wanted As String()
            If {"courier", "mono", "consolas", "console"}.Any(Function(k) n.Contains(k)) Then
                wanted = {"DejaVu Sans Mono", "Liberation Mono", "Noto Sans Mono"}
            ElseIf {"times", "serif", "georgia", "garamond", "cambria", "roman", "antiqua"}.Any(Function(k) n.Contains(k) AndAlso Not n.Contains("sans")) Then
                wanted = {"DejaVu Serif", "Liberation Serif", "Noto Serif"}
            ElseIf n.Contains("narrow") OrElse n.Contains("condensed") Then
                wanted = {"DejaVu Sans Condensed", "Liberation Sans Narrow", "DejaVu Sans"}
            Else
                wanted = {"DejaVu Sans", "Liberation Sans", "Noto Sans"}
            End If
            For Each w As String In wanted
                If HasFamily(w) Then Return w
            Next
            Return If(faces.Count > 0, faces(0).Family, name)
        End Function

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim fam As String = FamilyFor(familyName)
            Dim list As List(Of Face) = faces.Where(Function(f) String.Equals(f.Family, fam, StringComparison.OrdinalIgnoreCase)).ToList()
            If list.Count = 0 Then Return Nothing
            Dim exact As Face = list.FirstOrDefault(Function(f) f.Bold = bold AndAlso f.Italic = italic AndAlso f.Plain)
            If exact IsNot Nothing Then Return New FontResolverInfo(exact.Path)
            Dim plain As Face = If(list.FirstOrDefault(Function(f) Not f.Bold AndAlso Not f.Italic AndAlso f.Plain), list(0))
            Return New FontResolverInfo(plain.Path, bold AndAlso Not plain.Bold, italic AndAlso Not plain.Italic)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            SyncLock bytes
                If Not bytes.ContainsKey(faceName) Then bytes(faceName) = System.IO.File.ReadAllBytes(faceName)
                Return bytes(faceName)
            End SyncLock
        End Function
    End Class

    ''' <summary>Font metrics for the layout (in hundredths of an inch) from the same fonts the PDF embeds.</summary>
    Friend Module RepFonts
        Private ReadOnly cache As New Dictionary(Of String, XFont)
        Private measure As XGraphics
        Private ReadOnly lock As New Object

        Private Sub EnsureResolver()
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New RepFontResolver()
        End Sub

        Public Function XFontOf(f As DXFont) As XFont
            SyncLock lock
                EnsureResolver()
                Dim key As String = f.ToString()
                If Not cache.ContainsKey(key) Then cache(key) = New XFont(f.Name, Math.Max(f.Size, 1.0F), CType(CInt(f.Style) And 15, XFontStyleEx), XPdfFontOptions.UnicodeDefault)
                Return cache(key)
            End SyncLock
        End Function

        Public Function LineHeight(f As DXFont) As Single
            Return CSng(XFontOf(f).GetHeight() / 0.72)
        End Function

        Public Function TextWidth(s As String, f As DXFont) As Single
            Dim xf As XFont = XFontOf(f)
            SyncLock lock
                If measure Is Nothing Then
                    Dim scratch As New PdfDocument()
                    measure = XGraphics.FromPdfPage(scratch.AddPage())
                End If
                Return CSng(measure.MeasureString(s, xf).Width / 0.72)
            End SyncLock
        End Function

        ''' <summary>Splits text into the lines that fit the width (line breaks in the text are kept).</summary>
        Public Function Wrap(text As String, f As DXFont, width As Single, wordWrap As Boolean) As List(Of String)
            Dim result As New List(Of String)
            If String.IsNullOrEmpty(text) Then Return result
            For Each para As String In text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
                para = para.Replace(vbTab, "    ")
                If Not wordWrap OrElse width <= 0 OrElse TextWidth(para, f) <= width Then
                    result.Add(para)
                    Continue For
                End If
                Dim line As String = ""
                For Each word As String In para.Split(" "c)
                    Dim candidate As String = If(line = "", word, line & " " & word)
                    If TextWidth(candidate, f) <= width Then
                        line = candidate
                        Continue For
                    End If
                    If line <> "" Then result.Add(line)
                    line = word
                    While line.Length > 1 AndAlso TextWidth(line, f) > width
                        Dim n As Integer = line.Length - 1
                        While n > 1 AndAlso TextWidth(line.Substring(0, n), f) > width
                            n -= 1
                        End While
                        result.Add(line.Substring(0, n))
                        line = line.Substring(n)
                    End While
                Next
                result.Add(line)
            Next
            Return result
        End Function
    End Module

    ''' <summary>Paints a page's items; the PDF and the preview bitmap differ only in the primitive calls.</summary>
    Friend MustInherit Class RepPainter
        Protected MustOverride Sub FillRect(r As RectangleF, c As Color)
        Protected MustOverride Sub DrawLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single, width As Single, c As Color, dash As BorderDashStyle)
        Protected MustOverride Sub DrawTextLine(s As String, f As DXFont, r As RectangleF, align As StringAlignment, c As Color)
        Protected MustOverride Sub DrawImage(data As Byte(), r As RectangleF, sizing As ImageSizeMode)

        Public Sub PaintPage(page As RepPage, number As Integer, count As Integer)
            For Each it As RepItem In page.Items
                Dim b As RectangleF = it.Bounds
                Select Case it.Kind
                    Case RepItemKind.Line
                        Dim w As Single = it.BorderWidth * 100 / 96
                        If it.Align = TextAlignment.TopCenter Then
                            DrawLine(b.X + b.Width / 2, b.Top, b.X + b.Width / 2, b.Bottom, w, it.BorderColor, it.DashStyle)
                        Else
                            DrawLine(b.Left, b.Y + b.Height / 2, b.Right, b.Y + b.Height / 2, w, it.BorderColor, it.DashStyle)
                        End If
                        Continue For
                    Case RepItemKind.Image
                        If it.ImageBytes IsNot Nothing Then DrawImage(it.ImageBytes, b, it.Sizing)
                    Case Else
                        If Not it.BackColor.IsEmpty AndAlso it.BackColor.A > 0 Then FillRect(b, it.BackColor)
                        PaintText(it, number, count)
                End Select
                Dim bw As Single = it.BorderWidth * 100 / 96
                If (it.Borders And BorderSide.Top) <> 0 Then DrawLine(b.Left, b.Top, b.Right, b.Top, bw, it.BorderColor, it.DashStyle)
                If (it.Borders And BorderSide.Bottom) <> 0 Then DrawLine(b.Left, b.Bottom, b.Right, b.Bottom, bw, it.BorderColor, it.DashStyle)
                If (it.Borders And BorderSide.Left) <> 0 Then DrawLine(b.Left, b.Top, b.Left, b.Bottom, bw, it.BorderColor, it.DashStyle)
                If (it.Borders And BorderSide.Right) <> 0 Then DrawLine(b.Right, b.Top, b.Right, b.Bottom, bw, it.BorderColor, it.DashStyle)
            Next
        End Sub

        Private Sub PaintText(it As RepItem, number As Integer, count As Integer)
            Dim lines As List(Of String) = it.Lines
            If it.PageInfoFormat IsNot Nothing Then lines = New List(Of String) From {String.Format(it.PageInfoFormat, number, count)}
            If lines.Count = 0 Then Return
            Dim p As PaddingInfo = it.Padding
            Dim inner As New RectangleF(it.Bounds.X + p.Units(p.Left), it.Bounds.Y + p.Units(p.Top),
                                        it.Bounds.Width - p.Units(p.Left) - p.Units(p.Right), it.Bounds.Height - p.Units(p.Top) - p.Units(p.Bottom))
            Dim lh As Single = RepFonts.LineHeight(it.Font)
            Dim total As Single = lh * lines.Count
            Dim a As Integer = CInt(it.Align)
            Dim top As Single = inner.Top
            If (a And (TextAlignment.MiddleLeft Or TextAlignment.MiddleCenter Or TextAlignment.MiddleRight Or TextAlignment.MiddleJustify)) <> 0 Then top = inner.Top + (inner.Height - total) / 2
            If (a And (TextAlignment.BottomLeft Or TextAlignment.BottomCenter Or TextAlignment.BottomRight Or TextAlignment.BottomJustify)) <> 0 Then top = inner.Bottom - total
            ' The Justify alignments set no horizontal flag below, so their lines are drawn
            ' left-aligned; in DevExpress, justified text is spread to the full inner width.
            Dim h As StringAlignment = StringAlignment.Near
            If (a And (TextAlignment.TopCenter Or TextAlignment.MiddleCenter Or TextAlignment.BottomCenter)) <> 0 Then h = StringAlignment.Center
            If (a And (TextAlignment.TopRight Or TextAlignment.MiddleRight Or TextAlignment.BottomRight)) <> 0 Then h = StringAlignment.Far
            For i As Integer = 0 To lines.Count - 1
                DrawTextLine(lines(i), it.Font, New RectangleF(inner.X, top + i * lh, inner.Width, lh), h, it.ForeColor)
            Next
        End Sub

        ''' <summary>Where an image of natural size (w, h) goes inside r for the sizing mode.</summary>
        Protected Shared Function ImageRect(w As Single, h As Single, r As RectangleF, sizing As ImageSizeMode) As RectangleF
            Select Case sizing
                ' Cover stretches the image to fill the whole rectangle and ignores its aspect
                ' ratio; in DevExpress, Cover keeps the image's proportions and clips whatever
                ' falls outside the control.
                Case ImageSizeMode.StretchImage, ImageSizeMode.Cover
                    Return r
                Case ImageSizeMode.ZoomImage, ImageSizeMode.Squeeze
                    Dim k As Single = Math.Min(r.Width / w, r.Height / h)
                    If sizing = ImageSizeMode.Squeeze Then k = Math.Min(k, 1)
                    Return New RectangleF(r.X + (r.Width - w * k) / 2, r.Y + (r.Height - h * k) / 2, w * k, h * k)
                ' CenterImage and Tile also land here, so one copy is drawn from the top-left
                ' corner and shrunk into the rectangle where it is larger; in DevExpress,
                ' CenterImage centers the image and Tile repeats it across the whole area.
                Case Else
                    Return New RectangleF(r.X, r.Y, Math.Min(w, r.Width), Math.Min(h, r.Height))
            End Select
        End Function
    End Class

    Friend Class RepPdfPainter
        Inherits RepPainter
        Private Const K As Double = 0.72 ' points per hundredth of an inch
        Private ReadOnly gfx As XGraphics

        Public Sub New(gfx As XGraphics)
            Me.gfx = gfx
        End Sub

        Private Shared Function XC(c As Color) As XColor
            Return XColor.FromArgb(c.A, c.R, c.G, c.B)
        End Function

        Protected Overrides Sub FillRect(r As RectangleF, c As Color)
            gfx.DrawRectangle(New XSolidBrush(XC(c)), r.X * K, r.Y * K, r.Width * K, r.Height * K)
        End Sub

        Protected Overrides Sub DrawLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single, width As Single, c As Color, dash As BorderDashStyle)
            Dim pen As New XPen(XC(c), width * K)
            If dash = BorderDashStyle.Dot Then pen.DashStyle = XDashStyle.Dot
            If dash = BorderDashStyle.Dash Then pen.DashStyle = XDashStyle.Dash
            If dash = BorderDashStyle.DashDot Then pen.DashStyle = XDashStyle.DashDot
            If dash = BorderDashStyle.DashDotDot Then pen.DashStyle = XDashStyle.DashDotDot
            gfx.DrawLine(pen, x1 * K, y1 * K, x2 * K, y2 * K)
        End Sub

        Protected Overrides Sub DrawTextLine(s As String, f As DXFont, r As RectangleF, align As StringAlignment, c As Color)
            Dim fmt As XStringFormat = If(align = StringAlignment.Center, XStringFormats.TopCenter, If(align = StringAlignment.Far, XStringFormats.TopRight, XStringFormats.TopLeft))
            gfx.DrawString(s, RepFonts.XFontOf(f), New XSolidBrush(XC(c)), New XRect(r.X * K, r.Y * K, r.Width * K, r.Height * K), fmt)
        End Sub

        Protected Overrides Sub DrawImage(data As Byte(), r As RectangleF, sizing As ImageSizeMode)
            Dim img As XImage = ReadImage(data)
            If img Is Nothing Then Return
            Dim ir As RectangleF = ImageRect(CSng(img.PointWidth / K), CSng(img.PointHeight / K), r, sizing)
            gfx.DrawImage(img, ir.X * K, ir.Y * K, ir.Width * K, ir.Height * K)
        End Sub

        ''' <summary>The image for PDFsharp; a kind it cannot read (e.g. palette PNG) is re-encoded as 32-bit PNG first.</summary>
        Private Shared Function ReadImage(data As Byte()) As XImage
            Try
                Return XImage.FromStream(New System.IO.MemoryStream(data))
            Catch ex As Exception
            End Try
            Try
                Using src As Image = Image.FromStream(New System.IO.MemoryStream(data)), bmp As New Bitmap(src.Width, src.Height, Imaging.PixelFormat.Format32bppArgb)
                    bmp.SetResolution(src.HorizontalResolution, src.VerticalResolution)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.DrawImage(src, 0, 0, src.Width, src.Height)
                    End Using
                    Dim ms As New System.IO.MemoryStream()
                    bmp.Save(ms, Imaging.ImageFormat.Png)
                    ms.Position = 0
                    Return XImage.FromStream(ms)
                End Using
            Catch ex As Exception
                Return Nothing ' an image neither PDFsharp nor System.Drawing can read is left out
            End Try
        End Function
    End Class

    ''' <summary>Paints into a bitmap of 100 dpi (one pixel per hundredth of an inch at zoom 1).</summary>
    Friend Class RepBitmapPainter
        Inherits RepPainter
        Private ReadOnly g As Graphics

        Private Sub New(g As Graphics)
            Me.g = g
        End Sub

        Public Shared Function Render(page As RepPage, number As Integer, count As Integer, zoom As Single) As Bitmap
            Dim bmp As New Bitmap(CInt(page.Width * zoom), CInt(page.Height * zoom))
            bmp.SetResolution(100, 100)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.PageUnit = GraphicsUnit.Pixel
                g.ScaleTransform(zoom, zoom)
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                Dim painter As New RepBitmapPainter(g)
                painter.PaintPage(page, number, count)
            End Using
            Return bmp
        End Function

        Protected Overrides Sub FillRect(r As RectangleF, c As Color)
            Using b As New SolidBrush(c)
                g.FillRectangle(b, r)
            End Using
        End Sub

        Protected Overrides Sub DrawLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single, width As Single, c As Color, dash As BorderDashStyle)
            Using pen As New Pen(c, width)
                ' DashDot and DashDotDot are not mapped here, so the preview draws those borders
                ' solid, while the PDF painter above and DevExpress draw them with their dash
                ' patterns.
                If dash = BorderDashStyle.Dot Then pen.DashStyle = DashStyle.Dot
                If dash = BorderDashStyle.Dash Then pen.DashStyle = DashStyle.Dash
                g.DrawLine(pen, x1, y1, x2, y2)
            End Using
        End Sub

        Protected Overrides Sub DrawTextLine(s As String, f As DXFont, r As RectangleF, align As StringAlignment, c As Color)
            Using font As New Font(f.Name, f.Size, CType(CInt(f.Style), FontStyle), GraphicsUnit.Point), b As New SolidBrush(c), sf As New StringFormat(StringFormatFlags.NoWrap)
                sf.Alignment = align
                g.DrawString(s, font, b, r, sf)
            End Using
        End Sub

        Protected Overrides Sub DrawImage(data As Byte(), r As RectangleF, sizing As ImageSizeMode)
            Try
                Using img As Image = Image.FromStream(New System.IO.MemoryStream(data))
                    Dim ir As RectangleF = ImageRect(img.Width * 100 / img.HorizontalResolution, img.Height * 100 / img.VerticalResolution, r, sizing)
                    g.DrawImage(img, ir)
                End Using
            Catch ex As Exception
                ' an unreadable image is left out
            End Try
        End Sub
    End Class

    Friend Module RepPdfWriter
        ''' <summary>Writes the document's pages as a PDF into the stream (which stays open).</summary>
        Public Sub Write(doc As RepDocument, title As String, stream As System.IO.Stream)
            Dim pdf As New PdfDocument()
            pdf.Info.Title = If(title, "")
            For i As Integer = 0 To doc.Pages.Count - 1
                Dim page As RepPage = doc.Pages(i)
                Dim p As PdfPage = pdf.AddPage()
                p.Width = XUnit.FromPoint(page.Width * 0.72)
                p.Height = XUnit.FromPoint(page.Height * 0.72)
                Using gfx As XGraphics = XGraphics.FromPdfPage(p)
                    Call New RepPdfPainter(gfx).PaintPage(page, i + 1, doc.Pages.Count)
                End Using
            Next
            pdf.Save(stream, False)
        End Sub
    End Module

End Namespace
