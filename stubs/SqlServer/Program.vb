' Stands in for Microsoft SQL Server, which cannot run here: a TDS endpoint on 127.0.0.1 whose statements
' PostgreSQL runs. Usage: mono SqlServerStandIn.exe <port> [<folder of the catalog's db/*.sql>]
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SqlServerStandIn.exe <port> [<db folder>]")
            Return 2
        End If
        If args.Length > 1 Then Spelling.SetDirectory(args(1))
        Dim pgPort = Environment.GetEnvironmentVariable("SQLSTANDIN_PGPORT")
        If Not String.IsNullOrEmpty(pgPort) Then Executor.PgPort = CInt(pgPort)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New TdsSession(client)
            Dim th As New Thread(AddressOf session.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Function
End Module
