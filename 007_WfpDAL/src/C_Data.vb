' Wraps a single shared SQL Server connection and an optional shared transaction for the whole
' process, builds typed SqlParameter objects, and runs queries, stored procedures and non-query
' statements against that connection. Instance must be called first to open the connection, and
' BeginTransaction, Commit and Rollback work on that same connection. Every command is enlisted in
' the shared transaction while it is still active. On failure, the listed product names get an
' exception carrying the statement text. Any other product has its error passed to ErrorOfExecute,
' which rethrows inside a transaction and otherwise shows the error and ends the process.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Public Class C_Data
    ''' <summary>
    ''' Seconds used by every command unless an overload takes its own timeout; the setter keeps it
    ''' at 30 or more.
    ''' </summary>
    Private Shared _cmdTimeOut As Integer = 30
    Private Shared _SQLIsolationLevel As String = ""
    Private Shared _strConnectionString As String = ""
    ''' <summary>
    ''' One connection shared by every method; null until Instance succeeds and again after
    ''' CloseConnection.
    ''' </summary>
    Private Shared _myConnection As SqlConnection = Nothing
    ''' <summary>
    ''' Stays set after Commit or Rollback, so callers must use TransactionIsActive rather than a
    ''' null check to know whether one is running.
    ''' </summary>
    Private Shared _myTransaction As SqlTransaction = Nothing
    ''' <summary>
    ''' Product names whose database errors are rethrown to the caller instead of being shown in a
    ''' message box that ends the process; see CheckAppName.
    ''' </summary>
    Private Shared _appList As New List(Of String) From {
                                                 "WinforstPro NG",
                                                 "WfpNgSN",
                                                 "WfpNgBB",
                                                 "WfpNgMV",
                                                 "WinforstPro NG PHA",
                                                 "WfpGenResDB",
                                                 "WfpNgPHA_Actions",
                                                 "WfpNgFHP_Lieferschein",
                                                 "WfpNg_Jaltatra",
                                                 "WfpMaplex",
                                                 "WfpNgHBF"
                                             }
    ''' <summary>
    ''' Whitelist for SQLIsolationLevel, because that value is concatenated straight into a SET
    ''' statement.
    ''' </summary>
    Private Shared ReadOnly _isolationLevels As String() = {"READ UNCOMMITTED", "READ COMMITTED", "REPEATABLE READ", "SNAPSHOT", "SERIALIZABLE"}


    Public Shared Property SQLCommandTimeOut As Integer
        Get
            Return _cmdTimeOut
        End Get
        Set(ByVal value As Integer)
            ' Smaller values are silently ignored: setting 10 leaves 30, setting 45 gives 45.
            If value >= 30 Then _cmdTimeOut = value
        End Set
    End Property

    Public Shared Property SQLIsolationLevel As String
        Get
            SQLIsolationLevel = _SQLIsolationLevel
        End Get
        Set(Value As String)
            _SQLIsolationLevel = Value
        End Set
    End Property

    Public Shared ReadOnly Property GetSqlConnectionString As String
        Get
            Return _strConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared connection as it is, which may be null or closed if Instance was not
    ''' called or failed.
    ''' </summary>
    Public Shared Function GetSqlConnection() As SqlConnection
        Return _myConnection
    End Function
    ''' <summary>
    ''' Opens the shared connection only when none is open; if one is already open, strConnection is
    ''' ignored and the existing connection is returned.
    ''' </summary>
    Public Shared Function Instance(strConnection As String) As SqlConnection
        If ConnOK() = False Then
            _strConnectionString = strConnection
            _myConnection = New SqlConnection(strConnection)
            _myConnection.Open()
            ' A SET TRANSACTION ISOLATION LEVEL statement stays in force for the rest of the
            ' session, so every later command on this connection uses it.
            If Application.ProductName = "WinforstPro NG PHA" Or Application.ProductName = "WfpNgPHA_Actions" Then
                ExecuteSQL("SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED")
            End If
            If Application.ProductName = "WinforstPro NG" Then
                ' The check trims and upper-cases, but the raw value is sent, so " snapshot "
                ' passes and yields a valid T-SQL statement because keywords are case-insensitive.
                If SQLIsolationLevel <> "" AndAlso IsAllowedIsolationLevel(SQLIsolationLevel) Then
                    ExecuteSQL("SET TRANSACTION ISOLATION LEVEL " & SQLIsolationLevel)
                End If
            End If
        End If
        ' Returns null instead of a connection that is not in the Open state.
        Return IIf(ConnOK() = True, _myConnection, Nothing)
    End Function

    Private Shared Function IsAllowedIsolationLevel(level As String) As Boolean
        Return _isolationLevels.Contains(level.Trim.ToUpper)
    End Function

    Public Shared Function ConnOK() As Boolean
        ConnOK = Not _myConnection Is Nothing AndAlso _myConnection.State = ConnectionState.Open
    End Function

    ''' <summary>
    ''' Clearing all pools makes the next Instance call open a new physical connection, so session
    ''' settings such as the isolation level are not carried over from a pooled one.
    ''' </summary>
    Public Shared Sub CloseConnection()
        If ConnOK() = True Then
            _myConnection.Close()
            SqlConnection.ClearAllPools()
            _myConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Requires an open connection from Instance; a second call while one transaction is pending
    ''' fails in SqlClient, which does not support parallel transactions.
    ''' </summary>
    Public Shared Sub BeginTransaction()
        _myTransaction = _myConnection.BeginTransaction()
    End Sub

    Public Shared Sub Rollback()
        _myTransaction.Rollback()
    End Sub

    Public Shared Sub Commit()
        _myTransaction.Commit()
    End Sub

    ''' <summary>
    ''' A finished SqlTransaction reports a null Connection, so this becomes False after Commit or
    ''' Rollback even though _myTransaction is still set.
    ''' </summary>
    Public Shared ReadOnly Property TransactionIsActive As Boolean
        Get
            TransactionIsActive = IsNothing(_myTransaction) = False AndAlso IsNothing(_myTransaction.Connection) = False
        End Get
    End Property

    ''' <summary>
    ''' Inside a transaction only the message is rethrown, so the caller can roll back. Outside one,
    ''' the error is shown to the user and the process is terminated, so control does not return to
    ''' the caller.
    ''' </summary>
    Private Shared Sub ErrorOfExecute(TransAct As Boolean, ByRef ex As Exception, strSQL As String)
        If TransAct Then
            Throw New Exception(ex.Message)
        Else
            Dim strStack As String
            strStack = String.Format("Sql-Error:  {0}{1}{0}{0}SQL-Statment: {0}{2}{0}{0}StackTrace:", vbCrLf, ex.Message, strSQL)
            ' Keeps only the stack frames whose text contains one of the listed substrings,
            ' ignoring case, so the dialog shows the application's own call path after the SQL
            ' text.
            Dim szStack() As String = Split(Environment.StackTrace, vbCrLf)
            For i As Integer = LBound(szStack) To UBound(szStack)
                If InStr(szStack(i).ToUpper, "WFPNG".ToUpper) <> 0 _
                    Or InStr(szStack(i).ToUpper, "WfpNgSN".ToUpper) <> 0 _
                    Or InStr(szStack(i).ToUpper, "WfpNgBB".ToUpper) <> 0 _
                    Or InStr(szStack(i).ToUpper, "WfpNgMV".ToUpper) <> 0 _
                    Or InStr(szStack(i).ToUpper, "WfpGenResDB".ToUpper) <> 0 Then
                    strStack = strStack & vbCrLf & szStack(i)
                End If
            Next
            Try
                ' An open splash screen is closed first so the error box is not hidden behind it;
                ' any failure there is ignored.
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            Catch ex2 As Exception
            End Try
            Dim result As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show(strStack, "Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Kill ends the process at once, without unwinding or running Finally blocks, so no
            ' pending work is saved.
            Diagnostics.Process.GetCurrentProcess().Kill()
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty Nullable for Nothing, DBNull, an empty string or non-numeric input; for
    ''' example "42" gives 42 and "abc" gives no value.
    ''' </summary>
    Private Shared Function parInt(value As Object) As Nullable(Of Integer)
        parInt = Nothing
        If value IsNot Nothing Then
            If IsDBNull(value) Then
            ElseIf value.ToString = "" Then
            ElseIf IsNumeric(value) Then
                parInt = CType(value, Integer)
            End If
        End If
    End Function

    ''' <summary>
    ''' Input that parInt cannot read as a number is sent as SQL NULL rather than raising an error.
    ''' </summary>
    Public Shared Function ParBindInt32(nameOfPar As String, ID As Object) As SqlParameter
        Dim _myID As Nullable(Of Integer) = parInt(ID)

        ParBindInt32 = New SqlParameter(nameOfPar, SqlDbType.Int, 10, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, If(_myID.HasValue, CObj(_myID.Value), DBNull.Value))
    End Function
    Public Shared Function ParBindSmallInt32(nameOfPar As String, ID As Object) As SqlParameter
        Dim _myID As Nullable(Of Integer) = parInt(ID)
        ParBindSmallInt32 = New SqlParameter(nameOfPar, SqlDbType.SmallInt, 10, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, If(_myID.HasValue, CObj(_myID.Value), DBNull.Value))
    End Function
    ''' <summary>
    ''' An empty or "0" string gives 0 and never NULL here; text that is not numeric makes CInt
    ''' throw. Note that ExecuteSQL and ExecuteSQLsp later turn an Integer 0 into NULL.
    ''' </summary>
    Public Shared Function ParBindID(nameOfPar As String, _ID As String) As SqlParameter
        Dim myID As Integer
        If Trim(_ID) = "" Or Trim(_ID) = "0" Then
            myID = 0
        Else
            myID = CInt(_ID)
        End If
        ParBindID = New SqlParameter(nameOfPar,
                                     SqlDbType.Int, 10, ParameterDirection.Input,
                                     True, 0, 0,
                                     nameOfPar, DataRowVersion.Current, myID)
    End Function

    ''' <summary>
    ''' Takes a path string of an existing file and loads its bytes, or takes a Byte array and sends
    ''' it as it is; anything else, including a path that does not exist, becomes NULL.
    ''' </summary>
    Public Shared Function ParBindVarBinary(nameOfPar As String, value As Object) As SqlParameter
        Dim strFileName As String
        Dim fs As System.IO.FileStream
        Dim byteArray() As Byte

        If Not value Is Nothing AndAlso value.GetType().Name = "String" AndAlso value <> "" AndAlso System.IO.File.Exists(value) _
                Then
            strFileName = value
            fs = New System.IO.FileStream(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Try
                ' A zero-length file gives ReDim(-1), an empty array, so an empty binary value is
                ' sent rather than NULL.
                ReDim byteArray(CInt(fs.Length) - 1)
                fs.Read(byteArray, 0, CInt(fs.Length))
            Finally
                fs.Close()
            End Try
            ParBindVarBinary = New SqlParameter(nameOfPar, SqlDbType.VarBinary, byteArray.Length, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, byteArray)
        ElseIf value Is Nothing OrElse IsDBNull(value) OrElse value.GetType.Name <> "Byte[]" Then
            ParBindVarBinary = New SqlParameter(nameOfPar, SqlDbType.VarBinary, 0, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, DBNull.Value)
        Else
            ParBindVarBinary = New SqlParameter(nameOfPar, SqlDbType.VarBinary, value.Length, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, value)
        End If
    End Function

    Public Shared Function ParBindBit(nameOfPar As String, value As Boolean) As SqlParameter
        ParBindBit = New SqlParameter(nameOfPar, SqlDbType.Bit)
        ParBindBit.Value = value
    End Function

    Public Shared Function ParBindNVarCh(nameOfPar As String, Lenght As Integer, value As String) As SqlParameter
        ParBindNVarCh = New SqlParameter(nameOfPar, SqlDbType.NVarChar, Lenght, ParameterDirection.Input, True, 0,
                                          0, nameOfPar, DataRowVersion.Current, value)
    End Function

    ''' <summary>
    ''' With nullAble set, an empty string becomes NULL; in Visual Basic a Nothing string also
    ''' compares equal to "", so it becomes NULL as well.
    ''' </summary>
    Public Shared Function ParBindNVarCh(nameOfPar As String, Lenght As Integer, value As String, nullAble As Boolean) As SqlParameter
        If value = "" AndAlso nullAble Then
            ParBindNVarCh = New SqlParameter(nameOfPar, SqlDbType.NVarChar, Lenght, ParameterDirection.Input, True, 0,
                                          0, nameOfPar, DataRowVersion.Current, DBNull.Value)
        Else
            ParBindNVarCh = New SqlParameter(nameOfPar, SqlDbType.NVarChar, Lenght, ParameterDirection.Input, True, 0,
                                          0, nameOfPar, DataRowVersion.Current, value)
        End If
    End Function

    ''' <summary>
    ''' Precision is passed as both size and precision. An empty string gives NULL, and "12.5" gives
    ''' 12.5, parsed with the current culture's decimal separator.
    ''' </summary>
    Public Shared Function ParBindDec(nameOfPar As String, Precision As Integer, Scale As Integer, _value As String
                                         ) As SqlParameter
        Dim value As Nullable(Of Decimal)
        If _value = "" Then
            value = Nothing
        Else
            value = CType(_value, Decimal)
        End If
        ParBindDec = New SqlParameter(nameOfPar, SqlDbType.Decimal, Precision, ParameterDirection.Input, True,
                                             Precision, Scale,
                                             nameOfPar, DataRowVersion.Current, If(value.HasValue, CObj(value.Value), DBNull.Value))
    End Function

    Public Shared Function ParBindDate(nameOfPar As String, value As Nullable(Of DateTime)) As SqlParameter
        ParBindDate = New SqlParameter(nameOfPar, SqlDbType.Date, 0, ParameterDirection.Input, True, 0,
                                       0, nameOfPar, DataRowVersion.Current, If(value.HasValue, CObj(value.Value), DBNull.Value))
    End Function

    Public Shared Function ParBindDateTime(nameOfPar As String, value As Nullable(Of DateTime)) As SqlParameter
        ParBindDateTime = New SqlParameter(nameOfPar, SqlDbType.DateTime, 0, ParameterDirection.Input, True, 0,
                                       0, nameOfPar, DataRowVersion.Current, If(value.HasValue, CObj(value.Value), DBNull.Value))
    End Function

    ''' <summary>
    ''' Text that starts with "SELECT " after trimming, in any case, runs as plain SQL; anything
    ''' else is treated as a stored procedure name. For example, "  select * from t" runs as text.
    ''' </summary>
    Public Shared Function Table(NameOfStoredProc As String, ByRef Par As SqlParameter()) As DataTable
        If Left(Trim(NameOfStoredProc), 7).ToUpper = "SELECT " Then
            Return Table(CommandType.Text, NameOfStoredProc, Par)
        End If

        Return Table(CommandType.StoredProcedure, NameOfStoredProc, Par)
    End Function

    Public Shared Function Table(strSQL As String) As DataTable
        Return Table(CommandType.Text, strSQL, New SqlParameter() {})
    End Function

    ''' <summary>
    ''' Runs plain SQL with its own timeout instead of SQLCommandTimeOut and takes no parameters.
    ''' </summary>
    Public Shared Function Table(strSQL As String, cmdTimeOut As Integer) As DataTable
        Dim dt As New DataTable
        Dim myDataAdapter As SqlDataAdapter
        Dim Com As SqlCommand
        Dim InTransaktion As Boolean = False

        Com = _myConnection.CreateCommand
        Com.CommandText = strSQL
        Com.CommandType = CommandType.Text
        Com.CommandTimeout = cmdTimeOut
        ' SqlClient rejects a command on a connection with a pending local transaction unless the
        ' command is enlisted, so every method here copies the transaction onto its command.
        If TransactionIsActive = True Then
            Com.Transaction = _myTransaction
            InTransaktion = True
        End If

        Try
            myDataAdapter = New SqlDataAdapter(Com)
            myDataAdapter.Fill(dt)
            Com.Dispose()
            myDataAdapter.Dispose()
        Catch ex As Exception
            ' CheckAppName decides between rethrowing with the SQL text attached and the
            ' ErrorOfExecute path.
            If CType(CheckAppName(Application.ProductName), Boolean) Then
                Throw New Exception(ex.Message & vbCrLf & "Befehl: " & strSQL, ex)
            Else
                ErrorOfExecute(InTransaktion, ex, strSQL)
            End If
        End Try
        Table = dt
    End Function

    ''' <summary>
    ''' Shared worker for both public parameterised Table overloads; the parameters are added to
    ''' this command, so they become attached to its collection.
    ''' </summary>
    Private Shared Function Table(ComTyp As CommandType, actionSQL As String, ByRef Par As SqlParameter()) _
                            As DataTable
        Dim dt As New DataTable
        Dim Com As SqlCommand = _myConnection.CreateCommand
        Com.CommandText = actionSQL
        Com.CommandType = ComTyp
        Com.CommandTimeout = SQLCommandTimeOut

        Dim InTransaktion As Boolean = False
        If TransactionIsActive = True Then
            Com.Transaction = _myTransaction
            InTransaktion = True
        End If

        For i As Integer = 0 To Par.Length - 1
            Com.Parameters.Add(Par(i))
        Next

        Dim myDataAdapter As SqlDataAdapter
        Try
            myDataAdapter = New SqlDataAdapter(Com)
            myDataAdapter.Fill(dt)
            Com.Dispose()
            myDataAdapter.Dispose()
        Catch ex As Exception
            If CType(CheckAppName(Application.ProductName), Boolean) Then
                ' An empty statement is shown as "<leer>" in the error text so the message is
                ' never blank after "Befehl: ".
                Throw New Exception(ex.Message & vbCrLf & "Befehl: " & IIf(actionSQL = "", "<leer>", actionSQL), ex)
            Else
                ErrorOfExecute(InTransaktion, ex, actionSQL)
            End If
        End Try

        Table = dt
    End Function

    ''' <summary>
    ''' Always runs spSQL as a stored procedure. It changes the passed parameter objects before
    ''' sending them, and only SqlException is handled here, so other errors reach the caller
    ''' unchanged.
    ''' </summary>
    Public Shared Sub ExecuteSQLsp(spSQL As String, parameter() As SqlParameter)
        Dim Com As SqlCommand
        Dim InTransaktion As Boolean = False

        Try
            Com = New SqlCommand(spSQL, _myConnection)
            Com.CommandTimeout = SQLCommandTimeOut
            Com.CommandType = CommandType.StoredProcedure

            For Each par As SqlParameter In parameter
                If Not par.Value Is Nothing Then
                    If TypeOf par.Value Is Integer Then
                        ' An Integer 0 is sent as NULL, so an ID of 0, as built by ParBindID for
                        ' empty input, arrives as a missing key.
                        par.Value = IIf(par.Value = 0, DBNull.Value, par.Value)
                    ElseIf TypeOf par.Value Is String Then
                        ' The string "NULL" or an empty string is sent as SQL NULL.
                        par.Value = IIf(par.Value = "NULL" Or par.Value = "", DBNull.Value, par.Value)
                    End If
                End If
                Com.Parameters.Add(par)
            Next

            If TransactionIsActive = True Then
                Com.Transaction = _myTransaction
                InTransaktion = True
            End If

            Com.ExecuteNonQuery()
            Com.Dispose()
        Catch ex As SqlException
            If CType(CheckAppName(Application.ProductName), Boolean) Then
                Throw New Exception(ex.Message & vbCrLf & "Befehl: " & spSQL, ex)
            Else
                ErrorOfExecute(InTransaktion, ex, spSQL)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Decides between text and stored procedure from the statement itself. As in ExecuteSQLsp, the
    ''' parameters are changed in place, and only SqlException is handled.
    ''' </summary>
    Public Shared Sub ExecuteSQL(actionSQL As String, parameter() As SqlParameter)
        Dim Com As SqlCommand
        Dim InTransaktion As Boolean = False

        Try
            Com = New SqlCommand(actionSQL, _myConnection)
            Com.CommandTimeout = SQLCommandTimeOut

            ' Text without " FROM " that does not start with UPDATE, INSERT or DELETE is taken as
            ' a procedure name. For example, "usp_Save" becomes a stored procedure, while "SELECT
            ' a FROM t" and "update t set a=1" run as text.
            If InStr(actionSQL, " FROM ") = 0 And Left(actionSQL.ToUpper.Trim, 7) <> "UPDATE " And Left(actionSQL.ToUpper.Trim, 7) <> "INSERT " And Left(actionSQL.ToUpper.Trim, 7) <> "DELETE " Then
                Com.CommandType = CommandType.StoredProcedure
            Else
                Com.CommandType = CommandType.Text
            End If

            For Each par As SqlParameter In parameter
                ' For statements ending in "_DEL" the Integer values are kept, so a 0 key is still
                ' sent as 0.
                If Right(actionSQL, 4).ToUpper <> "_DEL" Then
                    ' Otherwise an Integer 0 becomes NULL, except for parameters typed as Boolean.
                    If TypeOf par.Value Is Integer And par.DbType <> DbType.Boolean Then
                        par.Value = IIf(par.Value = 0, DBNull.Value, par.Value)
                    End If
                End If

                Com.Parameters.Add(par)
            Next

            If TransactionIsActive = True Then
                Com.Transaction = _myTransaction
                InTransaktion = True
            End If

            Com.ExecuteNonQuery()
            Com.Dispose()
        Catch ex As SqlException
            If CType(CheckAppName(Application.ProductName), Boolean) Then
                Throw New Exception(ex.Message & vbCrLf & "Befehl: " & actionSQL, ex)
            Else
                ErrorOfExecute(InTransaktion, ex, actionSQL)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Leaves CommandType at its default of Text, so strSQL must be a complete statement; Instance
    ''' uses this path for its SET statement.
    ''' </summary>
    Public Shared Sub ExecuteSQL(strSQL As String, cmdTimeOut As Integer)
        Dim com As SqlCommand
        Dim InTransaktion As Boolean = False
        Try
            com = _myConnection.CreateCommand
            com.CommandTimeout = cmdTimeOut
            com.CommandText = strSQL
            If TransactionIsActive = True Then
                com.Transaction = _myTransaction
                InTransaktion = True
            End If
            com.ExecuteNonQuery()
            com.Dispose()
        Catch ex As Exception
            If CType(CheckAppName(Application.ProductName), Boolean) Then
                Throw New Exception(ex.Message & vbCrLf & "Befehl: " & strSQL, ex)
            Else
                ErrorOfExecute(InTransaktion, ex, strSQL)
            End If
        End Try
    End Sub

    Public Shared Sub ExecuteSQL(strSQL As String)
        ExecuteSQL(strSQL, SQLCommandTimeOut)
    End Sub

    ''' <summary>
    ''' Returns the bytes of the first column of the first row. No row gives Nothing, and a NULL
    ''' value also leaves Nothing, because the first GetBytes call throws and the exception is
    ''' caught.
    ''' </summary>
    Public Shared Function VarBinaryValue(strSQL As String) As Byte()
        Dim cmd As SqlCommand
        VarBinaryValue = Nothing

        cmd = New SqlCommand(strSQL, _myConnection)
        cmd.CommandTimeout = SQLCommandTimeOut
        If TransactionIsActive = True Then
            cmd.Transaction = _myTransaction
        End If
        Using rdr As SqlDataReader = cmd.ExecuteReader()
            rdr.Read()
            If rdr.HasRows Then
                Try
                    ' GetBytes with a null buffer returns the total field length, which sizes the
                    ' array before the second call copies the data into it.
                    ReDim VarBinaryValue(Convert.ToInt32(rdr.GetBytes(0, 0, Nothing, 0, Integer.MaxValue)) - 1)
                    rdr.GetBytes(0, 0, VarBinaryValue, 0, VarBinaryValue.Length)
                Catch ex As Exception
                End Try
            End If
        End Using
    End Function

    ''' <summary>
    ''' Compares the running product name with _appList, ignoring case, and returns the result as an
    ''' Object, which callers convert back with CType.
    ''' </summary>
    Private Shared Function CheckAppName(strAppName As String)
        If _appList.Count = 0 Then
            CheckAppName = False
        Else
            CheckAppName = _appList.Select(Function(ap) ap).Where(Function(w) w.ToLower = strAppName.ToLower).Any
        End If
    End Function


End Class
