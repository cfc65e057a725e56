Imports CalbeTra

Public Class MailConfigarationTests

    <Fact>
    Public Sub SmtpSettingsNeedHostPortUserAndSender()
        ' The parameterless constructor leaves host and port empty. "kasse" is not an address, and
        ' the name check is on by default here.
        Dim cfg As New C_MailConfigaration() With {.SmtpUserName = "kasse", .SmtpFrom = "kasse@fbg-example.de"}
        Assert.False(cfg.ValidData())
        ' Messages come in the order host, port, user name, one per line. SmtpFrom is valid, so it
        ' adds nothing.
        Assert.Equal("Smtp Host ist nicht vorhanden." & Environment.NewLine & "Smtp Port ist nicht vorhanden." & Environment.NewLine &
                     "Smtp UserName ist ungültig. [kasse]", cfg.ErrorMessage)

        ' The two-argument constructor takes host and port as strings. Switching off
        ' CheckUserNameMailFormat lets a plain user name pass.
        cfg = New C_MailConfigaration("127.0.0.1", "25") With {.SmtpUserName = "kasse", .SmtpFrom = "kasse@fbg-example.de", .CheckUserNameMailFormat = False}
        Assert.True(cfg.ValidData(), cfg.ErrorMessage)
    End Sub

    <Fact>
    Public Sub OAuth2AndGraphSettingsNeedTheirIdsFirst()
        ' In OAuth mode with no host, port or sender set, the missing client id is the only
        ' message. The SMTP checks do not report in this mode.
        Dim cfg As New C_MailConfigaration() With {.SendMailUsing = C_MailConfigaration.SendMailUsingOuth, .AplicationClientId = "", .AplicationTenantId = "tenant"}
        Assert.False(cfg.ValidData())
        Assert.Equal("Client-Id ist nicht vorhanden.", cfg.ErrorMessage)

        ' In Graph mode with a client id but an empty secret, the secret is the only complaint.
        cfg.SendMailUsing = C_MailConfigaration.SendMailUsingGrap
        cfg.AplicationClientId = "app"
        cfg.AplicationSecret = ""
        Assert.False(cfg.ValidData())
        Assert.Equal("Client-Secret ist nicht vorhanden.", cfg.ErrorMessage)

        cfg.AplicationSecret = "secret"
        ' Adding a sender address is the last step before the Graph settings validate.
        cfg.SmtpFrom = "kasse@fbg-example.de"
        Assert.True(cfg.ValidData(), cfg.ErrorMessage)
    End Sub

    <Fact>
    Public Sub CloneDataCopiesTheSettings()
        Dim cfg As New C_MailConfigaration("smtp.fbg-example.de", "587") With {
            .SmtpUserName = "kasse", .SmtpFrom = "kasse@fbg-example.de", .SmtpSSL = True,
            .SendMailUsing = C_MailConfigaration.SendMailUsingOuth, .AplicationClientId = "app", .AplicationTenantId = "tenant",
            .CheckUserNameMailFormat = False}

        ' CloneData returns a separate object carrying the same settings.
        Dim copy = cfg.CloneData()

        Assert.NotSame(cfg, copy)
        Assert.Equal("smtp.fbg-example.de", copy.SmtpHost)
        Assert.Equal("587", copy.SmtpPort)
        Assert.True(copy.SmtpSSL)
        ' UseOAuth2Client is not set here; it follows from SendMailUsing being SendMailUsingOuth.
        Assert.True(copy.UseOAuth2Client)
        Assert.Equal("tenant", copy.AplicationTenantId)
        ' Validating the copy shows the cloned settings, OAuth ids included, are complete on their
        ' own.
        Assert.True(copy.ValidData(), copy.ErrorMessage)
    End Sub

End Class
