Imports MelriTo.C_SharedData
Imports WfpDAL.C_ConnStr
Public Class R_CustAddon
    Dim ID_KOPF As Integer = 0
    Dim ID_AddOn As Integer = 0
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        'Assign the name to the report.
        'Reason: because different instances of this report
        'exist, they all will be using the setting to load from
        'and save into. This might lead to some ambiguity and
        'it's good practice to store each unique report instance
        'with a name that is unique to them.
        Me.Name = "CustomReportVorlage"
    End Sub
    Public Sub New(_ID_KOPF As Integer, _ID_AddOn As Integer)
        Me.New()
        Me.ID_KOPF = _ID_KOPF
        Me.ID_AddOn = _ID_AddOn
        SetParameters(Me.ID_KOPF, Me.ID_AddOn, New Dictionary(Of String, Object))

        CreateDocument()
    End Sub

    Public Sub SetParameters(_ID_KOPF As Integer, _ID_AddOn As Integer, colParametrs As Dictionary(Of String, Object))
        Me.ID_KOPF = _ID_KOPF
        Me.ID_AddOn = _ID_AddOn

        pID.Value = ID_KOPF
        pID_ADDON.Value = Me.ID_AddOn
        pID_ACL.Value = ID_ACL
        pID_USER.Value = ID_User
        ' Runs after the fixed assignments, so an entry in colParametrs whose key matches a
        ' parameter name overrides it, including pID_USER and pID_ACL.
        For i = 0 To Me.Parameters.Count - 1
            If colParametrs.ContainsKey(Me.Parameters(i).Name) Then
                Me.Parameters(i).Value = colParametrs(Me.Parameters(i).Name)
            End If
        Next
        ' Must come after all parameter values are set, so the query reads them.
        sqlReportdatasource.Fill()
    End Sub

    Public Sub SetConnection()

        Dim cp As DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters = New DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters(ConnStrWfpNg("Rep"))
        Dim ds As DevExpress.DataAccess.Sql.SqlDataSource = TryCast(Me.DataSource, DevExpress.DataAccess.Sql.SqlDataSource)
        ds.ConnectionParameters = cp

    End Sub

    ''' <summary>
    ''' Runs whenever the data source opens a connection and swaps in the "Rep" connection string,
    ''' so the designer's connection string is not used at run time.
    ''' </summary>
    Private Sub sdsReport_ConfigureDataConnection(sender As Object, e As DevExpress.DataAccess.Sql.ConfigureDataConnectionEventArgs) Handles sqlReportdatasource.ConfigureDataConnection
        Dim cp As DevExpress.DataAccess.ConnectionParameters.DataConnectionParametersBase = e.ConnectionParameters

        If TypeOf e.ConnectionParameters Is DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters Then
            With CType(e.ConnectionParameters, DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters)
                .ConnectionString = ConnStrWfpNg("Rep")

            End With
        End If
    End Sub

End Class
