' Stand-in for Outlook's interop (Microsoft.Office.Interop.Outlook). Outlook is a host program and there is
' no COM here, so this is a plain replacement with only the members the program calls:
' Application.CreateItem(OlItemType.olMailItem) gives a MailItem (To, Subject, Body or RTFBody, Attachments).
' A body given as RTF (RTFBody, the bytes of an RTF document) is sent and shown as its plain text.
' MailItem.Send writes the mail with its attachments as a MIME .eml file into the outbox folder named by the
' environment variable OUTLOOK_OUTBOX (default: the folder "Outbox" in the user's temp folder).
' MailItem.Display shows the mail in a plain window (To, Subject, body, attachments).
Imports System.IO
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Class Application
        Public Function CreateItem(itemType As OlItemType) As Object
            If itemType <> OlItemType.olMailItem Then Throw New NotSupportedException("Only mail items.")
            Return New MailItem()
        End Function
    End Class

    Public Class Attachments
        Private ReadOnly _files As New List(Of String)

        Public Function Add(source As Object) As Object
            Dim file As String = CStr(source)
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("Attachment not found.", file)
            _files.Add(file)
            Return file
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _files.Count
            End Get
        End Property

        Friend ReadOnly Property Files As List(Of String)
            Get
                Return _files
            End Get
        End Property
    End Class

    Public Class MailItem
        Public Property [To] As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""

        ''' <summary>The body as the bytes of an RTF document; setting it sets Body to the document's text.</summary>
        Public Property RTFBody As Byte()
            Get
                Using box As New RichTextBox() With {.Text = Body}
                    Return Text.Encoding.UTF8.GetBytes(box.Rtf)
                End Using
            End Get
            Set(value As Byte())
                Dim rtf As String = If(value Is Nothing, "", Text.Encoding.UTF8.GetString(value))
                If Not rtf.TrimStart().StartsWith("{\rtf", StringComparison.Ordinal) Then
                    Body = rtf
                    Return
                End If
                Using box As New RichTextBox()
                    box.Rtf = rtf
                    Body = box.Text
                End Using
            End Set
        End Property
        Public ReadOnly Property Attachments As New Attachments()

        ''' <summary>Folder the sent mails are written to (OUTLOOK_OUTBOX or %TEMP%\Outbox).</summary>
        Public Shared Function OutboxFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable("OUTLOOK_OUTBOX")
            If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "Outbox")
            Return folder
        End Function

        Private Function ToMime() As MimeKit.MimeMessage
            Dim msg As New MimeKit.MimeMessage()
            msg.From.Add(New MimeKit.MailboxAddress(Environment.UserName, Environment.UserName & "@localhost"))
            For Each addr As String In Me.To.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                msg.To.Add(MimeKit.MailboxAddress.Parse(addr.Trim()))
            Next
            msg.Subject = Subject
            msg.Date = DateTimeOffset.Now
            Dim builder As New MimeKit.BodyBuilder() With {.TextBody = Body}
            For Each file As String In Attachments.Files
                builder.Attachments.Add(DisplayName(file), IO.File.ReadAllBytes(file))
            Next
            msg.Body = builder.ToMessageBody()
            Return msg
        End Function

        ''' <summary>An attachment's name as Outlook shows it: the last part of its path (\ or /).</summary>
        Friend Shared Function DisplayName(file As String) As String
            Return file.Substring(file.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        End Function

        ''' <summary>Writes the mail as an .eml file into the outbox folder.</summary>
        Public Sub Send()
            If Me.To.Trim() = "" Then Throw New InvalidOperationException("The mail has no recipient.")
            Dim msg As MimeKit.MimeMessage = ToMime()
            Dim folder As String = OutboxFolder()
            Directory.CreateDirectory(folder)
            Dim file As String = Path.Combine(folder, DateTime.Now.ToString("yyyyMMdd_HHmmss_fff") & "_" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".eml")
            msg.WriteTo(file)
        End Sub

        ''' <summary>Shows the mail in a plain window; modal when asked, as the program calls it.</summary>
        Public Sub Display(Optional modal As Object = False)
            Dim frm As New MailWindow(Me)
            If CBool(modal) Then
                frm.ShowDialog()
                frm.Dispose()
            Else
                frm.Show()
            End If
        End Sub

        Friend ReadOnly Property AttachmentFiles As List(Of String)
            Get
                Return Attachments.Files
            End Get
        End Property
    End Class

    ''' <summary>The plain window Display shows: recipient, subject, body and the attached files.</summary>
    Friend Class MailWindow
        Inherits Form

        Public Sub New(mail As MailItem)
            Text = If(mail.Subject = "", "Nachricht", mail.Subject)
            Width = 640
            Height = 480
            StartPosition = FormStartPosition.CenterScreen

            Dim head As New TableLayoutPanel() With {.Dock = DockStyle.Top, .ColumnCount = 2, .AutoSize = True}
            head.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            head.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            AddLine(head, "An:", mail.To)
            AddLine(head, "Betreff:", mail.Subject)
            AddLine(head, "Anlagen:", String.Join("; ", mail.AttachmentFiles.Select(Function(f) MailItem.DisplayName(f))))

            Dim body As New TextBox() With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                                            .Dock = DockStyle.Fill, .Text = mail.Body}
            Dim btnClose As New Button() With {.Text = "Schließen", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            Controls.Add(body)
            Controls.Add(head)
            Controls.Add(btnClose)
            CancelButton = btnClose
            ActiveControl = btnClose
        End Sub

        Private Shared Sub AddLine(panel As TableLayoutPanel, caption As String, value As String)
            panel.Controls.Add(New Label() With {.Text = caption, .AutoSize = True})
            panel.Controls.Add(New TextBox() With {.Text = value, .ReadOnly = True, .Dock = DockStyle.Fill})
        End Sub
    End Class

End Namespace
