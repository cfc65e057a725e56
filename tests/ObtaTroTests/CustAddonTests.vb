Imports ObtaTro

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' R_CustAddon as FrmMain.SEPAExportAlt.vb (Get_R_CustAddon) uses it: template, ids in ADDON_SELECTED_IDS,
''' custom parameters, CreateDocument, PDF. Needs the SQL Server stand-in (stubs/SqlServer/start.sh).
''' </summary>
Public Class CustAddonTests

    ''' <summary>
    ''' Every template goes into one shared temp folder and is overwritten by name; the assembly
    ''' attribute above turns off parallel tests, so no two tests write there at once.
    ''' </summary>
    Private Shared ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "obtatro-tests")

    Private Shared Function ConnStr() As String
        ' SEPA_CONNSTR, when set and not empty, replaces the local default connection string.
        Dim s As String = Environment.GetEnvironmentVariable("SEPA_CONNSTR")
        If String.IsNullOrEmpty(s) Then s = "Data Source=127.0.0.1,1433;Initial Catalog=SEPABeitragNG;User ID=sa;Password=sa"
        Return s
    End Function

    ''' <summary>
    ''' Creates Dir if needed, writes xml into the file name, and returns the full path that
    ''' R_CustAddon loads.
    ''' </summary>
    Private Shared Function Template(name As String, xml As String) As String
        IO.Directory.CreateDirectory(Dir)
        Dim path As String = IO.Path.Combine(Dir, name)
        IO.File.WriteAllText(path, xml)
        Return path
    End Function

    <Fact>
    Public Sub SelectedIdsAndRecordIdReachTheTemplatesQuery()
        ' The template's query filters ADDON_SELECTED_IDS by add-on, user and ACL parameters; its
        ' header prints pID, and each detail row prints one ID_SELECTED.
        Dim path As String = Template("Beitrag_Test.repx",
            "<Report Name=""Test"">" &
            "<Parameter Name=""pID"" Type=""Int32"" Value=""0"" />" &
            "<DataSource Name=""sds""><Query Name=""q""><Sql>SELECT ID_SELECTED FROM ADDON_SELECTED_IDS WHERE ID_ADDON = @pID_ADDON AND ID_USERS = @pID_USER AND ID_ACL = @pID_ACL ORDER BY ID_SELECTED</Sql></Query></DataSource>" &
            "<ReportHeader Height=""30""><Label X=""0"" Y=""0"" Width=""400"" Height=""20"" Text=""Kopf [?pID]"" /></ReportHeader>" &
            "<Detail Height=""20""><Label X=""0"" Y=""0"" Width=""400"" Height=""20"" Text=""Beleg [ID_SELECTED]"" /></Detail>" &
            "</Report>")
        C_RepSharedData.SetConnectionString = ConnStr()
        C_RepSharedData.ID_USER = 4711
        C_RepSharedData.ID_ACL = 815

        ' The 77 given here is the value the header shows as Kopf 77.
        Dim rep As New R_CustAddon(path, 77, 20201125, False)
        ' The selected ids are passed as one comma-separated list.
        rep.FillAddOnSelIds("101,103")
        rep.CreateDocument()
        ' A second selection replaces the first one of the same user, ACL and add-on.
        rep.FillAddOnSelIds("102,104")
        rep.CreateDocument()

        Dim text As String = PdfText(rep)
        Assert.Contains("Kopf 77", text)
        Assert.Contains("Beleg 102", text)
        Assert.Contains("Beleg 104", text)
        ' 101 must be missing, because only its absence shows that the first selection was
        ' replaced rather than added to.
        Assert.DoesNotContain("Beleg 101", text)
    End Sub

    <Fact>
    Public Sub CustomParametersOverrideTheTemplatesValues()
        Dim path As String = Template("Beitrag_Param.repx",
            "<Report Name=""Param"">" &
            "<Parameter Name=""pTitel"" Type=""String"" Value=""Vorlage"" />" &
            "<ReportHeader Height=""30""><Label X=""0"" Y=""0"" Width=""400"" Height=""20"" Text=""[?pTitel] fuer [?pID_USER]"" /></ReportHeader>" &
            "</Report>")
        C_RepSharedData.ID_USER = 4711

        ' ID_USER is 4711 above, but the header must read 12, so a custom pID_USER overrides the
        ' shared value as well as template values.
        Dim rep As New R_CustAddon(path, 0, 20201125, False)
        rep.FillAddCustomParameters(New Dictionary(Of String, Object) From {{"pTitel", "Beitragsrechnung"}, {"pID_USER", 12}})
        rep.CreateDocument()

        Dim text As String = PdfText(rep)
        Assert.Contains("Beitragsrechnung fuer 12", text)
    End Sub

End Class
