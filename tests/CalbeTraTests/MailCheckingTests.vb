Imports System.IO
Imports CalbeTra

Public Class MailCheckingTests

    <Fact>
    Public Sub AddressListKeepsValidOnesOnceAndNamesTheOthers()
        Dim invalid As String = ""
        ' The input has a leading space, an empty entry between ";;", a repeated address, one with
        ' a double dot and one without a dotted domain. The expected result keeps the two good
        ' addresses once each, in first-seen order, joined by ";".
        Assert.Equal("a.meier@fbg-example.de;kasse@fbg-example.de",
                     C_MailChecking.ValidEmailAddress(" a.meier@fbg-example.de;kasse@fbg-example.de;;a.meier@fbg-example.de;meier..a@fbg-example.de;kasse@fbg", invalid))
        ' ValidEmailAddress returns the rejected entries through its second argument, joined by
        ' "," rather than ";". The empty entry appears in neither list.
        Assert.Equal("meier..a@fbg-example.de,kasse@fbg", invalid)

        Dim err As String = ""
        ' One bad entry is enough to fail the whole list, and only that bad part comes back in
        ' err.
        Assert.False(C_MailChecking.CheckEmailAddres("kasse@fbg-example.de;kasse@fbg", err))
        Assert.Equal("kasse@fbg", err)
        Assert.True(C_MailChecking.CheckEmailAddres("kasse@fbg-example.de", err))
        ' A list made only of a separator counts as invalid rather than as an empty, valid list.
        Assert.False(C_MailChecking.CheckEmailAddres(";", err))
    End Sub

    <Fact>
    Public Sub MailDataNeedsValidAddressesAndExistingAttachments()
        Dim file = Path.GetTempFileName()
        Dim data As New C_MailData("mitglied@example.org") With {.MailCC = "kasse@fbg"}
        ' AddAttachemnt splits on ";" and drops paths whose file does not exist. So only the temp
        ' file is kept, as the next assertion shows.
        data.AddAttachemnt(file & ";" & file & ".fehlt")
        Assert.Equal({file}, data.MailAttachment)
        ' Adding to the list directly bypasses that filter, so the missing file reaches ValidData.
        data.MailAttachment.Add(file & ".fehlt")

        Assert.False(data.ValidData())
        ' ErrorMessage holds one line per problem, CC first and attachment second, separated by
        ' Environment.NewLine, with the offending value in brackets.
        Assert.Equal("MailAddressCc ist ungültig. [kasse@fbg]" & Environment.NewLine &
                     "Anhangdatei wurde nicht gefunden. [" & file & ".fehlt]", data.ErrorMessage)

        ' Once the caller mends both, the next check passes.
        data.MailCC = "kasse@fbg-example.de"
        data.MailAttachment.Remove(file & ".fehlt")
        ' Passing ErrorMessage as the assertion message shows the reasons if the recheck fails.
        Assert.True(data.ValidData(), data.ErrorMessage)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub CopyValuesKeepsTheMailAndItsHtmlView()
        Dim file = Path.GetTempFileName()
        Dim data As New C_MailData("mitglied@example.org") With {.MailSubject = "Beitrag", .MailFrom = "kasse@fbg-example.de", .ID = "7"}
        data.SetBodyHTML("<p>Rechnung</p>")
        ' The view is built from the same HTML, so the copy should expose identical text through
        ' its view stream.
        data.ConvertBodyToView("<p>Rechnung</p>")
        data.AddAttachemnt(file)
        ' The attachment file is removed before copying, and the copy is then expected to carry no
        ' attachment.
        IO.File.Delete(file)

        Dim copy = data.CopyValues()

        Assert.Equal("mitglied@example.org", copy.MailTo)
        Assert.Equal("Beitrag", copy.MailSubject)
        Assert.Equal("7", copy.ID)
        Assert.True(copy.IsBodyView)
        ' Reading the view's content stream confirms that the HTML, and not only the IsBodyView
        ' flag, was carried over.
        Assert.Equal("<p>Rechnung</p>", New StreamReader(copy.MailBodyView.ContentStream).ReadToEnd())
        Assert.Empty(copy.MailAttachment)
    End Sub

End Class
