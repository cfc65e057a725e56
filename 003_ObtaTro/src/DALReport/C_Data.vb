' Runs SQL text or stored procedures on the connection from C_RepSharedData.GetSqlConnection, and
' builds typed input SqlParameters for those calls. Each runner creates a new command on that
' shared connection, and none of them opens or closes it. SqlDataAdapter.Fill opens a closed
' connection itself, but ExecuteNonQuery and ExecuteReader need it already open. The ParBind
' helpers turn empty input into DBNull, so callers can pass blank form values straight through.
Namespace DALReport
Friend Class C_Data


    ''' <summary>
    ''' Runs a complete statement with no parameters, so every value must already be inside strSQL.
    ''' </summary>
    Public Shared Sub ExecuteSQL(ByVal strSQL As String)
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = C_RepSharedData.GetSqlConnection
        cmd.CommandType = CommandType.Text
        cmd.CommandText = strSQL
        Try
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            ' Rethrows with the provider message and the full command text, keeping the original
            ' as the inner exception, so a log shows which statement failed.
            Throw New Exception("Fehler SQL: " & ex.Message & vbCrLf & _
                                                    "Command:" & vbCrLf & _
                                                    strSQL, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Fills a fresh DataTable. A query that returns no rows still yields a table with its columns
    ''' and zero rows, not Nothing.
    ''' </summary>
    Public Shared Function Table(ByVal strSQL As String) As DataTable
        Dim dt As New DataTable
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = C_RepSharedData.GetSqlConnection
        cmd.CommandType = CommandType.Text
        cmd.CommandText = strSQL
        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            cmd.Dispose()
            da.Dispose()
        Catch ex As Exception
            Throw New Exception("Fehler SQL: " & ex.Message & vbCrLf & _
                                                    "Command:" & vbCrLf & _
                                                    strSQL, ex)
        End Try
        Return dt
    End Function


    Public Shared Function Table(ByVal actionSQL As String, _
                                 ByRef Par() As SqlClient.SqlParameter) As DataTable
        ' The two-argument overload treats actionSQL as a stored procedure name. Callers with
        ' parameterised SQL text must use the three-argument form with False.
        Return Table(actionSQL, Par, True)
    End Function

    Public Shared Function Table(ByVal actionSQL As String, _
                                 ByRef Par() As SqlClient.SqlParameter, ByVal isStorageProc As Boolean) As DataTable

        Dim dt As New DataTable
        Dim myTempTable As New DataTable
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = C_RepSharedData.GetSqlConnection
        If isStorageProc Then cmd.CommandType = CommandType.StoredProcedure _
          Else cmd.CommandType = CommandType.Text
        cmd.CommandText = actionSQL
        ' Each parameter joins this command's collection. ADO.NET rejects a parameter that already
        ' belongs to another command's collection, so an array should not be shared across calls.
        For i As Integer = 0 To Par.Length - 1
            cmd.Parameters.Add(Par(i))
        Next

        Try
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            cmd.Dispose()
            da.Dispose()
        Catch ex As Exception


            Throw New Exception("Fehler SQL: " & ex.Message & vbCrLf & _
                                                    "Command:" & vbCrLf & _
                                                    actionSQL, ex)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Binds Nothing, DBNull, or any value that is not a Byte() as NULL with size 0. A 1024-byte
    ''' array binds with size 1024.
    ''' </summary>
    Public Shared Function ParBindVarBinary(ByVal nameOfPar As String, ByVal value As Object) As SqlClient.SqlParameter
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse _
            value.GetType().Name <> "Byte[]" Then
            Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.VarBinary, _
              0, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, DBNull.Value)

        Else
            Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.VarBinary, _
              CType(value, Byte()).Length, ParameterDirection.Input, _
              True, CType(0, Byte), CType(0, Byte), nameOfPar, _
              DataRowVersion.Current, value)
        End If
    End Function


    Public Shared Sub ExecuteSQL(ByVal actionSQL As String, _
                                 ByVal parameter As SqlClient.SqlParameter())
        Dim cmd As New SqlClient.SqlCommand
        Try
            cmd.Connection = C_RepSharedData.GetSqlConnection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = actionSQL

            For Each par As SqlClient.SqlParameter In parameter
                If False And par.Value IsNot Nothing Then
                    If TypeOf (par.Value) Is Integer Then
                        par.Value = If(CInt(par.Value) = -1, DBNull.Value, par.Value)
                    ElseIf TypeOf (par.Value) Is String Then
                        par.Value = If(par.Value.ToString = "NULL", DBNull.Value, par.Value)
                    End If
                End If
                ' A boxed Integer 0 is sent as NULL, so an unset ID written as 0 lands as NULL in
                ' the row. Other numeric types such as Long are passed unchanged.
                If TypeOf (par.Value) Is Integer Then
                    par.Value = If(CInt(par.Value) = 0, DBNull.Value, par.Value)
                End If
                cmd.Parameters.Add(par)
            Next
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            Throw New Exception("Fehler SQL: " & ex.Message & vbCrLf & _
                                                    "Command:" & vbCrLf & _
                                                    actionSQL, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns column 0 of the first row as bytes. It returns Nothing when the query yields no row.
    ''' </summary>
    Public Shared Function VarBinaryValue(ByVal strSQL As String) As Byte()
        Dim result As Byte() = Nothing
        Dim cmd As New SqlClient.SqlCommand
        cmd.Connection = C_RepSharedData.GetSqlConnection
        cmd.CommandType = CommandType.Text
        cmd.CommandText = strSQL
        Try
            Using dataReader As SqlClient.SqlDataReader = cmd.ExecuteReader
                dataReader.Read()
                If dataReader.HasRows Then
                    Try

                        ' GetBytes with a null buffer returns the field's total length. For 500
                        ' bytes, ReDim result(499) gives exactly 500 slots, and the next call
                        ' fills them.
                        ReDim result(Convert.ToInt32(dataReader.GetBytes(0, 0, Nothing, 0, Int32.MaxValue)) - 1)

                        dataReader.GetBytes(0, 0, result, 0, result.Length)
                    Catch ex As Exception

                    End Try
                End If
            End Using
            cmd.Dispose()
        Catch ex As Exception
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Nothing or a value whose text is empty gives Nothing. Otherwise CInt converts it, so "12"
    ''' gives 12 and non-numeric text throws.
    ''' </summary>
    Public Shared Function ConvertIntValue(ByVal value As Object) As Integer?
        If value Is Nothing Then Return Nothing
        If value.ToString = "" Then Return Nothing
        Return CInt(value)
    End Function

    Public Shared Function ParBindInt32(ByVal nameOfPar As String, ByVal ID As Object) As SqlClient.SqlParameter
        Dim result As Object = DBNull.Value
        Dim hasValue As Boolean = False
        ' AndAlso keeps CInt from running on Nothing or empty text. Nothing, "" and 0 all bind
        ' NULL, while "5" binds 5.
        If ID IsNot Nothing AndAlso ID.ToString <> "" AndAlso CInt(ID) <> 0 Then hasValue = True
        If hasValue Then
            Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.Int, 10, _
              ParameterDirection.Input, True, 0, 0, nameOfPar, _
              DataRowVersion.Current, CInt(ID))
        Else
            Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.Int, 10, _
              ParameterDirection.Input, True, 0, 0, nameOfPar, _
              DataRowVersion.Current, result)
        End If
    End Function

    Public Shared Function ParBindNVarCh(ByVal nameOfPar As String, ByVal Lenght As Integer, _
                                         ByVal value As String) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.NVarChar, _
          Lenght, ParameterDirection.Input, True, 0, 0, nameOfPar, _
          DataRowVersion.Current, value)
    End Function
    ''' <summary>
    ''' In VB, Nothing = "" is True, so both Nothing and "" bind NULL when nullAble is True. When it
    ''' is False, the value is sent as given.
    ''' </summary>
    Public Shared Function ParBindNVarCh(ByVal nameOfPar As String, ByVal Lenght As Integer, _
                                         ByVal value As String, ByVal nullAble As Boolean) As SqlClient.SqlParameter

        If value = "" AndAlso nullAble <> False Then
            Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.NVarChar, _
              Lenght, ParameterDirection.Input, True, 0, 0, nameOfPar, _
              DataRowVersion.Current, DBNull.Value)

        Else
            Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.NVarChar, Lenght, ParameterDirection.Input, True, 0, 0, nameOfPar, DataRowVersion.Current, value)
        End If
    End Function

    ''' <summary>
    ''' Empty text binds NULL. Any other text is parsed by CDec under the current culture, so "12,5"
    ''' and "12.5" can differ by locale. Precision also serves as the parameter size.
    ''' </summary>
    Public Shared Function ParBindDec(ByVal nameOfPar As String, ByVal Precision As Integer, ByVal Scale As Integer, ByVal _value As String) As SqlClient.SqlParameter
        Dim value As Decimal?
        If _value = "" Then
            value = Nothing
        Else
            value = CDec(_value)
        End If
        Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.Decimal, _
          Precision, ParameterDirection.Input, True, CType(Precision, Byte), _
          CType(Scale, Byte), nameOfPar, DataRowVersion.Current, If(value.HasValue, CObj(value.Value), DBNull.Value))
    End Function

    Public Shared Function ParBindDate(ByVal nameOfPar As String, ByVal value As Date?) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.Date, 0, ParameterDirection.Input, _
            True, CType(0, Byte), CType(0, Byte), nameOfPar, DataRowVersion.Current, If(value.HasValue, CObj(value.Value), DBNull.Value))
    End Function

    ''' <summary>
    ''' Unlike ParBindDate, Date.MinValue also binds NULL here. SQL Server's datetime type cannot
    ''' hold that date.
    ''' </summary>
    Public Shared Function ParBindDateTime(ByVal nameOfPar As String, ByVal value As Date?) As SqlClient.SqlParameter
        Dim v As Object = DBNull.Value
        If value.HasValue AndAlso value.Value <> Date.MinValue Then v = value
        Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.DateTime, 0, _
          ParameterDirection.Input, True, 0, 0, nameOfPar, _
          DataRowVersion.Current, v)
    End Function

    ''' <summary>
    ''' The GUID text is passed as is and is converted to uniqueidentifier only when the command
    ''' executes.
    ''' </summary>
    Public Shared Function ParBindGUID(ByVal nameOfPar As String, ByVal value As String) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(nameOfPar, SqlDbType.UniqueIdentifier, 0, ParameterDirection.Input, True, CType(0, Byte), CType(0, Byte), nameOfPar, DataRowVersion.Current, value)
    End Function

End Class
End Namespace
