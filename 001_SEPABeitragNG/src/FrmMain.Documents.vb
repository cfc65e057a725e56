' Manages the document side of the SEPA contribution journal: it marks contributions as paid,
' shows the journal report, and exports it to PDF. The exported files are then recorded on the
' WFP32_DOKUMENTE rows, stored in the database or passed to a mail procedure. The selected gvBMD
' row chooses the FBG, which refreshMandant and RefreshGrid reload. The gvJournal selection, or
' GetIDs_WFP32_DOKUMENTE, chooses the documents. ExportPDF drives ExportPDF_CreateFile, which
' builds the report through CreateReport before writing the file. deMonthYear supplies the booking
' year and dtZahldatum the payment date for all of these steps.
Imports System.IO
Imports System.Data.SqlClient
Imports DevExpress.XtraReports.UI
Imports MelriTo
Imports MelriTo.C_MssgBox
Imports WfpDAL.C_Data
Imports WfpDAL.C_ConnStr
Imports ObtaTro

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm



#Region " Windows Designer generated code "


#End Region


#Region "Methoden"
    ''' <summary>
    ''' Writes the chosen payment date into ZAHLDATUM for contributions of the booking year in
    ''' deMonthYear. It uses the rows selected in gvJournal, or the ID list from
    ''' GetIDs_WFP32_DOKUMENTE when none are selected. The inner join to T_BEITRAGTYP limits updates
    ''' to documents whose ART matches a contribution type.
    ''' </summary>
    Private Sub SetBezahltInWFP32Table()
        Dim arlTemp As New ArrayList
        Dim strInSQL As String = ""
        ' Collects one UPDATE statement per selected row. It starts with a single empty slot,
        ' which is always the next slot to fill.
        Dim strInSQL_Array(0) As String

        Dim strID_ADR As String = ""
        Try
            strID_ADR = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows()(0), "ID")
        Catch ex As Exception
            ' With no selectable FBG row the ID falls back to "0". This matches the ISNULL(...,0)
            ' test, so only documents without an FBG assignment are hit.
            strID_ADR = 0
        End Try

        For Each varItemNr In gvJournal.GetSelectedRows()
            arlTemp.Add(varItemNr)
        Next

        ' No journal rows selected: the whole ID list is updated in one statement after
        ' confirmation.
        If arlTemp.Count = 0 Then
            strInSQL = GetIDs_WFP32_DOKUMENTE()
            If strInSQL = "" Then
                MsgBox("Sie haben keine Belege markiert.", vbApplicationModal)
                Exit Sub
            Else

                If MsgBox("Wollen Sie alle gespeichertn Beiträge wirklich als bezahlt markieren?", vbYesNo, "Beiträge für Jahr " & deMonthYear.DateTime.Year & " bezahlt setzen?") = vbYes Then

                    ' The FBG condition is added only when bolFBGZuordnungVorhanden is set;
                    ' otherwise the WHERE begins directly with the ID list. The date is bound as
                    ' an nvarchar(50) parameter holding EditValue's string form.
                    ExecuteSQL("update WFP32_DOKUMENTE SET ZAHLDATUM = @ZAHLDATUM " & vbCr & "    from WFP32_DOKUMENTE inner join T_BEITRAGTYP on T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                                left join ADR_WB on ADR_WB.ID_ADR = WFP32_DOKUMENTE.ID_ADR
                       where " & IIf(bolFBGZuordnungVorhanden = True, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & strID_ADR & " AND ", " ") &
    "
                         WFP32_DOKUMENTE.ID in (" & strInSQL & ") 
                         and WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "'",
                               New SqlParameter() {ParBindNVarCh("@ZAHLDATUM", 50, dtZahldatum.EditValue.ToString())})
                    MsgBox("Das Zahldatum wurde erfolgreich gesetzt.", vbApplicationModal)
                End If
            End If
        Else
            If MsgBox("Wollen Sie " & arlTemp.Count & " markierte Beiträge als bezahlt markieren?", vbYesNo, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " bezahlt setzen?") = vbYes Then
                ' One UPDATE per selected row, keyed by that row's ID column.
                For iCount = 0 To arlTemp.Count - 1
                    strInSQL = gvJournal.GetDataRow(arlTemp(iCount))("ID").ToString()
                    strInSQL_Array(UBound(strInSQL_Array)) = ("update WFP32_DOKUMENTE  SET ZAHLDATUM = @ZAHLDATUM from WFP32_DOKUMENTE 
                                inner join T_BEITRAGTYP on T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                                    left join ADR_WB on ADR_WB.ID_ADR =  WFP32_DOKUMENTE.ID_ADR
                            where " & IIf(bolFBGZuordnungVorhanden = True, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & strID_ADR & " AND ", " ") &
                    " 
                            WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "' 
                            AND WFP32_DOKUMENTE.ID = " & strInSQL)
                    ' Grows the array after each statement, so after n statements UBound is n and
                    ' the last slot is empty. Join therefore ends the batch with a trailing blank
                    ' line.
                    ReDim Preserve strInSQL_Array(UBound(strInSQL_Array) + 1)


                    ' Sends the batch on the last row or once more than 100 statements have built
                    ' up. For example, 250 selected rows run as batches of 101, 101 and 48, all
                    ' sharing the one @ZAHLDATUM parameter.
                    If iCount = (arlTemp.Count - 1) OrElse (UBound(strInSQL_Array) > 100) Then
                        ExecuteSQL(Join(strInSQL_Array, vbNewLine),
                                   New SqlParameter() {ParBindNVarCh("@ZAHLDATUM", 50, dtZahldatum.EditValue.ToString())})
                        ' Resets to a single empty slot so the next batch starts clean.
                        ReDim strInSQL_Array(0)
                    End If
                Next
                MsgBox("Das Zahldatum wurde erfolgreich gesetzt.", vbApplicationModal)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes through DeleteBeitragInWFP32Table and reloads the journal grid so removed rows
    ''' disappear.
    ''' </summary>
    Private Sub bbiLöschen_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiLöschen.ItemClick
        DeleteBeitragInWFP32Table("0")
        RefreshGrid(0)
    End Sub

    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click

    End Sub

    Private Sub LabelControl2_Click(sender As Object, e As EventArgs) Handles LabelControl2.Click

    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Dim frmtst As New RibbonForm()
        frmtst.Show()

    End Sub

    Private Sub LabelControl6_Click(sender As Object, e As EventArgs) Handles LabelControl6.Click

    End Sub

    Private Sub gvBMD_FocusedRowChanged(sender As System.Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvBMD.FocusedRowChanged

    End Sub

    ''' <summary>
    ''' Reloads mandant data and the journal for the FBG selected in gvBMD. It does nothing when the
    ''' grid is empty or the ID is not positive.
    ''' </summary>
    Private Sub tlRechJournal_Click(sender As Object, e As EventArgs) Handles tlRechJournal.Click
        If gvBMD.RowCount > 0 AndAlso gvBMD.GetSelectedRows().Length > 0 Then
            Dim iID_FBG As Integer
            iID_FBG = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows()(0), "ID")
            If iID_FBG > 0 Then
                refreshMandant(iID_FBG)
                RefreshGrid(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same reload as tlRechJournal_Click, triggered by clicking the grid. If reading the selected
    ''' ID throws, a message is shown and iID_FBG stays 0, so no reload happens.
    ''' </summary>
    Private Sub gcBMD_Click(sender As Object, e As EventArgs) Handles gcBMD.Click
        Dim iID_FBG As Integer
        Try
            iID_FBG = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows()(0), "ID")
        Catch ex As Exception
            MsgBox("FBG ist nicht wählbar. Bitte prüfen Sie die Einstellungen." & ex.Message, vbApplicationModal)
        End Try

        If iID_FBG > 0 Then
            refreshMandant(iID_FBG)
            RefreshGrid(0)
        End If
    End Sub


    ''' <summary>
    ''' Report and export-type lists are filled once the form is visible, so bbiPreview.Tag and the
    ''' export choices are ready before any export.
    ''' </summary>
    Private Sub FrmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        InitReportsList()
        InitExportTypes()

    End Sub

    ''' <summary>
    ''' Shows the report for the marked documents. The template path comes from bbiPreview.Tag; an
    ''' empty Tag passes an empty template, but a Tag naming a missing file ends the preview without
    ''' a message.
    ''' </summary>
    Private Sub bbiPreview_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPreview.ItemClick
        Dim strReportTemplate = ""
        If bbiPreview.Tag <> "" Then
            Dim myFile As New IO.FileInfo(CStr(bbiPreview.Tag))
            If myFile.Exists Then
                strReportTemplate = CStr(bbiPreview.Tag)
            Else
                Exit Sub
            End If
        End If

        If GetIDs_WFP32_DOKUMENTE() = "" Then
            MsgBox("Sie haben keine Belege markiert.", vbApplicationModal)
            Exit Sub
        End If
        Dim rep As New DevExpress.XtraReports.UI.XtraReport
        rep = CreateReport(strReportTemplate, True)
    End Sub

    ''' <summary>
    ''' Builds the SEPA journal report from the add-on and, when isPreview is set, shows it in the
    ''' print window. It returns Nothing when CustomReportAddOn yields no report.
    ''' </summary>
    Private Function CreateReport(ByVal strReportTemplate As String, ByVal isPreview As Boolean) As DevExpress.XtraReports.UI.XtraReport
        Dim rep As New DevExpress.XtraReports.UI.XtraReport

        'Für SEPA
        Dim ID_ADDON As Integer = 20201125 'der id_addon für sepa journal

        ' Passes connection, user and ACL to the report layer before the report is created.
        C_RepSharedData.SetConnectionString = ConnStrWfpNg("Report")
        C_RepSharedData.ID_USER = C_SharedData.ID_User
        C_RepSharedData.ID_ACL = C_SharedData.ID_ACL

        ' The later UPDATEs join ADDON_SELECTED_IDS filtered by this add-on ID, user and ACL. They
        ' therefore work on the same selection that is filled here for the report.
        FillADDON_SELECTED_IDS()
        rep = CustomReportAddOn(ID_ADDON, "0", strReportTemplate)
        If rep Is Nothing Then
            Return rep
        End If
        ' The print form is created and given the report even when no preview is wanted; it is
        ' disposed at the end either way.
        Dim SampleFrom As New CylaRa.F_R_PrintRibb With {.IsCustomReport = True}
        SampleFrom.PrintReport(rep)
        ' Uses reflection to reach the print form's private _bbiEdit button. Its own
        ' BbiEdit_ItemClick handler is detached and bbiEdit_ItemClick is attached, so "edit" in
        ' the preview opens this form's report designer instead.
        Dim bbiEdit = TryCast(SampleFrom.GetType().GetField("_bbiEdit", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(SampleFrom), DevExpress.XtraBars.BarButtonItem)
        If bbiEdit IsNot Nothing Then
            Dim mi As Reflection.MethodInfo = SampleFrom.GetType().GetMethod("BbiEdit_ItemClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If mi IsNot Nothing Then
                Dim deleg = [Delegate].CreateDelegate(bbiEdit.GetType().GetEvent("ItemClick").EventHandlerType, SampleFrom, mi)
                RemoveHandler bbiEdit.ItemClick, TryCast(deleg, DevExpress.XtraBars.ItemClickEventHandler)
            End If
            AddHandler bbiEdit.ItemClick, AddressOf Me.bbiEdit_ItemClick
        End If
        If isPreview Then
            SampleFrom.ShowDialog()
        End If
        SampleFrom.Dispose()
        Return rep
    End Function


    Private Sub bbiExportPDF_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportPDF.ItemClick
        ExportPDF()
    End Sub

    ''' <summary>
    ''' Exports the journal report to PDF for the selected FBG and year. Depending on the
    ''' SEPA_PDF_EINZEL_PRO_BELEG setting, it writes one file per document group or one combined
    ''' file chosen by the user. The wait cursor and progress controls are reset on every exit path.
    ''' </summary>
    Private Sub ExportPDF()
        Dim strReportTemplate = ""
        If gvBMD.GetSelectedRows().Length = 0 Then Exit Sub
        Dim strNumber As String = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows()(0), "NUMMER")
        Dim Jahr As String = deMonthYear.DateTime.Year
        If gvJournal.GetSelectedRows().Count = 0 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        prgBar.Visible = True
        lblStatus.Visible = True

        If bbiPreview.Tag <> "" Then
            Dim myFile As New IO.FileInfo(CStr(bbiPreview.Tag))
            If myFile.Exists Then
                strReportTemplate = CStr(bbiPreview.Tag)
            Else
                Me.Cursor = Cursors.Default
                prgBar.Visible = False
                lblStatus.Visible = False
                Exit Sub
            End If
        End If

        ' These settings are read as numbers and turned into flags with CBool, so 0 means off and
        ' any other number means on.
        Dim strBEITRAG_PDF_EINZEL_PRO_BELEG As Object = GetSetting("SEPA_PDF_EINZEL_PRO_BELEG", "Number")
        Dim strSEPA_PDF_IN_DB_SPEICHERN As Object = GetSetting("SEPA_PDF_IN_DB_SPEICHERN", "Number")
        Dim blnSEPA_MAIL As Object = GetSetting("SEPA_MAILVERSAND_VERWENDEN", "Number")
        If CBool(strBEITRAG_PDF_EINZEL_PRO_BELEG) Then
            Dim strInSQL = GetIDs_WFP32_DOKUMENTE()
            Dim aryFbgNummer = Split(strInSQL, ",")
            If strInSQL = "" Then
                MsgBox("Sie haben keine Belege markiert.", vbApplicationModal)
                Me.Cursor = Cursors.Default
                prgBar.Visible = False
                lblStatus.Visible = False
                Exit Sub
            End If
            gvJournal.ClearSelection()
            Dim lastguid = ""
            Dim lastbelegid = ""
            ' Documents are selected one at a time. While consecutive IDs share the same NUMMER
            ' they stay selected together. When NUMMER changes, the previous group is exported and
            ' the selection cleared, so each file holds one NUMMER group.
            For iArrayDoc = 0 To UBound(aryFbgNummer)
                For iCount = 0 To gvJournal.RowCount - 1
                    If aryFbgNummer(iArrayDoc) = gvJournal.GetRowCellValue(iCount, "ID") Then
                        ' The lastguid <> "" test stops an export before the first match, when
                        ' nothing has been selected yet.
                        If lastguid <> gvJournal.GetRowCellValue(iCount, "NUMMER") & "" And lastguid <> "" Then
                            ExportPDF_CreateFile(False, "Beitrag_" & Jahr & "_" & strNumber & "_" & lastguid & "_" & lastbelegid, strReportTemplate, CBool(strSEPA_PDF_IN_DB_SPEICHERN), CBool(blnSEPA_MAIL))
                            gvJournal.ClearSelection()
                        End If
                        lblStatus.Text = "Exportiere " & iArrayDoc & "/" & UBound(aryFbgNummer) + 1
                        ' Progress as a percentage of the ID list: with 4 IDs, the second one
                        ' (index 1) gives 1 / 4 * 100 = 25.
                        prgBar.Position = iArrayDoc / (UBound(aryFbgNummer) + 1) * 100
                        grpControlStatus.Refresh()

                        gvJournal.SetRowCellValue(iCount, "AUSWAHL", True)
                        gvJournal.SelectRow(iCount)
                        lastguid = gvJournal.GetRowCellValue(iCount, "NUMMER") & ""
                        lastbelegid = gvJournal.GetRowCellValue(iCount, "BELEG NR") & ""
                        ' Setting the counter to its end value leaves the inner loop after the
                        ' first matching row.
                        iCount = gvJournal.RowCount - 1
                    End If
                Next
            Next
            ' Exports the final group, which the loop never reaches because no later NUMMER change
            ' follows it.
            ExportPDF_CreateFile(False, "Beitrag_" & Jahr & "_" & strNumber & "_" & lastguid & "_" & lastbelegid, strReportTemplate, CBool(strSEPA_PDF_IN_DB_SPEICHERN), CBool(blnSEPA_MAIL))
            'Markierung nach Erstellung aller Dokumente wiederherstellen.
            For iArrayDoc = 0 To UBound(aryFbgNummer)
                For iCount = 0 To gvJournal.RowCount - 1
                    If aryFbgNummer(iArrayDoc) = gvJournal.GetRowCellValue(iCount, "ID") Then
                        gvJournal.SetRowCellValue(iCount, "AUSWAHL", True)
                        gvJournal.SelectRow(iCount)
                        iCount = gvJournal.RowCount - 1
                    End If
                Next
            Next
        Else
            ' One report over all marked documents, saved under a name the user picks.
            ExportPDF_CreateFile(True, "", strReportTemplate, CBool(strSEPA_PDF_IN_DB_SPEICHERN), CBool(blnSEPA_MAIL))
        End If
        lblStatus.Text = ""
        prgBar.Position = 0
        Me.Cursor = Cursors.Default
        prgBar.Visible = False
        lblStatus.Visible = False
        ucMssgBox("Export beendet!", ucMssgBoxTyp.Info, "PDF Export", "")
    End Sub

    ''' <summary>
    ''' Renders the report for the current selection to a PDF file. It then either records file name
    ''' and directory on the selected WFP32_DOKUMENTE rows or stores the file bytes in the database,
    ''' and optionally hands the file to the mail procedure. It returns silently if no report is
    ''' built or the dialog is cancelled.
    ''' </summary>
    Private Sub ExportPDF_CreateFile(ByVal bWithDialog As Boolean,
                      ByVal strBelegNr As String,
                      ByVal strTemplatePath As String,
                      ByVal bolSEPA_PDF_IN_DB_SPEICHERN As Boolean,
                      ByVal bolSEPA_PDF_VERSAND As Boolean)
        Dim rep As DevExpress.XtraReports.UI.XtraReport
        rep = CreateReport(strTemplatePath, False)

        If rep Is Nothing Then
            Return
        End If
        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.Filter = "PDF Datei (*.pdf)|*.pdf"
        saveFileDialog1.FilterIndex = 1
        saveFileDialog1.InitialDirectory = GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")

        If bWithDialog Then
            saveFileDialog1.FileName = Path.Combine(saveFileDialog1.InitialDirectory, "Beitraege_gesamt_" & deMonthYear.DateTime.Year & ".pdf")

            If (saveFileDialog1.ShowDialog() = DialogResult.OK) Then
                rep.ExportToPdf(saveFileDialog1.FileName)
                ' The chosen name replaces strBelegNr and the chosen folder becomes
                ' InitialDirectory. This keeps the database update, import and mailing on the file
                ' just written.
                strBelegNr = Path.GetFileNameWithoutExtension(saveFileDialog1.FileName)
                ' Forces exactly one trailing separator, because DokumentVersenden and
                ' DokumentImportieren concatenate directory and file name directly.
                saveFileDialog1.InitialDirectory = Path.GetDirectoryName(saveFileDialog1.FileName).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Else
                Return
            End If
        Else

            ' Without a dialog, the file name is built from strBelegNr in the configured export
            ' folder.
            saveFileDialog1.FileName = IO.Path.Combine(saveFileDialog1.InitialDirectory, strBelegNr & ".pdf")
            Try
                rep.ExportToPdf(saveFileDialog1.FileName)
            Catch ex As Exception
                ucMssgBox("Datei konnte nicht gespeichert werden: " & ex.Message, ucMssgBoxTyp.Error, "PDF Export", "")
                Return
            End Try

        End If
        If Not bolSEPA_PDF_IN_DB_SPEICHERN Then
            ExecuteSQL(" UPDATE WFP32_DOKUMENTE SET DOC_FILENAME = @DOC_FILENAME , DOC_DIRECTORY = @DOC_DIRECTORY 
                    FROM WFP32_DOKUMENTE 
                    inner join ADDON_SELECTED_IDS on ADDON_SELECTED_IDS.ID_SELECTED = WFP32_DOKUMENTE.ID 
                    WHERE ID_ADDON = 20201125" &
    " And ADDON_SELECTED_IDS.ID_USERS =  " & C_SharedData.ID_User &
    " And ADDON_SELECTED_IDS.ID_ACL = " & C_SharedData.ID_ACL,
                       New SqlParameter() {ParBindNVarCh("@DOC_FILENAME", 4000, strBelegNr & ".pdf"),
                                           ParBindNVarCh("@DOC_DIRECTORY", 4000, saveFileDialog1.InitialDirectory)})
        ElseIf bolSEPA_PDF_IN_DB_SPEICHERN Then
            DokumentImportieren(strBelegNr & ".pdf", saveFileDialog1.InitialDirectory)
        End If
        If bolSEPA_PDF_VERSAND Then
            DokumentVersenden(strBelegNr & ".pdf", saveFileDialog1.InitialDirectory, True)
        End If

    End Sub

    ''' <summary>
    ''' Reads the written PDF fully into memory and passes it to the cust_SEPA_MAILVERSAND procedure
    ''' with user, ACL and an e-mail flag. The document ID is the first ID in
    ''' GetIDs_WFP32_DOKUMENTE. Errors from the procedure call are shown, not raised.
    ''' </summary>
    Private Sub DokumentVersenden(ByVal strDocument As String, ByVal strDocumentPath As String, ByVal boolIsEmail As Boolean)
        Dim strFilename As String = strDocumentPath + strDocument
        Dim fs As System.IO.FileStream
        fs = New System.IO.FileStream(strFilename, IO.FileMode.Open, IO.FileAccess.Read)
        ' The array size is length minus one because VB array bounds are inclusive; a zero-byte
        ' file gives an empty array.
        Dim arrContent(CInt(fs.Length) - 1) As Byte
        fs.Read(arrContent, 0, fs.Length)
        fs.Close()
        Try
            ExecuteSQLsp("cust_SEPA_MAILVERSAND", New SqlParameter() {ParBindInt32("@pID", Convert.ToInt64(Split(GetIDs_WFP32_DOKUMENTE(), ",")(0))),
                                                                  ParBindInt32("@pID_ACL", C_SharedData.ID_ACL),
                                                                  ParBindInt32("@pID_USERS", C_SharedData.ID_User),
                                                                  ParBindNVarCh("@pDOCUMENT", 50, strDocument),
                                                                  ParBindVarBinary("@pDOCUMENT_FILE", arrContent),
                                                                  ParBindBit("@pIS_EMAIL", boolIsEmail)})
        Catch ex As Exception
            ucMssgBox("Fehler beim Senden des Dokumentes " & strFilename & " im Versandmodul." & vbCr & ex.Message, ucMssgBoxTyp.Error, "PDF Export", "")
        End Try

    End Sub
    ''' <summary>
    ''' Reads the PDF into memory and writes its bytes and name into DOKUMENT_FILE and DOC_FILENAME.
    ''' The targets are the WFP32_DOKUMENTE rows listed in ADDON_SELECTED_IDS for this add-on, user
    ''' and ACL. Database errors are shown, not raised.
    ''' </summary>
    Private Sub DokumentImportieren(ByVal strDocument As String, ByVal strDocumentPath As String)
        Dim strFilename As String = strDocumentPath & strDocument
        Dim fs As System.IO.FileStream
        fs = New System.IO.FileStream(strFilename, IO.FileMode.Open, IO.FileAccess.Read)
        Dim arrContent(CInt(fs.Length) - 1) As Byte
        fs.Read(arrContent, 0, fs.Length)
        fs.Close()
        Dim insertSQL = "UPDATE WFP32_DOKUMENTE SET DOC_FILENAME = @DOC_FILENAME,DOKUMENT_FILE=@DOKUMENT_FILE from WFP32_DOKUMENTE
                        inner join ADDON_SELECTED_IDS on ADDON_SELECTED_IDS.ID_SELECTED = WFP32_DOKUMENTE.ID 
                           WHERE ID_ADDON = 20201125" &
                           " And ADDON_SELECTED_IDS.ID_USERS =  " & C_SharedData.ID_User &
                           " And ADDON_SELECTED_IDS.ID_ACL = " & C_SharedData.ID_ACL

        Try
            ExecuteSQL(insertSQL, New SqlParameter() {ParBindNVarCh("@DOC_FILENAME", 4000, strDocument),
                                                      ParBindVarBinary("@DOKUMENT_FILE", arrContent)})
        Catch ex As Exception
            ucMssgBox("Fehler beim Schreiben des Dokumentes " & strFilename & " in die Datenbank." & vbCr & ex.Message, ucMssgBoxTyp.Error, "PDF Export", "")
        End Try
    End Sub


    ''' <summary>
    ''' Opens the report designer through btnDesignReport_ItemClick. This handler is also wired to
    ''' the preview window's edit button in CreateReport.
    ''' </summary>
    Private Sub bbiEdit_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiEdit.ItemClick
        Dim strReportTemplate = ""
        If bbiPreview.Tag <> "" Then
            Dim myFile As New IO.FileInfo(CStr(bbiPreview.Tag))
            If myFile.Exists Then
                strReportTemplate = CStr(bbiPreview.Tag)
            End If
        End If
        btnDesignReport_ItemClick(sender, e)

    End Sub

    Private Sub dtZahldatum_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles dtZahldatum.ItemClick

    End Sub

    ''' <summary>
    ''' Runs the paid marking only when a payment date is set. Both Nothing and an empty value give
    ''' the same prompt. The grid is then reloaded to show the new ZAHLDATUM values.
    ''' </summary>
    Private Sub bbiZahldatumSetzen_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiZahldatumSetzen.ItemClick
        If dtZahldatum.EditValue Is Nothing = False Then
            If Not dtZahldatum.EditValue.ToString = "" Then
                SetBezahltInWFP32Table()
                RefreshGrid(0)
            Else
                MsgBox("Sie müssen erst ein Zahldatum wählen.", vbApplicationModal)
            End If
        Else
            MsgBox("Sie müssen erst ein Zahldatum wählen.", vbApplicationModal)
        End If


    End Sub

#End Region

End Class
