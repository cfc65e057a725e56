' Stand-in for the DevExpress report preview and designer windows (DevExpress, not served by any registry):
' ReportPrintTool shows the document's pages as images in a ribbon window; ReportDesignTool opens a plain window
' in which the layout file's XML (the stand-in's .repx format) is edited and saved.
' Written from the callers; only the members they use.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraReports.UI

Namespace DevExpress.XtraPrinting.Preview

    ''' <summary>The preview window: a ribbon (page 0: Export, Zoom, Close groups) over the rendered pages.</summary>
    Public Class PrintPreviewRibbonFormEx
        Inherits RibbonForm

        Private ReadOnly pagesPanel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown,
                                                                 .WrapContents = False, .BackColor = Color.DimGray}
        Private zoom As Single = 1.0F
        Friend Property Report As XtraReport

        Public Sub New()
            Text = "Seitenansicht"
            Size = New Size(980, 860)
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(pagesPanel)
            Dim rc As New RibbonControl()
            Dim page As New RibbonPage() With {.Text = "Seitenansicht", .Name = "rpPreview"}
            page.Groups.Add(NewGroup("rpgExport", "Exportieren", NewButton("bbiExportPdf", "PDF-Datei ...", AddressOf ExportPdf)))
            page.Groups.Add(NewGroup("rpgZoom", "Zoom", NewButton("bbiZoomIn", "Vergrößern", Sub() SetZoom(zoom * 1.25F)),
                                     NewButton("bbiZoomOut", "Verkleinern", Sub() SetZoom(zoom / 1.25F))))
            page.Groups.Add(NewGroup("rpgClose", "Schließen", NewButton("bbiClose", "Vorschau schließen", Sub() Close())))
            rc.Pages.Add(page)
            Ribbon = rc
        End Sub

        Private Shared Function NewButton(name As String, caption As String, action As Action) As BarButtonItem
            Dim b As New BarButtonItem() With {.Name = name, .Caption = caption}
            AddHandler b.ItemClick, Sub(s, e) action()
            Return b
        End Function

        Private Shared Function NewGroup(name As String, text As String, ParamArray items As BarItem()) As RibbonPageGroup
            Dim g As New RibbonPageGroup() With {.Name = name, .Text = text}
            For Each item As BarItem In items
                g.ItemLinks.Add(item)
            Next
            Return g
        End Function

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Report IsNot Nothing AndAlso Report.DisplayName <> "" Then Text = "Seitenansicht - " & Report.DisplayName
            ShowPages()
        End Sub

        Private Sub SetZoom(value As Single)
            zoom = Math.Max(0.25F, Math.Min(4.0F, value))
            ShowPages()
        End Sub

        ''' <summary>One picture per page of the report's document.</summary>
        Private Sub ShowPages()
            If Report Is Nothing Then Return
            Dim doc As RepDocument = Report.GetDocument()
            pagesPanel.SuspendLayout()
            For Each c As Control In pagesPanel.Controls.Cast(Of Control)().ToList()
                CType(c, PictureBox).Image?.Dispose()
                c.Dispose()
            Next
            pagesPanel.Controls.Clear()
            For i As Integer = 0 To doc.Pages.Count - 1
                Dim pb As New PictureBox With {.SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(12), .Name = "page" & (i + 1),
                                               .Image = RepBitmapPainter.Render(doc.Pages(i), i + 1, doc.Pages.Count, zoom)}
                pagesPanel.Controls.Add(pb)
            Next
            pagesPanel.ResumeLayout()
        End Sub

        Private Sub ExportPdf()
            Using dlg As New SaveFileDialog With {.Filter = "PDF Datei (*.pdf)|*.pdf", .FileName = If(Report.DisplayName <> "", IO.Path.GetFileNameWithoutExtension(Report.DisplayName), "Bericht") & ".pdf"}
                If dlg.ShowDialog(Me) = DialogResult.OK Then Report.ExportToPdf(dlg.FileName)
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraReports.UserDesigner

    ''' <summary>Opens designer windows; the stand-in's designer edits the report's layout file.</summary>
    Public Class XRDesignMdiController
        Friend Property Report As XtraReport

        ''' <summary>Opens the designer window for the report this controller belongs to.</summary>
        Public Sub AddNewReportDesigner()
            OpenReport(If(Report, New XtraReport()))
        End Sub

        Public Sub OpenReport(report As XtraReport)
            Using f As New XRDesignRibbonForm(report)
                f.ShowDialog()
            End Using
        End Sub
    End Class

    ''' <summary>A plain window with the report's layout (the stand-in's .repx XML) to edit, check and save.</summary>
    Public Class XRDesignRibbonForm
        Inherits Form

        Private ReadOnly editor As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                                     .AcceptsTab = True, .AcceptsReturn = True, .Font = New Font(FontFamily.GenericMonospace, 9.0F), .Name = "txtLayout"}
        Private ReadOnly status As New Label With {.Dock = DockStyle.Bottom, .Height = 22, .Name = "lblStatus"}
        Private ReadOnly report As XtraReport
        Private lineBreak As String = Environment.NewLine ' the file's own line breaks are kept when saving

        Public ReadOnly Property DesignMdiController As New XRDesignMdiController()

        Public Sub New(report As XtraReport)
            Me.report = report
            DesignMdiController.Report = report
            Text = "Berichts-Designer - " & If(report.LayoutPath, If(report.Name, ""))
            Size = New Size(900, 700)
            StartPosition = FormStartPosition.CenterScreen
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
            buttons.Controls.Add(NewButton("btnClose", "Schließen", Sub() Close()))
            buttons.Controls.Add(NewButton("btnSaveAs", "Speichern unter ...", Sub() Save(True)))
            buttons.Controls.Add(NewButton("btnSave", "Speichern", Sub() Save(False)))
            buttons.Controls.Add(NewButton("btnPreview", "Vorschau", AddressOf Preview))
            Controls.Add(editor)
            Controls.Add(status)
            Controls.Add(buttons)
            If report.LayoutPath IsNot Nothing AndAlso IO.File.Exists(report.LayoutPath) Then
                Dim original As String = IO.File.ReadAllText(report.LayoutPath)
                lineBreak = If(original.Contains(vbCrLf), vbCrLf, vbLf)
                editor.Text = original.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            Else
                Using ms As New IO.MemoryStream()
                    report.SaveLayout(ms)
                    editor.Text = System.Text.Encoding.UTF8.GetString(ms.ToArray()).TrimStart(ChrW(&HFEFF)).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                End Using
            End If
            editor.Select(0, 0)
        End Sub

        Private Shared Function NewButton(name As String, caption As String, action As Action) As Button
            Dim b As New Button With {.Name = name, .Text = caption, .AutoSize = True}
            AddHandler b.Click, Sub(s, e) action()
            Return b
        End Function

        ''' <summary>Reads the edited text into the report; a message and False when it is not a valid layout.</summary>
        Private Function Apply() As Boolean
            Try
                RepxFormat.Read(report, XDocument.Parse(editor.Text).Root)
                report.document = Nothing
                status.Text = "Layout übernommen."
                Return True
            Catch ex As Exception
                status.Text = "Fehler im Layout: " & ex.Message
                MessageBox.Show(Me, ex.Message, "Fehler im Layout", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        Private Sub Save(askPath As Boolean)
            If Not Apply() Then Return
            Dim path As String = report.LayoutPath
            If askPath OrElse path Is Nothing Then
                Using dlg As New SaveFileDialog With {.Filter = "Report-Layout (*.repx)|*.repx", .FileName = If(path, If(report.Name, "Bericht") & ".repx")}
                    If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                    path = dlg.FileName
                End Using
            End If
            IO.File.WriteAllText(path, editor.Text.Replace(vbCrLf, vbLf).Replace(vbLf, lineBreak), New System.Text.UTF8Encoding(False))
            report.LayoutPath = path
            Text = "Berichts-Designer - " & path
            status.Text = "Gespeichert: " & path
        End Sub

        Private Sub Preview()
            If Not Apply() Then Return
            Try
                Call New ReportPrintTool(report).ShowRibbonPreviewDialog()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Vorschau", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraReports.UI

    Public Class ReportPrintTool
        Implements IDisposable
        Private _form As XtraPrinting.Preview.PrintPreviewRibbonFormEx

        Public Sub New(report As XtraReport)
            Me.New(report, True)
        End Sub
        ''' <summary>
        ''' The createDocument argument is ignored in this stub, and the document is only built when
        ''' a preview is shown; in DevExpress, True makes the constructor create the report
        ''' document.
        ''' </summary>
        Public Sub New(report As XtraReport, createDocument As Boolean)
            Me.Report = report
        End Sub

        Public ReadOnly Property Report As XtraReport

        Public ReadOnly Property PreviewRibbonForm As XtraPrinting.Preview.PrintPreviewRibbonFormEx
            Get
                If _form Is Nothing OrElse _form.IsDisposed Then _form = New XtraPrinting.Preview.PrintPreviewRibbonFormEx With {.Report = Report}
                Return _form
            End Get
        End Property

        Public Sub ShowRibbonPreviewDialog()
            Report.GetDocument()
            PreviewRibbonForm.ShowDialog()
        End Sub
        ''' <summary>
        ''' ShowPreviewDialog and ShowPreview open the same ribbon preview window here, whereas
        ''' DevExpress shows its standard, non-ribbon preview form for these two calls.
        ''' </summary>
        Public Sub ShowPreviewDialog()
            ShowRibbonPreviewDialog()
        End Sub
        Public Sub ShowRibbonPreview()
            Report.GetDocument()
            PreviewRibbonForm.Show()
        End Sub
        Public Sub ShowPreview()
            ShowRibbonPreview()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _form?.Dispose()
        End Sub
    End Class

    Public Class ReportDesignTool
        Implements IDisposable
        Private _form As UserDesigner.XRDesignRibbonForm

        Public Sub New(report As XtraReport)
            Me.Report = report
        End Sub

        Public ReadOnly Property Report As XtraReport

        Public ReadOnly Property DesignRibbonForm As UserDesigner.XRDesignRibbonForm
            Get
                If _form Is Nothing OrElse _form.IsDisposed Then _form = New UserDesigner.XRDesignRibbonForm(Report)
                Return _form
            End Get
        End Property

        ''' <summary>
        ''' ShowDesignerDialog and ShowDesigner open the same ribbon form as the Ribbon variants
        ''' here; in DevExpress they use the standard designer form, not DesignRibbonForm.
        ''' </summary>
        Public Sub ShowDesignerDialog()
            DesignRibbonForm.ShowDialog()
        End Sub
        Public Sub ShowRibbonDesignerDialog()
            DesignRibbonForm.ShowDialog()
        End Sub
        Public Sub ShowDesigner()
            DesignRibbonForm.Show()
        End Sub
        Public Sub ShowRibbonDesigner()
            DesignRibbonForm.Show()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _form?.Dispose()
        End Sub
    End Class

End Namespace
