' Assigns document numbers to journal entries, records the current selection for other modules,
' exports the journal grid and mails documents through Outlook. The selected grid rows are turned
' into a comma-separated ID list by GetIDs_WFP32_DOKUMENTE, and the numbering, selection-recording
' and mail routines build their SQL or their loops on that list. Numbering runs one UPDATE that
' groups documents by address, so all documents of one address share a number, with addresses
' ordered by their address number. After numbering, refreshing and resetting, the grid is reloaded
' with RefreshGrid(0) so it shows the database state.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports DevExpress.Data.ExpressionEditor
Imports DevExpress.Utils
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.XtraSplashScreen
Imports MelriTo
Imports WfpDAL
Imports ObtaTroLib.WfpCoreComm
Imports WfpOpenXMLCore
Imports Microsoft.Office.Interop
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Native
Imports DevExpress.Office.Utils

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a SQL string literal, e.g. it's becomes
    ''' it''s; a Nothing value concatenated with "" becomes an empty string.
    ''' </summary>
    Private Shared Function SqlText(value As Object) As String
        Return CStr(value & "").Replace("'", "''")
    End Function

    Private Sub btnBelegNummerNeuVergeben_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnBelegNummerNeuVergeben.ItemClick
        Dim _strSQL As String = ""
        Dim _strIDs As String = GetIDs_WFP32_DOKUMENTE()

        ' The two nested checks reject a missing and an empty start value before the selection is
        ' looked at; only a Yes answer goes on, while No and Cancel leave the numbers untouched.
        If Not beBelegnummerStart.EditValue Is Nothing Then
            If Not beBelegnummerStart.EditValue.ToString() = "" Then
                If Not _strIDs = "" Then
                    If MsgBox("ACHTUNG: Für alle markierten Belege wird die Belegnummer neu gereiht. Achten Sie bitte darauf, dass Sie keine versandten oder in SEPA übergeleiteten Belege verändern. Wollen Sie fortfahren?", MsgBoxStyle.YesNoCancel, "Beitragseinzug") = MsgBoxResult.Yes Then
                        ' Every selected document is renumbered, whatever number it already has.
                        ' The inner query collapses the selection to one row per address, ordered
                        ' by ADR.NUMMER, and passes the start value with offset ROW_NUMBER - 1, so
                        ' the first address gets offset 0. The outer join writes that number to
                        ' each selected document of the address: two documents for address 100 and
                        ' one for address 200 give offsets 0 and 1, and both documents of address
                        ' 100 receive the same prefixed number.
                        _strSQL = "UPDATE WFP32_DOKUMENTE set DOC_NUMMER = NEW.DOC_NUMMER
                from WFP32_DOKUMENTE inner join 
                    (select  ADR.ID as ID_ADR,  ADR.NUMMER,  CONCAT('" & SqlText(bePraefix.EditValue) & "',dbo.IncrementAlphanumeric('" & SqlText(beBelegnummerStart.EditValue) & "',ROW_NUMBER() OVER( ORDER BY ADR.NUMMER ASC) - 1)) As DOC_NUMMER 
                    from WFP32_DOKUMENTE d inner join ADR on ADR.ID = d.ID_ADR
                    where d.ID in (" & _strIDs & ") 
                    group by  ADR.ID,  ADR.NUMMER  ) as NEW on NEW.ID_ADR =  WFP32_DOKUMENTE.ID_ADR
                    where WFP32_DOKUMENTE.ID in (" & _strIDs & ")  "
                        Try
                            SplashScreenManager.ShowDefaultWaitForm("Bitte warten", "Die Belegnummern werden vergeben...")
                            C_Data.ExecuteSQL(_strSQL)
                        Catch ex As Exception
                            C_MssgBox.ucMssgBox("Fehler beim Laden der Belegnummern " & ex.Message, vbCritical, "Belegnummern Vergabe", "")
                        Finally
                            ' Closing the wait form in Finally hides it whether the update
                            ' succeeded or failed; the grid is reloaded afterwards in both cases.
                            If SplashScreenManager.Default IsNot Nothing Then
                                SplashScreenManager.CloseDefaultWaitForm()
                            End If
                        End Try
                        RefreshGrid(0)
                    End If
                Else
                    MsgBox("Es wurden keine Belege markiert für die eine neue Reihung der Belegnummer vorgenommen werden soll.")
                End If
            Else
                MsgBox("Sie müssen erst Startnummer eingeben.")
            End If
        Else
            MsgBox("Sie müssen erst eine Startnummer eingeben.")
        End If
    End Sub

    ''' <summary>
    ''' Numbers documents from every grid row, not just the selected ones, but only those whose
    ''' DOC_NUMMER is empty, continuing after existing numbers where possible. With no grid rows
    ''' nothing happens and no message is shown.
    ''' </summary>
    Private Sub SetBelegNummern()
        Dim _strSQL As String = ""
        Dim _strIDs As String = ""

        For i As Integer = 0 To gvJournal.RowCount - 1
            _strIDs = _strIDs & gvJournal.GetRowCellValue(i, "ID").ToString & ","
        Next i

        If Len(_strIDs) > 0 Then
            _strIDs = _strIDs.Substring(0, Len(_strIDs) - 1)

            If Not beBelegnummerStart.EditValue Is Nothing Then
                If Not beBelegnummerStart.EditValue.ToString() = "" Then
                    If Not _strIDs = "" Then

                        ' DoCMax takes the highest non-empty number among the listed documents
                        ' that starts with the prefix, with the prefix text removed. If that value
                        ' is greater than the start value, compared as text, new numbers continue
                        ' from it with offsets starting at 1; otherwise they begin at the start
                        ' value with offset 0. Example: prefix B, start 0005, existing B0009 gives
                        ' '0009' > '0005', so the first address gets IncrementAlphanumeric('0009',
                        ' 1). Grouping by address again gives all documents of one address one
                        ' number.
                        _strSQL = "
                    UPDATE WFP32_DOKUMENTE
                    SET DOC_NUMMER = NEW.DOC_NUMMER
                    FROM WFP32_DOKUMENTE
                    INNER JOIN (
                        SELECT
                            ADR.ID AS ID_ADR,
                            ADR.NUMMER,
                            CASE
                                WHEN DoCMax.DOC_NUMMER > '" & SqlText(beBelegnummerStart.EditValue) & "' THEN
                                    CONCAT(
                                        '" & SqlText(bePraefix.EditValue) & "',
                                        dbo.IncrementAlphanumeric(
                                            DoCMax.DOC_NUMMER,
                                            ROW_NUMBER() OVER (ORDER BY ADR.NUMMER ASC)
                                        )
                                    )
                                ELSE
                                    CONCAT(
                                        '" & SqlText(bePraefix.EditValue) & "',
                                        dbo.IncrementAlphanumeric(
                                            '" & SqlText(beBelegnummerStart.EditValue) & "',
                                            ROW_NUMBER() OVER (ORDER BY ADR.NUMMER ASC) - 1
                                        )
                                    )
                            END AS DOC_NUMMER
                        FROM WFP32_DOKUMENTE d
                        INNER JOIN ADR ON ADR.ID = d.ID_ADR
                        OUTER APPLY (
                            SELECT TOP 1
                                REPLACE(DOC_NUMMER, '" & SqlText(bePraefix.EditValue) & "', '') AS DOC_NUMMER
                            FROM WFP32_DOKUMENTE
                            WHERE ID IN (" & _strIDs & ")
                              AND DOC_NUMMER <> ''
                              AND DOC_NUMMER LIKE '" & SqlText(bePraefix.EditValue) & "%'
                            ORDER BY DOC_NUMMER DESC
                        ) AS DoCMax
                        WHERE d.ID IN (" & _strIDs & ")
                          AND d.DOC_NUMMER = ''
                        GROUP BY
                            ADR.ID,
                            ADR.NUMMER,
                            DoCMax.DOC_NUMMER
                    ) AS NEW
                        ON NEW.ID_ADR = WFP32_DOKUMENTE.ID_ADR
                    WHERE WFP32_DOKUMENTE.ID IN (" & _strIDs & ")
                      AND WFP32_DOKUMENTE.DOC_NUMMER = ''
                    "
                        C_Data.ExecuteSQL(_strSQL)
                        RefreshGrid(0)
                    Else
                        MsgBox("Es wurden keine Belege markiert für die eine neue Reihung der Belegnummer vorgenommen werden soll.")
                    End If
                Else
                    MsgBox("Sie müssen erst Startnummer eingeben.")
                End If
            Else
                MsgBox("Sie müssen erst eine Startnummer eingeben.")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Collects the ID column of the selected rows, read through each row's data row, into a list
    ''' such as 12,15,40 with the trailing comma cut off; returns "" when nothing is selected, which
    ''' the callers test for.
    ''' </summary>
    Private Function GetIDs_WFP32_DOKUMENTE() As String
        Dim _strIDs As String = ""
        Dim _rows As New Generic.List(Of Integer)
        Dim _grid As DevExpress.XtraGrid.Views.Grid.GridView = gvJournal

        For Each Row In _grid.GetSelectedRows()
            _rows.Add(Row)
        Next

        If _rows.Count <> 0 Then
            For i As Integer = 0 To _rows.Count - 1
                _strIDs = _strIDs & _grid.GetDataRow(_rows(i))("ID").ToString & ","
            Next i
        End If

        If Len(_strIDs) > 0 Then
            Return _strIDs.Substring(0, Len(_strIDs) - 1)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Replaces the stored selection of the current user and ACL under addon id 20201125: the old
    ''' rows are deleted first, so an empty selection leaves none behind.
    ''' </summary>
    Private Sub FillADDON_SELECTED_IDS()
        Dim strBack As String = ""
        Dim strSQL As String = ""
        Dim strIDs As String = GetIDs_WFP32_DOKUMENTE()
        Dim X As Integer, _anz As Integer = 0
        Dim strDokumentIDs() As String = Split(strIDs, ",")
        strSQL = "delete From ADDON_SELECTED_IDS Where ID_ADDON = 20201125 And ID_USERS =  " & C_SharedData.ID_User & " And ID_ACL = " & C_SharedData.ID_ACL
        C_Data.ExecuteSQL(strSQL)

        ' Splitting "" yields one empty element, so this check skips the insert when nothing is
        ' selected.
        If Not (UBound(strDokumentIDs) = 0 And strDokumentIDs(0) = "") Then
            strSQL = "insert into ADDON_SELECTED_IDS (DATUM, ID_USERS, ID_ACL, ID_ADDON, ID_SELECTED) values "
            strBack = ""
            For X = 0 To UBound(strDokumentIDs)
                _anz += 1

                strBack = strBack & "  (getdate()," & C_SharedData.ID_User & ", " & C_SharedData.ID_ACL & ", 20201125, " & strDokumentIDs(X) & "),"

                ' _anz / 100 equals 1 exactly when the counter reaches 100, so rows go out in
                ' INSERT statements of 100 value tuples, each with its trailing comma cut.
                ' Example: 250 IDs give batches of 100 and 100 here, and the remaining 50 are sent
                ' after the loop.
                If _anz / 100 = 1 And Not (strBack = "") Then
                    C_Data.ExecuteSQL(strSQL & strBack.Substring(0, Len(strBack) - 1))
                    strBack = ""
                    _anz = 0
                End If
            Next X

            If Not strBack = "" Then
                C_Data.ExecuteSQL(strSQL & strBack.Substring(0, Len(strBack) - 1))
                strBack = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid to an xlsx file in the PDF export folder, named Beitraege_ followed by the
    ''' year of deMonthYear; without a configured folder nothing is exported.
    ''' </summary>
    Private Sub bbiExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExport.ItemClick
        Dim _expPdfPath As String = GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")
        Dim expFilePath As String = ""
        If _expPdfPath = "" Then
            MsgBox("Sie müssen einen Exportpfad einstellen. (PDF Pfad)")
            Exit Sub
        Else
            expFilePath = Path.Combine(_expPdfPath, "Beitraege_" & deMonthYear.DateTime.Year & ".xlsx")
        End If

        gcJournal.ExportToXlsx(expFilePath)

        ' Opening relies on the shell file association; if that fails the file has already been
        ' written, so only a note is shown.
        Try
            Process.Start(New ProcessStartInfo(expFilePath) With {.UseShellExecute = True})
        Catch ex As Exception
            MsgBox("Datei wurde gsepeichert!")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the table update first and reloads the grid afterwards, so the grid shows its result.
    ''' </summary>
    Private Sub bbiAktualisieren_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiAktualisieren.ItemClick

        RefreshBeitragInWFP32Table()
        RefreshGrid(0)
    End Sub

    ''' <summary>
    ''' Runs the reset in the table before reloading, so the grid shows the reset rows.
    ''' </summary>
    Private Sub bbiBezahltZuruecksetzen_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiBezahltZuruecksetzen.ItemClick
        RemoveBezahltInWFP32Table()
        RefreshGrid(0)
    End Sub

    Private Sub bbiSendMail_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiSendMail.ItemClick
        ' Both mail buttons confirm with the number of selected rows; this one passes False so
        ' mails are sent without being shown.
        If C_MssgBox.ucMssgBox("Wollen sie " & gvJournal.SelectedRowsCount & " Mails im Hintergrund versenden?", vbYesNo, "Mailversand", "") = vbYes Then
            OutlookVersand(False)
        End If
    End Sub

    Private Sub bbiOpenMail_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiOpenMail.ItemClick
        If C_MssgBox.ucMssgBox("Wollen sie " & gvJournal.SelectedRowsCount & " Mails öffnen?", vbYesNo, "Mails öffnen", "") = vbYes Then
            OutlookVersand(True)
        End If
    End Sub

    ''' <summary>
    ''' Builds one Outlook mail per selected document ID; with isPreview each mail is shown for
    ''' editing, otherwise sent directly. Failures are counted and their IDs collected so the same
    ''' rows can be reselected at the end.
    ''' </summary>
    Private Sub OutlookVersand(isPreview As Boolean)
        Dim _outlookApp As New Microsoft.Office.Interop.Outlook.Application
        Dim _strIDList As String = GetIDs_WFP32_DOKUMENTE()
        Dim _outlookMail As Microsoft.Office.Interop.Outlook.MailItem
        Dim _strIDs() As String = Split(_strIDList, ",")
        Dim _idList As New List(Of String)
        Dim _filePath As String
        Dim readSqlData As Data.DataTable
        Dim errorCount As Integer = 0

        If _strIDList = "" Then
            MsgBox("Sie haben keine Belege markiert.")
            Exit Sub
        End If

        lblStatus.Visible = True
        prgBar.Visible = True

        For x = 0 To _strIDs.Length - 1
            lblStatus.Text = "Verarbeite E-Mail " & x & "/" & _strIDs.Length
            ' Progress is the share of IDs already handled, e.g. x = 2 of 4 gives 50; the label
            ' counts from 0.
            prgBar.Position = (x / _strIDs.Length) * 100
            grpControlStatus.Refresh()

            _outlookMail = _outlookApp.CreateItem(Outlook.OlItemType.olMailItem)
            Dim _mailRecipient As String = ""
            ' The recipient is the invoice address if set, else the general email, else an empty
            ' string.
            _mailRecipient = C_Data.Table("SELECT COALESCE(RECHNUNG_EMAIL,EMAIL,'') EMAIL FROM WFP32_DOKUMENTE INNER JOIN ADR ON ADR.ID = ID_ADR WHERE WFP32_DOKUMENTE.ID = " & _strIDs(x)).Rows(0).Item(0)
            _outlookMail.To = _mailRecipient
            _outlookMail.Subject = If(GetSetting("SEPA_MAIL_BETREFF", "TEXT"), "").ToString
            ' RTFBody takes bytes, so the stored setting text is encoded as UTF-8; a missing
            ' setting gives an empty subject or body.
            _outlookMail.RTFBody = System.Text.Encoding.UTF8.GetBytes(If(GetSetting("SEPA_MAIL_INHALT", "TEXT"), "").ToString)

            readSqlData = C_Data.Table("SELECT ISNULL(DOC_DIRECTORY,'') DOC_DIRECTORY,ISNULL(DOC_FILENAME,'') DOC_FILENAME,CONCAT(GETDATE(),ISNULL(DOC_NUMMER,'_TMP')) DOC_NUMMER,DOKUMENT_FILE,XRECH_FILENAME,XRECH_DIRECTORY FROM WFP32_DOKUMENTE WHERE ID = " & _strIDs(x))
            _filePath = readSqlData.Rows(0)("DOC_DIRECTORY").ToString() & readSqlData.Rows(0)("DOC_FILENAME").ToString()

            Try
                ' Prefers the file at directory plus filename; if it is absent but stored document
                ' content exists, that content is written into the PDF export folder under the
                ' same filename and the copy is attached.
                If System.IO.File.Exists(_filePath) Then
                    _outlookMail.Attachments.Add(_filePath)
                ElseIf Not IsDBNull(readSqlData.Rows(0)("DOKUMENT_FILE")) Then
                    Dim _tmpFile As String = Path.Combine(GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD"), readSqlData.Rows(0)("DOC_FILENAME").ToString())
                    File.WriteAllBytes(_tmpFile, readSqlData.Rows(0)("DOKUMENT_FILE"))
                    _outlookMail.Attachments.Add(_tmpFile)
                End If

                _filePath = readSqlData.Rows(0)("XRECH_DIRECTORY").ToString() & readSqlData.Rows(0)("XRECH_FILENAME").ToString()

                If System.IO.File.Exists(_filePath) Then
                    _outlookMail.Attachments.Add(_filePath)
                End If

                ' A mail without any attachment counts as failed and is neither sent nor shown;
                ' the throw routes it into the Catch.
                If _outlookMail.Attachments.Count < 1 Then Throw New Exception()

                ' An empty recipient forces the modal display so the user can enter an address
                ' instead of sending an unaddressed mail.
                If isPreview Or _mailRecipient = "" Then
                    _outlookMail.Display(True)
                Else
                    _outlookMail.Send()
                End If
            Catch ex As Exception
                errorCount += 1
                _idList.Add(_strIDs(x))
            End Try
        Next

        If errorCount > 0 Then
            C_MssgBox.ucMssgBox("Es wurden " & _strIDs.Length - errorCount & "/" & _strIDs.Length & " Mails verarbeitet! </br>Alle fehlgeschlagenen Einträge sind nun selektiert und Sie können den</br>PDF-Export oder die XRechnung anstoßen, um danach die weiteren E-Mails auszusenden!", vbInformation, "", "")
            ' The selection is cleared, then each failed ID is looked up among the data rows and
            ' selected; Exit For stops at the first match.
            gvJournal.ClearSelection()

            For i = 0 To _idList.Count - 1
                For j = 0 To gvJournal.RowCount - 1
                    If gvJournal.IsDataRow(j) Then
                        Dim _id As Object = gvJournal.GetRowCellValue(j, "ID")

                        If _id IsNot Nothing AndAlso _id.ToString() = _idList(i).ToString() Then
                            gvJournal.SelectRow(j)
                            Exit For
                        End If
                    End If
                Next
            Next

        Else
            C_MssgBox.ucMssgBox("Es wurden " & _strIDs.Length - errorCount & "/" & _strIDs.Length & " Mails verarbeitet!", vbInformation, "", "")
        End If

        lblStatus.Visible = False
        prgBar.Visible = False
    End Sub

    ''' <summary>
    ''' Opens the report layout named in bbiPreview.Tag in the designer. A tag pointing to a missing
    ''' file ends silently, while an empty tag leaves the path Nothing, so File.Exists is false and
    ''' a message appears.
    ''' </summary>
    Private Sub btnDesignReport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnDesignReport.ItemClick
        Dim reportPath As String = Nothing

        If bbiPreview.Tag <> "" Then
            Dim reportFile As New FileInfo(bbiPreview.Tag)
            If reportFile.Exists Then
                reportPath = bbiPreview.Tag
            Else
                Return
            End If
        End If

        If File.Exists(reportPath) Then
            Dim report As New DevExpress.XtraReports.UI.XtraReport()
            report.LoadLayout(reportPath)

            Dim designer As New ReportDesignTool(report)
            designer.ShowDesigner()
        Else
            MessageBox.Show("Report konnte nicht gefunden werden.")
        End If
    End Sub

End Class
