Imports DevExpress.Data.Filtering
Imports ObtaTro.DxReport


''' <summary>
''' Builds a typed XtraReport from a template file, chosen by the leading characters of the
''' upper-cased file name.
''' </summary>
Public Class C_Rep

    ''' <summary>
    ''' Erzeugt aus dem angegebenen Template einen XtraReport, wrd als getyptem Report erstellt
    ''' </summary>
    ''' <param name="pPathReportTemplate">Template für Reziplate</param>
    ''' <param name="pID">ID Datensatz der den Report beziegt</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 1. Anpassung September 2016 für den automatischen modulbezogenen Aufruf von Berichten
    ''' das hat eine Änderung der neu programmierten Parameterbehandlung nach sich gezogen und
    ''' die Default-Parametermethode wird benutzt
    ''' </remarks>
    Public Shared Function GetReportByTemplate( _
      ByVal pPathReportTemplate As String, ByVal pID As String) As DevExpress.XtraReports.UI.XtraReport

        ' Prefix des Reports/Layout ermitteln
        Dim rPrefix As String
        rPrefix = C_ReportPrefix.GetReportPrefix(pPathReportTemplate)
        Dim rPrefixUp As String = rPrefix.ToUpper
        Dim rta As String = IO.Path.GetFileName(pPathReportTemplate)
        ' Branches test the whole file name including the extension. Only its start is compared,
        ' so the extension does not change the match.
        Dim rtaUp As String = rta.ToUpper

        Dim cRep As DevExpress.XtraReports.UI.XtraReport = Nothing
        ' Prepending "0" turns "" or Nothing into 0, and "42" into 42. Non-numeric text, or a
        ' negative value such as "-5" (which becomes "0-5"), makes CInt throw.
        Dim rID As Integer = CInt("0" & pID)


        '1.	Logistik L1	-	TRANSPORT  
        If rtaUp.StartsWith("LGS_TA") Then
            cRep = New R_LgsTA(pPathReportTemplate, rID)

        ElseIf rtaUp.StartsWith("LGS_LI") Then
            cRep = New R_LgsLI(pPathReportTemplate, rID)

        ElseIf rtaUp.StartsWith("LGS_BM") Then
            cRep = New R_LgsBM(pPathReportTemplate, rID)

        ElseIf rtaUp.StartsWith("LGS_ANH") Then
            ' The "LGS_ANH" branch must come before "LGS_AN". Any name starting with LGS_ANH also
            ' starts with LGS_AN and would otherwise build R_LgsAN.
            cRep = New R_LgsaANH(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith("LGS_AN") Then
            cRep = New R_LgsAN(pPathReportTemplate, rID)

        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_RechLieferschein) Then
            cRep = New R_RechLieferschein(pPathReportTemplate, rID)

        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_Hab) Then
            cRep = New R_HAB(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_BMKunde) Then
            cRep = New R_BmKaufer(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_BMSpediteur) Then
            cRep = New R_BmFrachter(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_WPV01) Then
            cRep = New R_WPV01(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_ADR01) Then
            cRep = New R_Adr02(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_ADR02) Then
            cRep = New R_AdrDemo(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_Users) Then
            cRep = New R_Users(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_StehAufnahme) Then
            cRep = New R_StehAufnahme(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_StehDM) Then
            cRep = New R_StehDM(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_StehSTKL) Then
            cRep = New R_StehSTKL(pPathReportTemplate, rID)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_FoerderLeistung) Then
            cRep = New R_Foerder(pPathReportTemplate, rID, C_ReportPrefix.repPrefix_FoerderLeistung)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_FoerderTatigkeit) Then
            cRep = New R_Foerder(pPathReportTemplate, rID, C_ReportPrefix.repPrefix_FoerderTatigkeit)
        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_Betriebswerk) Then

        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_MassnahmeFMP) Then

        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_Vertag) OrElse
            rtaUp.StartsWith(C_ReportPrefix.repPrefix_Auftrag) OrElse
            rtaUp.StartsWith(C_ReportPrefix.repPrefix_Angebot) OrElse
            rtaUp.StartsWith(C_ReportPrefix.repPrefix_Rech) OrElse
            rtaUp.StartsWith(C_ReportPrefix.repPrefix_LohnArbeiterAll) Then
            ' hier erfolgten die Anbindung der neuen Reportmodule Vertrag, Auftrag, Angebot, Rechnung, Auftragsarbeitsliste

        ElseIf rtaUp.StartsWith(C_ReportPrefix.repPrefix_LohnArbeiterMonth) Then

        Else
            ' default benennung für custart report zugriff

        End If

        ' Any template that matched no typed branch, or an empty one, becomes R_CustAddon.
        If cRep Is Nothing Then
            cRep = New R_CustAddon(pPathReportTemplate, rID, 0, False)
        End If

        Return cRep
    End Function

    Public Shared Function GetReportByTemplate( _
      ByVal pPathReportTemplate As String, ByVal pID As String, ByVal pIDAcl As Integer, ByVal pIDUser As Integer) _
      As DevExpress.XtraReports.UI.XtraReport
        ' CustIds für den laufenden Report setzen wegen multiuser stellweise  verantwortlich c_UsSet 

        Dim cID_USER As Integer = C_RepSharedData.ID_USER
        Dim cID_ACL As Integer = C_RepSharedData.ID_ACL
        C_RepSharedData.ID_USER = If(pIDUser > 0, pIDUser, C_RepSharedData.ID_USER)
        C_RepSharedData.ID_ACL = If(pIDAcl > 0, pIDAcl, C_RepSharedData.ID_ACL)

        Dim retrep As DevExpress.XtraReports.UI.XtraReport = GetReportByTemplate(pPathReportTemplate, pID)

        ' An ID is only restored if it was positive before. Example: session user 7 and pIDUser 12
        ' build with 12, then 7 is restored. If the session user was 0, 12 stays in place
        ' afterwards. If report construction throws, these lines are not reached.
        C_RepSharedData.ID_USER = If(cID_USER > 0, cID_USER, C_RepSharedData.ID_USER)
        C_RepSharedData.ID_ACL = If(cID_ACL > 0, cID_ACL, C_RepSharedData.ID_ACL)

        Return retrep

    End Function


End Class


''' <summary>
''' Prefixes are compared with upper-cased file names, so every constant must be upper case to
''' match.
''' </summary>
Public Class C_ReportPrefix
    ' Änderung im gesamten Zusanmmenhang aller Module Mai 2021
    Public Const repPrefix_Vertag As String = "VERTRAG_"
    Public Const repPrefix_VertagCust As String = "CUST_VERTRAG_"
    Public Const repPrefix_Auftrag As String = "AUFTRAG_"
    Public Const repPrefix_Angebot As String = "ANGB_"
    Public Const repPrefix_Rech As String = "RECH_"
    Public Const repPrefix_RechCust As String = "RECUST_"
    Public Const repPrefix_RechLieferschein As String = "RECHLIEFER_"
    Public Const repPrefix_Hab As String = "HAB_"
    Public Const repPrefix_HabCust As String = "CUST_HAB_"
    Public Const repPrefix_BMKunde As String = "BMKAUFER_"
    Public Const repPrefix_BMKundeCust As String = "CUST_BMKAUFER_"
    Public Const repPrefix_BMSpediteur As String = "BMSPEDIT_"
    Public Const repPrefix_BMSpediteurCust As String = "CUST_BMSPEDIT_"
    Public Const repPrefix_WPV01 As String = "WPV01"
    Public Const repPrefix_ADR01 As String = "ADR01"
    Public Const repPrefix_ADR02 As String = "ADR02"
    Public Const repPrefix_ADRCust As String = "ADRCUST"
    Public Const repPrefix_Users As String = "USERS"

    Public Const repPrefix_StehAufnahme As String = "STEH_AUFNAHME"
    Public Const repPrefix_StehDM As String = "STEH_DM"
    Public Const repPrefix_StehSTKL As String = "STEH_STKL"
    Public Const repPrefix_CustNode As String = "CN"  ' VL + Nodename
    Public Const repPrefix_CustAddOn As String = "CUST_ADDON"  ' VL + Addon char 3
    Public Const repPrefix_LohnArbeiterAll As String = "ARBEIT01"
    Public Const repPrefix_LohnArbeiterMonth As String = "ARBEIT02"

    ' Prefix für die Berichte, die auf den Reports im Viewer starten (aus Auftragsliste, keine Positionen)
    Public Const repPrefix_FoerderLeistung As String = "FORDER_LEIST"
    Public Const repPrefix_FoerderTatigkeit As String = "FORDER_TATIG"


    Public Const repPrefix_Betriebswerk As String = "FBW"
    Public Const repPrefix_MassnahmeFMP As String = "FMP"

    '<EBIA-58> Neue Prefix
    Public Const repPrefix_LogistikTransport As String = "LGS_TA"
    Public Const repPrefix_LogistikLieferschein As String = "LGS_LI"
    Public Const repPrefix_LogistikBereitstellung As String = "LGS_BM"
    Public Const repPrefix_LogistikAnlieferung As String = "LGS_AN"
    Public Const repPrefix_LogistikAnnahmeschein As String = "LGS_ANH"

    ' EBIA-53 Prefixes  Nodes der Listen zur Kopplung mit Prefixliste
    ' jeder weitere kommt hier dazu

    Public Shared Function GetReportPrefixList() As List(Of String)
        Dim retList As New List(Of String)
        ' alle Listeneinträge Prefix_Üblich und Prefix_CustAddon  
        With retList
            ' GetReportPrefix returns the first entry that matches, so list order decides. As
            ' listed, LGS_AN comes before LGS_ANH, and "LGS_ANH01" yields "LGS_AN". "CN" matches
            ' any name starting with CN.
            .AddRange({repPrefix_Vertag, repPrefix_VertagCust,
                       repPrefix_Auftrag, repPrefix_Angebot, repPrefix_Rech,
                       repPrefix_RechCust, repPrefix_RechLieferschein,
                       repPrefix_Hab, repPrefix_HabCust,
                       repPrefix_BMKunde, repPrefix_BMKundeCust,
                       repPrefix_BMSpediteur, repPrefix_BMSpediteurCust,
                       repPrefix_WPV01, repPrefix_ADR01,
                       repPrefix_ADR02, repPrefix_ADRCust, repPrefix_Users,
                       repPrefix_StehAufnahme, repPrefix_StehDM,
                       repPrefix_StehSTKL, repPrefix_CustNode, repPrefix_CustAddOn,
                       repPrefix_LogistikTransport, repPrefix_LogistikLieferschein, repPrefix_LogistikBereitstellung,
                       repPrefix_LogistikAnlieferung, repPrefix_LogistikAnnahmeschein,
                       repPrefix_FoerderLeistung, repPrefix_FoerderTatigkeit,
                       repPrefix_LohnArbeiterAll, repPrefix_LohnArbeiterMonth,
                       repPrefix_Betriebswerk, repPrefix_MassnahmeFMP})
        End With

        Return retList
    End Function

    ''' <summary>
    ''' Compares the file name without its extension, upper-cased. For example, "Rech_2021.repx"
    ''' returns "RECH". No match returns "".
    ''' </summary>
    Public Shared Function GetReportPrefix(ByVal pFilePath As String) As String
        ' Liste holen
        Dim prefixList As List(Of String) = GetReportPrefixList()
        For i As Integer = 0 To prefixList.Count - 1
            If IO.Path.GetFileNameWithoutExtension(pFilePath).ToUpper.StartsWith(prefixList(i)) Then
                ' Only a trailing underscore is removed. "STEH_DM" keeps its inner underscore.
                If prefixList(i).EndsWith("_") Then Return prefixList(i).Substring(0, prefixList(i).Length - 1).ToUpper
                Return prefixList(i)
            End If
        Next
        Return ""
    End Function


End Class

Public Class C_ReportTablePivotGenerator

End Class

''' <summary>
''' Process-wide session state for IDs, language and connection. All callers in the process share
''' these values, including calls overlapping on other threads.
''' </summary>
Public Class C_RepSharedData

    Private Shared _myConnString As String = ""
    Private Shared _myConnection As SqlClient.SqlConnection = Nothing
    Private Shared _ID_ACL As Integer = 0
    Private Shared _ID_USER As Integer = 0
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


    Public Shared Sub InitReportSettings()
        ' RoundFunction in Datenverbindung zu linq2sql
        CriteriaOperator.RegisterCustomFunction(New MidetorRoundFunction())
        CriteriaOperator.RegisterCustomFunction(New MidetorRtfZustextFunction())
        CriteriaOperator.RegisterCustomFunction(New MidetorRtfVarbinaryFunction())
        ' Deny mode blocks scripts embedded in report templates for the whole process.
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
            ' Each key is prepended only when absent. For example, "Data Source=x" becomes
            ' "Encrypt=false;XpoProvider=MSSqlServer;Data Source=x". The check is case-sensitive.
            If retStr.IndexOf("XpoProvider") < 0 Then retStr = "XpoProvider=MSSqlServer;" & retStr
            If retStr.IndexOf("Encrypt") < 0 Then retStr = "Encrypt=false;" & retStr
            Return retStr
        End Get
    End Property


    Friend Shared ReadOnly Property GetSqlConnection As SqlClient.SqlConnection
        Get
            ' A closed or broken connection is replaced by a new one rather than reopened. Open
            ' throws on an empty or invalid connection string.
            If Not ConnOK() Then
                _myConnection = New SqlClient.SqlConnection(_myConnString)
                _myConnection.Open()
            End If
            Return _myConnection
        End Get
    End Property

    Private Shared Function ConnOK() As Boolean
        Dim result As Boolean = _myConnection IsNot Nothing AndAlso _
          _myConnection.State = ConnectionState.Open
        Return result
    End Function

    Public Shared Sub CloseSqlConnection()
        Try
            If _myConnection IsNot Nothing Then
                _myConnection.Close()
                ' ClearAllPools empties every SqlClient pool in the process, not only this
                ' connection's.
                SqlClient.SqlConnection.ClearAllPools()
                _myConnection = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
