Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection

''' <summary>
''' The documents selected in the journal mailed through Outlook's stand-in (stubs/Outlook), whose
''' sent mails land as .eml files in the folder OUTLOOK_OUTBOX.
''' </summary>
Public Class MailTests

    <Fact>
    Public Sub SendMailWritesOneEmlPerDocumentToInvoiceOrMainAddressWithPdfAndXRechnung()
        ' Each test gets its own catalog name and therefore its own temporary folder.
        Using p As New RunningProgram("SEPABeitragNG_Mail")
            ' Member 1001's PDF exists only on disk, 1002's only in the database, and 1003 has a
            ' PDF plus an XRechnung file.
            Dim huber = p.AddDocument("1001", "B-101", pdf:=True)
            Dim maier = p.AddDocument("1002", "B-102", pdf:=False, pdfInDb:=True)
            Dim lindenhof = p.AddDocument("1003", "B-103", pdf:=True, xrech:=True)
            p.ShowJournalAndSelect(huber, maier, lindenhof)

            p.Click("bbiSendMail")

            Dim mails = p.SentMails()
            ' Each of the three selected documents gave exactly one .eml file.
            Assert.Equal(3, mails.Count)
            ' The keys are sorted before comparing. Member 1003's mail goes to an invoice address
            ' rather than the main one.
            Assert.Equal({"anna.maier@example.org", "josef.huber@example.org", "rechnung@lindenhof.example"},
                         mails.Keys.OrderBy(Function(k) k).ToArray())
            ' The PDF kept in the database is attached under its document file name, just like a
            ' PDF on disk.
            Assert.Equal({"B-101.pdf"}, mails("josef.huber@example.org").Attachments)
            Assert.Equal({"B-102.pdf"}, mails("anna.maier@example.org").Attachments)
            Assert.Equal({"B-103.pdf", "XRech_B-103.xml"}, mails("rechnung@lindenhof.example").Attachments)
            Assert.Equal("Ihre Beitragsrechnung", mails("josef.huber@example.org").Subject)
            Assert.Contains("anbei Ihre Beitragsrechnung", mails("josef.huber@example.org").Body)
            ' The template is stored as RTF. The plain body must keep its text without the RTF
            ' control words.
            Assert.DoesNotContain("\rtf", mails("josef.huber@example.org").Body)
            Assert.Contains(p.Messages, Function(m) m.Contains("3/3 Mails verarbeitet"))
        End Using
    End Sub

    <Fact>
    Public Sub MemberWithoutAddressIsShownNotSentAndDocumentWithoutPdfIsCountedAndReselected()
        Using p As New RunningProgram("SEPABeitragNG_MailFail")
            ' Without an e-mail address, member 1002's mail cannot be sent directly.
            p.Sql("UPDATE ADR SET EMAIL = NULL WHERE NUMMER = '1002'")
            Dim huber = p.AddDocument("1001", "B-201", pdf:=False)
            Dim maier = p.AddDocument("1002", "B-202", pdf:=True)
            p.ShowJournalAndSelect(huber, maier)

            p.Click("bbiSendMail")

            ' No .eml is written: 1001 has no PDF, and 1002 has no recipient.
            Assert.Empty(p.SentMails())
            ' The mail without a recipient is shown with its PDF instead of being sent.
            Assert.Single(p.MailWindows)
            Assert.Contains("B-202.pdf", p.MailWindows(0))
            ' One of the two mails counts as processed, the shown one. The one without a PDF does
            ' not.
            Assert.Contains(p.Messages, Function(m) m.Contains("1/2 Mails verarbeitet"))
            ' Only the document without an attachment stays selected.
            Assert.Equal({huber}, p.SelectedDocumentIds())
        End Using
    End Sub

End Class

''' <summary>
''' The program started in a MainWindow on a catalog of its own, with a mail template, export folders and an
''' outbox; the message boxes and mail windows a click shows are answered "Yes"/"OK", and their texts kept.
''' </summary>
Friend Class RunningProgram
    Implements IDisposable

    Public ReadOnly ConnStr As String
    Public ReadOnly Folder As String
    ''' <summary>
    ''' Texts of the message boxes answered by `Click`, in the order they appeared.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Texts of the windows whose type is named `MailWindow`, kept apart from `Messages`.
    ''' </summary>
    Public ReadOnly MailWindows As New List(Of String)
    Private ReadOnly w As MainWindow

    Public Sub New(catalog As String)
        ConnStr = TestCatalog.Create(catalog)
        Folder = Path.Combine(Path.GetTempPath(), catalog)
        ' A folder left by an earlier run is deleted, so old files cannot count as sent mails or
        ' attachments.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        For Each d In {"pdf", "xrech", "outbox"}
            Directory.CreateDirectory(Path.Combine(Folder, d))
        Next
        ' The outbox variable is set before the window is created.
        Environment.SetEnvironmentVariable("OUTLOOK_OUTBOX", Path.Combine(Folder, "outbox"))
        w = New MainWindow(ConnStr)

        ' The settings row for ACL 1 is created only if it is missing, so the update below always
        ' has a row to change.
        Sql("INSERT INTO CUST_SEPA_MGBEITRAG (ID_ACL) SELECT 1 WHERE NOT EXISTS (SELECT ID FROM CUST_SEPA_MGBEITRAG WHERE ID_ACL = 1)")
        ' The update sets the mail subject, an RTF body and the PDF and XRechnung export folders
        ' inside this run's folder.
        Sql("UPDATE CUST_SEPA_MGBEITRAG SET SEPA_MAIL_BETREFF = 'Ihre Beitragsrechnung', " &
            "SEPA_MAIL_INHALT = '{\rtf1\ansi Sehr geehrte Damen und Herren,\par anbei Ihre Beitragsrechnung.\par}', " &
            "SEPA_MGBEITRAG_PDF_EXPORT_PFAD = '" & Path.Combine(Folder, "pdf") & "', " &
            "SEPA_MGBEITRAG_XRECH_EXPORT_PFAD = '" & Path.Combine(Folder, "xrech") & "' WHERE ID_ACL = 1")
    End Sub

    Public Sub Sql(statement As String, ParamArray pars() As SqlParameter)
        Execute(ConnStr, statement, pars)
    End Sub

    Public Function Scalar(statement As String) As Object
        Return Scalars(ConnStr, statement)(0)
    End Function

    ''' <summary>
    ''' A fee document of this year for the member: 'Mitgliedsbeitrag' of the given gross amount, its PDF on
    ''' disk (pdf) or in the database (pdfInDb), and an XRechnung file (xrech). Returns its ID.
    ''' </summary>
    Public Function AddDocument(member As String, number As String, pdf As Boolean, Optional pdfInDb As Boolean = False,
                                Optional xrech As Boolean = False, Optional gross As Decimal = 25D, Optional vat As Decimal = 0D) As Integer
        ' A trailing separator is added so that `DOC_DIRECTORY` plus `DOC_FILENAME` gives the full
        ' path.
        Dim pdfDir = Path.Combine(Folder, "pdf") & Path.DirectorySeparatorChar
        ' The file only needs PDF-like content. Its name is the document number plus ".pdf".
        If pdf Then File.WriteAllText(pdfDir & number & ".pdf", "%PDF-1.4 " & number)
        Dim xrechDir = Path.Combine(Folder, "xrech") & Path.DirectorySeparatorChar
        If xrech Then File.WriteAllText(xrechDir & "XRech_" & number & ".xml", "<Invoice/>")
        ' `DOC_FILENAME` is always stored, while `DOC_DIRECTORY` is empty unless the file is on
        ' disk. The XRechnung columns are NULL unless `xrech` is set.
        Sql("INSERT INTO WFP32_DOKUMENTE (ID_ADR, ART, ZAHLBETRAG, DOC_NUMMER, BEMERKUNG, BUCHUNGSJAHR, DOC_DIRECTORY, DOC_FILENAME, " &
            "DATUM, DATUM_FALLIG, MWST_PROZENT, XRECH_DIRECTORY, XRECH_FILENAME, DOKUMENT_FILE) " &
            "SELECT ID, 'Mitgliedsbeitrag', @gross, @nr, @bemerkung, @year, @pdfdir, @pdfname, @datum, @faellig, @vat, @xdir, @xname, @file " &
            "FROM ADR WHERE NUMMER = @member",
            New SqlParameter("@gross", gross), New SqlParameter("@nr", number), New SqlParameter("@bemerkung", "Mitgliedsbeitrag " & number), New SqlParameter("@year", Date.Today.Year),
            New SqlParameter("@pdfdir", If(pdf, pdfDir, "")), New SqlParameter("@pdfname", number & ".pdf"),
            New SqlParameter("@datum", New Date(Date.Today.Year, 3, 1)), New SqlParameter("@faellig", New Date(Date.Today.Year, 3, 15)),
            New SqlParameter("@vat", vat), New SqlParameter("@xdir", If(xrech, xrechDir, CObj(DBNull.Value))),
            New SqlParameter("@xname", If(xrech, "XRech_" & number & ".xml", CObj(DBNull.Value))),
            New SqlParameter("@file", SqlDbType.VarBinary) With {.Value = If(pdfInDb, CObj(Text.Encoding.ASCII.GetBytes("%PDF-1.4 " & number)), DBNull.Value)},
            New SqlParameter("@member", member))
        ' The new document's ID is taken as the highest ID in the table.
        Return CInt(Scalar("SELECT MAX(ID) FROM WFP32_DOKUMENTE"))
    End Function

    ''' <summary>Checks every fee type, loads the journal (FBG Oberland, this year) and selects the documents.</summary>
    Public Sub ShowJournalAndSelect(ParamArray ids() As Integer)
        ' `ShowJournal` belongs to `MainWindow` and returns the journal grid.
        Dim gv = w.ShowJournal()
        w.OnUi(Sub()
                   gv.ClearSelection()
                   For i = 0 To gv.RowCount - 1
                       ' Rows are matched by document ID, not by member, so a member's other
                       ' documents stay unselected.
                       If ids.Contains(CInt(gv.GetRowCellValue(i, "ID"))) Then gv.SelectRow(i)
                   Next
                   ' A document missing from the journal fails the test here, before any click is
                   ' made.
                   Assert.Equal(ids.Length, gv.SelectedRowsCount)
               End Sub)
    End Sub

    Public Function SelectedDocumentIds() As Integer()
        ' `GetSelectedRows` gives row handles, which are turned into document IDs so they can be
        ' compared with the IDs from `AddDocument`.
        Return w.OnUi(Function() Journal().GetSelectedRows().Select(Function(r) CInt(Journal().GetRowCellValue(r, "ID"))).ToArray())
    End Function

    ''' <summary>Clicks a ribbon button as the user does (hidden ones too); answers every window it shows with Yes
    ''' (OK), mail windows into MailWindows, the others into Messages, with all their texts.</summary>
    Public Sub Click(item As String)
        ' Every window the click opens is passed to this function, which records its texts and
        ' answers it with Yes.
        w.OnUiAnswering(Sub() CType(w.Member(item), DevExpress.XtraBars.BarItem).PerformClick(),
                        Function(f)
                            Dim texts = AllTexts(f)
                            ' Windows are sorted by type name only. Any window not named
                            ' `MailWindow` counts as a message.
                            If f.GetType().Name = "MailWindow" Then MailWindows.Add(texts) Else Messages.Add(texts)
                            f.DialogResult = DialogResult.Yes
                            Return texts
                        End Function)
    End Sub

    ''' <summary>The .eml files in the outbox, by recipient.</summary>
    Public Function SentMails() As Dictionary(Of String, SentMail)
        Dim mails As New Dictionary(Of String, SentMail)
        ' Files are enumerated as they are, and `Attachments` is sorted, so the result does not
        ' depend on file order.
        For Each f In Directory.GetFiles(Path.Combine(Folder, "outbox"), "*.eml")
            Dim msg = MimeKit.MimeMessage.Load(f)
            ' The key is all To addresses joined with ";". Two mails to the same recipients would
            ' make `Add` throw.
            mails.Add(String.Join(";", msg.To.Mailboxes.Select(Function(m) m.Address)),
                      New SentMail With {.Subject = msg.Subject, .Body = msg.TextBody,
                                         .Attachments = msg.Attachments.OfType(Of MimeKit.MimePart).Select(Function(a) a.FileName).OrderBy(Function(n) n).ToArray()})
        Next
        Return mails
    End Function

    Public Function Journal() As DevExpress.XtraGrid.Views.Grid.GridView
        Return CType(w.Member("gvJournal"), DevExpress.XtraGrid.Views.Grid.GridView)
    End Function

    Private Shared Function AllTexts(f As Form) As String
        Dim parts As New List(Of String) From {f.Text}
        ' `msgbox_text` is read through reflection when the form type has such a private field.
        ' Other forms contribute only their caption and control texts.
        Dim msgField = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If msgField IsNot Nothing Then parts.Add(CStr(msgField.GetValue(f)))
        ' The stack walks every nested control, so texts inside panels and group boxes are
        ' collected too.
        Dim stack As New Stack(Of Control)(f.Controls.Cast(Of Control)())
        Do While stack.Count > 0
            Dim c = stack.Pop()
            parts.Add(c.Text)
            For Each child As Control In c.Controls
                stack.Push(child)
            Next
        Loop
        Return String.Join(" | ", parts)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The `Finally` clears the outbox variable even if disposing the window throws, so it does
        ' not remain set for later tests.
        Try
            w.Dispose()
        Finally
            Environment.SetEnvironmentVariable("OUTLOOK_OUTBOX", Nothing)
        End Try
    End Sub
End Class

''' <summary>
''' One sent mail as read from its .eml file: subject, plain-text body and sorted attachment file
''' names.
''' </summary>
Friend Class SentMail
    Public Subject As String
    Public Body As String
    Public Attachments As String()
End Class
