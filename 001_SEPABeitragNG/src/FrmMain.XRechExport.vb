' Exports the journal rows selected in the grid as XRechnung XML files and reports how many
' succeeded. A row must be selected in gvBMD, because the number from its first selected row goes
' into every file name, and at least one row must be selected in gvJournal. For each journal row,
' the code checks the address's XRechnung flag, loads header, position and Abschlag tables from
' one stored procedure, and passes them to GenXML. When GenXML returns 1, the file name and
' directory are written back to WFP32_DOKUMENTE. Every failure is counted, the count drives the
' closing summary, and the progress UI and cursor are then reset.
Imports System.Data.Common
Imports System.IO
Imports System.Windows.Forms

Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Imports WfpDAL
Imports MelriTo
Imports DevExpress.XtraReports.UI

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub bbiExportXRech_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportXRech.ItemClick
        ' One exporter instance is reused for every row, and its errSepa is read after each failed
        ' GenXML call.
        Dim xmlExportObj As New XRech("1", "2", "")

        Dim dtKopfData As DataTable
        Dim dtPosData As DataTable
        Dim dtAbschlag As DataTable
        Dim arrErrReturn As System.Collections.ArrayList
        ' Only the first selected BMD row is used, and its NUMMER is shared by all exported file
        ' names.
        Dim arrBMDRows As Integer() = gvBMD.GetSelectedRows
        If arrBMDRows.Length = 0 Then
            C_MssgBox.Meldung("FE-GL-01", ucMssgBoxTyp.Critical, "", "")
            Exit Sub
        End If
        Dim tmpSEPANr As String = gvBMD.GetRowCellValue(arrBMDRows(0), "NUMMER")
        Dim strYear As String = deMonthYear.DateTime.Year
        ' Counts failed rows; the summary reports selected rows minus this count as successes.
        Dim errRechna As Integer = 0

        Dim exportPath As String
        Dim exportFilename As String
        Dim strExportPathFile As String
        Dim strDokumenteID As String
        Dim strSEPANr As String = ""
        Dim strRechnungsNr As String = ""

        Me.Cursor = Cursors.WaitCursor

        Dim arrSelectedRows As New ArrayList
        For Each selectedRow In gvJournal.GetSelectedRows
            arrSelectedRows.Add(selectedRow)
        Next

        If arrSelectedRows.Count = 0 Then
            ' The wait cursor was already set above, so it must be restored before this early
            ' exit.
            Me.Cursor = Cursors.Default
            C_MssgBox.Meldung("FE-GL-01", ucMssgBoxTyp.Critical, "", "")
            Exit Sub
        End If

        prgBar.Visible = True
        lblStatus.Visible = True

        lblStatus.Text = "XRech Export"
        prgBar.Refresh()
        lblStatus.Refresh()

        For z = 0 To arrSelectedRows.Count - 1
            ' Percentage of rows started, for example the third of four rows gives (2+1)/4*100 =
            ' 75.
            prgBar.Position = (z + 1) / arrSelectedRows.Count * 100
            lblStatus.Text = "Exportiere: " & (z + 1) & "/" & arrSelectedRows.Count
            lblStatus.Refresh()
            prgBar.Refresh()

            Try
                'Wenn XRechnung deaktiviert, Exception auslösen
                If Not CBool(C_Data.Table("SELECT XRECH_ERHALTEN FROM ADR WHERE ID = " & CLng(gvJournal.GetDataRow(arrSelectedRows(z))("ID_ADR")).ToString).Rows(0)(0)) Then
                    Throw New Exception
                End If

                strDokumenteID = Nothing
                strDokumenteID = CLng(gvJournal.GetDataRow(arrSelectedRows(z))("ID")).ToString

                ' The same procedure is called three times, with the section name selecting
                ' header, positions or Abschlag data.
                dtKopfData = C_Data.Table("cust_wfp_SEPA_XRECHNUNG_SEL " & strDokumenteID & ",'Rechnungsdaten'")
                dtPosData = C_Data.Table("cust_wfp_SEPA_XRECHNUNG_SEL " & strDokumenteID & ",'Rechnungspositionen'")
                dtAbschlag = C_Data.Table("cust_wfp_SEPA_XRECHNUNG_SEL " & strDokumenteID & ",'RechnungsAbschlage'")

                strSEPANr = gvJournal.GetDataRow(arrSelectedRows(z))("NUMMER").ToString
                strRechnungsNr = gvJournal.GetDataRow(arrSelectedRows(z))("BELEG NR").ToString

                exportPath = GetPathFromSetting("SEPA_MGBEITRAG_XRECH_EXPORT_PFAD")
                ' With year Y, BMD number A, journal number B and Beleg number C, the name becomes
                ' XRech_Y_A_B_C.xml.
                exportFilename = "XRech_" & strYear & "_" & tmpSEPANr & "_" & strSEPANr & "_" & strRechnungsNr & ".xml"
                strExportPathFile = Path.Combine(exportPath, exportFilename)

                ' A return of 1 means success and triggers the WFP32_DOKUMENTE update; single
                ' quotes in the name and path are doubled so they cannot end the SQL string
                ' literal.
                If xmlExportObj.GenXML(dtKopfData, dtPosData, dtAbschlag, strExportPathFile, 12, arrErrReturn) = 1 Then
                    'Wenn Export erfolgreich, FN in WFP32_Dokumente schreiben
                    C_Data.ExecuteSQL("UPDATE WFP32_DOKUMENTE SET XRECH_FILENAME = '" & exportFilename.Replace("'", "''") & "', XRECH_DIRECTORY = '" & exportPath.Replace("'", "''") & "' WHERE ID = " & strDokumenteID)
                Else
                    ' Unlike rows whose address has XRechnung disabled, a GenXML failure shows the
                    ' exporter's errSepa text for that row.
                    errRechna += 1
                    C_MssgBox.ucMssgBox(xmlExportObj.errSepa, ucMssgBoxTyp.Critical, "Fehler bei Export", "")
                End If

            Catch ex As Exception
                ' Any exception, including a missing address row, a failed conversion or the
                ' disabled-flag throw, only increments the failure count.
                errRechna += 1
            End Try
        Next

        C_MssgBox.ucMssgBox("Es wurden " & arrSelectedRows.Count - errRechna & "/" & arrSelectedRows.Count & " erfolgreich exportiert!", ucMssgBoxTyp.Information, "Export beendet", "")

        ' Resets the progress bar, status label and cursor whether or not any row failed.
        prgBar.Position = 0
        lblStatus.Text = ""
        Me.Cursor = Cursors.Default
        prgBar.Visible = False
        lblStatus.Visible = False

    End Sub
End Class
