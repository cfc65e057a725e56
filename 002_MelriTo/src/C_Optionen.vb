Imports System.Data.SqlClient
Imports WfpDAL

''' <summary>
''' The program-wide options in table OPTIONEN: one row per PROPERTY_NAME with a text, a number,
''' a double and a date column. A missing row or a NULL value reads as "", 0 or Nothing.
''' </summary>
Public Class C_Optionen

    Public Shared Function GetText(strProperty As String) As String
        Dim value As Object = GetValue(strProperty, "TEXT_VALUE")
        Return If(IsDBNull(value) OrElse value Is Nothing, "", value.ToString)
    End Function

    Public Shared Function GetNumber(strProperty As String) As Integer
        Dim value As Object = GetValue(strProperty, "NUMBER_VALUE")
        Return If(IsDBNull(value) OrElse value Is Nothing, 0, CInt(value))
    End Function

    Public Shared Function GetDouble(strProperty As String) As Double
        Dim value As Object = GetValue(strProperty, "DOUBLE_VALUE")
        Return If(IsDBNull(value) OrElse value Is Nothing, 0, CDbl(value))
    End Function

    Public Shared Function GetDate(strProperty As String) As Date
        Dim value As Object = GetValue(strProperty, "DATE_VALUE")
        Return If(IsDBNull(value) OrElse value Is Nothing, Nothing, CDate(value))
    End Function

    Public Shared Sub SetText(strProperty As String, value As Object)
        SetValue(strProperty, "TEXT_VALUE", C_Data.ParBindNVarCh("@VALUE", 4000, If(IsDBNull(value) OrElse value Is Nothing, Nothing, value.ToString)))
    End Sub

    ''' <summary>
    ''' A Boolean is stored as 1 or 0, as the option flags are read with "&lt;&gt; 0".
    ''' </summary>
    Public Shared Sub SetNumber(strProperty As String, value As Object)
        If TypeOf value Is Boolean Then value = If(CBool(value), 1, 0)
        SetValue(strProperty, "NUMBER_VALUE", C_Data.ParBindInt32("@VALUE", value))
    End Sub

    Public Shared Sub SetDouble(strProperty As String, value As Object)
        Dim par As New SqlParameter("@VALUE", SqlDbType.Float)
        par.Value = If(IsDBNull(value) OrElse value Is Nothing OrElse value.ToString = "", DBNull.Value, CDbl(value))
        SetValue(strProperty, "DOUBLE_VALUE", par)
    End Sub

    Private Shared Function GetValue(strProperty As String, strColumn As String) As Object
        Dim dt As DataTable = C_Data.Table("SELECT " & strColumn & " FROM OPTIONEN WHERE PROPERTY_NAME = @PROPERTY_NAME",
                                           New SqlParameter() {C_Data.ParBindNVarCh("@PROPERTY_NAME", 100, strProperty)})
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)(0)
    End Function

    ''' <summary>
    ''' Updates the option's row, or adds it when the option has none yet.
    ''' </summary>
    Private Shared Sub SetValue(strProperty As String, strColumn As String, parValue As SqlParameter)
        Dim dt As DataTable = C_Data.Table("SELECT ID FROM OPTIONEN WHERE PROPERTY_NAME = @PROPERTY_NAME",
                                           New SqlParameter() {C_Data.ParBindNVarCh("@PROPERTY_NAME", 100, strProperty)})
        If dt.Rows.Count = 0 Then
            C_Data.ExecuteSQL("INSERT INTO OPTIONEN (PROPERTY_NAME, " & strColumn & ") VALUES (@PROPERTY_NAME, @VALUE)",
                              New SqlParameter() {C_Data.ParBindNVarCh("@PROPERTY_NAME", 100, strProperty), parValue})
        Else
            C_Data.ExecuteSQL("UPDATE OPTIONEN SET " & strColumn & " = @VALUE WHERE PROPERTY_NAME = @PROPERTY_NAME",
                              New SqlParameter() {parValue, C_Data.ParBindNVarCh("@PROPERTY_NAME", 100, strProperty)})
        End If
    End Sub
End Class
