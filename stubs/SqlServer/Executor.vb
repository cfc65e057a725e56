' Stands in for Microsoft SQL Server, which cannot run here: runs the statements of one client session
' in PostgreSQL (one Npgsql connection per session) and collects their result sets and row counts.
Imports System.Globalization
Imports Npgsql
Imports NpgsqlTypes

Public Enum ColKind
    I2
    I4
    I8
    Dec
    R4
    R8
    Bit
    DateOnly
    DateTime
    Time
    Bin
    Guid
    Str
End Enum

Public Class ResultSet
    Public Names As New List(Of String)
    Public Kinds As New List(Of ColKind)
    Public Scales As New List(Of Integer)
    Public Rows As New List(Of Object())
    ''' <summary>Rows touched, or -1 when the statement reports none.</summary>
    Public Count As Long = -1
    Public HasColumns As Boolean
End Class

Public Class SqlError
    Inherits Exception
    Public Number As Integer
    Public Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

''' <summary>A value handed in by the client (RPC parameter) or set by DECLARE/SET.</summary>
Public Class SqlValue
    Public Value As Object
    Public Type As NpgsqlDbType = NpgsqlDbType.Unknown
    Public Sub New(value As Object, type As NpgsqlDbType)
        Me.Value = If(value, DBNull.Value)
        Me.Type = type
    End Sub
End Class

Public Class Executor
    Implements IDisposable

    Private ReadOnly _conn As NpgsqlConnection
    Private _tx As NpgsqlTransaction
    Public ReadOnly Database As String

    Public Shared PgHost As String = "127.0.0.1"
    Public Shared PgPort As Integer = 5432
    Public Shared PgUser As String = "postgres"
    Public Shared PgPassword As String = "postgres"

    Public Sub New(database As String)
        Me.Database = database
        Dim cs As New NpgsqlConnectionStringBuilder With {
            .Host = PgHost, .Port = PgPort, .Username = PgUser, .Password = PgPassword, .Database = database,
            .Options = "-c DateStyle=ISO,DMY", .Timeout = 15, .CommandTimeout = 0, .Pooling = False}
        _conn = New NpgsqlConnection(cs.ToString())
        _conn.Open()
    End Sub

    Public ReadOnly Property InTransaction As Boolean
        Get
            Return _tx IsNot Nothing
        End Get
    End Property

    Public Sub BeginTran()
        If _tx Is Nothing Then _tx = _conn.BeginTransaction()
    End Sub

    ''' <summary>
    ''' With no open transaction, COMMIT and ROLLBACK return quietly here, while SQL Server fails
    ''' them with errors 3902 and 3903.
    ''' </summary>
    Public Sub CommitTran()
        If _tx IsNot Nothing Then _tx.Commit() : _tx.Dispose() : _tx = Nothing
    End Sub

    Public Sub RollbackTran()
        If _tx IsNot Nothing Then _tx.Rollback() : _tx.Dispose() : _tx = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            RollbackTran()
        Catch
        End Try
        _conn.Dispose()
    End Sub

    ' ---------------------------------------------------------------- entry points

    ''' <summary>A T-SQL batch (SQL batch request or sp_executesql) with its parameters.</summary>
    Public Function RunBatch(sql As String, params As Dictionary(Of String, SqlValue)) As List(Of ResultSet)
        Log("BATCH " & sql)
        Dim results As New List(Of ResultSet)
        Dim vars = New Dictionary(Of String, SqlValue)(params)
        Dim stmts = TSqlText.Parse(TSqlText.Tokenize(sql))
        RunList(stmts, vars, results)
        Return results
    End Function

    ''' <summary>An RPC call of a stored procedure with named parameters.</summary>
    Public Function RunProc(name As String, params As List(Of KeyValuePair(Of String, SqlValue))) As List(Of ResultSet)
        Log("RPC " & name & " " & String.Join(", ", params.Select(Function(kv) kv.Key & "=" & Convert.ToString(kv.Value.Value, CultureInfo.InvariantCulture))))
        Dim results As New List(Of ResultSet)
        Dim vars As New Dictionary(Of String, SqlValue)
        Dim args As New List(Of String)
        Dim n = 0
        For Each kv In params
            Dim pn = "p_rpc" & n
            n += 1
            vars(pn) = ToUnknown(kv.Value)
            Dim argName = kv.Key.TrimStart("@"c).ToLowerInvariant()
            args.Add(If(argName = "", "", """" & argName & """ => ") & "@" & pn)
        Next
        CallProc(ProcName(name), args, vars, results)
        Return results
    End Function

    ' ---------------------------------------------------------------- statements

    Private Sub RunList(stmts As List(Of Stmt), vars As Dictionary(Of String, SqlValue), results As List(Of ResultSet))
        For Each s In stmts
            If s.IsIf Then
                Dim cond = TSqlRewrite.Rewrite(s.Cond)
                Dim r = Query("SELECT CASE WHEN " & TSqlText.Join(cond) & " THEN 1 ELSE 0 END", cond, vars)
                If Convert.ToInt32(r.Rows(0)(0)) = 1 Then
                    RunList(s.Body, vars, results)
                ElseIf s.ElseBody IsNot Nothing Then
                    RunList(s.ElseBody, vars, results)
                End If
            ElseIf s.Toks.Count = 0 Then
                RunList(s.Body, vars, results)
            Else
                RunSimple(s.Toks, vars, results)
            End If
        Next
    End Sub

    Private Shared ReadOnly SqlStarts As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "WITH", "ALTER", "CREATE", "DROP", "TRUNCATE", "GRANT", "VALUES", "("}

    Private Sub RunSimple(toks As List(Of Tok), vars As Dictionary(Of String, SqlValue), results As List(Of ResultSet))
        Dim first = toks(0)
        Select Case first.U
            Case "DECLARE"
                Declare_(toks, vars)
                Return
            Case "SET"
                If toks.Count > 2 AndAlso toks(1).Kind = TokKind.Var AndAlso toks(2).Text = "=" Then
                    Dim key = TSqlRewrite.VarName(toks(1))
                    Dim expr = TSqlRewrite.Rewrite(toks.GetRange(3, toks.Count - 3))
                    Dim r = Query("SELECT " & TSqlText.Join(expr), expr, vars)
                    Dim old As SqlValue = Nothing
                    vars.TryGetValue(key, old)
                    ' Assigning to a variable that no DECLARE created makes it here with an
                    ' unknown type, where SQL Server fails with error 137.
                    vars(key) = New SqlValue(r.Rows(0)(0), If(old Is Nothing, NpgsqlDbType.Unknown, old.Type))
                End If
                Return ' SET NOCOUNT, SET TRANSACTION ISOLATION LEVEL ...: nothing to do here
            ' PRINT sends the client no message, USE leaves the session on its database, and
            ' RETURN skips only itself, so the rest of the batch still runs. In SQL Server, PRINT
            ' sends an informational message, USE switches the database and RETURN ends the batch
            ' or procedure.
            Case "PRINT", "USE", "GO", "RETURN"
                Return
            Case "BEGIN"
                BeginTran()
                Return
            Case "COMMIT"
                CommitTran()
                Return
            ' Any savepoint name after ROLLBACK is ignored and the whole transaction is undone,
            ' while SQL Server rolls back only to that savepoint.
            Case "ROLLBACK"
                RollbackTran()
                Return
        End Select
        If first.Is_("EXEC", "EXECUTE") OrElse (first.Kind = TokKind.Word AndAlso Not SqlStarts.Contains(first.U)) OrElse first.Kind = TokKind.QIdent Then
            ProcFromText(If(first.Is_("EXEC", "EXECUTE"), toks.Skip(1).ToList(), toks), vars, results)
            Return
        End If
        If first.Is_("CREATE", "ALTER") Then Spelling.Learn(toks)
        Dim pg = TSqlRewrite.Rewrite(toks)
        Dim rs = Query(TSqlText.Join(pg), toks, vars)
        results.Add(rs)
    End Sub

    Private Sub Declare_(toks As List(Of Tok), vars As Dictionary(Of String, SqlValue))
        Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim d = 0
        For Each t In toks.Skip(1)
            If t.Text = "(" Then d += 1
            If t.Text = ")" Then d -= 1
            If d = 0 AndAlso t.Text = "," Then items.Add(New List(Of Tok)) Else items(items.Count - 1).Add(t)
        Next
        For Each it In items
            If it.Count < 2 OrElse it(0).Kind <> TokKind.Var Then Continue For
            Dim k = 1
            If it(k).Is_("AS") Then k += 1
            Dim pgType = TSqlRewrite.ReadType(it, k)
            Dim value As Object = DBNull.Value
            If k < it.Count AndAlso it(k).Text = "=" Then
                Dim expr = TSqlRewrite.Rewrite(it.GetRange(k + 1, it.Count - k - 1))
                value = Query("SELECT CAST((" & TSqlText.Join(expr) & ") AS " & pgType & ")", expr, vars).Rows(0)(0)
            End If
            vars(TSqlRewrite.VarName(it(0))) = New SqlValue(value, TypeOfPg(pgType))
        Next
    End Sub

    Private Shared Function TypeOfPg(pgType As String) As NpgsqlDbType
        Dim b = pgType.Split("("c)(0).Trim()
        Select Case b
            Case "int", "integer" : Return NpgsqlDbType.Integer
            Case "bigint" : Return NpgsqlDbType.Bigint
            Case "smallint" : Return NpgsqlDbType.Smallint
            Case "numeric", "decimal" : Return NpgsqlDbType.Numeric
            Case "boolean" : Return NpgsqlDbType.Boolean
            Case "date" : Return NpgsqlDbType.Date
            Case "timestamp" : Return NpgsqlDbType.Timestamp
            Case "bytea" : Return NpgsqlDbType.Bytea
            Case "uuid" : Return NpgsqlDbType.Uuid
            Case "double precision" : Return NpgsqlDbType.Double
            Case "real" : Return NpgsqlDbType.Real
            Case Else : Return NpgsqlDbType.Unknown
        End Select
    End Function

    ' ---------------------------------------------------------------- procedures

    Private Shared Function ProcName(name As String) As String
        Dim toks = TSqlText.Tokenize(name)
        ' [db].[dbo].[name] or dbo.name: only the last part names the function.
        Return toks(toks.Count - 1).Text.Trim(""""c)
    End Function

    ''' <summary>proc 'a', 1  /  exec [proc] @a = 1, @b = 'x'</summary>
    Private Sub ProcFromText(toks As List(Of Tok), vars As Dictionary(Of String, SqlValue), results As List(Of ResultSet))
        Dim k = 1
        While k + 1 < toks.Count AndAlso toks(k).Text = "."
            k += 2
        End While
        Dim name = ProcName(TSqlText.Join(toks.GetRange(0, k)))
        Dim args As New List(Of String)
        Dim rest = toks.Skip(k).ToList()
        If rest.Count > 0 Then
            Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
            Dim d = 0
            For Each t In rest
                If t.Text = "(" Then d += 1
                If t.Text = ")" Then d -= 1
                If d = 0 AndAlso t.Text = "," Then items.Add(New List(Of Tok)) Else items(items.Count - 1).Add(t)
            Next
            For Each it In items
                it.RemoveAll(Function(t) t.Is_("OUTPUT", "OUT"))
                If it.Count > 2 AndAlso it(0).Kind = TokKind.Var AndAlso it(1).Text = "=" Then
                    Dim expr = TSqlRewrite.Rewrite(it.GetRange(2, it.Count - 2))
                    args.Add("""" & it(0).Text.Substring(1).ToLowerInvariant() & """ => " & TSqlText.Join(expr))
                ElseIf it.Count > 0 Then
                    args.Add(TSqlText.Join(TSqlRewrite.Rewrite(it)))
                End If
            Next
        End If
        Dim unknownVars = vars.ToDictionary(Function(kv) kv.Key, Function(kv) ToUnknown(kv.Value))
        CallProc(name, args, unknownVars, results)
    End Sub

    Private Sub CallProc(name As String, args As List(Of String), vars As Dictionary(Of String, SqlValue), results As List(Of ResultSet))
        Dim look = Query("SELECT p.proname, p.prokind::text, t.typname::text FROM pg_proc p JOIN pg_type t ON t.oid = p.prorettype " &
                         "JOIN pg_namespace n ON n.oid = p.pronamespace WHERE (p.proname = @p_n OR p.proname = lower(@p_n)) " &
                         "AND n.nspname NOT IN ('pg_catalog', 'information_schema') ORDER BY p.proname = @p_n DESC LIMIT 1",
                         New List(Of Tok) From {New Tok(TokKind.Var, "@n")},
                         New Dictionary(Of String, SqlValue) From {{"p_n", New SqlValue(name, NpgsqlDbType.Text)}})
        If look.Rows.Count = 0 Then Throw New SqlError(2812, "Could not find stored procedure '" & name & "'.")
        Dim pgName = """" & CStr(look.Rows(0)(0)).Replace("""", """""") & """"
        Dim kind = CStr(look.Rows(0)(1))
        Dim ret = CStr(look.Rows(0)(2))
        Dim call_ = pgName & "(" & String.Join(", ", args) & ")"
        Dim varToks = vars.Keys.Select(Function(v) New Tok(TokKind.Var, "@" & v.Substring(2))).ToList()
        If kind = "p" Then
            Query("CALL " & call_, varToks, vars)
            results.Add(New ResultSet)
        ElseIf ret = "void" Then
            Query("SELECT " & call_, varToks, vars, discardRows:=True)
            results.Add(New ResultSet)
        ElseIf ret = "refcursor" Then
            Dim own = _tx Is Nothing
            If own Then BeginTran()
            Try
                Dim cursors = Query("SELECT * FROM " & call_, varToks, vars)
                For Each row In cursors.Rows
                    If row(0) Is DBNull.Value Then Continue For
                    results.Add(Query("FETCH ALL FROM """ & CStr(row(0)).Replace("""", """""") & """", New List(Of Tok), vars))
                Next
                If own Then CommitTran()
            Catch
                If own Then RollbackTran()
                Throw
            End Try
        Else
            results.Add(Query("SELECT * FROM " & call_, varToks, vars))
        End If
    End Sub

    ''' <summary>Values for a function call go as untyped text, so PostgreSQL takes the declared parameter types.</summary>
    Private Shared Function ToUnknown(v As SqlValue) As SqlValue
        Dim o = v.Value
        If o Is Nothing OrElse o Is DBNull.Value Then Return New SqlValue(DBNull.Value, NpgsqlDbType.Unknown)
        Dim s As String
        If TypeOf o Is Date Then
            s = If(v.Type = NpgsqlDbType.Date, CDate(o).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), CDate(o).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
        ElseIf TypeOf o Is Byte() Then
            s = "\x" & BitConverter.ToString(CType(o, Byte())).Replace("-", "")
        ElseIf TypeOf o Is Boolean Then
            s = If(CBool(o), "true", "false")
        Else
            s = Convert.ToString(o, CultureInfo.InvariantCulture)
        End If
        Return New SqlValue(s, NpgsqlDbType.Unknown)
    End Function

    ' ---------------------------------------------------------------- PostgreSQL

    ''' <summary>Runs one PostgreSQL statement; spellToks are the statement as the client wrote it
    ''' (for the spelling of result column names) and name the @variables it uses.</summary>
    Private Function Query(sql As String, spellToks As List(Of Tok), vars As Dictionary(Of String, SqlValue), Optional discardRows As Boolean = False) As ResultSet
        Log("  PG " & sql)
        If _conn.State <> ConnectionState.Open Then
            ' e.g. the catalog was recreated (start.sh --reset) while the client kept this session
            _tx = Nothing
            _conn.Close()
            _conn.Open()
        End If
        Dim rs As New ResultSet
        Using cmd As New NpgsqlCommand(sql, _conn, _tx)
            For Each t In spellToks
                If t.Kind <> TokKind.Var Then Continue For
                Dim key = TSqlRewrite.VarName(t)
                If cmd.Parameters.Contains(key) OrElse sql.IndexOf("@" & key, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
                Dim v As SqlValue = Nothing
                If Not vars.TryGetValue(key, v) Then Throw New SqlError(137, "Must declare the scalar variable """ & t.Text & """.")
                Dim prm As New NpgsqlParameter(key, v.Type)
                prm.Value = v.Value
                cmd.Parameters.Add(prm)
            Next
            If _tx IsNot Nothing Then _tx.Save("__stmt")
            Try
                Using r = cmd.ExecuteReader()
                    If r.FieldCount > 0 AndAlso Not discardRows Then ReadRows(r, rs, spellToks)
                    While r.NextResult()
                    End While
                    If rs.HasColumns Then
                        rs.Count = rs.Rows.Count
                    ElseIf r.RecordsAffected >= 0 Then
                        rs.Count = r.RecordsAffected
                    End If
                End Using
                If _tx IsNot Nothing Then _tx.Release("__stmt")
            Catch ex As PostgresException
                If _tx IsNot Nothing Then _tx.Rollback("__stmt")
                Log("  ERROR " & ex.MessageText)
                ' Only a unique violation (SQLSTATE 23505) keeps a SQL Server number, 2627. Every
                ' other PostgreSQL error reaches the client as 50000 instead of the number SQL
                ' Server would give it.
                Throw New SqlError(If(ex.SqlState = "23505", 2627, 50000), ex.MessageText & If(String.IsNullOrEmpty(ex.Detail), "", " (" & ex.Detail & ")"))
            End Try
        End Using
        Return rs
    End Function

    Private Shared Sub ReadRows(r As NpgsqlDataReader, rs As ResultSet, spellToks As List(Of Tok))
        rs.HasColumns = True
        Dim schema = r.GetColumnSchema()
        For i = 0 To r.FieldCount - 1
            Dim pgName = r.GetName(i)
            rs.Names.Add(Spelling.Spell(pgName, spellToks))
            Dim tn = r.GetDataTypeName(i)
            Dim ft = r.GetFieldType(i)
            Dim k As ColKind
            If ft Is GetType(Short) Then
                k = ColKind.I2
            ElseIf ft Is GetType(Integer) Then
                k = ColKind.I4
            ElseIf ft Is GetType(Long) OrElse ft Is GetType(UInteger) Then
                k = ColKind.I8
            ElseIf ft Is GetType(Decimal) Then
                k = ColKind.Dec
            ElseIf ft Is GetType(Single) Then
                k = ColKind.R4
            ElseIf ft Is GetType(Double) Then
                k = ColKind.R8
            ElseIf ft Is GetType(Boolean) Then
                k = ColKind.Bit
            ElseIf ft Is GetType(Date) Then
                k = If(tn = "date", ColKind.DateOnly, ColKind.DateTime)
            ElseIf ft Is GetType(TimeSpan) AndAlso tn.StartsWith("time") Then
                k = ColKind.Time
            ElseIf ft Is GetType(Byte()) Then
                k = ColKind.Bin
            ElseIf ft Is GetType(Guid) Then
                k = ColKind.Guid
            Else
                k = ColKind.Str
            End If
            rs.Kinds.Add(k)
            Dim sc = If(schema(i).NumericScale, -1)
            rs.Scales.Add(sc)
        Next
        While r.Read()
            Dim row(r.FieldCount - 1) As Object
            For i = 0 To r.FieldCount - 1
                Dim v As Object
                Try
                    v = r.GetValue(i)
                Catch
                    v = r.GetFieldValue(Of String)(i)
                    rs.Kinds(i) = ColKind.Str
                End Try
                If TypeOf v Is Date AndAlso CDate(v).Kind = DateTimeKind.Utc Then v = CDate(v).ToLocalTime()
                If rs.Kinds(i) = ColKind.Str AndAlso v IsNot DBNull.Value AndAlso Not TypeOf v Is String Then v = Convert.ToString(v, CultureInfo.InvariantCulture)
                row(i) = v
            Next
            rs.Rows.Add(row)
        End While
        ' Numeric without a declared scale: the largest scale among the values.
        For i = 0 To rs.Kinds.Count - 1
            If rs.Kinds(i) = ColKind.Dec AndAlso rs.Scales(i) < 0 Then
                Dim mx = 0
                For Each row In rs.Rows
                    If TypeOf row(i) Is Decimal Then mx = Math.Max(mx, (Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF)
                Next
                rs.Scales(i) = mx
            End If
        Next
    End Sub

    ' ---------------------------------------------------------------- log

    Private Shared ReadOnly LogOn As Boolean = Environment.GetEnvironmentVariable("SQLSTANDIN_LOG") = "1"
    Private Shared ReadOnly LogLock As New Object

    Public Shared Sub Log(text As String)
        If Not LogOn Then Return
        SyncLock LogLock
            IO.File.AppendAllText("/tmp/sqlserver-standin.log", DateTime.Now.ToString("HH:mm:ss.fff ") & text & vbLf)
        End SyncLock
    End Sub
End Class
