Imports PelviRio

Public Class FormatTests

    <Fact>
    Public Sub DateTextBecomesSqlConvertStyle104()
        ' Single-digit day and month are padded to two digits; style 104 is SQL Server's
        ' dd.mm.yyyy format.
        Assert.Equal("CONVERT(date, '05.03.2026', 104)", c_format.TransDate_toSQL("5.3.2026"))
        ' An impossible day or non-numeric parts give the literal NULL, not an exception.
        Assert.Equal("NULL", c_format.TransDate_toSQL("32.1.2026"))
        Assert.Equal("NULL", c_format.TransDate_toSQL("a.b.c"))
    End Sub

    <Fact>
    Public Sub DateTimeAndTimeBecomeSqlConvert()
        Assert.Equal("CONVERT(datetime, '01.12.2026 07:05:00', 104)", c_format.TransDateTime_toSQL(New DateTime(2026, 12, 1, 7, 5, 0)))
        ' The time gains seconds and uses style 108, SQL Server's hh:mm:ss, and hour 25 yields
        ' NULL.
        Assert.Equal("CONVERT(datetime, '09:30:00', 108)", c_format.TransTime_toSQL("9:30"))
        Assert.Equal("NULL", c_format.TransTime_toSQL("25:00"))
    End Sub

End Class

Public Class GridColumnTests

    <Fact>
    Public Sub FormattedColumnIsRightAlignedAndPlainOneIsNot()
        ' A column given a format string is right-aligned, while the check-box column without one
        ' keeps NotSet alignment and an empty format.
        Dim col = c_grid.dgvCol("BETRAG", "Betrag", "N2")
        Assert.Equal("BETRAG", col.DataPropertyName)
        Assert.Equal(DataGridViewContentAlignment.MiddleRight, col.DefaultCellStyle.Alignment)
        Assert.Equal("N2", col.DefaultCellStyle.Format)
        Dim plain = c_grid.dgvChbCol("AKTIV", "Aktiv", Nothing)
        Assert.Equal(DataGridViewContentAlignment.NotSet, plain.DefaultCellStyle.Alignment)
        Assert.Equal("", plain.DefaultCellStyle.Format)
    End Sub

End Class
