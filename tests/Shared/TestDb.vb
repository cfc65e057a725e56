Imports WfpDAL

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the shared connection to the SQL Server stand-in (stubs/SqlServer/start.sh) once; the
''' environment variable SEPA_CONNSTR may point it elsewhere.
''' </summary>
Friend Module TestDb
    Friend Sub Open()
        If C_Data.ConnOK() Then Return
        Dim s As String = Environment.GetEnvironmentVariable("SEPA_CONNSTR")
        If String.IsNullOrEmpty(s) Then s = "Data Source=127.0.0.1,1433;Initial Catalog=SEPABeitragNG;User ID=sa;Password=sa"
        C_Data.Instance(s)
    End Sub
End Module
