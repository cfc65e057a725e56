<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class R_CustAddon
    Inherits DevExpress.XtraReports.UI.XtraReport

    'Required by the report designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the report designer
    'It can be modified using the report designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the report designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomStringConnectionParameters1 As DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters = New DevExpress.DataAccess.ConnectionParameters.CustomStringConnectionParameters()
        Me.TopMargin = New DevExpress.XtraReports.UI.TopMarginBand()
        Me.BottomMargin = New DevExpress.XtraReports.UI.BottomMarginBand()
        Me.Detail = New DevExpress.XtraReports.UI.DetailBand()
        Me.sqlReportdatasource = New DevExpress.DataAccess.Sql.SqlDataSource(Me.components)
        Me.pID = New DevExpress.XtraReports.Parameters.Parameter()
        Me.pID_ACL = New DevExpress.XtraReports.Parameters.Parameter()
        Me.pID_USER = New DevExpress.XtraReports.Parameters.Parameter()
        Me.pID_ADDON = New DevExpress.XtraReports.Parameters.Parameter()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'TopMargin
        '
        Me.TopMargin.Name = "TopMargin"
        '
        'BottomMargin
        '
        Me.BottomMargin.Name = "BottomMargin"
        '
        'Detail
        '
        Me.Detail.Name = "Detail"
        '
        'sqlReportdatasource
        '
        Me.sqlReportdatasource.ConnectionName = "Connection"
        CustomStringConnectionParameters1.ConnectionString = "data source=sqlserver.example\SQL2012;initial catalog=WFPNG_20130208_dev;integrated secur" & "ity=True"
        Me.sqlReportdatasource.ConnectionParameters = CustomStringConnectionParameters1
        Me.sqlReportdatasource.Name = "sqlReportdatasource"
        '
        'pID
        '
        Me.pID.Description = "Record ID"
        Me.pID.MultiValue = True
        Me.pID.Name = "pID"
        Me.pID.Type = GetType(Integer)
        Me.pID.ValueInfo = "0"
        '
        'pID_ACL
        '
        Me.pID_ACL.Description = "ACL ID"
        Me.pID_ACL.Name = "pID_ACL"
        Me.pID_ACL.Type = GetType(Integer)
        Me.pID_ACL.ValueInfo = "0"
        '
        'pID_USER
        '
        Me.pID_USER.Description = "USER ID"
        Me.pID_USER.Name = "pID_USER"
        Me.pID_USER.Type = GetType(Integer)
        Me.pID_USER.ValueInfo = "0"
        '
        'pID_ADDON
        '
        Me.pID_ADDON.AllowNull = True
        Me.pID_ADDON.Description = "AddOn ID"
        Me.pID_ADDON.Name = "pID_ADDON"
        Me.pID_ADDON.Type = GetType(Integer)
        '
        'CustomReportVorlage
        '
        Me.Bands.AddRange(New DevExpress.XtraReports.UI.Band() {Me.TopMargin, Me.BottomMargin, Me.Detail})
        Me.ComponentStorage.AddRange(New System.ComponentModel.IComponent() {Me.sqlReportdatasource})
        Me.DataSource = Me.sqlReportdatasource
        Me.Font = New DevExpress.Drawing.DXFont("Arial", 10.0!)
        Me.PageHeight = 1169
        Me.PageWidth = 827
        Me.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Me.Parameters.AddRange(New DevExpress.XtraReports.Parameters.Parameter() {Me.pID, Me.pID_ACL, Me.pID_USER, Me.pID_ADDON})
        Me.Version = "19.1"
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Friend WithEvents TopMargin As DevExpress.XtraReports.UI.TopMarginBand
    Friend WithEvents BottomMargin As DevExpress.XtraReports.UI.BottomMarginBand
    Friend WithEvents Detail As DevExpress.XtraReports.UI.DetailBand
    Friend WithEvents sqlReportdatasource As DevExpress.DataAccess.Sql.SqlDataSource
    Friend WithEvents pID As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents pID_ACL As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents pID_USER As DevExpress.XtraReports.Parameters.Parameter
    Friend WithEvents pID_ADDON As DevExpress.XtraReports.Parameters.Parameter
End Class
