''' <summary>
''' The connection strings of the session, one per connection index. The program saves the
''' string given on its command line under index 0 and works on the current index.
''' </summary>
Public Class C_ConnStr
    Private Shared _ConnectionIndex As Integer = 0
    Private Shared ReadOnly _ConnStrings As New Dictionary(Of Integer, String)

    Public Shared Property ConnectionIndex As Integer
        Get
            Return _ConnectionIndex
        End Get
        Set(value As Integer)
            _ConnectionIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Saves the string under the current index, replacing the one saved before.
    ''' </summary>
    Public Shared Sub ConnStr_Save(strConnStr As String)
        _ConnStrings(_ConnectionIndex) = strConnStr
    End Sub

    ''' <summary>
    ''' The string saved under the current index; "" when none was saved.
    ''' </summary>
    Public Shared ReadOnly Property ConnStr As String
        Get
            Dim s As String = ""
            If _ConnStrings.TryGetValue(_ConnectionIndex, s) Then Return s
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Opens the shared connection with the current string unless it is open already. Returns
    ''' whether it is open.
    ''' </summary>
    Public Shared Function CheckConnection() As Boolean
        If Not C_Data.ConnOK() AndAlso ConnStr <> "" Then C_Data.Instance(ConnStr)
        Return C_Data.ConnOK()
    End Function

    ''' <summary>
    ''' The connection string of the given use: "Report" (report session data) and "Rep" (report
    ''' data sources and table adapters) both read the program's database, through the saved
    ''' string or, without one, the string of the open connection.
    ''' </summary>
    Public Shared Function ConnStrWfpNg(strTyp As String) As String
        Dim s As String = ConnStr
        If s = "" Then s = C_Data.GetSqlConnectionString
        Return s
    End Function
End Class
