Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The FiBu exports as they are started from a shell: AppMgr.Main with a connection string and
''' EXPORT_UMSETZUNG or EXPORT_ADR &lt;selection&gt;, against the SQL Server stand-in and a catalog made from
''' the program's db scripts. The folders come from the OPTIONEN rows PFAD_FIBU_UMSETZUNG / PFAD_FIBU_ADR.
''' </summary>
Public Class CommandLineExportTests
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run for each test instance, so each test calls TestCatalog.Create and
    ''' gets a new GUID-named export folder.
    ''' </summary>
    Private ReadOnly connStr As String = TestCatalog.Create("SEPABeitragNG_Export")
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "SEPABeitragNG_Export_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The folder and every file exported into it are removed after each test.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ExportUmsetzungWritesKostenstellenCsvWithHeaderAndTheFbgRows()
        ' The short name contains a semicolon, the CSV separator, and the expected row shows it
        ' exported as a comma, while the apostrophe passes unchanged.
        Sql("INSERT INTO ADR (NUMMER, KURZBEZEICHNUNG, FIRMA) VALUES ('9003', @KURZ, @KURZ)", "@KURZ", "FBG Ost;West d'Ammer")
        ' The link to category WBFBG puts 9003 into the export; rows 9001 and 9002 appear in the
        ' expected file without being inserted here.
        Sql("INSERT INTO ADR_KAT (ID_ADR, ID_T_KAT_ADRESS) SELECT A.ID, T.ID FROM ADR A, T_KAT_ADRESS T WHERE A.NUMMER = '9003' AND T.TYP = 'WBFBG'")
        ' The export reads its folder from OPTIONEN, so this row sends the file into folder.
        Sql("UPDATE OPTIONEN SET TEXT_VALUE = @PFAD WHERE PROPERTY_NAME = 'PFAD_FIBU_UMSETZUNG'", "@PFAD", folder)

        RunMain(connStr, "EXPORT_UMSETZUNG")

        Assert.Equal({"Kostenstellen.csv"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
        ' The trailing empty string means the file has one empty line after its last row.
        Assert.Equal({"KOSTENSTELLE;BEZEICHNUNG", "9001;FBG Oberland", "9002;FBG Unterland", "9003;FBG Ost,West d'Ammer", ""},
                     File.ReadAllLines(Path.Combine(folder, "Kostenstellen.csv")))
    End Sub

    <Fact>
    Public Sub ExportAdrWritesDatedAdressenCsvWithTheSelectedCategory()
        ' A new category LIEF, so the selection can only match the two addresses linked below.
        Sql("INSERT INTO T_KAT_ADRESS (TYP, LANG) VALUES ('LIEF', 'Lieferanten')")
        ' The company name has an ampersand, a semicolon and an apostrophe, and only the semicolon
        ' becomes a comma in the output.
        Sql("INSERT INTO ADR (NUMMER, FIRMA, STRASSE, PLZ, ORT) VALUES ('7001', @FIRMA, 'Sägewerkstraße 4', '83646', 'Bad Beispiel')", "@FIRMA", "Holz & Co; O'Brien KG")
        ' A person address: its row carries NAME and VORNAME in two columns, while the company row
        ' leaves the VORNAME column empty.
        Sql("INSERT INTO ADR (NUMMER, NAME, VORNAME, STRASSE, PLZ, ORT) VALUES ('7002', 'Lechner', 'Franz', 'Am Bach 1', '94032', 'Musterau')")
        Sql("INSERT INTO ADR_KAT (ID_ADR, ID_T_KAT_ADRESS) SELECT A.ID, T.ID FROM ADR A, T_KAT_ADRESS T WHERE A.NUMMER LIKE '700%' AND T.TYP = 'LIEF'")
        ' Only 7002 gets a bank row, taken from the lowest T_BLZ id, so its line ends in IBAN and
        ' BIC while 7001's last two fields stay empty.
        Sql("INSERT INTO ADR_BANK (ID_ADR, ID_T_BLZ, IBAN, BEITRAEGE) SELECT A.ID, (SELECT MIN(ID) FROM T_BLZ), 'DE02120300000000202051', 1 FROM ADR A WHERE A.NUMMER = '7002'")
        Sql("UPDATE OPTIONEN SET TEXT_VALUE = @PFAD WHERE PROPERTY_NAME = 'PFAD_FIBU_ADR'", "@PFAD", folder)
        ' The expected BIC is read from the same lowest T_BLZ row that the bank row above uses.
        Dim bic = Convert.ToString(Scalars(connStr, "SELECT BIC FROM T_BLZ WHERE ID = (SELECT MIN(ID) FROM T_BLZ)")(0))
        ' Taken before the run, so the date part of the file name can be compared with it.
        Dim started = Date.Now

        RunMain(connStr, "EXPORT_ADR", "LIEF")

        Dim files = Directory.GetFiles(folder)
        Assert.Single(files)
        Dim name = Path.GetFileName(files(0))
        ' The name is eight digits, an underscore, six digits and _Adressen.csv, and the eight
        ' digits must equal the start date.
        Assert.Matches("^\d{8}_\d{6}_Adressen\.csv$", name)
        Assert.StartsWith(started.ToString("yyyyMMdd"), name)
        Assert.Equal({"7001;Holz & Co, O'Brien KG;;Sägewerkstraße 4;83646;Bad Beispiel;;",
                      "7002;Lechner;Franz;Am Bach 1;94032;Musterau;DE02120300000000202051;" & bic, ""},
                     File.ReadAllLines(files(0)))
    End Sub

    <Fact>
    Public Sub ExportEndsWithoutFileWhenThePathIsMissing()
        ' This subfolder does not exist, and the export must not create it.
        Dim missing = Path.Combine(folder, "fehlt")
        Sql("UPDATE OPTIONEN SET TEXT_VALUE = @PFAD WHERE PROPERTY_NAME = 'PFAD_FIBU_UMSETZUNG'", "@PFAD", missing)
        ' With its OPTIONEN row deleted, EXPORT_ADR has no folder at all.
        Sql("DELETE FROM OPTIONEN WHERE PROPERTY_NAME = 'PFAD_FIBU_ADR'")

        RunMain(connStr, "EXPORT_UMSETZUNG")
        ' WALDB is the category argument, as LIEF is in the test above.
        RunMain(connStr, "EXPORT_ADR", "WALDB")

        Assert.False(Directory.Exists(missing))
        ' Nothing was written into folder either.
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    ''' <summary>Runs AppMgr.Main with the given command line, as a shell does, and waits for it to end.</summary>
    Private Shared Sub RunMain(ParamArray args() As String)
        Dim failure As Exception = Nothing
        ' Join waits at most 120000 ms, two minutes, and the callback keeps any exception the run
        ' reports so that it can be asserted as Nothing.
        Assert.True(MainWindow.StartMain(Sub(ex) failure = ex, args).Join(120000), "the export did not end")
        Assert.Null(failure)
        ' A shell run must leave no form open, because an open form would be waiting for a user.
        Assert.Empty(Application.OpenForms.Cast(Of Form))
    End Sub

    ''' <summary>
    ''' nameValues is read in pairs, name then value, so callers pass an even number of strings.
    ''' </summary>
    Private Sub Sql(statement As String, ParamArray nameValues() As String)
        Using cn As New SqlConnection(connStr), cmd As New SqlCommand(statement, cn)
            For i = 0 To nameValues.Length - 1 Step 2
                cmd.Parameters.AddWithValue(nameValues(i), nameValues(i + 1))
            Next
            ' Each statement gets its own connection, opened after the parameters are added and
            ' closed by Using.
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
