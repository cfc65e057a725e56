Imports DevExpress.XtraBars.Rendering
Imports System.Data.SqlClient
Imports System.IO
Imports System.ComponentModel
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports MelriTo
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraReports.RichEdit
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports WfpCommGlDx

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Private Funktionen"
    ''' <summary>
    ''' Handles the journal's document actions for the fee run: marking contributions as paid,
    ''' deleting, reloading when an FBG row is clicked, previewing and exporting PDF reports, and
    ''' renumbering receipts. Every report goes through CreateReport, which sets the report's
    ''' connection, user and ACL and fills ADDON_SELECTED_IDS before the report is built. The export
    ''' then writes file name and directory, or the file itself, into each WFP32_DOKUMENTE row
    ''' joined to those selected IDs for the same user and ACL, so the fill must come before the
    ''' update. The template path is taken from bbiPreview.Tag in each entry point.
    ''' </summary>
    Private Sub SetBezahltInWFP32Table()
        Dim Sql As String = ""
        Dim arr As New ArrayList
        Dim strDocIDs As String = ""
        ' The array starts with one empty slot. Each statement fills the last slot and a ReDim
        ' adds the next, so a joined batch always ends with a blank line.
        Dim str() As String = {""}
        Dim FBG As String = ""
        Try
            ' The FBG value comes from the first selected gvBMD row. If reading it throws, it
            ' falls back to 0, which, through the left join and ISNULL, matches documents with no
            ' ADR_WB row or no ID_ADR_WBFBG. The filter is applied only when
            ' bolFBGZuordnungVorhanden is set.
            FBG = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")
        Catch ex As Exception
            FBG = 0
        End Try

        For Each rowHandle As Integer In gvJournal.GetSelectedRows()
            arr.Add(rowHandle)
        Next
        ' With no journal row selected, the whole ID list from GetIDs_WFP32_DOKUMENTE is used
        ' instead of single rows.
        If arr.Count = 0 Then
            'Kein Eintrag markiert -> alle im aktuellen Filter holen
            strDocIDs = GetIDs_WFP32_DOKUMENTE()
            ' An empty list ends with a message and no update runs.
            If strDocIDs = "" Then
                MsgBox("Sie haben keine Belege markiert.")
            Else
                If MsgBox("Wollen Sie alle gespeichertn Beiträge wirklich als bezahlt markieren?", MsgBoxStyle.YesNo, "Beiträge für Jahr " & deMonthYear.DateTime.Year & " bezahlt setzen?") = MsgBoxResult.Yes Then
                    ' The payment date is written as yyyyMMdd text with the invariant culture, so
                    ' the user's regional settings do not change it. The inner join limits the
                    ' update to documents whose ART matches a T_BEITRAGTYP.LANG, and only rows of
                    ' the chosen booking year are touched.
                    Sql = "update WFP32_DOKUMENTE SET ZAHLDATUM = '" & CDate(dtZahldatum.EditValue).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' " & vbCr & "    from WFP32_DOKUMENTE inner join T_BEITRAGTYP on T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                                left join ADR_WB on ADR_WB.ID_ADR = WFP32_DOKUMENTE.ID_ADR
                       where " & IIf(bolFBGZuordnungVorhanden, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & FBG & " AND ", " ") & "
                         WFP32_DOKUMENTE.ID in (" & strDocIDs & ") 
                         and WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "'"
                    WfpDAL.C_Data.ExecuteSQL(Sql)
                    MsgBox("Das Zahldatum wurde erfolgreich gesetzt.")
                End If

            End If

        Else
            'Markierte Einträge aufzählen
            If MsgBox("Wollen Sie " & arr.Count & " markierte Beiträge als bezahlt markieren?", MsgBoxStyle.YesNo, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " bezahlt setzen?") = MsgBoxResult.Yes Then

                For i = 0 To arr.Count - 1
                    Dim drData As DataRow

                    drData = gvJournal.GetDataRow(arr.Item(i))
                    strDocIDs = drData("ID").ToString
                    ' In this branch the date goes in as the EditValue's ToString text, so its
                    ' format follows the current culture. Each statement covers one document ID
                    ' within the chosen booking year.
                    str(UBound(str)) = "update WFP32_DOKUMENTE  SET ZAHLDATUM = '" & dtZahldatum.EditValue.ToString & "' from WFP32_DOKUMENTE 
                                inner join T_BEITRAGTYP on T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                                    left join ADR_WB on ADR_WB.ID_ADR =  WFP32_DOKUMENTE.ID_ADR
                            where " & IIf(bolFBGZuordnungVorhanden, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & FBG & " AND ", " ") & " 
                            WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "' 
                            AND WFP32_DOKUMENTE.ID = " & strDocIDs
                    ReDim Preserve str(UBound(str) + 1)
                    ' A batch runs on the last row or once more than 100 statements are queued.
                    ' 250 selected rows therefore run as 101, 101 and 48 updates.
                    If i = arr.Count - 1 OrElse UBound(str) > 100 Then

                        Sql = Join(str, vbCrLf)
                        WfpDAL.C_Data.ExecuteSQL(Sql)
                        ' Resets to a single empty slot for the next batch.
                        ReDim str(0)
                    End If
                Next
                ' The success message follows after all batches have run.
                MsgBox("Das Zahldatum wurde erfolgreich gesetzt.")
            End If
        End If

    End Sub

    Private Sub bbiLöschen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiLöschen.ItemClick
        Dim res As String = ""
        ' The grid is reloaded afterwards so it no longer shows what was removed.
        DeleteBeitragInWFP32Table("0")
        RefreshGrid(0)
    End Sub

    Private Sub LabelControl1_Click(sender As Object, e As EventArgs) Handles LabelControl1.Click

    End Sub

    Private Sub LabelControl2_Click(sender As Object, e As EventArgs) Handles LabelControl2.Click

    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        ' Opens a new RibbonForm without waiting for it to close.
        Dim frm As New RibbonForm
        frm.Show()
    End Sub

    Private Sub LabelControl6_Click(sender As Object, e As EventArgs) Handles LabelControl6.Click

    End Sub

    Private Sub gvBMD_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles gvBMD.FocusedRowChanged
    End Sub

    Private Sub tlRechJournal_Click(sender As Object, e As EventArgs) Handles tlRechJournal.Click
        ' Only reads the first selected row when the grid has rows. An ID of zero or less leaves
        ' organisation and journal unchanged.
        If gvBMD.RowCount > 0 Then
            Dim FBGID As Integer = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")
            If FBGID > 0 Then
                refreshMandant(FBGID)
                RefreshGrid(0)
            End If
        End If
    End Sub

    Private Sub gcBMD_Click(sender As Object, e As EventArgs) Handles gcBMD.Click
        Dim FBGID As Integer
        Try
            ' If no row can be read, the message shows the exception text. FBGID then stays 0, so
            ' the refresh below is skipped.
            FBGID = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")
        Catch ex As Exception
            MsgBox("FBG ist nicht wählbar. Bitte prüfen Sie die Einstellungen." & ex.Message)
        End Try
        If FBGID > 0 Then
            refreshMandant(FBGID)
            RefreshGrid(0)
        End If
    End Sub

    Private Sub FrmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The report list and the export types are loaded once the form is first shown.
        InitReportsList()
        InitExportTypes()
        ' Switching TopMost on and off again brings the form to the front without keeping it above
        ' other windows. A minimised form is restored first.
        Me.TopMost = True
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        Me.TopMost = False
    End Sub

#End Region

#Region "Export"
    Private Sub bbiPreview_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiPreview.ItemClick
        Dim path As String = "", rep As XtraReport
        ' An empty Tag runs with an empty template path. A path to a missing file ends without a
        ' message.
        If bbiPreview.Tag <> "" Then
            Dim info As New FileInfo(bbiPreview.Tag)
            If info.Exists Then path = bbiPreview.Tag Else Exit Sub
        End If

        ' The new report is replaced by CreateReport's result straight away.
        rep = New XtraReport
        rep = CreateReport(path)
        If rep Is Nothing Then Exit Sub
        Dim prnt = New ReportPrintTool(rep, False)
        ' Adds an "Editieren" group holding a "Report Editor" button to the first page of the
        ' preview ribbon.
        Dim page1 As RibbonPageGroup = New RibbonPageGroup With {.Name = "rpgEdit", .Text = "Editieren"}
        Dim myeditbutton As New DevExpress.XtraBars.BarButtonItem
        myeditbutton.Name = "bbiEdit"
        myeditbutton.Caption = "Report Editor"
        Dim myeditbutton0 As DevExpress.XtraBars.BarButtonItem = myeditbutton
        page1.ItemLinks.Add(myeditbutton0)
        ' Inserting at Count - 1 places the group just before the page's existing last group.
        prnt.PreviewRibbonForm.Ribbon.Pages(0).Groups.Insert(prnt.PreviewRibbonForm.Ribbon.Pages(0).Groups.Count - 1, page1)

        prnt.ShowRibbonPreviewDialog()
    End Sub

    ''' <summary>
    ''' Sets the shared report connection, user and ACL, fills ADDON_SELECTED_IDS and then builds
    ''' the report from the template path.
    ''' </summary>
    Private Function CreateReport(strReportTemplate As String) As XtraReport
        'Muss ausgeführt werden, weil u.U. in anderern Versionen zuvor ein Sub-Report ausgeführt wurde, welcher die ID_User und ID_ACL maskiert hat
        Dim lngID_User As Integer = 0
        ' This is the same number the export updates use as ID_ADDON when reading
        ' ADDON_SELECTED_IDS.
        Dim lngID_ACL As Integer = 20201125
        ObtaTro.C_RepSharedData.SetConnectionString = WfpDAL.C_ConnStr.ConnStrWfpNg("Report")
        ObtaTro.C_RepSharedData.ID_USER = MelriTo.C_SharedData.ID_User
        ObtaTro.C_RepSharedData.ID_ACL = MelriTo.C_SharedData.ID_ACL
        ' The selected IDs must be stored before the report is built and before any update that
        ' joins ADDON_SELECTED_IDS.
        FillADDON_SELECTED_IDS()
        Dim rp As New ObtaTro.R_CustAddon(strReportTemplate, lngID_User, lngID_ACL, False)
        Return rp
    End Function

    Private Sub bbiExportPDF_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiExportPDF.ItemClick
        ExportPDF()
    End Sub

    Private Sub ExportPDF()
        Dim strPathReports As String = ""
        ' Needs a selected FBG row. strSepaMonat takes that row's NUMMER, which goes into every
        ' per-document file name.
        If gvBMD.GetSelectedRows().Length = 0 Then Exit Sub
        Dim strSepaMonat As String = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "NUMMER")
        Dim strSepaJahr As String = deMonthYear.DateTime.Year
        Dim strSepaPdfDocDir As String = "" 'Falls PDF Dokumente erzeugt werden

        ' With no journal rows selected it stops before the cursor or progress controls change.
        If gvJournal.GetSelectedRows.Count = 0 Then
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        prgBar.Visible = True
        lblStatus.Visible = True
        ' A missing template file resets cursor, progress bar and label before leaving.
        If bbiPreview.Tag <> "" Then
            Dim info As New FileInfo(bbiPreview.Tag)
            If info.Exists Then
                strPathReports = bbiPreview.Tag
            Else
                Me.Cursor = Cursors.Default
                prgBar.Visible = False
                lblStatus.Visible = False
                Exit Sub
            End If
        End If

        ' Both options are read as numbers and used as flags.
        Dim bolSEPA_PDF_EINZEL_PRO_BELEG = MelriTo.C_Optionen.GetNumber("SEPA_PDF_EINZEL_PRO_BELEG")
        Dim bolSEPA_PDF_IN_DB_SPEICHERN = MelriTo.C_Optionen.GetNumber("SEPA_PDF_IN_DB_SPEICHERN")
        If bolSEPA_PDF_EINZEL_PRO_BELEG Then 'und  das Template wurde entsprechend ausgewählt
            'Anstatt nur den Report Editor aufzurufen
            'Wenn in Rollout Beitrag.frx geöffnet wird, dann pdfs in allen Gruppen erzeugen!
            Dim strIDs As String = GetIDs_WFP32_DOKUMENTE()
            Dim i As Integer = 0
            ' Each ID is matched against the journal rows below. Before that, the selection is
            ' cleared so each file holds only one NUMMER group.
            Dim arrIDs() As String = Split(strIDs, ",")
            'Grid leeren
            gvJournal.ClearSelection()
            Dim strNummer As String = ""
            Dim strBelegNr As String = ""
            Dim c As Integer
            For i = 0 To UBound(arrIDs)
                For c = 0 To gvJournal.RowCount - 1
                    If arrIDs(i) = gvJournal.GetRowCellValue(c, "ID") Then
                        ' A change of NUMMER, other than on the first match, writes the file for
                        ' the previous group and starts a new selection. The name is built as
                        ' Beitrag_ year _ strSepaMonat _ NUMMER _ BELEG NR, taken from that
                        ' group's last row.
                        If strNummer <> gvJournal.GetRowCellValue(c, "NUMMER") & "" And strNummer <> "" Then
                            ExportPDF_CreateFile(False, "Beitrag_" & strSepaJahr & "_" & strSepaMonat & "_" & strNummer & "_" & strBelegNr, strPathReports, bolSEPA_PDF_IN_DB_SPEICHERN)
                            gvJournal.ClearSelection()
                        End If
                        ' The label counts from 0, so with 4 IDs the first reads "0/4".
                        lblStatus.Text = "Exportiere " & i & "/" & UBound(arrIDs) + 1
                        ' Share of IDs handled so far: with 4 IDs, the third (index 2) gives 50.
                        prgBar.Position = i / (UBound(arrIDs) + 1) * 100
                        grpControlStatus.Refresh()
                        ' Marks AUSWAHL and adds the row to the current group's selection.
                        gvJournal.SetRowCellValue(c, "AUSWAHL", True)
                        gvJournal.SelectRow(c)
                        strNummer = gvJournal.GetRowCellValue(c, "NUMMER") & ""
                        strBelegNr = gvJournal.GetRowCellValue(c, "BELEG NR") & ""

                        ' Ends the inner loop after the first matching row.
                        c = gvJournal.RowCount - 1
                    End If
                Next
            Next
            ' Writes the last group, which no NUMMER change has flushed.
            ExportPDF_CreateFile(False, "Beitrag_" & strSepaJahr & "_" & strSepaMonat & "_" & strNummer & "_" & strBelegNr, strPathReports, bolSEPA_PDF_IN_DB_SPEICHERN)
            ' After all files are written, every listed ID is marked and selected again.
            For i = 0 To UBound(arrIDs)
                For c = 0 To gvJournal.RowCount - 1
                    If arrIDs(i) = gvJournal.GetRowCellValue(c, "ID") Then
                        gvJournal.SetRowCellValue(c, "AUSWAHL", True)
                        gvJournal.SelectRow(c)

                        c = gvJournal.RowCount - 1
                    End If
                Next
            Next
        Else
            ' Without per-document files, one combined file is written through a save dialog.
            ExportPDF_CreateFile(True, "", strPathReports, bolSEPA_PDF_IN_DB_SPEICHERN)
        End If
        ' Resets the progress display for both paths.
        lblStatus.Text = ""
        prgBar.Position = 0
        Me.Cursor = Cursors.Default
        prgBar.Visible = False
        lblStatus.Visible = False
        MsgBox("Export beendet")
    End Sub

    Private Sub ExportPDF_CreateFile(bWithDialog As Boolean, strBelegNr As String, strTemplatePath As String, bolSEPA_PDF_IN_DB_SPEICHERN As Boolean)
        Dim strEdit As String = ""
        ' Each file builds a new report, so ADDON_SELECTED_IDS is filled again from the current
        ' selection.
        Dim rep As XtraReport = CreateReport(strTemplatePath)
        If rep Is Nothing Then Exit Sub

        Dim dlgSave As New SaveFileDialog
        dlgSave.Filter = "PDF Datei (*.pdf)|*.pdf"
        dlgSave.FilterIndex = 1

        ' The save folder starts at the directory stored under SEPA_MGBEITRAG_PDF_EXPORT_PFAD.
        Dim strSepaPdfDocDir = GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")

        dlgSave.InitialDirectory = strSepaPdfDocDir


        If bWithDialog Then
            ' Proposes Beitraege_gesamt_ followed by the chosen year as the default file name.
            dlgSave.FileName = Path.Combine(dlgSave.InitialDirectory, "Beitraege_gesamt_" & deMonthYear.DateTime.Year & ".pdf")
            If dlgSave.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                rep.ExportToPdf(dlgSave.FileName)
                ' The chosen name without extension and the chosen folder replace the defaults, so
                ' the database records where the file was actually saved.
                strBelegNr = Path.GetFileNameWithoutExtension(dlgSave.FileName)
                dlgSave.InitialDirectory = Path.GetDirectoryName(dlgSave.FileName)
            Else
                ' Cancelling the dialog records nothing.
                Exit Sub
            End If
        Else
            ' Per-document files are written straight into the export folder without a dialog. On
            ' failure a message is shown and nothing is recorded.
            dlgSave.FileName = Path.Combine(dlgSave.InitialDirectory, strBelegNr & ".pdf")
            Try

                rep.ExportToPdf(dlgSave.FileName)
            Catch ex As Exception
                MsgBox("Datei konnte nicht gespeichert werden: " & ex.Message)
                Exit Sub
            End Try

        End If

        ' Single quotes are doubled for the SQL literal. The name is stored with ".PDF", and only
        ' rows of addon 20201125 for the current user and ACL are updated.
        If bolSEPA_PDF_IN_DB_SPEICHERN = False Then
            strEdit = " UPDATE WFP32_DOKUMENTE SET DOC_FILENAME = '" & Replace(strBelegNr, "'", "''") & ".PDF' , DOC_DIRECTORY = '" & Replace(dlgSave.InitialDirectory, "'", "''") & "' 
                    FROM WFP32_DOKUMENTE 
                    inner join ADDON_SELECTED_IDS on ADDON_SELECTED_IDS.ID_SELECTED = WFP32_DOKUMENTE.ID 
                    WHERE ID_ADDON = 20201125 And ADDON_SELECTED_IDS.ID_USERS =  " & MelriTo.C_SharedData.ID_User & " And ADDON_SELECTED_IDS.ID_ACL = " & MelriTo.C_SharedData.ID_ACL
            WfpDAL.C_Data.ExecuteSQL(strEdit)

        ElseIf bolSEPA_PDF_IN_DB_SPEICHERN = True Then
            ' In database mode the file content is read back and stored instead of a path.
            DokumentImportieren(strBelegNr & ".pdf", dlgSave.InitialDirectory)
        End If

    End Sub

    Private Sub DokumentImportieren(strDocument As String, strDocumentPath As String)
        Dim sql As String
        ' Path.Combine joins folder and name, so the folder needs no trailing separator.
        Dim strFileMITPfad As String = Path.Combine(strDocumentPath, strDocument)
        Dim file As String = strFileMITPfad
        Dim fs As FileStream = New FileStream(file, FileMode.Open, FileAccess.Read)
        ' The whole file is read into one array of its length. An empty file gives an empty array.
        Dim doc(fs.Length - 1) As Byte
        fs.Read(doc, 0, fs.Length)
        fs.Close()
        Dim cmd As New SqlCommand
        cmd.Connection = WfpDAL.C_Data.GetSqlConnection
        ' File name and content are bound as parameters. User and ACL are written into the text to
        ' choose the same selected IDs as the path update.
        cmd.CommandText = "UPDATE WFP32_DOKUMENTE SET DOC_FILENAME = @DOC_FILENAME,DOKUMENT_FILE=@DOKUMENT_FILE from WFP32_DOKUMENTE
                        inner join ADDON_SELECTED_IDS on ADDON_SELECTED_IDS.ID_SELECTED = WFP32_DOKUMENTE.ID 
                           WHERE ID_ADDON = 20201125 And ADDON_SELECTED_IDS.ID_USERS =  " & MelriTo.C_SharedData.ID_User & " And ADDON_SELECTED_IDS.ID_ACL = " & MelriTo.C_SharedData.ID_ACL
        cmd.Parameters.Add(New SqlParameter("@DOC_FILENAME", strDocument))
        cmd.Parameters.Add(New SqlParameter("@DOKUMENT_FILE", doc))


        Try
            ' A failing write shows a message and the method returns normally.
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MsgBox("Fehler beim Schreiben des Dokumentes " & file & " in die Datenbank." & Chr(13) & ex.Message)
            ' Den Fehler ausgeben  
        End Try
    End Sub

    Private Sub bbiEdit_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiEdit.ItemClick
        Dim path As String = ""
        If bbiPreview.Tag <> "" Then
            Dim info As New FileInfo(bbiPreview.Tag)
            If info.Exists Then path = bbiPreview.Tag Else Exit Sub
        End If

    End Sub
#End Region

    Private Sub dtZahldatum_ItemClick(sender As Object, e As ItemClickEventArgs) Handles dtZahldatum.ItemClick

    End Sub

    Private Sub bbiZahldatumSetzen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiZahldatumSetzen.ItemClick
        Dim sql As String = ""
        ' Nothing or an empty text stops with a message. Otherwise the payment date is set and the
        ' journal reloaded.
        If dtZahldatum.EditValue Is Nothing Then
            MsgBox("Sie müssen erst ein Zahldatum wählen.")
        Else

            If dtZahldatum.EditValue.ToString = "" Then
                MsgBox("Sie müssen erst ein Zahldatum wählen.")
            Else
                SetBezahltInWFP32Table()
                RefreshGrid(0)
            End If
        End If
    End Sub

    Private Sub btnBelegNummerNeuVergeben_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnBelegNummerNeuVergeben.ItemClick
        Dim sql As String
        ' The ID list is read before the start number is checked.
        Dim strIDs As String = GetIDs_WFP32_DOKUMENTE()
        Dim strDocIDs As String = ""
        Dim FBG As String = ""

        ' A start number is required before anything is renumbered.
        If beBelegnummerStart.EditValue Is Nothing Then
            MsgBox("Sie müssen erst eine Startnummer eingeben.")
        Else
            If beBelegnummerStart.EditValue.ToString = "" Then
                MsgBox("Sie müssen erst Startnummer eingeben.")

            Else

                ' Without listed documents only a message is shown.
                If strIDs <> "" Then
                    ' Of the three answers, only Yes continues.
                    If MsgBox("ACHTUNG: Für alle markierten Belege wird die Belegnummer neu gereiht. Achten Sie bitte darauf, dass Sie keine versandten oder in SEPA übergeleiteten Belege verändern. Wollen Sie fortfahren?", MsgBoxStyle.YesNoCancel, "Beitragseinzug") = MsgBoxResult.Yes Then
                    ' Each distinct address among the listed documents gets one number by
                    ' ascending ADR.NUMMER, via ROW_NUMBER plus start minus 1. With start 1000 and
                    ' address numbers 5, 7 and 9, the results are 1000, 1001 and 1002. Every
                    ' listed document of an address gets that address's number.
                    sql = "UPDATE WFP32_DOKUMENTE set DOC_NUMMER = NEW.DOC_NUMMER
                from WFP32_DOKUMENTE inner join 
                    (select  ADR.ID as ID_ADR,  ADR.NUMMER,  ROW_NUMBER() OVER( ORDER BY ADR.NUMMER ASC) + " & beBelegnummerStart.EditValue - 1 & " As DOC_NUMMER 
                    from WFP32_DOKUMENTE d inner join ADR on ADR.ID = d.ID_ADR
                    where d.ID in (" & strIDs & ") 
                    group by  ADR.ID,  ADR.NUMMER  ) as NEW on NEW.ID_ADR =  WFP32_DOKUMENTE.ID_ADR
                    where WFP32_DOKUMENTE.ID in (" & strIDs & ")  "

                    WfpDAL.C_Data.ExecuteSQL(sql)
                    ' The journal is reloaded to show the new numbers.
                    RefreshGrid(0)
                End If

            Else
                    MsgBox("Es wurden keine Belege markiert für die eine neue Reihung der Belegnummer vorgenommen werden soll.")

                End If
        End If

        End If

    End Sub

End Class
