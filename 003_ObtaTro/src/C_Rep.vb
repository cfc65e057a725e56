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

        Dim retrep As DevExpress.XtraReports.UI.XtraReport
        ' The session's IDs are restored in every case. Example: session user 7 and pIDUser 12
        ' build with 12, then 7 is restored, also when the session user was 0 or construction throws.
        Try
            retrep = GetReportByTemplate(pPathReportTemplate, pID)
        Finally
            C_RepSharedData.ID_USER = cID_USER
            C_RepSharedData.ID_ACL = cID_ACL
        End Try

        Return retrep

    End Function


End Class


Public Class C_ReportTablePivotGenerator

End Class
