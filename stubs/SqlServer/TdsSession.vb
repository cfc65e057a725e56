' Stands in for Microsoft SQL Server, which cannot run here: one client connection speaking TDS 7.4
' (prelogin without encryption, login7, SQL batch, RPC, transaction manager, attention) as far as the
' framework's System.Data.SqlClient needs it; the statements go to PostgreSQL through Executor.
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports NpgsqlTypes

Public Class TdsSession
    Private Const PktPrelogin As Byte = &H12, PktLogin As Byte = &H10, PktBatch As Byte = 1, PktRpc As Byte = 3
    Private Const PktAttention As Byte = 6, PktTransMgr As Byte = &HE, PktReply As Byte = 4
    Private Const TokDone As Byte = &HFD, TokDoneProc As Byte = &HFE, TokDoneInProc As Byte = &HFF
    Private Const DoneMore As Integer = 1, DoneError As Integer = 2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly _client As TcpClient
    Private ReadOnly _net As NetworkStream
    Private _packetSize As Integer = 4096
    Private _exec As Executor
    Private _txId As Long
    Private _packetNo As Byte

    Public Sub New(client As TcpClient)
        _client = client
        _net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case PktPrelogin : Prelogin()
                    Case PktLogin : If Not Login(msg) Then Exit Do
                    Case PktBatch : Batch(msg)
                    Case PktRpc : Rpc(msg)
                    Case PktTransMgr : TransMgr(msg)
                    Case PktAttention
                        Dim b As New Buf
                        b.Done(TokDone, DoneAttn, 0)
                        Send(b)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Executor.Log("SESSION " & ex.ToString())
        Finally
            If _exec IsNot Nothing Then _exec.Dispose()
            _client.Close()
        End Try
    End Sub

    ' ---------------------------------------------------------------- packets

    Private Function ReadExact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim r = _net.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim ms As New MemoryStream
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            type = h(0)
            Dim len = (CInt(h(2)) << 8) Or h(3)
            If len > 8 Then
                Dim body = ReadExact(len - 8)
                If body Is Nothing Then Return Nothing
                ms.Write(body, 0, body.Length)
            End If
            ' Only the end-of-message bit of the status byte is checked, and the reset-connection
            ' bit that pooled SqlClient connections set is ignored, so session state is not reset
            ' as SQL Server would reset it.
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Sub Send(b As Buf, Optional type As Byte = PktReply)
        Dim data = b.ToArray()
        Dim max = _packetSize - 8
        Dim pos = 0
        Do
            Dim n = Math.Min(max, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = type
            pkt(1) = If(last, CByte(1), CByte(0))
            pkt(2) = CByte((n + 8) >> 8)
            pkt(3) = CByte((n + 8) And &HFF)
            pkt(6) = _packetNo
            _packetNo = CByte((_packetNo + 1) And &HFF)
            Array.Copy(data, pos, pkt, 8, n)
            _net.Write(pkt, 0, pkt.Length)
            pos += n
            If last Then Exit Do
        Loop
        _net.Flush()
    End Sub

    ' ---------------------------------------------------------------- prelogin and login

    Private Sub Prelogin()
        Dim b As New Buf
        ' VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS, terminator.
        Dim opts = {New Byte() {0, 6}, New Byte() {1, 1}, New Byte() {2, 1}, New Byte() {3, 0}, New Byte() {4, 1}}
        Dim offset = opts.Length * 5 + 1
        For Each o In opts
            b.U8(o(0))
            b.U8(CByte(offset >> 8)) : b.U8(CByte(offset And &HFF))
            b.U8(0) : b.U8(o(1))
            offset += o(1)
        Next
        b.U8(&HFF)
        b.Bytes({16, 0, &HF, &HA0, 0, 0})
        b.U8(2)
        b.U8(0)
        b.U8(0)
        Send(b)
    End Sub

    ''' <summary>
    ''' The user name and password in the login record are never checked, so every login succeeds
    ''' once the database opens, whereas SQL Server rejects wrong credentials.
    ''' </summary>
    Private Function Login(msg As Byte()) As Boolean
        Dim tdsVersion = BitConverter.ToUInt32(msg, 4)
        Dim wantSize = BitConverter.ToInt32(msg, 8)
        Dim dbOff = BitConverter.ToUInt16(msg, 68), dbLen = BitConverter.ToUInt16(msg, 70)
        Dim db = Encoding.Unicode.GetString(msg, dbOff, dbLen * 2)
        If db = "" Then db = "postgres"
        Spelling.Reload()
        Dim b As New Buf
        Try
            _exec = New Executor(db)
        Catch ex As Exception
            Executor.Log("LOGIN " & db & ": " & ex.Message)
            b.ErrorToken(4060, "Cannot open database """ & db & """ requested by the login. The login failed. (" & ex.Message & ")", 11)
            b.Done(TokDone, DoneError, 0)
            Send(b)
            Return False
        End Try
        b.EnvChange(1, db, "master")
        Dim coll As New Buf
        coll.U8(7) : coll.U8(5) : coll.Bytes(Collation) : coll.U8(0)
        b.U8(&HE3) : b.U16(coll.Length) : b.Bytes(coll.ToArray())
        If wantSize < 512 OrElse wantSize > 32767 Then wantSize = 4096
        b.EnvChange(4, wantSize.ToString(), "4096")
        Dim ack As New Buf
        ack.U8(1)
        ack.Bytes({&H74, 0, 0, 4})
        ack.BVarchar("Microsoft SQL Server")
        ack.Bytes({16, 0, &HF, &HA0})
        b.U8(&HAD) : b.U16(ack.Length) : b.Bytes(ack.ToArray())
        b.Done(TokDone, 0, 0)
        Send(b)
        _packetSize = wantSize
        Return True
    End Function

    ' ---------------------------------------------------------------- requests

    Private Shared Function SkipHeaders(msg As Byte()) As Integer
        If msg.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(msg, 0)
        Return If(total >= 4 AndAlso total <= msg.Length, total, 0)
    End Function

    Private Sub Batch(msg As Byte())
        Dim p = SkipHeaders(msg)
        Dim sql = Encoding.Unicode.GetString(msg, p, msg.Length - p)
        Dim b As New Buf
        Try
            Dim results = _exec.RunBatch(sql, New Dictionary(Of String, SqlValue))
            WriteResults(b, results, TokDone)
            If results.Count = 0 Then b.Done(TokDone, 0, 0)
        Catch ex As Exception
            WriteError(b, ex)
            b.Done(TokDone, DoneError, 0)
        End Try
        Send(b)
    End Sub

    Private Sub Rpc(msg As Byte())
        Dim r As New Reader(msg, SkipHeaders(msg))
        Dim b As New Buf
        While r.Pos < msg.Length
            Dim nameLen = r.U16()
            Dim name As String
            If nameLen = &HFFFF Then
                Dim id = r.U16()
                name = If(id = 10, "sp_executesql", "#" & id)
            Else
                name = r.Str(nameLen)
            End If
            ' The option flags are read and ignored, so a request such as sending no metadata has
            ' no effect here.
            r.U16() ' option flags
            Dim params As New List(Of KeyValuePair(Of String, SqlValue))
            While r.Pos < msg.Length AndAlso msg(r.Pos) <> &HFF AndAlso msg(r.Pos) <> &H80
                Dim pname = r.Str(r.U8())
                ' The status flags are ignored, so an output parameter gets no RETURNVALUE token
                ' back, whereas SQL Server returns the value of each by-reference parameter.
                r.U8() ' status flags
                params.Add(New KeyValuePair(Of String, SqlValue)(pname, r.TypedValue()))
            End While
            If r.Pos < msg.Length Then r.U8()
            Try
                Dim results As List(Of ResultSet)
                If name = "sp_executesql" Then
                    Dim sql = CStr(params(0).Value.Value)
                    Dim vars As New Dictionary(Of String, SqlValue)
                    ' The declaration string in the second parameter is skipped, so the types it
                    ' declares are not applied, and each value keeps the type read from its own
                    ' TYPE_INFO.
                    For Each kv In params.Skip(2)
                        vars(TSqlRewrite.VarName(New Tok(TokKind.Var, If(kv.Key.StartsWith("@"), kv.Key, "@" & kv.Key)))) = kv.Value
                    Next
                    results = _exec.RunBatch(sql, vars)
                ElseIf name.StartsWith("#") Then
                    ' Any procedure id other than 10 fails with error 2812 here, although SQL
                    ' Server accepts its other well-known ids such as sp_prepexec.
                    Throw New SqlError(2812, "Procedure id " & name.Substring(1) & " is not supported.")
                Else
                    results = _exec.RunProc(name, params)
                End If
                WriteResults(b, results, TokDoneInProc)
                ' RETURNSTATUS is always 0, where SQL Server sends the procedure's actual return
                ' value.
                b.U8(&H79) : b.U32(0)
                b.Done(TokDoneProc, 0, 0)
            Catch ex As Exception
                WriteError(b, ex)
                b.Done(TokDoneProc, DoneError, 0)
            End Try
        End While
        Send(b)
    End Sub

    Private Sub TransMgr(msg As Byte())
        Dim r As New Reader(msg, SkipHeaders(msg))
        Dim req = r.U16()
        Dim b As New Buf
        Try
            ' Only begin, commit and rollback act. The isolation level and name in a begin request
            ' are ignored, and any other request type just gets a DONE without doing anything,
            ' unlike SQL Server.
            Select Case req
                Case 5 ' begin
                    _exec.BeginTran()
                    _txId += 1
                    b.EnvChangeBytes(8, BitConverter.GetBytes(_txId), New Byte() {})
                Case 7 ' commit
                    _exec.CommitTran()
                    b.EnvChangeBytes(9, New Byte() {}, BitConverter.GetBytes(_txId))
                Case 8 ' rollback
                    _exec.RollbackTran()
                    b.EnvChangeBytes(10, New Byte() {}, BitConverter.GetBytes(_txId))
            End Select
            b.Done(TokDone, 0, 0)
        Catch ex As Exception
            WriteError(b, ex)
            b.Done(TokDone, DoneError, 0)
        End Try
        Send(b)
    End Sub

    ' ---------------------------------------------------------------- results

    Private Sub WriteError(b As Buf, ex As Exception)
        Dim se = TryCast(ex, SqlError)
        Dim msg = ex.Message
        If se Is Nothing Then Executor.Log("FAIL " & ex.ToString())
        ' Every error goes out with severity 16, and any exception that is not a SqlError goes out
        ' with number 50000, instead of the number and severity SQL Server would report.
        b.ErrorToken(If(se Is Nothing, 50000, se.Number), msg, 16)
    End Sub

    Private Sub WriteResults(b As Buf, results As List(Of ResultSet), doneTok As Byte)
        For i = 0 To results.Count - 1
            Dim rs = results(i)
            If rs.HasColumns Then
                b.U8(&H81)
                b.U16(rs.Names.Count)
                For c = 0 To rs.Names.Count - 1
                    ' Every column is sent with user type 0 and the nullable flag, whatever the
                    ' real column allows, where SQL Server reports each column's actual
                    ' nullability.
                    b.U32(0) : b.U16(1)
                    WriteTypeInfo(b, rs.Kinds(c), rs.Scales(c))
                    Dim nm = rs.Names(c)
                    If nm.Length > 128 Then nm = nm.Substring(0, 128)
                    b.BVarchar(nm)
                Next
                For Each row In rs.Rows
                    b.U8(&HD1)
                    For c = 0 To row.Length - 1
                        WriteValue(b, rs.Kinds(c), rs.Scales(c), row(c))
                    Next
                Next
            End If
            Dim st = If(rs.Count >= 0, DoneCount, 0)
            If doneTok = TokDoneInProc OrElse i < results.Count - 1 Then st = st Or DoneMore
            b.Done(doneTok, st, Math.Max(rs.Count, 0), If(rs.HasColumns, &HC1, 0))
        Next
    End Sub

    Private Shared Sub WriteTypeInfo(b As Buf, k As ColKind, scale As Integer)
        Select Case k
            Case ColKind.I2 : b.U8(&H26) : b.U8(2)
            Case ColKind.I4 : b.U8(&H26) : b.U8(4)
            Case ColKind.I8 : b.U8(&H26) : b.U8(8)
            ' Decimal columns always claim precision 38 rather than the source column's precision,
            ' which SQL Server would report.
            Case ColKind.Dec : b.U8(&H6A) : b.U8(17) : b.U8(38) : b.U8(CByte(Math.Min(Math.Max(scale, 0), 38)))
            Case ColKind.R4 : b.U8(&H6D) : b.U8(4)
            Case ColKind.R8 : b.U8(&H6D) : b.U8(8)
            Case ColKind.Bit : b.U8(&H68) : b.U8(1)
            Case ColKind.DateOnly : b.U8(&H28)
            Case ColKind.DateTime : b.U8(&H6F) : b.U8(8)
            Case ColKind.Time : b.U8(&H29) : b.U8(7)
            ' Binary columns are always described as varbinary(max), and strings in the Case Else
            ' as nvarchar(max), never with the declared lengths or char types SQL Server would
            ' describe.
            Case ColKind.Bin : b.U8(&HA5) : b.U16(&HFFFF)
            Case ColKind.Guid : b.U8(&H24) : b.U8(16)
            Case Else : b.U8(&HE7) : b.U16(&HFFFF) : b.Bytes(Collation)
        End Select
    End Sub

    Private Shared ReadOnly Day0 As New DateTime(1, 1, 1)
    Private Shared ReadOnly Day1900 As New DateTime(1900, 1, 1)

    Private Shared Sub WriteValue(b As Buf, k As ColKind, scale As Integer, v As Object)
        Dim isNull = v Is Nothing OrElse v Is DBNull.Value
        If k = ColKind.Bin OrElse k = ColKind.Str Then
            If isNull Then b.U64(&HFFFFFFFFFFFFFFFFUL) : Return
            Dim data = If(k = ColKind.Bin, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
            b.U64(CULng(data.Length))
            If data.Length > 0 Then b.U32(CUInt(data.Length)) : b.Bytes(data)
            b.U32(0)
            Return
        End If
        If isNull Then b.U8(0) : Return
        Select Case k
            Case ColKind.I2 : b.U8(2) : b.Bytes(BitConverter.GetBytes(Convert.ToInt16(v)))
            Case ColKind.I4 : b.U8(4) : b.Bytes(BitConverter.GetBytes(Convert.ToInt32(v)))
            Case ColKind.I8 : b.U8(8) : b.Bytes(BitConverter.GetBytes(Convert.ToInt64(v)))
            Case ColKind.R4 : b.U8(4) : b.Bytes(BitConverter.GetBytes(Convert.ToSingle(v)))
            Case ColKind.R8 : b.U8(8) : b.Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case ColKind.Bit : b.U8(1) : b.U8(If(CBool(v), CByte(1), CByte(0)))
            Case ColKind.Guid : b.U8(16) : b.Bytes(CType(v, Guid).ToByteArray())
            Case ColKind.DateOnly
                Dim days = (CDate(v).Date - Day0).Days
                b.U8(3) : b.U8(CByte(days And &HFF)) : b.U8(CByte((days >> 8) And &HFF)) : b.U8(CByte((days >> 16) And &HFF))
            Case ColKind.DateTime
                Dim d = CDate(v)
                Dim days = (d.Date - Day1900).Days
                Dim t300 = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If t300 >= 300L * 86400 Then t300 = 300L * 86400 - 1
                b.U8(8) : b.Bytes(BitConverter.GetBytes(days)) : b.U32(CUInt(t300))
            Case ColKind.Time
                Dim ticks = CType(v, TimeSpan).Ticks
                b.U8(5)
                For i = 0 To 4
                    b.U8(CByte((ticks >> (8 * i)) And &HFF))
                Next
            Case ColKind.Dec
                Dim bits = Decimal.GetBits(CDec(v))
                Dim mag = (New BigInteger(CUInt(bits(2))) << 64) + (New BigInteger(CUInt(bits(1))) << 32) + New BigInteger(CUInt(bits(0)))
                Dim vs = (bits(3) >> 16) And &HFF
                If scale > vs Then mag *= BigInteger.Pow(10, scale - vs)
                If scale < vs Then mag /= BigInteger.Pow(10, vs - scale)
                Dim raw = mag.ToByteArray()
                Dim out(15) As Byte
                Array.Copy(raw, out, Math.Min(16, raw.Length))
                b.U8(17) : b.U8(If(bits(3) < 0, CByte(0), CByte(1))) : b.Bytes(out)
        End Select
    End Sub

    ' ---------------------------------------------------------------- buffers

    Private Class Buf
        Private ReadOnly _ms As New MemoryStream

        Public ReadOnly Property Length As Integer
            Get
                Return CInt(_ms.Length)
            End Get
        End Property
        Public Function ToArray() As Byte()
            Return _ms.ToArray()
        End Function
        Public Sub U8(v As Integer)
            _ms.WriteByte(CByte(v And &HFF))
        End Sub
        Public Sub U16(v As Integer)
            U8(v) : U8(v >> 8)
        End Sub
        Public Sub U32(v As UInteger)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub U64(v As ULong)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub Bytes(v As Byte())
            _ms.Write(v, 0, v.Length)
        End Sub
        Public Sub BVarchar(s As String)
            U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub
        Public Sub UsVarchar(s As String)
            U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        ''' <summary>DONE token; curCmd &HC1 marks a SELECT, whose rows ExecuteNonQuery does not count.</summary>
        Public Sub Done(tok As Byte, status As Integer, count As Long, Optional curCmd As Integer = 0)
            U8(tok) : U16(status) : U16(curCmd) : U64(CULng(count))
        End Sub

        Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
            Dim t As New Buf
            t.U8(type) : t.BVarchar(newValue) : t.BVarchar(oldValue)
            U8(&HE3) : U16(t.Length) : Bytes(t.ToArray())
        End Sub

        Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
            Dim t As New Buf
            t.U8(type) : t.U8(newValue.Length) : t.Bytes(newValue) : t.U8(oldValue.Length) : t.Bytes(oldValue)
            U8(&HE3) : U16(t.Length) : Bytes(t.ToArray())
        End Sub

        Public Sub ErrorToken(number As Integer, message As String, cls As Integer)
            If message.Length > 4000 Then message = message.Substring(0, 4000)
            Dim t As New Buf
            t.Bytes(BitConverter.GetBytes(number)) : t.U8(1) : t.U8(cls)
            ' The state, line number 1 and empty procedure name are fixed, where SQL Server
            ' reports the actual ones.
            t.UsVarchar(message) : t.BVarchar("SqlServerStandIn") : t.BVarchar("") : t.Bytes(BitConverter.GetBytes(1))
            U8(&HAA) : U16(t.Length) : Bytes(t.ToArray())
        End Sub
    End Class

    Private Class Reader
        Private ReadOnly _d As Byte()
        Public Pos As Integer

        Public Sub New(d As Byte(), pos As Integer)
            _d = d
            Me.Pos = pos
        End Sub
        Public Function U8() As Integer
            Pos += 1
            Return _d(Pos - 1)
        End Function
        Public Function U16() As Integer
            Pos += 2
            Return BitConverter.ToUInt16(_d, Pos - 2)
        End Function
        Public Function Take(n As Integer) As Byte()
            Dim r(n - 1) As Byte
            Array.Copy(_d, Pos, r, 0, n)
            Pos += n
            Return r
        End Function
        Public Function Str(chars As Integer) As String
            Return Encoding.Unicode.GetString(Take(chars * 2))
        End Function

        Private Function Plp() As Byte()
            Dim total = BitConverter.ToUInt64(_d, Pos)
            Pos += 8
            If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
            Dim ms As New MemoryStream
            Do
                Dim n = BitConverter.ToInt32(_d, Pos)
                Pos += 4
                If n = 0 Then Exit Do
                ms.Write(_d, Pos, n)
                Pos += n
            Loop
            Return ms.ToArray()
        End Function

        Private Shared Function DateFromDays(days As Integer) As DateTime
            Return Day0.AddDays(days)
        End Function

        Private Function Time(scale As Integer, len As Integer) As TimeSpan
            Dim v As Long = 0
            For i = 0 To len - 1
                v = v Or (CLng(U8()) << (8 * i))
            Next
            For i = scale To 6
                v *= 10
            Next
            Return New TimeSpan(v)
        End Function

        ''' <summary>TYPE_INFO and value of an RPC parameter.</summary>
        Public Function TypedValue() As SqlValue
            Dim t = U8()
            Select Case t
                Case &H30 : Return New SqlValue(CShort(U8()), NpgsqlDbType.Smallint)
                Case &H32 : Return New SqlValue(U8() <> 0, NpgsqlDbType.Boolean)
                Case &H34 : Return New SqlValue(BitConverter.ToInt16(Take(2), 0), NpgsqlDbType.Smallint)
                Case &H38 : Return New SqlValue(BitConverter.ToInt32(Take(4), 0), NpgsqlDbType.Integer)
                Case &H7F : Return New SqlValue(BitConverter.ToInt64(Take(8), 0), NpgsqlDbType.Bigint)
                Case &H3B : Return New SqlValue(BitConverter.ToSingle(Take(4), 0), NpgsqlDbType.Real)
                Case &H3E : Return New SqlValue(BitConverter.ToDouble(Take(8), 0), NpgsqlDbType.Double)
                Case &H3D : Return DateTimeValue(8)
                Case &H3A : Return DateTimeValue(4)
                Case &H3C : Return MoneyValue(8)
                Case &H7A : Return MoneyValue(4)
                Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                    U8() ' max length
                    Dim len = U8()
                    If len = 0 Then Return New SqlValue(DBNull.Value, NullType(t, 0))
                    Select Case t
                        Case &H26
                            Select Case len
                                Case 1 : Return New SqlValue(CShort(U8()), NpgsqlDbType.Smallint)
                                Case 2 : Return New SqlValue(BitConverter.ToInt16(Take(2), 0), NpgsqlDbType.Smallint)
                                Case 4 : Return New SqlValue(BitConverter.ToInt32(Take(4), 0), NpgsqlDbType.Integer)
                                Case Else : Return New SqlValue(BitConverter.ToInt64(Take(8), 0), NpgsqlDbType.Bigint)
                            End Select
                        Case &H68 : Return New SqlValue(U8() <> 0, NpgsqlDbType.Boolean)
                        Case &H6D
                            If len = 4 Then Return New SqlValue(BitConverter.ToSingle(Take(4), 0), NpgsqlDbType.Real)
                            Return New SqlValue(BitConverter.ToDouble(Take(8), 0), NpgsqlDbType.Double)
                        Case &H6E : Return MoneyValue(len)
                        Case &H6F : Return DateTimeValue(len)
                        Case Else : Return New SqlValue(New Guid(Take(16)), NpgsqlDbType.Uuid)
                    End Select
                Case &H6A, &H6C
                    U8() : U8()
                    Dim scale = U8()
                    Dim len = U8()
                    If len = 0 Then Return New SqlValue(DBNull.Value, NpgsqlDbType.Numeric)
                    Dim positive = U8() = 1
                    Dim mag = New BigInteger(Take(len - 1).Concat(New Byte() {0}).ToArray())
                    Dim d = CDec(mag) / CDec(BigInteger.Pow(10, scale))
                    Return New SqlValue(If(positive, d, -d), NpgsqlDbType.Numeric)
                Case &H28
                    Dim len = U8()
                    If len = 0 Then Return New SqlValue(DBNull.Value, NpgsqlDbType.Date)
                    Dim b = Take(3)
                    Return New SqlValue(DateFromDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16)), NpgsqlDbType.Date)
                Case &H29, &H2A, &H2B
                    Dim scale = U8()
                    Dim len = U8()
                    Dim nt = If(t = &H29, NpgsqlDbType.Time, If(t = &H2A, NpgsqlDbType.Timestamp, NpgsqlDbType.TimestampTz))
                    If len = 0 Then Return New SqlValue(DBNull.Value, nt)
                    Dim tlen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                    Dim tm = Time(scale, tlen)
                    If t = &H29 Then Return New SqlValue(tm, nt)
                    Dim b = Take(3)
                    Dim dt = DateFromDays(b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16)).Add(tm)
                    If t = &H2B Then
                        ' The offset in minutes is read and discarded, and the value is kept as a
                        ' UTC DateTime, losing the offset that SQL Server would keep.
                        U16()
                        Return New SqlValue(DateTime.SpecifyKind(dt, DateTimeKind.Utc), nt)
                    End If
                    Return New SqlValue(dt, nt)
                Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                    Dim maxLen = U16()
                    Dim isChar = t <> &HA5 AndAlso t <> &HAD
                    ' The collation of a char parameter is skipped, and non-Unicode text is later
                    ' decoded as Latin-1, not in the code page SQL Server would take from that
                    ' collation.
                    If isChar Then Take(5)
                    Dim data As Byte()
                    If maxLen = &HFFFF Then
                        data = Plp()
                    Else
                        Dim len = U16()
                        data = If(len = &HFFFF, Nothing, Take(len))
                    End If
                    If Not isChar Then Return New SqlValue(If(data, CObj(DBNull.Value)), NpgsqlDbType.Bytea)
                    If data Is Nothing Then Return New SqlValue(DBNull.Value, NpgsqlDbType.Unknown)
                    Dim s = If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(data), Encoding.GetEncoding(28591).GetString(data))
                    Return New SqlValue(s, NpgsqlDbType.Unknown)
                Case &H63, &H23, &H22
                    Pos += 4
                    If t <> &H22 Then Take(5)
                    Dim len = BitConverter.ToInt32(_d, Pos)
                    Pos += 4
                    If len < 0 Then Return New SqlValue(DBNull.Value, If(t = &H22, NpgsqlDbType.Bytea, NpgsqlDbType.Unknown))
                    Dim data = Take(len)
                    If t = &H22 Then Return New SqlValue(data, NpgsqlDbType.Bytea)
                    Return New SqlValue(If(t = &H63, Encoding.Unicode.GetString(data), Encoding.GetEncoding(28591).GetString(data)), NpgsqlDbType.Unknown)
                Case Else
                    ' Types not listed here, such as xml or table-valued parameters, which SQL
                    ' Server accepts, fail with error 8000.
                    Throw New SqlError(8000, "Parameter type 0x" & t.ToString("X2") & " is not supported by the stand-in.")
            End Select
        End Function

        Private Shared Function NullType(t As Integer, len As Integer) As NpgsqlDbType
            Select Case t
                Case &H68 : Return NpgsqlDbType.Boolean
                Case &H6D : Return NpgsqlDbType.Double
                Case &H6E : Return NpgsqlDbType.Numeric
                Case &H6F : Return NpgsqlDbType.Timestamp
                Case &H24 : Return NpgsqlDbType.Uuid
                Case Else : Return NpgsqlDbType.Integer
            End Select
        End Function

        Private Function DateTimeValue(len As Integer) As SqlValue
            If len = 4 Then
                Dim days = U16(), mins = U16()
                Return New SqlValue(Day1900.AddDays(days).AddMinutes(mins), NpgsqlDbType.Timestamp)
            End If
            Dim d = BitConverter.ToInt32(Take(4), 0)
            Dim t300 = BitConverter.ToUInt32(Take(4), 0)
            Dim ms = Math.Round(t300 * 10.0 / 3.0)
            Return New SqlValue(Day1900.AddDays(d).AddMilliseconds(ms), NpgsqlDbType.Timestamp)
        End Function

        Private Function MoneyValue(len As Integer) As SqlValue
            Dim v As Long
            If len = 4 Then
                v = BitConverter.ToInt32(Take(4), 0)
            Else
                Dim hi = BitConverter.ToInt32(Take(4), 0)
                Dim lo = BitConverter.ToUInt32(Take(4), 0)
                v = (CLng(hi) << 32) Or lo
            End If
            Return New SqlValue(CDec(v) / 10000D, NpgsqlDbType.Numeric)
        End Function
    End Class
End Class
