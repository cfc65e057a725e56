' Validates the accounting lines of one invoice header before they are exported, and starts the
' export from a ribbon button. Detail loads the booking lines for an invoice from a stored
' procedure and keeps them in the form's shared colDetail collection under the invoice ID as key.
' It then checks invoice-level totals and flags, and each line's required fields, returning the
' lines only when every check passes. ExportBeitrag builds timestamped log and XML paths, hands
' the XML path to ExportBeitragSEPA and then refreshes the grid.
Imports System.Web
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports SEPA_Beitrag_NG.ClConstant
Imports SEPA_Beitrag_NG.ClReportFunctions
Imports MelriTo
Imports CalbeTra
Imports WfpCommGlDx.ClConst
Imports WfpDAL
Imports MidetorOpenXMLCore
Imports MidetorOpenXMLCore.ClOpenXML


Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns Nothing when any check fails and shows a message unless supressMsg is set. An empty
    ''' table comes back when the procedure yields no lines, so callers must tell Nothing apart from
    ''' zero rows.
    ''' </summary>
    Private Function Detail(ID_rech_Kopf As Integer, Optional kontrolle As Integer = 0, Optional supressMsg As Boolean = False) As DataTable
        Detail = Nothing

        Dim BETRAG_HOLZ As Double = 0.0
        Dim HWB As Double = 0.0
        Dim BETRAG_BRUTTO As Double = 0.0
        Dim STEUER As Double = 0.0

        Dim dtHead = C_Data.Table("Select Case When rk.DATUM_STORNO Is Not NULL And rk.FIBUEXPORTDATUM Is NULL Then 1 Else 0 End As EXPORT, rk.NUMMER As RE_NUMMER FROM dbo.RECH_KOPF rk WHERE rk.ID = 0" & ID_rech_Kopf)

        ' Clearing first keeps colDetail holding only the current invoice. It also stops Add from
        ' throwing on a duplicate key when the same ID is loaded again.
        colDetail.Clear()
        ' The key is the ID as text, so the lookups below must use ID_rech_Kopf.ToString() as
        ' well. Before = 1 puts the entry at the front.
        colDetail.Add(C_Data.Table("cust_midetor_FIBU_ADDISON_Buchungsdatei", {C_Data.ParBindInt32("ID_Rechkopf", ID_rech_Kopf), C_Data.ParBindInt32("kontrolle", kontrolle)}), ID_rech_Kopf.ToString(), 1)

        Dim dt As DataTable = colDetail(ID_rech_Kopf.ToString())
        ' With no booking lines there is nothing to validate, and the empty table is returned as
        ' it is.
        If dt.Rows.Count < 1 Then Return dt

        ' The ID is prefixed with "0" in the SQL text, so ID 123 becomes 0123, which SQL reads as
        ' 123. Surcharges whose BEZEICHNUNG contains "HWB" or "Holzwerbebeitrag" are summed apart
        ' from other surcharges. Every amount is negated unless IST_AUSGANGSRECHNUNG = 1. For
        ' example, gross 119, net 100 and no surcharges give STEUER 19, or -19 for an incoming
        ' invoice.
        Dim dtBetragMitMwst As DataTable = C_Data.Table($"
                                    DECLARE @ID_RECH_KOPF int = 0{ID_rech_Kopf}

                                    SELECT (rk.BRUTTOPREIS + isnull(sum(ra_HWB.sum_absch_hwb), 0)) * CASE WHEN tka.IST_AUSGANGSRECHNUNG = 1 THEN 1 ELSE -1 END AS BETRAG_HOLZ,
                                    rk.BRUTTOPREIS * CASE WHEN tka.IST_AUSGANGSRECHNUNG = 1 THEN 1 ELSE -1 END AS BETRAGBRUTTO,
                                    rk.NETTOPREIS * CASE WHEN tka.IST_AUSGANGSRECHNUNG = 1 THEN 1 ELSE -1 END AS BETRAGNETTO,
                                    isnull(sum(ra_HWB.sum_absch_hwb + CASE WHEN ra_HWB.MWST_WIE_HOLZ = 1 THEN ra_HWB.sum_absch_hwb * tm.PROZENT / 100 ELSE 0 END), 0) * CASE WHEN tka.IST_AUSGANGSRECHNUNG = 1 THEN 1 ELSE -1 END  AS HWB,
                                    (rk.BRUTTOPREIS - rk.NETTOPREIS - isnull(sum(ra_HWB.sum_absch_hwb), 0) - isnull(sum(ra.sum_absch), 0)) * CASE WHEN tka.IST_AUSGANGSRECHNUNG = 1 THEN 1 ELSE -1 END AS STEUER,
                                    --rk.BRUTTOPREIS, rk.NETTOPREIS, ra.PREIS, ra_hwb.preis,
                                    rkd.DATUM_RECH_DOKUMENT, rk.DATUM_ANDERUNG, rk.FIBUEXPORTDATUM, CASE WHEN rk.DATUM_ANDERUNG >= rkd.DATUM_RECH_DOKUMENT THEN 1 ELSE 0 END AS AUSDRUCK_FEHLT, 
                                    CASE WHEN rk.FIBUEXPORTDATUM IS NULL AND rk.DATUM_STORNO IS NOT NULL THEN 1 ELSE 0 END AS STORNO_OHNE_EXPORT
                                    FROM dbo.RECH_KOPF rk 
                                    LEFT JOIN (SELECT sum(ra.PREIS) sum_absch, ra.ID_T_MWST, ra.MWST_WIE_HOLZ FROM dbo.RECH_ABSCHLAG ra WHERE ra.ID_RECH_KOPF = @ID_RECH_KOPF AND ra.BEZEICHNUNG NOT LIKE '%HWB%' AND ra.BEZEICHNUNG NOT LIKE '%Holzwerbebeitrag%' GROUP BY ra.ID_T_MWST, ra.MWST_WIE_HOLZ) ra ON 1=1
                                    LEFT JOIN (SELECT sum(ra.PREIS) sum_absch_hwb, ra.ID_T_MWST, ra.MWST_WIE_HOLZ FROM dbo.RECH_ABSCHLAG ra WHERE ra.ID_RECH_KOPF = @ID_RECH_KOPF AND (ra.BEZEICHNUNG LIKE '%HWB%' OR ra.BEZEICHNUNG LIKE '%Holzwerbebeitrag%') GROUP BY ra.ID_T_MWST, ra.MWST_WIE_HOLZ) ra_HWB ON 1=1
                                    --LEFT JOIN dbo.RECH_ABSCHLAG ra ON rk.ID = ra.ID_RECH_KOPF AND (ra.BEZEICHNUNG NOT LIKE '%HWB%' AND ra.BEZEICHNUNG NOT LIKE '%Holzwerbebeitrag%')
                                    --LEFT JOIN dbo.RECH_ABSCHLAG ra_HWB ON rk.ID = ra_hwb.ID_RECH_KOPF AND (ra_hwb.BEZEICHNUNG LIKE '%HWB%' OR ra_hwb.BEZEICHNUNG LIKE '%Holzwerbebeitrag%')
                                    LEFT JOIN dbo.RECH_KOPF_DOKUMENTE rkd ON rk.ID = rkd.ID_RECH_KOPF
                                    INNER JOIN dbo.T_KAT_ADRESS tka ON rk.ID_T_KAT_ADRESS = tka.ID
                                    LEFT JOIN dbo.T_MWST tm ON ra_hwb.ID_T_MWST = tm.ID
                                    WHERE rk.ID = @ID_RECH_KOPF
                                    GROUP BY rk.BRUTTOPREIS, rk.NETTOPREIS, tka.IST_AUSGANGSRECHNUNG, ra.MWST_WIE_HOLZ, rkd.DATUM_RECH_DOKUMENT, rk.DATUM_ANDERUNG, rk.FIBUEXPORTDATUM, rk.DATUM_STORNO ")

        ' The two flag checks read the single header row on every pass, so they fail on the first
        ' line if they fail at all. The null checks then run per line.
        For iRow As Integer = 0 To dt.Rows.Count - 1
            ' AUSDRUCK_FEHLT is 1 when the invoice was changed on or after its document date, so
            ' the printed document is older than the data.
            If dtBetragMitMwst.Rows(0)("AUSDRUCK_FEHLT") = 1 Then
                If Not supressMsg Then MessageBox.Show("Beleg muss neu ausgedruckt werden (""Sperre"" Haken entfernen, danach ""Druck""): " & dt.Rows(iRow)("beleg-nummer"))
                Exit Function
            End If
            ' STORNO_OHNE_EXPORT marks an invoice that was cancelled before it was ever exported.
            If dtBetragMitMwst.Rows(0)("STORNO_OHNE_EXPORT") = 1 Then
                If Not supressMsg Then MessageBox.Show("Beleg wurde ohne Export storniert und kann nicht mehr übergeleitet werden: " & dt.Rows(iRow)("beleg-nummer"))
                Exit Function
            End If

            If IsDBNull(dt.Rows(iRow)("konto")) Then
                If Not supressMsg Then MessageBox.Show("Buchungszeile nicht komplett (konto) bei Beleg:  " & dt.Rows(iRow)("beleg-nummer"))
                Exit Function
            End If
            If IsDBNull(dt.Rows(iRow)("beleg-nummer")) Then
                If Not supressMsg Then MessageBox.Show("Buchungszeile nicht komplett (beleg-nummer) bei Beleg:  " & dt.Rows(iRow)("beleg-nummer"))
                Exit Function
            End If
            If IsDBNull(dt.Rows(iRow)("betrag")) Then
                If Not supressMsg Then MessageBox.Show("Buchungszeile nicht komplett (betrag) bei Beleg:  " & dt.Rows(iRow)("beleg-nummer"))
                Exit Function
            End If
        Next

        ' Reached only after every row has passed every check.
        Detail = colDetail(ID_rech_Kopf.ToString())
    End Function

    Private Sub bbiUberleiten_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiUberleiten.ItemClick
        ExportBeitrag()
    End Sub


    Private Sub ExportBeitrag()
        Dim exportPdf As String = GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")
        Dim exportPath As String = GetPathFromSetting("SEPA_MGBEITRAG_EXPORT_PFAD")
        Dim sichernPath As String = GetPathFromSetting("SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD")
        ' When the export path setting is empty, nothing is exported and nothing is refreshed.
        If exportPath = "" Then
        Else
            ' The timestamp prefix in yyyyMMdd_HHmmss format keeps separate runs from overwriting
            ' each other's files.
            strPathLogFile = $"{exportPath}{Date.Now.ToString("yyyyMMdd_HHmmss")}_Logdatei.txt"
            ' The setting value is used directly as the prefix, with no separator added between it
            ' and the timestamp.
            exportPath = $"{exportPath}{Date.Now.ToString("yyyyMMdd_HHmmss")}_BEITRAG.XML"

            ' strPathLogFile is set before this call, so the export can write to this run's log
            ' file.
            ExportBeitragSEPA(exportPath)

            ' Refreshing runs after the export so the grid reflects what the export changed.
            RefreshGrid(0)
        End If
    End Sub

End Class
