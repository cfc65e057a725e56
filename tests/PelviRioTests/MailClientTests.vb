Imports System.IO
Imports CalbeTra
Imports PelviRio

Public Class MailClientTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own folder, which Dispose
    ''' deletes.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "pelvirio-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Points at the local SmtpListener's port and gives a user name and password, so the client
    ''' authenticates.
    ''' </summary>
    Private Shared Function Settings(port As Integer) As C_MailConfigaration
        Return New C_MailConfigaration("127.0.0.1", port.ToString) With {
            .SmtpUserName = "buchhaltung@fbg-example.de", .SmtpPassword = "geheim",
            .SmtpFrom = "buchhaltung@fbg-example.de"}
    End Function

    Private Function NewFile(name As String, size As Integer) As String
        Dim file = Path.Combine(_dir, name)
        ' The content is size bytes of value 65, so each file's size is exact.
        IO.File.WriteAllBytes(file, Enumerable.Repeat(CByte(65), size).ToArray)
        Return file
    End Function

    Private Function NewMail() As C_MailData
        ' The body's CRLF line break is expected as <br> in the sent mail.
        Return New C_MailData("mitglied@example.org") With {.MailSubject = "Beitrag 2026", .MailBody = "Guten Tag," & vbCrLf & "anbei die Rechnung."}
    End Function

    <Fact>
    Public Sub SmtpSendsMailWithAttachmentAndKeepsEmlCopy()
        Using smtp As New SmtpListener
            Dim data = NewMail()
            ' AddAttachemnt takes paths; the split test below passes two paths joined by a
            ' semicolon.
            data.AddAttachemnt(NewFile("Beitrag_2026.pdf", 2000))
            ' With MailEmlFilePath set, the sent message is also written to that file, which the
            ' loop below checks like the received copy.
            data.MailEmlFilePath = Path.Combine(_dir, "copy.eml")
            Dim client As New C_MailClient(Settings(smtp.Port), data)

            ' ErrorMessage is the assertion's message, so a failure shows the client's own reason.
            Assert.True(client.SendEmail(), client.ErrorMessage)

            Assert.Single(smtp.Messages)
            Assert.Equal("buchhaltung@fbg-example.de", smtp.AuthUser)
            Assert.Equal({"mitglied@example.org"}, smtp.Recipients)
            ' The same four checks run on the message the listener received and on the .eml copy.
            For Each mail In {smtp.Messages(0), File.ReadAllText(data.MailEmlFilePath)}
                Assert.Contains("Subject: Beitrag 2026", mail)
                Assert.Contains("Guten Tag,<br>anbei die Rechnung.", mail)
                Assert.Contains("filename=Beitrag_2026.pdf", mail)
                ' This is base64 text of the attachment's bytes, so it shows the file content was
                ' sent and not only its name.
                Assert.Contains("QUFBQUFB", mail)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub InvalidRecipientIsRefusedBeforeSending()
        Using smtp As New SmtpListener
            Dim data = NewMail()
            ' The recipient is replaced after C_MailData was built; SendEmail must return False
            ' with the address in its message, and no message may arrive.
            data.MailTo = "mitglied@example"
            Dim client As New C_MailClient(Settings(smtp.Port), data)

            Assert.False(client.SendEmail())
            Assert.StartsWith("E-Mail-Empfänger ist ungültig. [mitglied@example]", client.ErrorMessage)
            Assert.Empty(smtp.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AttachmentsOverMaxSizeGoInNumberedMails()
        Using smtp As New SmtpListener
            Dim data = NewMail()
            ' Both 600 KiB files are handed over in one semicolon-separated string.
            data.AddAttachemnt(NewFile("a.pdf", 600 * 1024) & ";" & NewFile("b.pdf", 600 * 1024))
            ' With MaxEmailSize 1 the two files do not go into one mail, so the client sends two
            ' numbered mails.
            Dim client As New C_MailClient(Settings(smtp.Port), data) With {.MaxEmailSize = 1}

            Assert.True(client.SendEmail(), client.ErrorMessage)

            Assert.Equal(2, smtp.Messages.Count)
            ' Subjects get the prefix Mail n/total, and the attachments keep their order: a.pdf in
            ' the first mail, b.pdf in the second.
            Assert.Contains("Subject: Mail 1/2 : Beitrag 2026", smtp.Messages(0))
            Assert.Contains("filename=a.pdf", smtp.Messages(0))
            Assert.DoesNotContain("filename=b.pdf", smtp.Messages(0))
            Assert.Contains("Subject: Mail 2/2 : Beitrag 2026", smtp.Messages(1))
            Assert.Contains("filename=b.pdf", smtp.Messages(1))
        End Using
    End Sub

    <Fact>
    Public Sub OAuth2SettingSendsThroughMailKit()
        ' Without user credentials no sign-in is asked for; with them the token comes from the
        ' Microsoft sign-in service, which is not reachable here.
        Using smtp As New SmtpListener
            Dim client As New C_MailClient(OAuth2Settings(smtp.Port), NewMail())

            Assert.True(client.SendEmail(), client.ErrorMessage)

            Assert.Single(smtp.Messages)
            Assert.Equal("", smtp.AuthUser)
            Assert.Contains("Subject: Beitrag 2026", smtp.Messages(0))
        End Using
    End Sub

    Private Shared Function OAuth2Settings(port As Integer) As C_MailConfigaration
        ' Starts from the password settings, so host, port and sender stay the same and only the
        ' sending method changes.
        Dim settings = MailClientTests.Settings(port)
        ' SendMailUsingOuth switches the client to the OAuth2 path, and the ids are set because
        ' that path is configured with them.
        settings.SendMailUsing = C_MailConfigaration.SendMailUsingOuth
        settings.AplicationClientId = "app-id"
        settings.AplicationTenantId = "tenant-id"
        settings.UseUserCredentials = False
        Return settings
    End Function

End Class
