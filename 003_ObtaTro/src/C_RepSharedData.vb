' Holds the report module's session state for the whole process: ACL, user, language, the
' connection string and one shared SqlConnection. InitReportSettings registers the three custom
' criteria functions by their Name, so report expressions can call RoundKfm, RtfZustext and
' RtfVarbinary, and denies execution of report scripts. SetConnectionString must be set before
' GetReportConnectionString or GetSqlConnection is read. GetSqlConnection opens one connection on
' demand and hands the same object back until CloseSqlConnection drops it.
Imports DevExpress.Data.Filtering

Public Class C_RepSharedData

    Private Shared _myConnString As String = ""
    Private Shared _myConnection As SqlClient.SqlConnection = Nothing
    Private Shared _ID_ACL As Integer = 0
    Private Shared _ID_USER As Integer = 0
    ''' <summary>
    ''' Reports use German until another language is set.
    ''' </summary>
    Private Shared _Language As String = "DE"


    ' Benötigten Daten  für eine Session 
    Public Shared Property ID_ACL As Integer
        Set(value As Integer)
            _ID_ACL = value
        End Set
        Get
            Return _ID_ACL
        End Get
    End Property

    Public Shared Property ID_USER As Integer
        Set(value As Integer)
            _ID_USER = value
        End Set
        Get
            Return _ID_USER
        End Get
    End Property

    Public Shared Property Language As String
        Set(value As String)
            _Language = value
        End Set
        Get
            Return _Language
        End Get
    End Property


    ''' <summary>
    ''' Registration and the permission manager are process-wide, so one call before the first
    ''' report is evaluated is enough.
    ''' </summary>
    Public Shared Sub InitReportSettings()
        ' RoundFunction in Datenverbindung zu linq2sql
        CriteriaOperator.RegisterCustomFunction(New MidetorRoundFunction())
        CriteriaOperator.RegisterCustomFunction(New MidetorRtfZustextFunction())
        CriteriaOperator.RegisterCustomFunction(New MidetorRtfVarbinaryFunction())
        DevExpress.XtraReports.Security.ScriptPermissionManager.GlobalInstance =
                        New DevExpress.XtraReports.Security.ScriptPermissionManager(
                        DevExpress.XtraReports.Security.ExecutionMode.Deny)
    End Sub

    Public Shared WriteOnly Property SetConnectionString() As String
        Set(value As String)
            _myConnString = value
        End Set
    End Property

    ' ConnectionString für den Report, ist abhänig von der Datenherkunft 
    Friend Shared ReadOnly Property GetConnectionString() As String
        Get
            Return _myConnString
        End Get
    End Property

    ' ConnectionString für den Report, ist abhänig von der Datenherkunft 
    Friend Shared ReadOnly Property GetReportConnectionString() As String
        Get
            Dim retStr As String = _myConnString
            ' Both checks are case-sensitive substring tests anywhere in the string. For "Data
            ' Source=x;Initial Catalog=y", the result is
            ' "Encrypt=false;XpoProvider=MSSqlServer;Data Source=x;Initial Catalog=y", because the
            ' second prefix goes in front of the first.
            If retStr.IndexOf("XpoProvider") < 0 Then retStr = "XpoProvider=MSSqlServer;" & retStr
            If retStr.IndexOf("Encrypt") < 0 Then retStr = "Encrypt=false;" & retStr
            Return retStr
        End Get
    End Property


    Friend Shared ReadOnly Property GetSqlConnection As SqlClient.SqlConnection
        Get
            ' A connection that exists but is not Open is replaced by a new one. If Open throws,
            ' the exception reaches the caller, and the next call tries again.
            If Not ConnOK() Then
                _myConnection = New SqlClient.SqlConnection(_myConnString)
                _myConnection.Open()
            End If
            Return _myConnection
        End Get
    End Property

    Private Shared Function ConnOK() As Boolean
        Return _myConnection IsNot Nothing AndAlso _
          _myConnection.State = ConnectionState.Open
    End Function

    Public Shared Sub CloseSqlConnection()
        Try
            ' Errors while closing are swallowed. ClearAllPools empties every SqlClient pool in
            ' the process, not only this connection's.
            If _myConnection IsNot Nothing Then
                _myConnection.Close()
                SqlClient.SqlConnection.ClearAllPools()
                ' With the field reset, the next GetSqlConnection opens a fresh connection.
                _myConnection = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
