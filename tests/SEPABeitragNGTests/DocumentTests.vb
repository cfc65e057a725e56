Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports DevExpress.XtraBars

''' <summary>
''' The fee documents: the template list, the print preview, the PDF export and the layout design, through
''' FrmMain's ribbon buttons against the SQL Server stand-in and the report stand-in. The program looks for its
''' templates beside the running executable (here the test host), so each test puts the shipped
''' Beitrag_Vorlage.repx there first and takes it away again at the end.
''' </summary>
Public Class DocumentTests
    Implements IDisposable

    Private Shared ReadOnly Shipped As String = Path.Combine(AppContext.BaseDirectory, "Beitrag_Vorlage.repx")
    Private ReadOnly vorlage As String = Path.Combine(Application.StartupPath, "Beitrag_Vorlage.repx")
    Private ReadOnly pdfDir As String = Path.Combine(Path.GetTempPath(), "SEPABeitragNG_Documents", "pdf")
    Private ReadOnly connStr As String = TestCatalog.Create("SEPABeitragNG_Documents")
    Private ReadOnly jahr As Integer = Date.Now.Year

    Public Sub New()
        File.Copy(Shipped, vorlage, True)
        If Directory.Exists(pdfDir) Then Directory.Delete(pdfDir, True)
        Directory.CreateDirectory(pdfDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In Directory.GetFiles(Application.StartupPath, "Beitrag_*.repx")
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub TemplateListShowsEveryBeitragTemplateInTheRibbonWithTheShippedOneChosen()
        Dim mahnung = Path.Combine(Application.StartupPath, "Beitrag_Mahnung.repx")
        File.Copy(Shipped, mahnung, True)
        Using w As New MainWindow(connStr)
            w.OnUi(Sub()
                       Dim bsi = CType(w.Member("bsiRepTemplate"), BarSubItem)
                       Dim group = CType(w.Member("rpgDrucken"), DevExpress.XtraBars.Ribbon.RibbonPageGroup)
                       Assert.Contains(group.ItemLinks.Cast(Of BarItemLink), Function(l) l.Item Is bsi)
                       Assert.Equal({"Beitrag_Vorlage", "Beitrag_Mahnung"}, bsi.ItemLinks.Cast(Of BarItemLink).Select(Function(l) l.Item.Caption))
                       Assert.Equal(BarItemVisibility.Always, bsi.Visibility)
                       Assert.Equal(vorlage, CStr(CType(w.Member("bbiPreview"), BarItem).Tag))
                       bsi.ItemLinks(1).Item.PerformClick()
                       Assert.Equal(mahnung, CStr(CType(w.Member("bbiPreview"), BarItem).Tag))
                       Assert.Equal("Beitrag_Mahnung", bsi.Caption)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub PreviewShowsOnePagePerSelectedBelegWithItsMemberAndFeeLines()
        Using w As New MainWindow(connStr)
            Dim ids = Seed(w, "1001, Mitgliedsbeitrag", "1001, Flächenbeitrag", "1003, Mitgliedsbeitrag")
            Dim preview = OpenPreview(w)
            Dim pages = PdfPages(w, preview)
            w.OnUi(Sub() preview.Close())

            ' One page per Beleg: the member's address and a line for each of its selected documents.
            Assert.Equal(2, pages.Length)
            Assert.Contains("Huber", pages(0))
            Assert.Contains("Dorfstraße 3", pages(0))
            Assert.Contains("Mitgliedsbeitrag", pages(0))
            Assert.Contains("Flächenbeitrag", pages(0))
            Assert.Contains("Gut Lindenhof GbR", pages(1))
            Assert.Contains("Lindenhof 1", pages(1))
            Assert.DoesNotContain("Huber", pages(1))
            Assert.Equal(ids.Cast(Of Object), Scalars(connStr, "SELECT ID_SELECTED FROM ADDON_SELECTED_IDS WHERE ID_ADDON = 20201125 AND ID_USERS = 2 AND ID_ACL = 1 ORDER BY ID_SELECTED"))
        End Using
    End Sub

    <Fact>
    Public Sub PdfExportWritesOneFilePerDocumentOrStoresItAndHandsItToTheMailProcedure()
        Using w As New MainWindow(connStr)
            Dim ids = Seed(w, "1001, Mitgliedsbeitrag", "1002, Mitgliedsbeitrag")
            ClickAndConfirm(w, "bbiExportPDF")
            Dim huber = Path.Combine(pdfDir, "Beitrag_" & jahr & "_9001_M1001_101.pdf")
            Dim maier = Path.Combine(pdfDir, "Beitrag_" & jahr & "_9001_M1002_102.pdf")
            Assert.True(File.Exists(huber), String.Join(", ", Directory.GetFiles(pdfDir)))
            Assert.Contains("Huber", PdfText(huber))
            Assert.DoesNotContain("Maier", PdfText(huber))
            Assert.Contains("Maier", PdfText(maier))
            Assert.Equal({pdfDir & "\beitrag_" & jahr & "_9001_m1001_101.pdf", pdfDir & "\beitrag_" & jahr & "_9001_m1002_102.pdf"},
                         Scalars(connStr, "SELECT DOC_DIRECTORY + LOWER(DOC_FILENAME) FROM WFP32_DOKUMENTE ORDER BY ID"))

            ' Stored in the database instead, and handed to the mail procedure.
            Execute(connStr, "UPDATE CUST_SEPA_MGBEITRAG SET SEPA_PDF_IN_DB_SPEICHERN = 1, SEPA_MAILVERSAND_VERWENDEN = 1")
            File.Delete(huber)
            ClickAndConfirm(w, "bbiExportPDF")
            Dim stored = CType(Scalars(connStr, "SELECT DOKUMENT_FILE FROM WFP32_DOKUMENTE WHERE ID = " & ids(0))(0), Byte())
            Assert.Equal(File.ReadAllBytes(huber), stored)
            Assert.Equal({ids(0).ToString & ":Beitrag_" & jahr & "_9001_M1001_101.pdf", ids(1).ToString & ":Beitrag_" & jahr & "_9001_M1002_102.pdf"},
                         Scalars(connStr, "SELECT CAST(ID_WFP32_DOKUMENTE AS varchar(10)) + ':' + DOCUMENT FROM MAILVERSAND WHERE IS_EMAIL = 1 ORDER BY ID"))

            ' One combined file, named in the save dialog.
            Execute(connStr, "UPDATE CUST_SEPA_MGBEITRAG SET SEPA_PDF_EINZEL_PRO_BELEG = 0, SEPA_PDF_IN_DB_SPEICHERN = 0, SEPA_MAILVERSAND_VERWENDEN = 0")
            w.Form.BeginInvoke(New Action(Sub() CType(w.Member("bbiExportPDF"), BarItem).PerformClick()))
            Dim save = w.WaitFor(Of Form)(Function(f) SaveButton(f) IsNot Nothing)
            w.OnUi(Sub() SaveButton(save).PerformClick())
            Confirm(w)
            Dim gesamt = PdfText(Path.Combine(pdfDir, "Beitraege_gesamt_" & jahr & ".pdf")).TrimEnd(ChrW(12)).Split(ChrW(12))
            Assert.Equal(2, gesamt.Length)
            Assert.Contains("Huber", gesamt(0))
            Assert.Contains("Maier", gesamt(1))
            Assert.Equal({"Beitraege_gesamt_" & jahr & ".pdf"}, Scalars(connStr, "SELECT DISTINCT DOC_FILENAME FROM WFP32_DOKUMENTE"))
        End Using
    End Sub

    <Fact>
    Public Sub DesignToolOpensTheChosenTemplateAndASavedChangeShowsInTheNextPreview()
        Using w As New MainWindow(connStr)
            Seed(w, "1001, Mitgliedsbeitrag")
            ' From the preview's edit button, which the program points at its own bbiEdit handler.
            Dim preview = OpenPreview(w)
            Dim edit = CType(GetType(CylaRa.F_R_PrintRibb).GetField("_bbiEdit", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(preview), BarItem)
            w.OnUi(Sub() edit.PerformClick())
            Dim designer = w.WaitFor(Of DevExpress.XtraReports.UserDesigner.XRDesignRibbonForm)()
            w.OnUi(Sub()
                       Dim txt = designer.Controls.Find("txtLayout", True)(0)
                       Assert.Contains("Beitragsrechnung [BUCHUNGSJAHR]", txt.Text)
                       txt.Text = txt.Text.Replace("Beitragsrechnung [BUCHUNGSJAHR]", "Beitragsbescheid [BUCHUNGSJAHR]")
                       CType(designer.Controls.Find("btnSave", True)(0), Button).PerformClick()
                       designer.Close()
                       preview.Close()
                   End Sub)
            Assert.Contains("Beitragsbescheid", File.ReadAllText(vorlage))
            preview = OpenPreview(w)
            Assert.Contains("Beitragsbescheid " & jahr, PdfPages(w, preview)(0))
            w.OnUi(Sub() preview.Close())

            ' From the ribbon's design button.
            w.OnUi(Sub() CType(w.Member("btnDesignReport"), BarItem).PerformClick())
            designer = w.WaitFor(Of DevExpress.XtraReports.UserDesigner.XRDesignRibbonForm)()
            w.OnUi(Sub()
                       Assert.Contains(vorlage, designer.Text)
                       Assert.Contains("Beitragsbescheid", designer.Controls.Find("txtLayout", True)(0).Text)
                       designer.Close()
                   End Sub)
        End Using
    End Sub

    ' ---- the test's data and the steps a user takes ----

    ''' <summary>The fee documents ("member number, fee type"; one Beleg-Nr. per member, from 101 on, all of FBG 9001),
    ''' the export settings of ACL 1, the journal refreshed and all its documents selected; returns their IDs.</summary>
    Private Function Seed(w As MainWindow, ParamArray docs As String()) As Integer()
        Dim belege As New List(Of String)
        For Each doc In docs
            Dim nummer = doc.Split(","c)(0), art = doc.Split(","c)(1).Trim()
            If Not belege.Contains(nummer) Then belege.Add(nummer)
            Execute(connStr, "INSERT INTO WFP32_DOKUMENTE (ID_ADR, ART, ZAHLBETRAG, DOC_NUMMER, BEMERKUNG, BUCHUNGSJAHR, DATUM, DATUM_FALLIG, HEKTAR, MWST_PROZENT) " &
                    "SELECT ID, @art, 25.00, '" & (100 + belege.Count) & "', @bem, " & jahr & ", @d, @d, 0, 0 FROM ADR WHERE NUMMER = '" & nummer & "'",
                    New SqlParameter("@art", art), New SqlParameter("@bem", art & " für das Jahr " & jahr), New SqlParameter("@d", New Date(jahr, 3, 1)))
        Next
        Execute(connStr, "DELETE FROM CUST_SEPA_MGBEITRAG WHERE ID_ACL = 1")
        Execute(connStr, "INSERT INTO CUST_SEPA_MGBEITRAG (ID_ACL, SEPA_MGBEITRAG_PDF_EXPORT_PFAD, SEPA_PDF_EINZEL_PRO_BELEG, SEPA_PDF_IN_DB_SPEICHERN, SEPA_MAILVERSAND_VERWENDEN) " &
                "VALUES (1, @p, 1, 0, 0)", New SqlParameter("@p", pdfDir))
        Dim ids = Scalars(connStr, "SELECT ID FROM WFP32_DOKUMENTE ORDER BY ID").Select(Function(x) CInt(x)).ToArray()
        w.ShowJournal(selectAll:=True)
        Return ids
    End Function

    ''' <summary>Clicks Druckvorschau and returns the preview window it opens (modal, so the click is posted).</summary>
    Private Function OpenPreview(w As MainWindow) As CylaRa.F_R_PrintRibb
        w.Form.BeginInvoke(New Action(Sub() CType(w.Member("bbiPreview"), BarItem).PerformClick()))
        Return w.WaitFor(Of CylaRa.F_R_PrintRibb)()
    End Function

    ''' <summary>The previewed report's pages as text (written to PDF and read back).</summary>
    Private Function PdfPages(w As MainWindow, preview As CylaRa.F_R_PrintRibb) As String()
        Dim file = Path.Combine(pdfDir, "preview.pdf")
        w.OnUi(Sub() CType(GetType(CylaRa.F_R_PrintRibb).GetField("_report", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(preview),
                          DevExpress.XtraReports.UI.XtraReport).ExportToPdf(file))
        Return PdfText(file).TrimEnd(ChrW(12)).Split(ChrW(12))
    End Function

    ''' <summary>Clicks a ribbon button whose job ends in a message box, and answers that box with OK.</summary>
    Private Sub ClickAndConfirm(w As MainWindow, item As String)
        w.Form.BeginInvoke(New Action(Sub() CType(w.Member(item), BarItem).PerformClick()))
        Confirm(w)
    End Sub

    Private Sub Confirm(w As MainWindow)
        Dim box = w.WaitFor(Of Form)(Function(f) f.GetType().Name = "MessageBoxForm")
        w.OnUi(Sub()
                   ' Mono's message box form keeps its text in a field of its own.
                   Assert.Equal("Export beendet!", box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                   box.DialogResult = DialogResult.OK
               End Sub)
    End Sub

    ''' <summary>The Save button of Mono's file dialog, if the form is one.</summary>
    Private Shared Function SaveButton(f As Control) As Button
        For Each c As Control In f.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = "Save" Then Return CType(c, Button)
            Dim inner = SaveButton(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

End Class
