Imports LanreTo
Imports MelriTo

Public Class SettingsPolygonTests

    <Fact>
    Public Sub PolygonStyleIsSavedAsOptionsAndLoadedBack()
        ' C_Optionen is read and written further down, so the test database is opened before the
        ' polygon saves anything.
        TestDb.Open()
        ' Eight upper-case hex characters of a new GUID make the option keys of each run new, so
        ' values from earlier runs cannot satisfy the reads below.
        Dim tag = "T" & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        Dim polygon As New C_SettingsPolygon(tag, New SolidBrush(Color.Red), New Pen(Color.Black, 1))
        polygon.ApplyPolygonSettings(Color.FromArgb(10, 20, 30), 40, Color.FromArgb(200, 100, 0), 3)
        Assert.Equal(40, polygon.IndexTransparent)

        polygon.SavePolygonSettings()

        Dim key = "GMAP_POLYGON_" & tag
        Assert.Equal("10,20,30", C_Optionen.GetText(key & "_BKG_COLOR"))
        ' The stored transparency is 153 and not the index 40 set above, yet loading 153 below
        ' gives IndexTransparent 40 again, so the stored number and the index are different
        ' scales.
        Assert.Equal(153, C_Optionen.GetNumber(key & "_BKG_TRANSP"))
        Assert.Equal("200,100,0", C_Optionen.GetText(key & "_BORDER_COLOR"))
        Assert.Equal(3, C_Optionen.GetNumber(key & "_BORDER_WIDTH"))

        ' This is a fresh instance with the same tag and default brush and pen, so the asserted
        ' values can only come from what LoadPolygonSettings is handed.
        Dim loaded As New C_SettingsPolygon(tag, New SolidBrush(Color.Red), New Pen(Color.Black, 1))
        loaded.LoadPolygonSettings(C_Optionen.GetText(key & "_BKG_COLOR"), C_Optionen.GetNumber(key & "_BKG_TRANSP"),
                                   C_Optionen.GetText(key & "_BORDER_COLOR"), C_Optionen.GetNumber(key & "_BORDER_WIDTH"))
        Assert.Equal(Color.FromArgb(10, 20, 30), loaded.BackgroundColor)
        Assert.Equal(40, loaded.IndexTransparent)
        Assert.Equal(Color.FromArgb(200, 100, 0), loaded.BorderColor)
        Assert.Equal(3.0F, loaded.Border.Width)
        Assert.Equal("Polygon", loaded.ToString)
    End Sub

End Class
