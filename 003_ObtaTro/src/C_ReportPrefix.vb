''' <summary>
''' Maps a report file to the document-type prefix its file name starts with. The constants are the
''' known name prefixes, and GetReportPrefixList gathers all of them into one ordered list.
''' GetReportPrefix tests the upper-cased base name against that list in order and returns the first
''' match, cut of a trailing underscore, or "" when none matches. A constant missing from
''' GetReportPrefixList is never recognised.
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

    ''' <summary>
    ''' Prefixes without a trailing underscore come back unchanged, e.g. a file "STEH_DM_Liste.repx"
    ''' gives "STEH_DM".
    ''' </summary>
    Public Const repPrefix_StehAufnahme As String = "STEH_AUFNAHME"
    Public Const repPrefix_StehDM As String = "STEH_DM"
    Public Const repPrefix_StehSTKL As String = "STEH_STKL"
    ''' <summary>
    ''' Only the two letters are compared, so any file name starting with "CN" gets this prefix.
    ''' </summary>
    Public Const repPrefix_CustNode As String = "CN"  ' VL + Nodename
    Public Const repPrefix_CustAddOn As String = "CUST_ADDON"  ' VL + Addon char 3
    Public Const repPrefix_LohnArbeiterAll As String = "ARBEIT01"
    Public Const repPrefix_LohnArbeiterMonth As String = "ARBEIT02"

    ' Prefix für die Berichte, die auf den Reports im Viewer starten (aus Auftragsliste, keine Positionen)
    Public Const repPrefix_FoerderLeistung As String = "FORDER_LEIST"
    Public Const repPrefix_FoerderTatigkeit As String = "FORDER_TATIG"


    Public Const repPrefix_Betriebswerk As String = "FBW"
    Public Const repPrefix_MassnahmeFMP As String = "FMP"

    ' Neue Prefix
    Public Const repPrefix_LogistikTransport As String = "LGS_TA"
    Public Const repPrefix_LogistikLieferschein As String = "LGS_LI"
    Public Const repPrefix_LogistikBereitstellung As String = "LGS_BM"
    Public Const repPrefix_LogistikAnlieferung As String = "LGS_AN"
    Public Const repPrefix_LogistikAnnahmeschein As String = "LGS_ANH"

    ' Prefixes  Nodes der Listen zur Kopplung mit Prefixliste
    ' jeder weitere kommt hier dazu

    Public Shared Function GetReportPrefixList() As List(Of String)
        ' A new list is built on each call, so a caller may change it without affecting other
        ' callers.
        Dim retList As New List(Of String)
        ' alle Listeneinträge Prefix_Üblich und Prefix_CustAddon  
        With retList
            ' Order matters. GetReportPrefix returns the first entry the name starts with, so a
            ' name that starts with several entries gets the earliest one listed here.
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
    ''' Only the file name counts: folder and extension are dropped and the rest is upper-cased
    ''' before comparing. For "C:\Berichte\Rech_Kunde.repx", "RECH_KUNDE" starts with "RECH_", so
    ''' the result is "RECH".
    ''' </summary>
    Public Shared Function GetReportPrefix(ByVal pFilePath As String) As String
        ' Liste holen
        Dim prefixList As List(Of String) = GetReportPrefixList()
        For i As Integer = 0 To prefixList.Count - 1
            If IO.Path.GetFileNameWithoutExtension(pFilePath).ToUpper.StartsWith(prefixList(i)) Then
                ' The underscore separating prefix and name is not part of the result, e.g.
                ' "ANGB_" gives "ANGB".
                If prefixList(i).EndsWith("_") Then Return prefixList(i).Substring(0, prefixList(i).Length - 1).ToUpper
                Return prefixList(i)
            End If
        Next
        ' No known prefix matches; callers get an empty string, not Nothing.
        Return ""
    End Function


End Class
