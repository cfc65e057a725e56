' Stand-in for DevExpress.DataAccess (DevExpress, not served by any registry): the SQL data source of the
' reports. Its queries run through System.Data.SqlClient with the owning report's parameter values.
' Written from the callers; only the members they use.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace DevExpress.DataAccess.ConnectionParameters

    Public MustInherit Class DataConnectionParametersBase
        ''' <summary>The connection string SqlClient gets.</summary>
        Friend MustOverride Function GetConnectionString() As String
    End Class

    Public Class CustomStringConnectionParameters
        Inherits DataConnectionParametersBase
        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub
        Public Property ConnectionString As String

        Friend Overrides Function GetConnectionString() As String
            Return ConnectionString
        End Function
    End Class

End Namespace

Namespace DevExpress.DataAccess.Sql

    Public Class ConfigureDataConnectionEventArgs
        Inherits EventArgs
        Public Sub New(connectionName As String, connectionParameters As ConnectionParameters.DataConnectionParametersBase)
            Me.ConnectionName = connectionName
            Me.ConnectionParameters = connectionParameters
        End Sub
        Public ReadOnly Property ConnectionName As String
        Public Property ConnectionParameters As ConnectionParameters.DataConnectionParametersBase
    End Class

    Public Delegate Sub ConfigureDataConnectionEventHandler(sender As Object, e As ConfigureDataConnectionEventArgs)

    ''' <summary>A query parameter: Value is a constant, or "?name" for the report parameter of that name.</summary>
    Public Class QueryParameter
        Public Sub New()
        End Sub
        Public Sub New(name As String, type As Type, value As Object)
            Me.Name = name
            Me.Type = type
            Me.Value = value
        End Sub
        Public Property Name As String
        Public Property Type As Type
        Public Property Value As Object
    End Class

    ''' <summary>An SQL text with @name parameters; its rows become the table of the same name.</summary>
    Public Class CustomSqlQuery
        Public Sub New()
        End Sub
        Public Sub New(name As String, sql As String)
            Me.Name = name
            Me.Sql = sql
        End Sub
        Public Property Name As String
        Public Property Sql As String
        Public ReadOnly Property Parameters As New List(Of QueryParameter)
    End Class

    ''' <summary>Master-detail link between two queries; the DataMember of the detail is "Master.Detail".</summary>
    Public Class MasterDetailInfo
        Public Sub New(masterQueryName As String, detailQueryName As String, masterKeyColumn As String, detailKeyColumn As String)
            Me.MasterQueryName = masterQueryName
            Me.DetailQueryName = detailQueryName
            Me.MasterKeyColumn = masterKeyColumn
            Me.DetailKeyColumn = detailKeyColumn
        End Sub
        Public ReadOnly Property MasterQueryName As String
        Public ReadOnly Property DetailQueryName As String
        Public ReadOnly Property MasterKeyColumn As String
        Public ReadOnly Property DetailKeyColumn As String
    End Class

    Public Class SqlDataSource
        Inherits Component

        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub
        Public Sub New(connectionName As String)
            Me.ConnectionName = connectionName
        End Sub
        Public Sub New(connectionParameters As ConnectionParameters.DataConnectionParametersBase)
            Me.ConnectionParameters = connectionParameters
        End Sub

        Public Property Name As String
        Public Property ConnectionName As String
        Public Property ConnectionParameters As ConnectionParameters.DataConnectionParametersBase
        Public ReadOnly Property Queries As New List(Of CustomSqlQuery)
        Public ReadOnly Property Relations As New List(Of MasterDetailInfo)

        ''' <summary>Raised before the connection opens; the handler may swap the connection parameters.</summary>
        Public Event ConfigureDataConnection As ConfigureDataConnectionEventHandler

        ''' <summary>The report whose parameters feed "?name" and @name (set when it becomes a report's data source).</summary>
        Friend Property ParameterOwner As XtraReports.UI.XtraReport

        ''' <summary>The connection string written in the layout file, if any (written back by SaveLayout).</summary>
        Friend Property LayoutConnectionString As String

        ''' <summary>The rows of the last Fill, one table per query.</summary>
        Friend ReadOnly Property Result As New DataSet("SqlDataSource")

        ''' <summary>Runs every query against the database and keeps the rows.</summary>
        Public Sub Fill()
            Result.Relations.Clear()
            For i As Integer = Result.Tables.Count - 1 To 0 Step -1
                Result.Tables(i).Constraints.Clear()
            Next
            Result.Tables.Clear()
            Dim e As New ConfigureDataConnectionEventArgs(ConnectionName, ConnectionParameters)
            RaiseEvent ConfigureDataConnection(Me, e)
            If Queries.Count = 0 Then Return
            If e.ConnectionParameters Is Nothing OrElse String.IsNullOrEmpty(e.ConnectionParameters.GetConnectionString()) Then
                Throw New InvalidOperationException("SqlDataSource '" & Name & "': no connection string for connection '" & ConnectionName & "'.")
            End If
            Using conn As New SqlConnection(CleanConnectionString(e.ConnectionParameters.GetConnectionString()))
                conn.Open()
                For Each q As CustomSqlQuery In Queries
                    Using cmd As New SqlCommand(String.Empty, conn)
                        cmd.CommandText = BindParameters(q, cmd)
                        Dim table As New DataTable(If(q.Name, "Query" & Result.Tables.Count))
                        Using da As New SqlDataAdapter(cmd)
                            da.Fill(table)
                        End Using
                        Result.Tables.Add(table)
                    End Using
                Next
            End Using
            For Each r As MasterDetailInfo In Relations
                Dim master As DataTable = Result.Tables(r.MasterQueryName), detail As DataTable = Result.Tables(r.DetailQueryName)
                If master IsNot Nothing AndAlso detail IsNot Nothing Then
                    Result.Relations.Add(r.MasterQueryName & r.DetailQueryName, master.Columns(r.MasterKeyColumn), detail.Columns(r.DetailKeyColumn), False)
                End If
            Next
        End Sub

        ''' <summary>Drops the report-designer key XpoProvider, which SqlClient does not know.</summary>
        Friend Shared Function CleanConnectionString(connectionString As String) As String
            Dim b As New DbConnectionStringBuilder()
            b.ConnectionString = connectionString
            If b.ContainsKey("XpoProvider") Then b.Remove("XpoProvider")
            Return b.ConnectionString
        End Function

        ''' <summary>Adds a SqlParameter for every @name of the query; a list value becomes @name_0, @name_1, ...</summary>
        Private Function BindParameters(q As CustomSqlQuery, cmd As SqlCommand) As String
            Dim sql As String = q.Sql
            Dim names As New List(Of String)
            For Each m As Match In Regex.Matches(sql, "(?<![@\w])@(\w+)")
                If Not names.Contains(m.Groups(1).Value, StringComparer.OrdinalIgnoreCase) Then names.Add(m.Groups(1).Value)
            Next
            For Each n As String In names
                Dim value As Object = ParameterValue(q, n)
                If value Is NotBound Then Continue For
                If TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String AndAlso Not TypeOf value Is Byte() Then
                    Dim items As Object() = CType(value, IEnumerable).Cast(Of Object)().ToArray()
                    Dim listNames As New List(Of String)
                    For i As Integer = 0 To items.Length - 1
                        listNames.Add("@" & n & "_" & i)
                        cmd.Parameters.AddWithValue(listNames(i), If(items(i), DBNull.Value))
                    Next
                    If listNames.Count = 0 Then
                        listNames.Add("@" & n & "_0")
                        cmd.Parameters.AddWithValue(listNames(0), DBNull.Value)
                    End If
                    sql = Regex.Replace(sql, "(?<![@\w])@" & n & "\b", String.Join(", ", listNames), RegexOptions.IgnoreCase)
                Else
                    cmd.Parameters.AddWithValue("@" & n, If(value, DBNull.Value))
                End If
            Next
            Return sql
        End Function

        Private Function ParameterValue(q As CustomSqlQuery, name As String) As Object
            Dim qp As QueryParameter = q.Parameters.FirstOrDefault(Function(p) String.Equals(p.Name.TrimStart("@"c), name, StringComparison.OrdinalIgnoreCase))
            If qp Is Nothing Then Return ReportParameterValue(name)
            Dim s As String = TryCast(qp.Value, String)
            If s IsNot Nothing AndAlso s.StartsWith("?") Then Return ReportParameterValue(s.Substring(1))
            If s IsNot Nothing AndAlso qp.Type IsNot Nothing AndAlso qp.Type IsNot GetType(String) Then
                Return Convert.ChangeType(s, qp.Type, Globalization.CultureInfo.InvariantCulture)
            End If
            Return qp.Value
        End Function

        ''' <summary>An @name with neither a query nor a report parameter (e.g. a DECLAREd variable) stays in the SQL text.</summary>
        Private Shared ReadOnly NotBound As New Object()

        Private Function ReportParameterValue(name As String) As Object
            Dim p As XtraReports.Parameters.Parameter = If(ParameterOwner Is Nothing, Nothing, ParameterOwner.Parameters(name))
            If p Is Nothing Then Return NotBound
            Return p.Value
        End Function
    End Class

End Namespace
