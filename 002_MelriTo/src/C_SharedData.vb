Imports WfpDAL

''' <summary>
''' Session data shared by the whole process: the INI file, the signed-in user and ACL, and the
''' ribbon settings read from the INI file at start.
''' </summary>
Public Class C_SharedData
    Private Shared _IniFilePath As String = ""
    Private Shared _ID_ACL As Integer = 0
    Private Shared _ID_User As Integer = 0
    Private Shared _RibbStyle As String = "Office2013"
    Private Shared _RibbShowExpButton As Boolean = True

    Public Shared Property IniFilePath As String
        Get
            Return _IniFilePath
        End Get
        Set(value As String)
            _IniFilePath = value
        End Set
    End Property

    Public Shared Property ID_ACL As Integer
        Get
            Return _ID_ACL
        End Get
        Set(value As Integer)
            _ID_ACL = value
        End Set
    End Property

    Public Shared Property ID_User As Integer
        Get
            Return _ID_User
        End Get
        Set(value As Integer)
            _ID_User = value
        End Set
    End Property

    ''' <summary>
    ''' The skin stored in the user's record (USERS.SKIN). A user without one gets the skin of the
    ''' INI file.
    ''' </summary>
    Public Shared ReadOnly Property UserSkin As String
        Get
            Dim dt As DataTable = C_Data.Table("SELECT SKIN FROM USERS WHERE ID = @ID", New SqlClient.SqlParameter() {C_Data.ParBindInt32("@ID", _ID_User)})
            If dt.Rows.Count > 0 AndAlso dt.Rows(0)("SKIN").ToString <> "" Then Return dt.Rows(0)("SKIN").ToString
            Return C_XML.IniXmlConfigKey("WfpSkin", _IniFilePath)
        End Get
    End Property

    Public Shared Property RibbStyle As String
        Get
            Return _RibbStyle
        End Get
        Set(value As String)
            _RibbStyle = value
        End Set
    End Property

    Public Shared Property RibbShowExpButton As Boolean
        Get
            Return _RibbShowExpButton
        End Get
        Set(value As Boolean)
            _RibbShowExpButton = value
        End Set
    End Property
End Class
