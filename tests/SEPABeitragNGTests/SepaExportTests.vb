Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports ClosedXML.Excel
Imports DevExpress.XtraBars

''' <summary>
''' The SEPA Export (pain.008 file, log, payment date, protocol PDF) and the Excel export and print preview of
''' the journal, clicked in the main window against the SQL Server stand-in. The program looks its protocol
''' template up beside the running executable (here the test host), so the shipped one is put there first.
''' </summary>
Public Class SepaExportTests
    Implements IDisposable

    ''' <summary>
    ''' Every element lookup in the export file goes through this namespace, because pain.008 puts
    ''' all its elements in it and a name without it finds nothing.
    ''' </summary>
    Private Shared ReadOnly Pain As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
    Private Shared ReadOnly Shipped As String = Path.Combine(AppContext.BaseDirectory, "SEPAExport_Protokoll.repx")
    ''' <summary>
    ''' Application.StartupPath is the running executable's folder, here the test host's. That is
    ''' where the program looks for its protocol template, so the constructor copies the shipped one
    ''' here.
    ''' </summary>
    Private ReadOnly protokoll As String = Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")
    ''' <summary>
    ''' One temp folder shared by all tests of this class. The constructor deletes and recreates it
    ''' before each test, so each Single() lookup of an export, log or PDF file finds only that
    ''' test's file.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "SEPABeitragNG_Sepa")
    Private ReadOnly exportDir As String = Path.Combine(folder, "export")
    Private ReadOnly pdfDir As String = Path.Combine(folder, "pdf")
    ''' <summary>
    ''' Each test instance connects to the catalog its own TestCatalog.Create call returns.
    ''' </summary>
    Private ReadOnly connStr As String = TestCatalog.Create("SEPABeitragNG_Sepa")
    ''' <summary>
    ''' The current year is used for the documents' booking year and dates, the purpose texts, the
    ''' expected collection date and the Excel file name.
    ''' </summary>
    Private ReadOnly jahr As Integer = Date.Now.Year

    Public Sub New()
        ' The copy is skipped when both paths are one file, which would otherwise be copied onto
        ' itself.
        If protokoll <> Shipped Then File.Copy(Shipped, protokoll, True)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(exportDir)
        Directory.CreateDirectory(pdfDir)
        ' Settings row for ACL 1, the ACL MainWindow starts with by default. The export and backup
        ' paths both point at exportDir, and PDFs go to pdfDir. UTF-8 is expected to write no byte
        ' order mark. The purpose template takes %BEMERKUNG%, which Doc fills with "ART year".
        ' Later tests change this row with UPDATE.
        Execute(connStr, "INSERT INTO CUST_SEPA_MGBEITRAG (ID_ACL, SEPA_MGBEITRAG_EXPORT_PFAD, SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD, SEPA_MGBEITRAG_PDF_EXPORT_PFAD, SEPA_MGBEITRAG_ENCODING, " &
                "SEPA_MGBEITRAG_VERWENDUNGSZWECK) VALUES (1, @e, @e, @p, 'UTF-8', 'Beitrag %BEMERKUNG%')", New SqlParameter("@e", exportDir), New SqlParameter("@p", pdfDir))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The shipped template itself is never deleted, only the copy beside the test host.
        If protokoll <> Shipped Then File.Delete(protokoll)
    End Sub

    <Fact>
    Public Sub SepaExportWritesPain008ForTheBankDebitRowsSetsThePaymentDateAndRendersTheProtocol()
        Using w As New MainWindow(connStr)
            ' Three documents: members 1001 and 1002 pay by bank debit, and 1003 pays by invoice.
            Dim ids = {Doc("1001", "Mitgliedsbeitrag", 25D), Doc("1002", "Flächenbeitrag", 10.5D), Doc("1003", "Mitgliedsbeitrag", 40D)}
            ' Every journal row is selected, so the export must itself pick out the bank-debit
            ' rows.
            w.ShowJournal(selectAll:=True)

            ' The first box, the export notice, gets OK. The second, the payment-date question,
            ' gets Yes, so ZAHLDATUM is written.
            Dim boxes = Export(w, DialogResult.OK, DialogResult.Yes)

            ' Single fails if the export wrote no file or more than one.
            Dim xmlFile = Directory.GetFiles(exportDir, "*_BEITRAG.XML").Single()
            Assert.Contains("Export der SEPA Datei", boxes(0))
            ' SEPA_MGBEITRAG_ENCODING 'UTF-8': no byte order mark.
            Assert.Equal(AscW("<"), File.ReadAllBytes(xmlFile)(0))
            Dim x = XDocument.Load(xmlFile).Root.Element(Pain + "CstmrDrctDbtInitn")
            Assert.Equal("2", x.Element(Pain + "GrpHdr").Element(Pain + "NbOfTxs").Value)
            ' CtrlSum = 25 + 10.5 = 35.5. The invoice document's 40 is not counted, and NbOfTxs is
            ' 2, not 3.
            Assert.Equal("35.5", x.Element(Pain + "GrpHdr").Element(Pain + "CtrlSum").Value)
            ' The message id joins the exported mandate ids in journal order: M1001 then M1002.
            Assert.Equal("M1001M1002", x.Element(Pain + "GrpHdr").Element(Pain + "MsgId").Value)
            ' The creditor data sits in PmtInf. The debits under it are compared through
            ' Transactions, where the purpose text shows "ä" written as "ae" and a mandate suffix
            ' after two spaces.
            Dim pmt = x.Element(Pain + "PmtInf")
            Assert.Equal("Forstbetriebsgemeinschaft Oberland w.V.", pmt.Element(Pain + "Cdtr").Element(Pain + "Nm").Value)
            Assert.Equal("DE89370400440532013000", pmt.Element(Pain + "CdtrAcct").Descendants(Pain + "IBAN").Single().Value)
            Assert.Equal("BYLADEMMXXX", pmt.Element(Pain + "CdtrAgt").Descendants(Pain + "BIC").Single().Value)
            ' The requested collection date is the documents' due date, which Doc sets to 15
            ' March.
            Assert.Equal(jahr & "-03-15", pmt.Element(Pain + "ReqdColltnDt").Value)
            ' Gut Lindenhof (1003) pays by invoice and is left out.
            Assert.Equal({"M1001|25|DE12500105170648489890|Josef Huber|DE98ZZZ09999999999|Beitrag Mitgliedsbeitrag " & jahr & "  MandatNr.: M1001",
                          "M1002|10.5|DE27100777770209299700|Anna Maier|DE98ZZZ09999999999|Beitrag Flaechenbeitrag " & jahr & "  MandatNr.: M1002"},
                         Transactions(x))

            ' The payment date (the due date) is set for the exported documents only.
            Assert.Equal({"15.03." & jahr, "15.03." & jahr, ""},
                         ids.Select(Function(id) Format(Scalars(connStr, "SELECT ZAHLDATUM FROM WFP32_DOKUMENTE WHERE ID = " & id)(0))))
            ' An export without errors writes no log file.
            Assert.Empty(Directory.GetFiles(exportDir, "*Logdatei*"))

            ' The protocol PDF is looked up by its name suffix in the PDF path from the settings
            ' row.
            Dim pdf = PdfText(Directory.GetFiles(pdfDir, "*_SEPAExport_Protokoll.pdf").Single())
            Assert.Contains("DE98ZZZ09999999999", pdf)
            Assert.Contains("DE12500105170648489890", pdf)
            Assert.Contains("Anna Maier", pdf)
            ' The invoice payer's document does not appear in the protocol either.
            Assert.DoesNotContain("Lindenhof", pdf)
            Assert.Contains("2 Belege, Summe", pdf)
            ' In the program's culture (its UI thread's).
            Assert.Contains(w.OnUi(Function() 35.5D.ToString("N2")) & " €", pdf)
        End Using
    End Sub

    <Fact>
    Public Sub MergingPerMemberAndPurposePlaceholdersWithUmlautsCutAt140()
        ' Both options are set before the window starts: merging per member is on and the protocol
        ' is off.
        Execute(connStr, "UPDATE CUST_SEPA_MGBEITRAG SET SEPA_GEBUEHREN_ZUSAMMENFASSEN = 1, SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN = 1")
        Using w As New MainWindow(connStr)
            ' Member 1001 has two documents, 25 + 29.5 = 54.5, and member 1002 has one of 25. The
            ' total is 79.5.
            Dim ids = {Doc("1001", "Mitgliedsbeitrag", 25D), Doc("1001", "Flächenbeitrag", 29.5D), Doc("1002", "Mitgliedsbeitrag", 25D)}
            w.ShowJournal(selectAll:=True)
            ' The purpose text has three known placeholders, one unknown one and 150 "x"
            ' characters, so it is well over 140 characters before any cut.
            w.OnUi(Sub() CType(w.Member("txtVerwendungszweck"), Control).Text = "Beiträge für %VORNAME% %NAME%, %ORT% %UNBEKANNT% " & New String("x"c, 150))

            ' The payment-date question gets No.
            Export(w, DialogResult.OK, DialogResult.No)

            Dim x = XDocument.Load(Directory.GetFiles(exportDir, "*_BEITRAG.XML").Single()).Root.Element(Pain + "CstmrDrctDbtInitn")
            ' Huber's two documents become one debit, and both headers count the debits.
            Assert.Equal({"M1001|54.5", "M1002|25"}, Transactions(x).Select(Function(t) String.Join("|", t.Split("|"c).Take(2))))
            ' The group header counts the two merged debits, not the three documents.
            Assert.Equal("2", x.Element(Pain + "GrpHdr").Element(Pain + "NbOfTxs").Value)
            Assert.Equal("2", x.Element(Pain + "PmtInf").Element(Pain + "NbOfTxs").Value)
            ' 54.5 + 25 = 79.5, the sum of the merged debits.
            Assert.Equal("79.5", x.Element(Pain + "PmtInf").Element(Pain + "CtrlSum").Value)
            Dim ustrd = x.Descendants(Pain + "Ustrd").First().Value
            ' The purpose text is cut to exactly 140 characters.
            Assert.Equal(140, ustrd.Length)
            ' "ä" and "ü" become "ae" and "ue", the known placeholders are replaced by the
            ' member's data, and the unknown placeholder stays as written.
            Assert.StartsWith("Beitraege fuer Josef Huber, Bad Beispiel %UNBEKANNT% xxx", ustrd)
            ' With the purpose typed into the window, no mandate suffix is added to the cut text.
            Assert.DoesNotContain("MandatNr.", ustrd)

            ' Answered No: no payment date; the protocol is switched off.
            Assert.All(ids, Sub(id) Assert.IsType(Of DBNull)(Scalars(connStr, "SELECT ZAHLDATUM FROM WFP32_DOKUMENTE WHERE ID = " & id)(0)))
            ' With the protocol switched off, no PDF is written.
            Assert.Empty(Directory.GetFiles(pdfDir))
        End Using
    End Sub

    <Fact>
    Public Sub IbanOfWrongLengthIsLoggedAndASelectionWithoutBankDebitIsRefused()
        ' This IBAN is one character shorter than the 22-character German IBAN used elsewhere, so
        ' the export logs it.
        Execute(connStr, "UPDATE ADR_BANK SET IBAN = 'DE2710077777020929970' WHERE MANDAT_NR = 'M1002'")
        ' A 20-character Austrian IBAN: the same length check lets it pass, so only one error is
        ' logged.
        Execute(connStr, "UPDATE ADR_BANK SET IBAN = 'AT611904300234573201' WHERE MANDAT_NR = 'M1001'")
        Using w As New MainWindow(connStr)
            ' An invoice payer's document alone: the export is refused with a single box, and no
            ' file is written.
            Doc("1003", "Mitgliedsbeitrag", 40D)
            w.ShowJournal(selectAll:=True)
            Assert.Equal({"Es wurden keine passenden Datensätze ausgewählt."}, Export(w, DialogResult.OK))
            Assert.Empty(Directory.GetFiles(exportDir))

            ' After two more documents, ShowJournal reloads the journal so the new rows can be
            ' selected. The invoice document is still among them and is still skipped.
            Dim ids = {Doc("1001", "Mitgliedsbeitrag", 25D), Doc("1002", "Mitgliedsbeitrag", 25D)}
            w.ShowJournal(selectAll:=True)
            Dim boxes = Export(w, DialogResult.OK, DialogResult.Yes)

            ' The error notice comes first among the boxes.
            Assert.Contains("Es sind beim Export Fehler aufgetreten", boxes(0))
            ' Whether or not the log could be opened, the export goes on to the payment date and the window stays open.
            Assert.Contains(boxes, Function(b) b.StartsWith("Wollen Sie das Zahldatum"))
            ' Both documents get a payment date despite the logged error.
            Assert.All(ids, Sub(id) Assert.IsType(Of Date)(Scalars(connStr, "SELECT ZAHLDATUM FROM WFP32_DOKUMENTE WHERE ID = " & id)(0)))
            ' The main window survived the error path.
            Assert.True(Not w.Form.IsDisposed AndAlso w.OnUi(Function() w.Form.Visible))
            Dim log = File.ReadAllLines(Directory.GetFiles(exportDir, "*_Logdatei.txt").Single())
            Assert.Equal(2, log.Length)
            Assert.EndsWith(";M1002 Maier Anna IBAN hat nicht die erforderliche Länge. DE2710077777020929970", log(0))
            ' 2 bookings of 25 each give 50. CStr of 50.0 gives "50", with no decimals.
            Assert.EndsWith(";Es sind 1 Fehler von gesamt 2 Buchungen aufgetreten. Kontrollsumme: EUR " & CStr(50.0), log(1))
            ' The file is still written, with both debits.
            Dim x = XDocument.Load(Directory.GetFiles(exportDir, "*_BEITRAG.XML").Single()).Root
            ' Both debits are written in journal order, including the one whose IBAN was logged.
            Assert.Equal({"AT611904300234573201", "DE2710077777020929970"}, x.Descendants(Pain + "DbtrAcct").Select(Function(a) a.Descendants(Pain + "IBAN").Single().Value))
        End Using
    End Sub

    <Fact>
    Public Sub AmpersandAndAngleBracketsInNamesAndPurposeAreEscapedInTheFile()
        ' The protocol is off, so only the XML is checked.
        Execute(connStr, "UPDATE CUST_SEPA_MGBEITRAG SET SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN = 1")
        Execute(connStr, "UPDATE ADR_BANK SET KONTOINHABER = 'Huber <Josef>' WHERE MANDAT_NR = 'M1001'")
        Using w As New MainWindow(connStr)
            ' The remark is set on the new document's row. Doc returns that document's ID, which
            ' is appended to the WHERE clause.
            Execute(connStr, "UPDATE WFP32_DOKUMENTE SET BEMERKUNG = 'Wege & Brücken' WHERE ID = " & Doc("1001", "Mitgliedsbeitrag", 12D))
            w.ShowJournal(selectAll:=True)
            ' The creditor name typed into the window replaces the configured one for this export.
            w.OnUi(Sub() CType(w.Member("txtMandant"), Control).Text = "FBG Oberland & Co")

            Export(w, DialogResult.OK, DialogResult.No)

            Dim x = XDocument.Load(Directory.GetFiles(exportDir, "*_BEITRAG.XML").Single()).Root.Element(Pain + "CstmrDrctDbtInitn")
            ' Load succeeding shows the "&" and "<" were escaped, and Value gives them back as
            ' plain characters.
            Assert.Equal("FBG Oberland & Co", x.Element(Pain + "PmtInf").Element(Pain + "Cdtr").Element(Pain + "Nm").Value)
            Assert.Equal({"M1001|12|DE12500105170648489890|Huber <Josef>|DE98ZZZ09999999999|Beitrag Wege & Bruecken  MandatNr.: M1001"}, Transactions(x))
        End Using
    End Sub

    <Fact>
    Public Sub ExcelExportWritesTheJournalRowsAndPrintPreviewShowsTheGrid()
        Using w As New MainWindow(connStr)
            Doc("1001", "Mitgliedsbeitrag", 25D)
            Doc("1003", "Flächenbeitrag", 83.5D)
            w.ShowJournal(selectAll:=True)

            ' No answers are given, so every box gets OK.
            Dim boxes = w.OnUiAnswering(Sub() CType(w.Member("bbiExport"), BarItem).PerformClick())

            ' The Excel file goes to the PDF path, named after the year.
            Dim xlsx = Path.Combine(pdfDir, "Beitraege_" & jahr & ".xlsx")
            Assert.True(File.Exists(xlsx), String.Join("|", boxes))
            Using wb As New XLWorkbook(xlsx)
                Dim ws = wb.Worksheets.First()
                Dim head = ws.Row(1).CellsUsed().Select(Function(c) c.GetString()).ToList()
                Assert.Contains("ZAHLART", head)
                ' Columns are found by their header text. The +1 is needed because ClosedXML
                ' counts cells from 1.
                Dim nummer = head.IndexOf("NUMMER") + 1, betrag = head.IndexOf("ZAHLBETRAG") + 1
                ' Amounts are formatted in the invariant culture so the comparison does not depend
                ' on the test thread's culture.
                Assert.Equal({"M1001|25", "M1003|83.5"},
                             ws.RowsUsed().Skip(1).Select(Function(r) r.Cell(nummer).GetString() & "|" & r.Cell(betrag).GetDouble().ToString(Globalization.CultureInfo.InvariantCulture)))
            End Using

            ' The click runs through BeginInvoke because the preview is modal: Invoke would block
            ' until the preview closed.
            Dim click = w.Form.BeginInvoke(New Action(Sub() CType(w.Member("bbiPrintPreview"), BarItem).PerformClick()))
            Dim until = Date.Now.AddSeconds(60)
            Dim preview As DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx = Nothing
            ' The loop polls every 200 ms for up to 60 seconds until the preview window shows.
            Do While preview Is Nothing AndAlso Date.Now < until
                Threading.Thread.Sleep(200)
                preview = w.OnUi(Function() Application.OpenForms.OfType(Of DevExpress.XtraPrinting.Preview.PrintPreviewRibbonFormEx)().FirstOrDefault(Function(f) f.Visible))
            Loop
            Assert.NotNull(preview)
            w.OnUi(Sub()
                       ' The grid's report: the window's title over the journal's two rows.
                       Dim rep = CType(preview.GetType().GetProperty("Report", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(preview), DevExpress.XtraReports.UI.XtraReport)
                       ' The report made from the grid carries the window's title.
                       Assert.Equal(w.Form.Text, rep.DisplayName)
                       Assert.Equal(2, CType(rep.DataSource, DataTable).Rows.Count)
                       ' Closing the preview ends its modal loop, which lets the pending click
                       ' finish.
                       preview.Close()
                   End Sub)
            ' The click ends when the preview's modal loop has; only then is the main window closed.
            Assert.True(click.AsyncWaitHandle.WaitOne(30000), "the preview did not close")
        End Using
    End Sub

    ' ---- data and the user's steps ----

    ''' <summary>A fee document of this year for the member (due 15.03.), its purpose text "ART year"; returns its ID.</summary>
    Private Function Doc(member As String, art As String, betrag As Decimal) As Integer
        ' One document is inserted for each ADR row with that member number. Its date is 1 March,
        ' its due date 15 March, its remark is "ART year", and its hectares and VAT are 0.
        Execute(connStr, "INSERT INTO WFP32_DOKUMENTE (ID_ADR, ART, ZAHLBETRAG, DOC_NUMMER, BEMERKUNG, BUCHUNGSJAHR, DATUM, DATUM_FALLIG, HEKTAR, MWST_PROZENT) " &
                "SELECT ID, @art, @betrag, '1', @bem, @jahr, @d, @f, 0, 0 FROM ADR WHERE NUMMER = @nr",
                New SqlParameter("@art", art), New SqlParameter("@betrag", betrag), New SqlParameter("@bem", art & " " & jahr), New SqlParameter("@jahr", jahr),
                New SqlParameter("@d", New Date(jahr, 3, 1)), New SqlParameter("@f", New Date(jahr, 3, 15)), New SqlParameter("@nr", member))
        ' The highest ID in the table is returned as the new document's ID.
        Return CInt(Scalars(connStr, "SELECT MAX(ID) FROM WFP32_DOKUMENTE")(0))
    End Function

    ''' <summary>Clicks SEPA Export and answers its message boxes in turn; returns their texts.</summary>
    Private Shared Function Export(w As MainWindow, ParamArray answers() As DialogResult) As List(Of String)
        ' This button starts the SEPA Export. Its boxes are answered in the given order, and the
        ' last answer repeats for any further boxes.
        Return w.OnUiAnswering(Sub() CType(w.Member("bbiUberleiten"), BarItem).PerformClick(), answers)
    End Function

    ''' <summary>Each DrctDbtTxInf as "MndtId|amount|debtor IBAN|debtor|creditor id|purpose".</summary>
    Private Shared Function Transactions(x As XElement) As String()
        ' The Single calls fail if a transaction holds more than one mandate id, IBAN, other id or
        ' purpose text.
        Return x.Descendants(Pain + "DrctDbtTxInf").Select(Function(t) String.Join("|",
            t.Descendants(Pain + "MndtId").Single().Value, t.Element(Pain + "InstdAmt").Value,
            t.Element(Pain + "DbtrAcct").Descendants(Pain + "IBAN").Single().Value, t.Element(Pain + "Dbtr").Element(Pain + "Nm").Value,
            t.Descendants(Pain + "Othr").Single().Element(Pain + "Id").Value, t.Descendants(Pain + "Ustrd").Single().Value)).ToArray()
    End Function

    Private Shared Function Format(v As Object) As String
        ' DBNull becomes "", which marks a document without a payment date. A date becomes
        ' "dd.MM.yyyy", for example "15.03." followed by the year.
        Return If(IsDBNull(v), "", CDate(v).ToString("dd.MM.yyyy"))
    End Function

End Class
