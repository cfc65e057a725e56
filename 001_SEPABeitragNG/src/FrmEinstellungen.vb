' Edits the SEPA contribution-export settings for the current C_SharedData.ID_ACL and the VAT
' setup of the valid contribution types. Run loads the single cust_sepa_mgbeitrag row for that ACL
' (or global C_Optionen defaults when no row exists), fills a grid from T_BEITRAGTYP, and shows
' the form modally in read-only mode. The edit button unlocks the controls through
' EnableButtons(False). Saving first writes the settings row, then each grid row's BRUTTO and VAT
' back to T_BEITRAGTYP, and locks the form again. Run returns whether at least one save got past
' the settings update.
Imports DevExpress.XtraReports.UI
Imports MelriTo
Imports WfpCommGlDx
Imports WfpDAL
Public Class FrmEinstellungen

    ''' <summary>
    ''' Set to True only after the settings SQL succeeds; it never resets, so one successful save
    ''' makes Run return True even if the dialog stays open.
    ''' </summary>
    Private bolChange As Boolean = False

    Public Function Run() As Boolean

        ' The connection is checked before LoadData issues its first query.
        C_ConnStr.CheckConnection()

        ' Controls are filled before the saved form position is applied and the dialog is shown,
        ' so the user never sees empty fields.
        LoadData()

        C_Position.LoadFormDX(Me)

        ' ShowDialog blocks until the form closes, so the return below reflects every save made
        ' while it was open.
        Me.ShowDialog()

        Return bolChange
    End Function


    Private Sub LoadData()
        Dim dr As DataRowCollection
        Dim sql As String
        ' One settings row per ID_ACL is expected; the ACL id is concatenated directly into the
        ' statement.
        sql = "  SELECT 
                    SEPA_FBG_ZUORDNUNG_VORHANDEN,
	                SEPA_GEBUEHREN_ZUSAMMENFASSEN,
	                SEPA_MAILVERSAND_VERWENDEN,
	                SEPA_MGBEITRAG_EXPORT_PFAD,
	                SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD,
	                SEPA_MGBEITRAG_INKLUSIVE,
	                SEPA_MGBEITRAG_MWST_PROZENT,
	                SEPA_MGBEITRAG_PDF_EXPORT_PFAD,
	                SEPA_PDF_EINZEL_PRO_BELEG,
	                SEPA_PDF_IN_DB_SPEICHERN,
                    SEPA_MGBEITRAG_VERWENDUNGSZWECK,
                    SEPA_VERWENDUNGSZWECK_LADEN,
                    SEPA_MGBEITRAG_XRECH_EXPORT_PFAD,
                    SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN,
                    SEPA_MGBEITRAG_ENCODING
                    FROM cust_sepa_mgbeitrag where id_acl = " & C_SharedData.ID_ACL


        dr = C_Data.Table(sql).Rows

        ' Bit columns come back as "True"/"False" text, which Convert.ToBoolean parses; if several
        ' rows matched, the last one would win.
        For Each r As DataRow In dr
            ucpcSEPARechnungsbelege.Value = r("SEPA_MGBEITRAG_PDF_EXPORT_PFAD").ToString
            ucpcSEPAExportPfad.Value = r("SEPA_MGBEITRAG_EXPORT_PFAD").ToString
            ucpcSEPASicherungspfad.Value = r("SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD").ToString
            ucpcSEPAXRechnungPfad.Value = r("SEPA_MGBEITRAG_XRECH_EXPORT_PFAD").ToString
            chkPDFAutoVersand.Checked = Convert.ToBoolean(r("SEPA_MAILVERSAND_VERWENDEN").ToString)
            chkBrutto.Checked = Convert.ToBoolean(r("SEPA_MGBEITRAG_INKLUSIVE").ToString)
            txtMWST.EditValue = r("SEPA_MGBEITRAG_MWST_PROZENT").ToString
            chkFBGZuordnungVorhanden.Checked = Convert.ToBoolean(r("SEPA_FBG_ZUORDNUNG_VORHANDEN").ToString)
            chkEinzelPDF_proBeleg.Checked = Convert.ToBoolean(r("SEPA_PDF_EINZEL_PRO_BELEG").ToString)
            chkPDFInDBSpeichern.Checked = Convert.ToBoolean(r("SEPA_PDF_IN_DB_SPEICHERN").ToString)
            chkGebuehrenZusammenfassen.Checked = Convert.ToBoolean(r("SEPA_GEBUEHREN_ZUSAMMENFASSEN").ToString)
            chkVerwendungszweck.Checked = Convert.ToBoolean(r("SEPA_VERWENDUNGSZWECK_LADEN").ToString)
            chkDisableExportProtocol.Checked = Convert.ToBoolean(r("SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN").ToString)
            ' SelectedItem only takes effect when the stored text equals one of the combo's items.
            cmbEncoding.SelectedItem = r("SEPA_MGBEITRAG_ENCODING").ToString
        Next

        ' No row exists yet for this ACL, so the controls are seeded from global options; numeric
        ' flags count as checked when non-zero, e.g. 1 gives True and 0 gives False. The XRechnung
        ' path and the mail-dispatch box are not seeded here.
        If dr.Count < 1 Then
            ucpcSEPARechnungsbelege.Value = C_Optionen.GetText("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")
            ucpcSEPAExportPfad.Value = C_Optionen.GetText("SEPA_MGBEITRAG_EXPORT_PFAD")
            ucpcSEPASicherungspfad.Value = C_Optionen.GetText("SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD")
            chkBrutto.Checked = C_Optionen.GetNumber("SEPA_MGBEITRAG_INKLUSIVE") <> 0
            txtMWST.EditValue = C_Optionen.GetDouble("SEPA_MGBEITRAG_MWST_PROZENT")
            chkFBGZuordnungVorhanden.Checked = C_Optionen.GetNumber("SEPA_FBG_ZUORDNUNG_VORHANDEN") <> 0
            chkEinzelPDF_proBeleg.Checked = C_Optionen.GetNumber("SEPA_PDF_EINZEL_PRO_BELEG") <> 0
            chkPDFInDBSpeichern.Checked = C_Optionen.GetNumber("SEPA_PDF_IN_DB_SPEICHERN") <> 0
            chkGebuehrenZusammenfassen.Checked = C_Optionen.GetNumber("SEPA_GEBUEHREN_ZUSAMMENFASSEN") <> 0
            chkVerwendungszweck.Checked = True
            chkDisableExportProtocol.Checked = False
            cmbEncoding.SelectedItem = "UTF-8 mit BOM"
        End If

        ' The grid is loaded before EnableButtons runs, because that method sets edit options on
        ' the grid columns that RefreshGrid creates.
        Call RefreshGrid()

        Call EnableButtons(True)
    End Sub


    ''' <summary>
    ''' Lists the permitted contribution types with their VAT rate; the left join keeps types with
    ''' no T_MWST row (PROZENT stays empty), and ISNULL turns a missing BRUTTO into 0.
    ''' </summary>
    Private Sub RefreshGrid()

        Dim sql As String
        Dim dt As DataTable

        sql = "SELECT T_BEITRAGTYP.ID, T_BEITRAGTYP.LANG, ISNULL(T_BEITRAGTYP.BRUTTO,0) BRUTTO, T_MWST.PROZENT " &
            " from T_BEITRAGTYP left join T_MWST on T_BEITRAGTYP.ID_T_MWST = T_MWST.ID" &
            " WHERE T_BEITRAGTYP.UNZULASSIG = 0 order by T_BEITRAGTYP.ID "

        dt = C_Data.Table(sql)

        gcSteuer.DataSource = dt

        With gvSteuer
            Dim index As Integer
            ' Every column except PROZENT is marked disabled here; ID, and any column not named
            ' below, is also hidden and removed from the customization list.
            For index = 0 To .Columns.Count - 1
                ' Define unique captions for the columns
                If .Columns(index).FieldName <> "PROZENT" Then    ' fixed values
                    C_GridDX.ColumnDisabled(.Columns(index))
                End If

                Select Case .Columns(index).FieldName
                    Case "LANG"
                        .Columns(index).Caption = "Beitrag"
                    Case "BRUTTO"
                        .Columns(index).Caption = "Hinterlegte Beitr. sind inkl. Mwst"
                    Case "PROZENT"
                        .Columns(index).Caption = "MwSt. (%)"
                        .Columns(index).OptionsColumn.AllowShowHide = False
                        ' Shows the rate with two decimals, e.g. 19 appears as 19.00.
                        .Columns(index).ColumnEdit = C_GridDX.FormatColNum("##0.00")
                    Case Else
                        .Columns(index).Visible = False
                        .Columns(index).OptionsColumn.ShowInCustomizationForm = False
                End Select
            Next
        End With

        gvSteuer.ClearGrouping()
        gcSteuer.ForceInitialize()         'for diable groupring first column
        gvSteuer.OptionsSelection.EnableAppearanceFocusedCell = False      'disable color row focused and selected
        ' Widths are fitted after the captions are set, so the new captions are measured.
        gvSteuer.BestFitColumns()
    End Sub

    ''' <summary>
    ''' Saves in two phases: the settings row first, then the grid. If the first phase fails, the
    ''' second is skipped.
    ''' </summary>
    Private Sub bbiCoreSpeichern_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCoreSpeichern.ItemClick
        'speichern

        If String.IsNullOrWhiteSpace(Me.cmbEncoding.Text) Then
            MessageBox.Show("Ein Encoding muss gewählt sein!")
            Exit Sub
        End If

        Dim sql_Exists As String
        Dim sql_update As String

        ' Inserts an empty row for this ACL only when none exists, so the UPDATE below always
        ' finds a row; together they work as an upsert.
        sql_Exists = "INSERT INTO cust_sepa_mgbeitrag (id_acl) SELECT " & C_SharedData.ID_ACL & " WHERE NOT EXISTS (SELECT ID_ACL FROM cust_sepa_mgbeitrag WHERE ID_ACL = " & C_SharedData.ID_ACL & ")"

        ' Check boxes are written as 0/1 via Convert.ToInt32. Quotes in paths are doubled, e.g.
        ' O'Neil becomes O''Neil. The VAT decimal comma becomes a dot, e.g. "19,5" becomes 19.5.
        sql_update = "
                Update cust_sepa_mgbeitrag
                set SEPA_FBG_ZUORDNUNG_VORHANDEN = " & Convert.ToInt32(chkFBGZuordnungVorhanden.Checked) & ",
	                SEPA_GEBUEHREN_ZUSAMMENFASSEN = " & Convert.ToInt32(chkGebuehrenZusammenfassen.Checked) & ",
	                SEPA_MAILVERSAND_VERWENDEN = " & Convert.ToInt32(chkPDFAutoVersand.Checked) & ",
	                SEPA_MGBEITRAG_EXPORT_PFAD = '" & ucpcSEPAExportPfad.Value.Replace("'", "''") & "',
	                SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD = '" & ucpcSEPASicherungspfad.Value.Replace("'", "''") & "',
                    SEPA_MGBEITRAG_XRECH_EXPORT_PFAD = '" & ucpcSEPAXRechnungPfad.Value.Replace("'", "''") & "',
	                SEPA_MGBEITRAG_INKLUSIVE = " & Convert.ToInt32(chkBrutto.Checked) & ",
	                SEPA_MGBEITRAG_MWST_PROZENT = " & txtMWST.EditValue.ToString.Replace(",", ".") & ",
	                SEPA_MGBEITRAG_PDF_EXPORT_PFAD = '" & ucpcSEPARechnungsbelege.Value.Replace("'", "''") & "',
	                SEPA_PDF_EINZEL_PRO_BELEG = " & Convert.ToInt32(chkEinzelPDF_proBeleg.Checked) & ",
	                SEPA_PDF_IN_DB_SPEICHERN = " & Convert.ToInt32(chkPDFInDBSpeichern.Checked) & ",
	                SEPA_VERWENDUNGSZWECK_LADEN = " & Convert.ToInt32(chkVerwendungszweck.Checked) & ",
                    SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN = " & Convert.ToInt32(chkDisableExportProtocol.Checked) & ",
                    SEPA_MGBEITRAG_ENCODING = '" & Me.cmbEncoding.SelectedItem.ToString & "'
                        where id_acl = " & C_SharedData.ID_ACL
        ' If either statement throws, the message is shown and the form stays in edit mode with
        ' bolChange unchanged.
        Try
            Call C_Data.ExecuteSQL(sql_Exists)
            Call C_Data.ExecuteSQL(sql_update)
        Catch ex As Exception
            MessageBox.Show("Einstellungen konnten nicht erfolgreich gespeichert werden!")
            Exit Sub
        End Try

        ' The grid save runs outside the Try, after the settings are stored.
        SaveSteuer()

        Call EnableButtons(True)
        bolChange = True
    End Sub

    ''' <summary>
    ''' Writes every grid row's BRUTTO flag and VAT rate back to T_BEITRAGTYP, then reloads the
    ''' grid.
    ''' </summary>
    Private Sub SaveSteuer()
        Dim sql As String
        With gvSteuer
            ' CloseEditor commits a cell that is still being edited. Clearing the filter and
            ' search text makes DataRowCount cover all rows, not just the visible ones. DoEvents
            ' lets the grid apply these changes before the loop.
            .CloseEditor()
            .ClearColumnsFilter()
            .FindFilterText = ""
            Application.DoEvents()

            For i As Integer = 0 To (.DataRowCount - 1)
                Dim dr As DataRow = .GetDataRow(i)
                ' The rate is stored as a reference: the first permitted T_MWST row with that
                ' percent, ordered by LDNR, e.g. 19,00 is looked up as PROZENT = 19.00.
                sql =
                    "UPDATE T_BEITRAGTYP set BRUTTO = " & IIf(dr("BRUTTO") = True, "1", "0") & ", 
                    ID_T_MWST = (SELECT TOP 1 ID from T_MWST where UNZULASSIG = 0 and PROZENT = " & IIf(dr("PROZENT").ToString.Replace(",", ".") = "", "NULL", dr("PROZENT").ToString.Replace(",", ".")) & " order by LDNR) 
                    WHERE T_BEITRAGTYP.ID = 0" & dr("ID").ToString
                Call C_Data.ExecuteSQL(sql)
            Next

        End With
        ' The reload shows the rates as resolved from T_MWST after saving.
        RefreshGrid()
    End Sub

    Private Sub bbiCoreClose_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCoreClose.ItemClick
        Me.Close()
    End Sub

    Private Sub bbiCoreBearbeiten_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiCoreBearbeiten.ItemClick
        Call EnableButtons(False)
    End Sub

    ''' <summary>
    ''' True means view mode and False means edit mode; Bearbeiten and Speichern are always in
    ''' opposite states, so only one of them can be clicked.
    ''' </summary>
    Private Sub EnableButtons(Value As Boolean)

        bbiCoreBearbeiten.Enabled = Value
        bbiCoreSpeichern.Enabled = Not Value

        ucpcSEPARechnungsbelege.ValueEnabled = Not Value
        ucpcSEPAExportPfad.ValueEnabled = Not Value
        ucpcSEPASicherungspfad.ValueEnabled = Not Value
        ucpcSEPAXRechnungPfad.ValueEnabled = Not Value

        tbBeiträge.Enabled = Not Value
        grpControl.Enabled = Not Value
        grpFBG.Enabled = Not Value
        grpSEPAZusammenfassung.Enabled = Not Value
        grpPDFEinzeln.Enabled = Not Value
        grpAllgemeineSettings.Enabled = Not Value
        grpBeiträge.Enabled = Not Value

        gvSteuer.OptionsBehavior.Editable = Not Value
        ' Only BRUTTO and PROZENT are switched here; the other columns keep the disabled state set
        ' by RefreshGrid.
        For index = 0 To gvSteuer.Columns.Count - 1
            Select Case gvSteuer.Columns(index).FieldName
                Case "BRUTTO", "PROZENT"
                    gvSteuer.Columns(index).OptionsColumn.AllowEdit = Not Value
                    gvSteuer.Columns(index).OptionsColumn.AllowFocus = Not Value
                    gvSteuer.Columns(index).OptionsColumn.ReadOnly = Value
            End Select
        Next

    End Sub

    Private Sub FrmEinstellungen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub RibbonStatusBar_Click(sender As Object, e As EventArgs) Handles RibbonStatusBar.Click

    End Sub

    Private Sub CheckEdit1_CheckedChanged(sender As Object, e As EventArgs) Handles chkBrutto.CheckedChanged

    End Sub

    Private Sub GroupControl1_Paint(sender As Object, e As PaintEventArgs) Handles grpFBG.Paint

    End Sub

    Private Sub GroupControl1_Paint_1(sender As Object, e As PaintEventArgs) Handles grpBeiträge.Paint

    End Sub

    Private Sub GroupControl1_Paint_2(sender As Object, e As PaintEventArgs) Handles grpPDFEinzeln.Paint

    End Sub

    Private Sub chkGebuehrenZusammenfassen_CheckedChanged(sender As Object, e As EventArgs) Handles chkGebuehrenZusammenfassen.CheckedChanged


    End Sub

    ''' <summary>
    ''' Storing PDFs in the database is only offered when one PDF per receipt is produced;
    ''' unchecking the parent also clears the child. The handler also fires when LoadData sets the
    ''' parent box.
    ''' </summary>
    Private Sub chkEinzelPDF_proBeleg_CheckedChanged(sender As Object, e As EventArgs) Handles chkEinzelPDF_proBeleg.CheckedChanged
        If chkEinzelPDF_proBeleg.Checked Then
            chkPDFInDBSpeichern.Enabled = True
        Else
            chkPDFInDBSpeichern.Checked = False
            chkPDFInDBSpeichern.Enabled = False
        End If
    End Sub

    Private Sub RibbonControl_Click(sender As Object, e As EventArgs) Handles RibbonControl.Click

    End Sub

    Private Sub btnDesignExportProtocol_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles btnDesignExportProtocol.ItemClick

        ' The layout file is expected next to the executable.
        Dim reportPath As String = System.IO.Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")

        If System.IO.File.Exists(reportPath) Then
            Dim report As New XtraReport()
            report.LoadLayout(reportPath)
            Dim reportTool As New ReportDesignTool(report)
            ' The designer edits the layout loaded from that file.
            reportTool.ShowDesigner()
        Else
            MessageBox.Show("Report konnte nicht gefunden werden.")
        End If

    End Sub

    Private Sub bbiMailEditor_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiMailEditor.ItemClick

        ' The mail editor runs through its own Run method and is disposed as soon as Run returns.
        Dim frm As New FormMailEditor
        frm.Run()
        frm.Dispose()

    End Sub
End Class
