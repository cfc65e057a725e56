Imports WfpLoc

Public Class WfpLocTests

    <Fact>
    Public Sub MessageCodeTakesItsArguments()
        ' C_Loc keeps its language between tests, so each test opens the shared connection, which
        ' returns at once when already open, and sets its language.
        TestDb.Open()
        C_Loc.SetLanguage("DE")
        ' The text in braces after the code is inserted into the message; an unknown code yields
        ' "<code> is NOT DEFINED" instead of throwing.
        Assert.Equal("Das Verzeichnis ""C:\Export"" existiert nicht oder ist nicht erreichbar.", C_Loc.MeldungText("FE-GL-58{C:\Export}"))
        Assert.Equal("XX-00-00 is NOT DEFINED", C_Loc.MeldungText("XX-00-00"))
    End Sub

    <Fact>
    Public Sub CaptionsAreLoadedByIdWithFallback()
        TestDb.Open()
        C_Loc.SetLanguage("DE")
        ' Ids go in as one comma-separated string and come back keyed by their text; an id with no
        ' entry gets a NOT DEFINED text.
        Dim col As Collection = C_Loc.LoadColString(0, "25,1492,999999", "")
        Assert.Equal("Beiträge", col("25"))
        Assert.Equal("Übergeleitet", col("1492"))
        Assert.Equal("ID=999999 is NOT DEFINED", col("999999"))
        ' Another language is read for this call only.
        Assert.Equal("Contributions", C_Loc.LoadColString(0, "25", "GB")("25"))
        ' A language passed to the call does not change the current one; "" means the current
        ' language.
        Assert.Equal("DE", C_Loc.Language)
        Assert.Equal("Beiträge", C_Loc.LoadColString(0, "25", "")("25"))
    End Sub

    <Fact>
    Public Sub FormCaptionsEndingInDollarAreLocalised()
        TestDb.Open()
        C_Loc.SetLanguage("GB")
        Try
            Using f As New Form With {.Name = "FrmLoc", .Text = "Beiträge$"}
                Dim lblKnown As New Label With {.Name = "lblKnown", .Text = "Übergeleitet$"}
                Dim lblUnknown As New Label With {.Name = "lblUnknown", .Text = "Unbekannt$"}
                Dim lblPlain As New Label With {.Name = "lblPlain", .Text = "Betrag"}
                Dim pnl As New Panel With {.Name = "pnl"}
                pnl.Controls.Add(lblKnown)
                f.Controls.AddRange({pnl, lblUnknown, lblPlain})
                ' Only texts ending in $ are looked up, also inside the panel; unknown ones just
                ' lose the $, and texts without $ stay unchanged.
                C_Loc.LoadFormStrings(f)
                Assert.Equal("Contributions", f.Text)
                Assert.Equal("Transferred", lblKnown.Text)
                Assert.Equal("Unbekannt", lblUnknown.Text)
                Assert.Equal("Betrag", lblPlain.Text)
            End Using
        Finally
            ' DE is restored even on failure, since the other tests expect German texts.
            C_Loc.SetLanguage("DE")
        End Try
    End Sub

End Class
