Imports DevExpress.Data.Filtering
Imports DevExpress.XtraReports.Security
Imports ObtaTro

Public Class RepSharedDataTests

    <Fact>
    Public Sub InitReportSettingsRegistersTheFunctionsAndDeniesScripts()
        ' One call sets the global script mode and registers the custom criteria functions that
        ' are then looked up by name below.
        C_RepSharedData.InitReportSettings()

        Assert.Equal(ExecutionMode.Deny, ScriptPermissionManager.GlobalInstance.Mode)
        ' Commercial rounding: a half goes away from zero (banker's rounding would give 2.34).
        Assert.Equal(2.35D, CriteriaOperator.GetCustomFunction("RoundKfm").Evaluate(2.345, 2))
        ' With no digits argument RoundKfm rounds to a whole number, and -2.5 goes to -3, away
        ' from zero.
        Assert.Equal(-3D, CriteriaOperator.GetCustomFunction("RoundKfm").Evaluate(-2.5))
        Dim rtf As String = "{\rtf1\ansi\deff0 {\fonttbl {\f0 Arial;}}\f0 Zahlbar ohne Abzug.\par}"
        ' The bytes come from the RTF text in the default encoding, and RtfVarbinary must return
        ' the identical RTF string.
        Assert.Equal(rtf, CriteriaOperator.GetCustomFunction("RtfVarbinary").Evaluate(System.Text.Encoding.Default.GetBytes(rtf)))
        Assert.Equal("Zahlbar ohne Abzug.", CStr(CriteriaOperator.GetCustomFunction("RtfZustext").Evaluate(rtf)).Trim())
    End Sub

    <Fact>
    Public Sub ReportPrefixIsTheLeadingListedNameWithoutItsUnderscore()
        ' Matching ignores case and the result is upper-case; a name whose leading part is not
        ' listed yields empty text.
        Assert.Equal("RECH", C_ReportPrefix.GetReportPrefix("Rech_2021.repx"))
        Assert.Equal("STEH_DM", C_ReportPrefix.GetReportPrefix("steh_dm01.repx"))
        Assert.Equal("", C_ReportPrefix.GetReportPrefix("Beitrag_Vorlage.repx"))
    End Sub

End Class
