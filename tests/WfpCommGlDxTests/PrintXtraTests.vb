Imports System.Reflection
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports WfpCommGlDx

''' <summary>
''' C_PrintXtra.DruckPreview as FrmMain's bbiPrintPreview calls it: the preview window opens with
''' the grid's visible columns and rows; the test reads the shown report's PDF and closes the window.
''' </summary>
Public Class PrintXtraTests

    <Fact>
    Public Sub PreviewShowsTheVisibleColumnsAndRowsAsTheGridShowsThem()
        Dim dt As New DataTable("M")
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("NUMMER", GetType(String))
        dt.Columns.Add("ZAHLBETRAG", GetType(Decimal))
        dt.Rows.Add(1, "FBG-0815", 123.4D)
        dt.Rows.Add(2, "FBG-4711", 56D)
        Using gc As New GridControl
            gc.MainView = New GridView
            gc.DataSource = dt
            Dim view = CType(gc.MainView, GridView)
            view.Columns("ID").Visible = False
            view.Columns("NUMMER").Caption = "Mitglied"
            view.Columns("ZAHLBETRAG").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            view.Columns("ZAHLBETRAG").DisplayFormat.FormatString = "0.00 EUR"

            ' The timer handler fills text and pages while DruckPreview runs; the asserts rely on
            ' the call returning only after the handler closed the window.
            Dim text As String = Nothing
            Dim pages As Integer = 0
            ' The preview gives no hook, so a timer polls every 300 ms for its window while the
            ' preview runs.
            Dim tmr As New Timer With {.Interval = 300}
            AddHandler tmr.Tick, Sub()
                                     Dim frm = Application.OpenForms.OfType(Of DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx)().FirstOrDefault()
                                     ' Until the window is visible the tick does nothing; Stop
                                     ' then makes the rest run once only.
                                     If frm Is Nothing OrElse Not frm.Visible Then Return
                                     tmr.Stop()
                                     ' Each PictureBox in the window counts as a shown page, so
                                     ' both rows must fit on one.
                                     pages = FindAll(frm).OfType(Of PictureBox)().Count()
                                     ' The shown report is held in a non-public Report property,
                                     ' read by reflection so its PDF text can be checked.
                                     Dim rep = CType(frm.GetType().GetProperty("Report", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), XtraReport)
                                     text = PdfText(rep)
                                     frm.Close()
                                 End Sub
            tmr.Start()
            C_PrintXtra.DruckPreview(gc, "Beitragsjournal 2026", 1)
            tmr.Dispose()

            Assert.Equal(1, pages)
            Assert.Contains("Beitragsjournal 2026", text)
            Assert.Contains("Mitglied", text)
            Assert.Contains("FBG-4711", text)
            ' Only "123" is required because the decimal separator of 0.00 depends on the culture.
            Assert.Contains("123", text)
            Assert.Contains("EUR", text)
            ' The hidden ID column must not appear, neither as header nor as values.
            Assert.DoesNotContain("ID", text)
        End Using
    End Sub

End Class
