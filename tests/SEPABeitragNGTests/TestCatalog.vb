Imports System.Data.SqlClient
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A catalog of the tests' own, created fresh from 001_SEPABeitragNG/db/*.sql (as the start command's
''' catalog is) on the PostgreSQL server behind the SQL Server stand-in (stubs/SqlServer/start.sh).
''' </summary>
Friend Module TestCatalog
    ''' <summary>
    ''' Drops and re-creates the named catalog, runs every db script into it and returns a
    ''' connection string for it; any failing psql call throws, so a test never starts on a
    ''' half-built catalog.
    ''' </summary>
    Friend Function Create(name As String) As String
        Dim dir As String = AppContext.BaseDirectory
        ' Climbs from the test output folder one parent at a time until a folder holding
        ' 001_SEPABeitragNG/db is found, so the scripts are located wherever the tests run.
        Do Until Directory.Exists(Path.Combine(dir, "001_SEPABeitragNG", "db"))
            dir = Path.GetDirectoryName(dir.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        ' WITH (FORCE) ends other sessions on the old catalog, so the drop succeeds even if an
        ' earlier run left connections open.
        Psql("postgres", "-c", "DROP DATABASE IF EXISTS """ & name & """ WITH (FORCE)")
        ' template0 gives a catalog with nothing copied from template1, and UTF8 keeps non-ASCII
        ' text from the scripts, such as umlauts, as written.
        Psql("postgres", "-c", "CREATE DATABASE """ & name & """ TEMPLATE template0 ENCODING 'UTF8'")
        ' Ordinal sorting orders the scripts by file name character by character, independent of
        ' culture, so the run order is the same on every machine.
        For Each f In Directory.GetFiles(Path.Combine(dir, "001_SEPABeitragNG", "db"), "*.sql").OrderBy(Function(x) x, StringComparer.Ordinal)
            Psql(name, "-f", f)
        Next
        Return "Data Source=127.0.0.1,1433;Initial Catalog=" & name & ";User ID=sa;Password=sa"
    End Function

    Private Sub Psql(db As String, ParamArray args() As String)
        Dim psi As New ProcessStartInfo("psql") With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
        ' -X skips any psqlrc and ON_ERROR_STOP makes the first failing statement end psql with a
        ' non-zero exit code; each argument is wrapped in quotes with inner quotes escaped, so
        ' paths with spaces stay single arguments.
        psi.Arguments = "-qX -v ON_ERROR_STOP=1 -h 127.0.0.1 -U postgres -d """ & db & """ " & String.Join(" ", args.Select(Function(a) """" & a.Replace("""", "\""") & """"))
        psi.EnvironmentVariables("PGPASSWORD") = "postgres"
        Using p = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            ' The stderr text read above becomes the message, so a failing script shows psql's own
            ' error.
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("psql " & psi.Arguments & ": " & err)
        End Using
    End Sub

    ''' <summary>Runs a statement on the catalog.</summary>
    Friend Sub Execute(connStr As String, sql As String, ParamArray pars As SqlParameter())
        Using cn As New SqlConnection(connStr), cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddRange(pars)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The first column of every row the query returns.</summary>
    Friend Function Scalars(connStr As String, sql As String) As Object()
        Dim t As New DataTable()
        Using da As New SqlDataAdapter(sql, connStr)
            da.Fill(t)
        End Using
        ' Only column 0 of each row is kept; an empty result gives an empty array and NULL values
        ' come back as DBNull.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray()
    End Function
End Module
