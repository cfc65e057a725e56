Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports SEPA_Beitrag_NG
Imports WfpDAL

''' <summary>
''' The FiBu exports as they are started from a shell: AppMgr.Main with a connection string and
''' EXPORT_UMSETZUNG or EXPORT_ADR &lt;selection&gt;, against the SQL Server stand-in and a catalog made from
''' the program's db scripts. The folders come from the OPTIONEN rows PFAD_FIBU_UMSETZUNG / PFAD_FIBU_ADR.
''' </summary>
Public Class CommandLineExportTests
    Implements IDisposable

    Private ReadOnly connStr As String = TestCatalog.Create("SEPABeitragNG_Export")
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "SEPABeitragNG_Export_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub ExportUmsetzungWritesKostenstellenCsvWithHeaderAndTheFbgRows()
        Sql("INSERT INTO ADR (NUMMER, KURZBEZEICHNUNG, FIRMA) VALUES ('9003', @KURZ, @KURZ)", "@KURZ", "FBG Ost;West d'Ammer")
        Sql("INSERT INTO ADR_KAT (ID_ADR, ID_T_KAT_ADRESS) SELECT A.ID, T.ID FROM ADR A, T_KAT_ADRESS T WHERE A.NUMMER = '9003' AND T.TYP = 'WBFBG'")
        Sql("UPDATE OPTIONEN SET TEXT_VALUE = @PFAD WHERE PROPERTY_NAME = 'PFAD_FIBU_UMSETZUNG'", "@PFAD", folder)

        RunMain(connStr, "EXPORT_UMSETZUNG")

        Assert.Equal({"Kostenstellen.csv"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal({"KOSTENSTELLE;BEZEICHNUNG", "9001;FBG Oberland", "9002;FBG Unterland", "9003;FBG Ost,West d''Ammer", ""},
                     File.ReadAllLines(Path.Combine(folder, "Kostenstellen.csv")))
    End Sub

    <Fact>
    Public Sub ExportAdrWritesDatedAdressenCsvWithTheSelectedCategory()
        Sql("INSERT INTO T_KAT_ADRESS (TYP, LANG) VALUES ('LIEF', 'Lieferanten')")
        Sql("INSERT INTO ADR (NUMMER, FIRMA, STRASSE, PLZ, ORT) VALUES ('7001', @FIRMA, 'Sägewerkstraße 4', '83646', 'Bad Beispiel')", "@FIRMA", "Holz & Co; O'Brien KG")
        Sql("INSERT INTO ADR (NUMMER, NAME, VORNAME, STRASSE, PLZ, ORT) VALUES ('7002', 'Lechner', 'Franz', 'Am Bach 1', '94032', 'Musterau')")
        Sql("INSERT INTO ADR_KAT (ID_ADR, ID_T_KAT_ADRESS) SELECT A.ID, T.ID FROM ADR A, T_KAT_ADRESS T WHERE A.NUMMER LIKE '700%' AND T.TYP = 'LIEF'")
        Sql("INSERT INTO ADR_BANK (ID_ADR, ID_T_BLZ, IBAN, BEITRAEGE) SELECT A.ID, (SELECT MIN(ID) FROM T_BLZ), 'DE02120300000000202051', 1 FROM ADR A WHERE A.NUMMER = '7002'")
        Sql("UPDATE OPTIONEN SET TEXT_VALUE = @PFAD WHERE PROPERTY_NAME = 'PFAD_FIBU_ADR'", "@PFAD", folder)
        Dim bic = Convert.ToString(Scalar("SELECT BIC FROM T_BLZ WHERE ID = (SELECT MIN(ID) FROM T_BLZ)"))
        Dim started = Date.Now

        RunMain(connStr, "EXPORT_ADR", "LIEF")

        Dim files = Directory.GetFiles(folder)
        Assert.Single(files)
        Dim name = Path.GetFileName(files(0))
        Assert.Matches("^\d{8}_\d{6}_Adressen\.csv$", name)
        Assert.StartsWith(started.ToString("yyyyMMdd"), name)
        Assert.Equal({"7001;Holz & Co, O''Brien KG;;Sägewerkstraße 4;83646;Bad Beispiel;;",
                      "7002;Lechner;Franz;Am Bach 1;94032;Musterau;DE02120300000000202051;" & bic, ""},
                     File.ReadAllLines(files(0)))
    End Sub

    <Fact>
    Public Sub ExportEndsWithoutFileWhenThePathIsMissing()
        Dim missing = Path.Combine(folder, "fehlt")
        Sql("UPDATE OPTIONEN SET TEXT_VALUE = @PFAD WHERE PROPERTY_NAME = 'PFAD_FIBU_UMSETZUNG'", "@PFAD", missing)
        Sql("DELETE FROM OPTIONEN WHERE PROPERTY_NAME = 'PFAD_FIBU_ADR'")

        RunMain(connStr, "EXPORT_UMSETZUNG")
        RunMain(connStr, "EXPORT_ADR", "WALDB")

        Assert.False(Directory.Exists(missing))
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    ''' <summary>
    ''' Runs AppMgr.Main with the given command line on a thread of its own (Main reads its arguments
    ''' from My.Application, one per thread) and waits for it to end. Afterwards the thread frees the
    ''' single-instance mutex and the shared connection, as the end of a real run's process does.
    ''' </summary>
    Private Shared Sub RunMain(ParamArray args() As String)
        Dim failure As Exception = Nothing
        Dim run As New Thread(Sub()
                                  Try
                                      FreeMutex(False)
                                      Dim app = GetType(AppMgr).Assembly.GetType("SEPA_Beitrag_NG.My.MyProject").
                                          GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                                      app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).
                                          SetValue(app, New ReadOnlyCollection(Of String)(args))
                                      AppMgr.Main(Nothing)
                                  Catch ex As Exception
                                      failure = ex
                                  Finally
                                      FreeMutex(True)
                                      C_Data.CloseConnection()
                                  End Try
                              End Sub)
        run.SetApartmentState(ApartmentState.STA)
        run.IsBackground = True
        run.Start()
        Assert.True(run.Join(120000), "the export did not end")
        Assert.Null(failure)
        Assert.Empty(Application.OpenForms.Cast(Of Form))
    End Sub

    ''' <summary>
    ''' Frees the mutex Main takes: owned = True releases this thread's hold; False takes over and
    ''' releases one that an ended thread left behind.
    ''' </summary>
    Private Shared Sub FreeMutex(owned As Boolean)
        ' Application.ProductName as AppMgr gets it under the test host (no entry assembly): Mono reads
        ' the calling assembly, which has no product attribute, so the namespace of its entry point.
        Using m As New Mutex(False, GetType(AppMgr).Assembly.EntryPoint.DeclaringType.Namespace)
            Try
                If owned OrElse m.WaitOne(0, False) Then m.ReleaseMutex()
            Catch ex As AbandonedMutexException
                m.ReleaseMutex()
            Catch ex As ApplicationException
                ' not held by this thread
            End Try
        End Using
    End Sub

    Private Sub Sql(statement As String, ParamArray nameValues() As String)
        Using cn As New SqlConnection(connStr), cmd As New SqlCommand(statement, cn)
            For i = 0 To nameValues.Length - 1 Step 2
                cmd.Parameters.AddWithValue(nameValues(i), nameValues(i + 1))
            Next
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Scalar(statement As String) As Object
        Using cn As New SqlConnection(connStr), cmd As New SqlCommand(statement, cn)
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
