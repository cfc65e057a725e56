' Settings dialog for the SEPA membership-fee export: it loads stored options and a grid of
' contribution types into the controls, lets the user unlock them for editing, and writes
' everything back on save. Run prepares the data, restores the form position and shows the form
' modally. Save writes the options through C_Optionen and then one UPDATE per grid row.
' EnableButtons switches the form between a read-only view mode and an edit mode, and it must run
' again after each grid rebuild because RefreshGrid re-creates the column settings.
Imports DevExpress.XtraGrid.Views.Grid
Imports MelriTo
Imports WfpDAL
Imports CalbeTra
Imports WfpCommGlDx
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars
Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Utils.Menu
Imports System.IO.Directory


Public Class FrmEinstellungen

    ''' <summary>
    ''' Set to True by each save and never reset, so Run reports whether at least one save happened
    ''' while the dialog was open.
    ''' </summary>
    Dim bolChange As Boolean = False

    ''' <summary>
    ''' ShowDialog blocks until the form closes, so the return value reflects every save made in
    ''' that session.
    ''' </summary>
    Public Function Run() As Boolean
        Run = False

        Call LoadData()
        Call C_Position.LoadFormDX(Me)
        ShowDialog()

        Run = bolChange


    End Function

    Private Sub LoadData()

        ucpcSEPARechnungsbelege.Value = C_Optionen.GetText("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")
        ucpcSEPAExportPfad.Value = C_Optionen.GetText("SEPA_MGBEITRAG_EXPORT_PFAD")
        ucpcSEPASicherungspfad.Value = C_Optionen.GetText("SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD")
        chkBrutto.Checked = C_Optionen.GetNumber("SEPA_MGBEITRAG_INKLUSIVE")
        txtMWST.EditValue = C_Optionen.GetDouble("SEPA_MGBEITRAG_MWST_PROZENT")
        chkFBGZuordnungVorhanden.Checked = C_Optionen.GetNumber("SEPA_FBG_ZUORDNUNG_VORHANDEN")
        ' Setting this box fires its CheckedChanged handler, which may clear and disable the
        ' PDF-in-database box, so that box is loaded on the next line and keeps its stored value.
        chkEinzelPDF_proBeleg.Checked = C_Optionen.GetNumber("SEPA_PDF_EINZEL_PRO_BELEG")
        chkPDFInDBSpeichern.Checked = C_Optionen.GetNumber("SEPA_PDF_IN_DB_SPEICHERN")
        chkGebuehrenZusammenfassen.Checked = C_Optionen.GetNumber("SEPA_GEBUEHREN_ZUSAMMENFASSEN")

        Call RefreshGrid()

        ' Starts in view mode, with only the edit button enabled.
        Call EnableButtons(True)

    End Sub

    Private Sub RefreshGrid()

        ' ISNULL turns a missing BRUTTO into 0 for the check column, and the left join keeps
        ' contribution types that have no VAT entry, with an empty PROZENT.
        Dim strSQL As String = "SELECT T_BEITRAGTYP.ID, T_BEITRAGTYP.LANG, ISNULL(T_BEITRAGTYP.BRUTTO,0) BRUTTO, T_MWST.PROZENT  from T_BEITRAGTYP left join T_MWST on T_BEITRAGTYP.ID_T_MWST = T_MWST.ID" &
            " WHERE T_BEITRAGTYP.UNZULASSIG = 0 order by T_BEITRAGTYP.ID "

        gcSteuer.DataSource = C_Data.Table(strSQL)

        With gvSteuer
            For i As Integer = 0 To .Columns.Count - 1
                ' Every column except PROZENT is passed to ColumnDisabled, and EnableButtons later
                ' overrides the edit flags for BRUTTO and PROZENT.
                If .Columns.Item(i).FieldName <> "PROZENT" Then
                    C_GridDX.ColumnDisabled(.Columns(i))
                End If
                Select Case .Columns.Item(i).FieldName

                    Case "LANG"
                        .Columns.Item(i).Caption = "Beitrag"
                    Case "BRUTTO"
                        .Columns.Item(i).Caption = "Hinterlegte Beitr. sind inkl. Mwst"
                    Case "PROZENT"
                        .Columns.Item(i).Caption = "MwSt. (%)"
                        .Columns(i).OptionsColumn.AllowShowHide = False
                        .Columns(i).ColumnEdit = C_GridDX.FormatColNum("##0.00")
                    ' ID and any other returned field stay in the data row for saving but are
                    ' hidden and cannot be brought back through column customization.
                    Case Else
                        .Columns.Item(i).Visible = False
                        .Columns.Item(i).OptionsColumn.ShowInCustomizationForm = False
                End Select


            Next
        End With
        gvSteuer.ClearGrouping()
        gcSteuer.ForceInitialize()
        gvSteuer.OptionsSelection.EnableAppearanceFocusedCell = False

        gvSteuer.BestFitColumns()

    End Sub

    Private Sub bbiSpeichern_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSpeichern.ItemClick

        Call C_Optionen.SetText("SEPA_MGBEITRAG_PDF_EXPORT_PFAD", ucpcSEPARechnungsbelege.Value)
        Call C_Optionen.SetText("SEPA_MGBEITRAG_EXPORT_PFAD", ucpcSEPAExportPfad.Value)
        Call C_Optionen.SetText("SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD", ucpcSEPASicherungspfad.Value)
        Call C_Optionen.SetNumber("SEPA_MGBEITRAG_INKLUSIVE", chkBrutto.EditValue)
        Call C_Optionen.SetDouble("SEPA_MGBEITRAG_MWST_PROZENT", txtMWST.EditValue)
        Call C_Optionen.SetNumber("SEPA_FBG_ZUORDNUNG_VORHANDEN", chkFBGZuordnungVorhanden.Checked)
        Call C_Optionen.SetNumber("SEPA_GEBUEHREN_ZUSAMMENFASSEN", chkGebuehrenZusammenfassen.Checked)
        Call C_Optionen.SetNumber("SEPA_PDF_EINZEL_PRO_BELEG", chkEinzelPDF_proBeleg.Checked)
        Call C_Optionen.SetNumber("SEPA_PDF_IN_DB_SPEICHERN", chkPDFInDBSpeichern.Checked)

        ' Options are written before the grid rows, and SaveSteuer rebuilds the grid afterwards.
        Call SaveSteuer()

        ' Must follow SaveSteuer, because its RefreshGrid resets the column flags and this call
        ' returns the form to view mode.
        Call EnableButtons(True)

        bolChange = True

    End Sub

    Private Sub SaveSteuer()
        Dim strSQL As String
        ' CloseEditor commits a cell still being edited, and clearing the column and find filters
        ' makes DataRowCount cover every row instead of only the visible ones.
        gvSteuer.CloseEditor()
        gvSteuer.ClearColumnsFilter()
        gvSteuer.FindFilterText = ""
        Application.DoEvents()
        For i As Integer = 0 To gvSteuer.DataRowCount - 1
            With gvSteuer
                Dim myrow As DataRow = .GetDataRow(i)
                ' The percentage is rewritten with a dot decimal separator, for example 19,5
                ' becomes 19.5. An empty value gives PROZENT = NULL, which matches no row, so the
                ' subquery yields NULL and the VAT link is cleared. When several active VAT rows
                ' share a rate, the one with the lowest LDNR is used.
                strSQL = "UPDATE T_BEITRAGTYP set BRUTTO = " & IIf(myrow.Item("BRUTTO") = True, "1", "0") & ", 
                    ID_T_MWST = (SELECT TOP 1 ID from T_MWST where UNZULASSIG = 0 and PROZENT = " &
                     IIf(myrow.Item("PROZENT").ToString.Replace(",", ".") = "", "NULL", myrow.Item("PROZENT").ToString.Replace(",", ".")) & " order by LDNR) 
                    WHERE T_BEITRAGTYP.ID = 0" & myrow.Item("ID").ToString
                Call C_Data.ExecuteSQL(strSQL)
            End With
        Next
        ' Reloads the rows from the database so the grid shows the stored values, including the
        ' rate resolved through T_MWST.
        Call RefreshGrid()
    End Sub


    Private Sub bbiClose_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiClose.ItemClick
        Call Me.Close()
    End Sub

    Private Sub bbiBearbeiten_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiBearbeiten.ItemClick
        Call EnableButtons(False)
    End Sub

    ''' <summary>
    ''' True means view mode: edit button on, save off, inputs and groups locked. False means the
    ''' reverse. In the grid, only BRUTTO and PROZENT have their edit flags switched.
    ''' </summary>
    Private Sub EnableButtons(ByVal Value As Boolean)


        bbiBearbeiten.Enabled = Value
        bbiSpeichern.Enabled = Not Value

        ucpcSEPARechnungsbelege.ValueEnabled = Not Value
        ucpcSEPAExportPfad.ValueEnabled = Not Value
        ucpcSEPASicherungspfad.ValueEnabled = Not Value

        tbBeiträge.Enabled = Not Value
        grpControl.Enabled = Not Value
        grpFBG.Enabled = Not Value
        grpSEPAZusammenfassung.Enabled = Not Value
        grpPDFEinzeln.Enabled = Not Value
        grpBeiträge.Enabled = Not Value

        gvSteuer.OptionsBehavior.Editable = Not Value

        With gvSteuer

            For i As Integer = 0 To .Columns.Count - 1
                Select Case .Columns.Item(i).FieldName
                    Case "BRUTTO", "PROZENT"
                        .Columns(i).OptionsColumn.AllowEdit = Not Value
                        .Columns(i).OptionsColumn.AllowFocus = Not Value
                        .Columns(i).OptionsColumn.ReadOnly = Value
                    Case Else
                End Select
            Next
        End With


    End Sub

    Private Sub FrmEinstellungen_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub RibbonStatusBar_Click(sender As Object, e As EventArgs) Handles RibbonStatusBar.Click

    End Sub

    Private Sub CheckEdit1_CheckedChanged(sender As Object, e As EventArgs) Handles chkBrutto.CheckedChanged

    End Sub

    Private Sub GroupControl1_Paint(sender As Object, e As PaintEventArgs) Handles grpFBG.Paint

    End Sub

    Private Sub btnProtokollBerichtsdesign_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btnProtokollBerichtsdesign.ItemClick
        Dim reportPath As String = Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")

    End Sub

    Private Sub GroupControl1_Paint_1(sender As Object, e As PaintEventArgs) Handles grpBeiträge.Paint

    End Sub

    Private Sub GroupControl1_Paint_2(sender As Object, e As PaintEventArgs) Handles grpPDFEinzeln.Paint

    End Sub

    Private Sub chkGebuehrenZusammenfassen_CheckedChanged(sender As Object, e As EventArgs) Handles chkGebuehrenZusammenfassen.CheckedChanged

    End Sub

    ''' <summary>
    ''' The PDF-in-database option depends on separate PDFs per document. Unchecking the latter
    ''' clears and locks the former, so that combination cannot be saved.
    ''' </summary>
    Private Sub chkEinzelPDF_proBeleg_CheckedChanged(sender As Object, e As EventArgs) Handles chkEinzelPDF_proBeleg.CheckedChanged
        If chkEinzelPDF_proBeleg.Checked = True Then
            chkPDFInDBSpeichern.Enabled = True
        Else
            chkPDFInDBSpeichern.Checked = False
            chkPDFInDBSpeichern.Enabled = False
        End If
    End Sub
End Class
