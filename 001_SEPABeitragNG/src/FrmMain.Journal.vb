' Loads the contribution documents of one booking year into the journal grid. The year comes from
' deMonthYear, the contribution types from the nodes checked in tlRechJournal, and the association
' from the row selected in gvBMD. The type tree is built by refreshTV, and the date change, the
' toggle button and the export all reload the grid through RefreshGrid. Expanding a journal row
' calls Detail, which fetches the booking lines for that ID and checks them against the invoice
' header. EnableButtons switches between browse and edit mode and rereads the association setting
' that RefreshGrid filters on. InitReportsList lists the report templates from the program folder
' and passes the chosen path to the preview and export buttons.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGrid.Views.Grid
Imports System.IO

Imports MelriTo.C_Message
Imports MelriTo.C_Registry
Imports MelriTo.ucMssgBoxTyp
Imports CalbeTra
Imports WfpCommGlDx
Imports WfpDAL.C_Data
Imports MelriTo.C_MssgBox
Imports MelriTo.C_Position

Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars.Utils

Imports System.Data
Imports CalbeTra.C_mdi

Imports WfpOpenXMLCore.C_OpenXML
Imports N = WfpNGrep.C_NGrep
Imports NN = ObtaTro.C_NGrep
Imports System.Net.Mail
Imports DevExpress.DataAccess.OData
Imports DevExpress.Utils.Filtering.Internal
Imports Microsoft.VisualBasic.Logging
Imports DevExpress

Imports DevExpress.Data
Imports DevExpress.Data.Mask
Imports DevExpress.XtraBars
Imports MelriTo

Imports WfpDAL
Imports DevExpress.XtraReports.UI
Imports Microsoft.VisualBasic.FileIO



Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Rebuilds gcJournal from the database and then tries to refocus the row whose ID equals
    ''' MainID. A MainID of 0 means no row is refocused. Nothing loads unless a tree node is focused
    ''' and a row is selected in gvBMD.
    ''' </summary>
    Private Sub RefreshGrid(ByVal MainID As Integer)
        If tlRechJournal.FocusedNode IsNot Nothing Then
            Dim lngId_Row As Integer
            Dim lngId_Mainfocused As Integer
            Dim strsql As String
            ' Starts with "0," so the IN list stays valid SQL when no type is checked. With nodes
            ' tagged 3 and 5 checked, the loop gives "0,3,5," and the trailing comma is cut to
            ' "0,3,5".
            Dim anum As String = "0,"
            Dim checkedNodes As List(Of TreeListNode) = tlRechJournal.GetAllCheckedNodes()
            For Each node As TreeListNode In checkedNodes
                ' Only level 1 and deeper nodes carry type IDs in their Tag. The level 0 root has
                ' a text tag, so it is skipped.
                If node.Level > 0 Then anum = (anum & node.Tag & ",")
            Next
            ' The grid is unbound before the query runs, so if no row is selected in gvBMD it is
            ' left empty rather than showing the previous data.
            gcJournal.DataSource = Nothing
            gcJournal.ForceInitialize()
            anum = anum.Substring(0, anum.Length - 1)
            Try
                ' Reading the first selected row throws when nothing is selected in gvBMD. The
                ' Catch then turns that into 0, which skips the whole reload.
                lngId_Mainfocused = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows()(0), "ID")


            Catch ex As Exception
                lngId_Mainfocused = 0
            End Try
            If lngId_Mainfocused > 0 Then
                strsql = "select WFP32_DOKUMENTE.ID,  " & vbCrLf
                strsql = strsql & "                        ADR.ID as ID_ADR, " & vbCrLf
                strsql = strsql & "                    CASE WHEN ADR.IST_BANKEINZUG_BEITRAG = 1 then 'BANKEINZUG' WHEN ADR.IST_RECHNUNG_BEITRAG = 1 THEN 'RECHNUNG' ELSE 'keine Angabe' end as ZAHLART, " & vbCrLf
                strsql = strsql & "                    CASE WHEN ADR.IST_RECHNUNG_BEITRAG = 1 THEN 'Ja' ELSE 'Nein' end as BELEG," & vbCrLf
                strsql = strsql & "                    WFP32_DOKUMENTE.BEMERKUNG, " & vbCrLf
                strsql = strsql & "                    ADR_FBG.KURZBEZEICHNUNG as FBG, " & vbCrLf
                strsql = strsql & "                    cast(WFP32_DOKUMENTE.DATUM as date) As [DATUM BELEG], " & vbCrLf
                ' An empty document number becomes '0' so that ConvertColumnToInteger can still
                ' turn the column into integers.
                strsql = strsql & "                    case when WFP32_DOKUMENTE.DOC_NUMMER = '' then '0' else WFP32_DOKUMENTE.DOC_NUMMER end as [BELEG NR], " & vbCrLf
                strsql = strsql & "                    cast(WFP32_DOKUMENTE.BUCHUNGSJAHR as numeric(4,0)) JAHR, " & vbCrLf
                ' Prefers the mandate number of the chosen bank row and falls back to the address
                ' number when there is no bank row.
                strsql = strsql & "                    ISNULL(ADR_BANK.MANDAT_NR,ADR.NUMMER) as NUMMER, " & vbCrLf
                strsql = strsql & "                    ADR.VORNAME, ADR.NAME, ADR.STRASSE, ADR.PLZ, ADR.ORT, ADR.KURZBEZEICHNUNG, ADR.FIRMA, ADR.NAMENSZUSATZ," & vbCrLf
                strsql = strsql & "                    WFP32_DOKUMENTE.HEKTAR as HEKTAR," & vbCrLf
                strsql = strsql & "                    T_MITGLIEDSART.LANG as MITGLIEDSART," & vbCrLf
                strsql = strsql & "                    ADR_WB.DATUM_EINTRITT as EINTRITT, " & vbCrLf
                strsql = strsql & "                    ADR_WB.DATUM_AUSTRITT as AUSTRITT, " & vbCrLf
                strsql = strsql & "                    ISNULL(ADR_BANK.IBAN,'NOTPROVIDED') as IBAN, " & vbCrLf
                strsql = strsql & "                    ISNULL(ADR_BANK.BIC,'NOTPROVIDED') BIC ," & vbCrLf
                ' When no account holder is stored, it is built from company, name, first name and
                ' suffix. Each part is followed by a space only when it is not null.
                strsql = strsql & "                    isnull(KONTOINHABER,CONCAT(isnull(ADR.Firma + ' ', ''), isnull(ADR.Name + ' ', ''),isnull(ADR.Vorname + ' ', ''), isnull(ADR.NAMENSZUSATZ, '') )) as KONTOINHABER," & vbCrLf
                strsql = strsql & "                    ZAHLBETRAG, " & vbCrLf
                strsql = strsql & "                    WFP32_DOKUMENTE.MWST_PROZENT as MWST," & vbCrLf
                strsql = strsql & "                    WFP32_DOKUMENTE.DATUM_FALLIG as FAELLIG," & vbCrLf
                strsql = strsql & "                     WFP32_DOKUMENTE.ZAHLDATUM " & vbCr
                strsql = strsql & " From WFP32_DOKUMENTE " & vbCr
                strsql = strsql & " inner join ADR on WFP32_DOKUMENTE.ID_ADR = ADR.ID " & vbCr
                ' Only addresses in the forest-owner category take part. The category is the first
                ' permitted T_KAT_ADRESS row of type WALDB.
                strsql = strsql & "  inner join ADR_KAT on ADR_KAT.ID_ADR = ADR.ID and ADR_KAT.ID_T_KAT_ADRESS = (select top 1 ID from T_KAT_ADRESS where IST_WALDBESITZER = 1 and UNZULASSIG = 0 and TYP = 'WALDB')  " & vbCrLf
                ' Picks one bank row per address that is permitted and valid today. An open-ended
                ' DAT_BIS counts as today. Accounts flagged for fees come first, then invoice,
                ' then credit. With no match the IBAN and BIC fields read NOTPROVIDED.
                strsql = strsql & "                    outer apply (select top 1 ab.ID, ab.MANDAT_NR, ab.IBAN, ISNULL(T_BLZ.BIC,'NOTPROVIDED') as BIC, KONTOINHABER from ADR_BANK ab left join T_BLZ on ab.ID_T_BLZ = T_BLZ.ID" & vbCrLf
                strsql = strsql & vbTab & vbTab & vbTab & "            where ab.ID_ADR = ADR.ID and ab.UNZULASSIG = 0 and cast(getdate() as date) between ab.DAT_VON and isnull(ab.DAT_BIS,cast(getdate() as date)) " & vbCrLf
                strsql = strsql & vbTab & vbTab & vbTab & "             order by ab.BEITRAEGE desc, ab.RECHNUNG desc, ab.GUTSCHRIFT desc) as ADR_BANK " & vbCrLf
                strsql = strsql & "                 left join ADR_WB on ADR_WB.ID_ADR = ADR.ID " & vbCrLf
                strsql = strsql & "                 left join ADR as ADR_FBG on ADR_FBG.ID = ADR_WB.ID_ADR_WBFBG" & vbCrLf
                strsql = strsql & "                 Left join T_MITGLIEDSART on ADR_WB.ID_T_MITGLIEDSART = T_MITGLIEDSART.ID " & vbCr
                ' Documents are matched to contribution types by the long type name, restricted to
                ' the checked type IDs in anum.
                strsql = strsql & " inner join T_BEITRAGTYP on WFP32_DOKUMENTE.ART = T_BEITRAGTYP.LANG and T_BEITRAGTYP.ID in (" & anum & ")" & vbCr
                ' The association filter applies only when bolFBGZuordnungVorhanden is set.
                ' Addresses with no association compare as 0.
                strsql = strsql & " where ADR.UNZULASSIG = 0  " & IIf(bolFBGZuordnungVorhanden, " AND ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & lngId_Mainfocused, " ") & " " & vbCrLf
                strsql = strsql & "                        AND WFP32_DOKUMENTE.BUCHUNGSJAHR = " & deMonthYear.DateTime.Year & " " & vbCrLf
                strsql = strsql & "                        " & strWhereALCFilter & vbCr
                ' Sorts numerically by address number, so ADR.NUMMER must hold only digits for the
                ' query to succeed.
                strsql = strsql & " order by cast(ADR.NUMMER as numeric(15)),  CASE WHEN ADR.IST_BANKEINZUG_BEITRAG = 1 then 'BANKEINZUG' ELSE 'RECHNUNG' end "


                Dim dt As DataTable = Table(strsql)
                dt.TableName = "M"
                Dim DS As New DataSet
                DS.Tables.Add(dt)
                ' Turns the text document numbers into integers, so the grid sorts them
                ' numerically: 10 after 9, not after 1.
                ConvertColumnToInteger(dt, "BELEG NR")
                gcJournal.DataSource = dt

                ' Sets each column from its field name. The IDs are hidden, AUSWAHL becomes an
                ' editable checkbox, and every other column is read-only with its field name as
                ' the caption.
                With gvJournal
                    For i = 0 To .Columns.Count - 1
                        Select Case .Columns.Item(i).FieldName
                            Case "AUSWAHL"
                                .Columns.Item(i).OptionsColumn.AllowMove = False
                                .Columns.Item(i).OptionsColumn.AllowGroup = DefaultBoolean.False
                                .Columns.Item(i).OptionsColumn.AllowSort = DefaultBoolean.False
                                .Columns.Item(i).OptionsColumn.AllowShowHide = False
                                .Columns.Item(i).OptionsColumn.AllowEdit = True
                                ' The checkbox editor is built from the .NET type of a SQL bit
                                ' value, which is Boolean.
                                .Columns.Item(i).ColumnEdit = C_GridDX.FormatColChc(Table("Select CAST(0 As bit)").Columns(0).DataType)
                                .Columns.Item(i).Caption = .Columns.Item(i).FieldName
                            Case "ID", "ID_ADR"
                                .Columns.Item(i).Visible = False
                            Case "ERSTELLUNGSDATUM"
                                .Columns.Item(i).ColumnEdit = C_GridDX.FormatColDateTime
                                .Columns.Item(i).OptionsColumn.AllowEdit = False

                            Case Else
                                .Columns.Item(i).OptionsColumn.AllowEdit = False
                                .Columns.Item(i).Caption = .Columns.Item(i).FieldName
                        End Select
                    Next
                End With
                gvJournal.ClearGrouping()
                gcJournal.ForceInitialize()
                gvJournal.OptionsView.ShowFooter = True
                ' The view as a whole stays editable so that the AUSWAHL checkbox can be changed.
                ' All other columns were locked above.
                gvJournal.OptionsBehavior.Editable = True
                gvJournal.OptionsView.ColumnAutoWidth = False
                If gvJournal.Columns("ZAHLBETRAG").SummaryItem.SummaryType Then
                    gvJournal.Columns("ZAHLBETRAG").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
                    gvJournal.Columns("ZAHLBETRAG").SummaryItem.DisplayFormat = "Summe {0:n2}"
                End If
                If MainID <> 0 Then
                    ' Searches from row handle 0 for the ID shown as MainID. A miss returns
                    ' Integer.MinValue, and then the focus is left where it is.
                    lngId_Row = gvJournal.LocateByDisplayText(lngId_Row, gvJournal.Columns("ID"), MainID)
                    If lngId_Row <> Integer.MinValue Then
                        gvJournal.FocusedRowHandle = lngId_Row
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retypes a text column as Integer in place, keeping its position and name. The column is left
    ''' untouched if it is absent or if any value that is not blank fails to parse.
    ''' </summary>
    Private Sub ConvertColumnToInteger(dt As DataTable, columnName As String)
        If Not dt.Columns.Contains(columnName) Then Return

        ' Prüfen ob alle nicht-leeren Werte Integer sind
        For Each row As DataRow In dt.Rows
            ' Null and blank values are allowed and later become DBNull. Values such as "12" and "
            ' 7 " pass. A single "12a" stops the conversion and leaves the column as it is.
            If Not row.IsNull(columnName) Then
                Dim val As String = row(columnName).ToString().Trim()
                If val <> "" Then
                    Dim i As Integer
                    If Not Integer.TryParse(val, i) Then
                        Exit Sub
                    End If
                End If
            End If
        Next

        Dim idx As Integer = dt.Columns(columnName).Ordinal
        ' A temporary name is needed because a DataTable cannot hold two columns with the same
        ' name at once.
        Dim newCol As New DataColumn(columnName & "_TMP", GetType(Integer))
        dt.Columns.Add(newCol)

        For Each row As DataRow In dt.Rows
            If row.IsNull(columnName) OrElse row(columnName).ToString().Trim() = "" Then
                row(newCol) = DBNull.Value
            Else
                row(newCol) = CInt(row(columnName))
            End If
        Next

        ' Inserting at the old position shifts the original column one place to the right.
        ' Removing it then leaves the new column exactly where the old one was, before it takes
        ' over the name.
        newCol.SetOrdinal(idx)
        dt.Columns.Remove(columnName)
        newCol.ColumnName = columnName
    End Sub

    ''' <summary>
    ''' Returns the type ID for the focused tree node. A level 1 node gives its own Tag, and a level
    ''' 2 node gives its parent's Tag. The root, deeper nodes or no focus give 0. The Tag must hold
    ''' a numeric string.
    ''' </summary>
    Private Function GetNodeKatAdr() As Integer

        If tlRechJournal.FocusedNode Is Nothing Then
            Return 0
        ElseIf tlRechJournal.FocusedNode.Level = 1 Then
            Return CInt(tlRechJournal.FocusedNode.Tag)
        ElseIf tlRechJournal.FocusedNode.Level = 2 Then
            Return CInt(tlRechJournal.FocusedNode.ParentNode.Tag)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Reads the outgoing-invoice flag of an address category. An unknown ID, with no row, counts
    ''' as False.
    ''' </summary>
    Private Function IstAusgangsrechnung(ID_T_KAT_ADRESS As Integer) As Boolean
        Dim dt As New DataTable
        dt = Table(String.Format("Select tka.IST_AUSGANGSRECHNUNG FROM dbo.T_KAT_ADRESS tka WHERE tka.ID = {0}", ID_T_KAT_ADRESS))

        If dt.Rows.Count <> 0 Then
            If CBool(dt.Rows(0)(0)) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Sub F_Rech_journal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The journal grid layout is passed to SaveFormDX before the form is signed off from the
        ' MDI handling.
        SaveFormDX(Me, {gcJournal})
        MDIFormClose(Me.Handle, False, 0)

    End Sub

    Private Sub bbiClose_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiClose.ItemClick
        Me.Close()

    End Sub

    Private Sub bbiPrintPreview_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPrintPreview.ItemClick
        C_PrintXtra.DruckPreview(gcJournal, Me.Text, 1)
    End Sub

    Private Sub bbiAuswahl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAuswahl.ItemClick
        ' An empty date shows an error naming the period field, and nothing is selected.
        If deMonthYear.Text = "" Then
            Meldung("FE-GL-42{" & lcMonatszeitraum.Text & "}", ucCritical, "", "")
            Exit Sub
        End If
        Dim intcount As Integer = 0
        ' Commits any pending cell edit first, so the loop does not overwrite a value that has not
        ' been saved yet.
        gvJournal.UpdateCurrentRow()
        ' Ticks AUSWAHL in every row of the view and selects it too. The count shown in the
        ' message therefore equals RowCount.
        For i As Integer = 0 To gvJournal.RowCount - 1
            gvJournal.SetRowCellValue(i, "AUSWAHL", True)
            gvJournal.SelectRow(i)
            intcount = intcount + 1
        Next
        Meldung("In-G1-03{" & intcount & "}", ucInformation, "", "")
    End Sub

    Private Sub tlRechJournal_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles tlRechJournal.FocusedNodeChanged

    End Sub

    ''' <summary>
    ''' Switches the caption between two localized strings and reloads the grid, trying to keep the
    ''' focused document. With no focused row the ID is 0, so nothing is refocused.
    ''' </summary>
    Private Sub btsiBelege_CheckedChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles btsiCoreUbergeleitet.CheckedChanged

        If btsiCoreUbergeleitet.Checked = True Then
            btsiCoreUbergeleitet.Caption = ColString.Item("1492")
        Else
            btsiCoreUbergeleitet.Caption = ColString.Item("1493")
        End If
        Dim lngMainid As Integer
        If IsNothing(gvJournal) = False Then
            lngMainid = gvJournal.GetFocusedRowCellValue("ID")
        Else
            lngMainid = gvJournal.GetFocusedRowCellValue("ID")
        End If

        RefreshGrid(lngMainid)
    End Sub

    Private Sub gcJournal_FocusedViewChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.ViewFocusEventArgs) Handles gcJournal.FocusedViewChanged

        ' Master-detail child views open here. These are made read-only and cannot be grouped,
        ' while the journal view itself keeps its own settings.
        If Not (e.View Is Nothing Or e.View Is gvJournal) Then

            CType(e.View, GridView).OptionsBehavior.Editable = False
            CType(e.View, GridView).OptionsView.ShowGroupPanel = False
            CType(e.View, GridView).OptionsCustomization.AllowGroup = False

        End If
    End Sub

    ''' <summary>
    ''' A new year always reloads with no row to refocus.
    ''' </summary>
    Private Sub deMonthYear_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles deMonthYear.EditValueChanged
        gvJournal.Focus()
        RefreshGrid(0)
    End Sub

    Private Sub gvJournal_MasterRowEmpty(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowEmptyEventArgs) Handles gvJournal.MasterRowEmpty
        ' Reports every journal row as having details, so each row gets an expand button. The
        ' detail data is only fetched when the row is actually expanded.
        e.IsEmpty = False
    End Sub

    Private Sub gvJournal_MasterRowGetChildList(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.MasterRowGetChildListEventArgs) Handles gvJournal.MasterRowGetChildList
        ' Loads the detail with kontrolle 1 and with messages on, so problems show up when the
        ' user opens a row.
        Dim ID_RechKopf As Integer = gvJournal.GetRowCellValue(e.RowHandle, "ID")
        e.ChildList = New DataView(Detail(ID_RechKopf, 1, False))
    End Sub

    ''' <summary>
    ''' Fetches the booking lines of one document through the stored procedure and caches them in
    ''' colDetail under the ID as a string. It then checks them against the invoice header. The
    ''' table is returned whether or not a check fails. At most one message is shown per call,
    ''' because every failing branch ends the loop.
    ''' </summary>
    Private Function Detail(ByVal ID_rech_Kopf As Integer, Optional ByVal kontrolle As Integer = 0, Optional ByVal supressMsg As Boolean = False) As DataTable
        Table("Select Case When rk.DATUM_STORNO Is Not NULL And rk.FIBUEXPORTDATUM Is NULL Then 1 Else 0 End As EXPORT, rk.NUMMER As RE_NUMMER FROM dbo.RECH_KOPF rk WHERE rk.ID = 0" & ID_rech_Kopf)

        ' colDetail is cleared on every call, so it only ever holds the table for the current ID.
        colDetail.Clear()
        colDetail.Add(Table("cust_wfp_FIBU_ADDISON_Buchungsdatei", {ParBindInt32("ID_Rechkopf", ID_rech_Kopf), ParBindInt32("kontrolle", kontrolle)}), ID_rech_Kopf.ToString, 1)
        Dim dtDetailBuchung As DataTable = CType(colDetail.Item(ID_rech_Kopf.ToString), DataTable)
        Dim dtReChKopfIstAusgang As DataTable = CType(colDetail.Item(ID_rech_Kopf.ToString), DataTable)
        If dtDetailBuchung.Rows.Count >= 1 Then
            ' Computes the header totals with the sign set by the address category: +1 for
            ' outgoing invoices and -1 otherwise. AUSDRUCK_FEHLT is 1 when the header changed on
            ' or after the printed document date. STORNO_OHNE_EXPORT is 1 for a reversal with no
            ' accounting export.
            Dim dtPrf As DataTable = Table($"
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

            ' A fee document has no invoice header (RECH_KOPF) to check its lines against.
            For i As Integer = 0 To If(dtPrf.Rows.Count = 0, -1, dtDetailBuchung.Rows.Count - 1)
                ' Both header flags come from row 0 of dtPrf, so a fault there ends the check on
                ' the first booking line. The line number i only supplies the document number for
                ' the message.
                If dtPrf.Rows(0)("AUSDRUCK_FEHLT") = 1 Then
                    If supressMsg = False Then
                        MessageBox.Show("Beleg muss neu ausgedruckt werden (""Sperre"" Haken entfernen, danach ""Druck""): " & dtDetailBuchung.Rows(i)("beleg-nummer"))
                    End If
                    Exit For
                ElseIf dtPrf.Rows(0)("STORNO_OHNE_EXPORT") = 1 Then
                    If supressMsg = False Then
                        MessageBox.Show("Beleg wurde ohne Export storniert und kann nicht mehr übergeleitet werden: " & dtDetailBuchung.Rows(i)("beleg-nummer"))
                    End If
                    Exit For
                ElseIf IsDBNull(dtDetailBuchung.Rows(i)("konto")) Then
                    If supressMsg = False Then
                        MessageBox.Show("Buchungszeile nicht komplett (konto) bei Beleg:  " & dtDetailBuchung.Rows(i)("beleg-nummer"))
                    End If
                    Exit For
                ElseIf IsDBNull(dtDetailBuchung.Rows(i)("beleg-nummer")) Then
                    If supressMsg = False Then
                        MessageBox.Show("Buchungszeile nicht komplett (beleg-nummer) bei Beleg:  " & dtDetailBuchung.Rows(i)("beleg-nummer"))
                    End If
                    Exit For
                ElseIf IsDBNull(dtDetailBuchung.Rows(i)("betrag")) Then
                    If supressMsg = False Then
                        MessageBox.Show("Buchungszeile nicht komplett (betrag) bei Beleg:  " & dtDetailBuchung.Rows(i)("beleg-nummer"))
                    End If
                    Exit For
                End If
            Next
        End If
        Return CType(colDetail.Item(ID_rech_Kopf.ToString), DataTable)
    End Function

    Private Sub bbiUberleiten_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiUberleiten.ItemClick
        ExportBeitrag()
    End Sub


    ''' <summary>
    ''' Builds the export file name from the configured folder and the current time, then writes the
    ''' SEPA file and reloads the grid. With no folder configured, nothing happens.
    ''' </summary>
    Private Sub ExportBeitrag()

        Dim PfadPDF As String = GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")


        Dim pfad As String = GetPathFromSetting("SEPA_MGBEITRAG_EXPORT_PFAD")
        Dim Sicherungspfad As String = GetPathFromSetting("SEPA_MGBEITRAG_EXPORT_SICHERUNGS_PFAD")


        If pfad <> "" Then
            ' The log file name and the XML name are appended straight to the setting value, so
            ' the configured path must end with a folder separator.
            strPathLogFile = pfad & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "_Logdatei.txt"
            pfad = pfad & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "_BEITRAG.XML"

            ExportBeitragSEPA(pfad)
            RefreshGrid(0)
        End If

    End Sub


    ' Members found only in FrmMain.Journal.Old.vb, which is left out of the build.
#Region "Report"
    ''' <summary>
    ''' Fills the template menu with the Beitrag_*.repx files from the program folder.
    ''' Beitrag_Vorlage.repx is listed first when it exists. When no template exists at all, a
    ''' single placeholder with an empty path is added. Afterwards the default, or else the first
    ''' entry, is selected.
    ''' </summary>
    Private Sub InitReportsList()
        bsiRepTemplate.ItemLinks.Clear()

        Dim strPath As String
        Dim rTemplateDefault As String
        strPath = Application.StartupPath
        rTemplateDefault = IO.Path.Combine(Application.StartupPath, "Beitrag_Vorlage.repx")
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(strPath)
        Dim AllFiles As FileInfo() = dirInfo.GetFiles("Beitrag_*.repx")
        Dim bolExit As Boolean

        If rTemplateDefault = "" OrElse Not IO.File.Exists(rTemplateDefault) Then
            rTemplateDefault = ""
            If AllFiles.Count = 0 Then
                Dim item As New DevExpress.XtraBars.BarButtonItem(RibbonControl.Manager, "Def report name")
                item.Name = "bbiR_" & item.Caption
                item.Tag = ""
                AddHandler item.ItemClick, AddressOf RepTemplate_Changed
                bsiRepTemplate.AddItem(item)
            End If
        Else
            'Wenn die Def.-report in dem Starup path sich befindet
            'Dann füge es als erstes hinzu

            Dim def_item As New DevExpress.XtraBars.BarButtonItem(RibbonControl.Manager, IO.Path.GetFileNameWithoutExtension(rTemplateDefault))
            def_item.Name = "bbiR_" & def_item.Caption
            def_item.Tag = rTemplateDefault
            AddHandler def_item.ItemClick, AddressOf RepTemplate_Changed
            bsiRepTemplate.AddItem(def_item)
        End If

        ' Beitrag_Vorlage.repx also matches the file pattern. Comparing full paths keeps it from
        ' being listed twice.
        For Each f In AllFiles
            If rTemplateDefault <> f.FullName Then
                Dim item As DevExpress.XtraBars.BarItem
                item = New DevExpress.XtraBars.BarButtonItem(RibbonControl.Manager, IO.Path.GetFileNameWithoutExtension(f.FullName))
                item.Name = "bbiR_" & item.Caption
                item.Tag = f.FullName
                AddHandler item.ItemClick, AddressOf RepTemplate_Changed
                bsiRepTemplate.AddItem(item)
            End If
        Next

        If rTemplateDefault <> "" Then
            For c As Integer = 0 To bsiRepTemplate.ItemLinks.Count - 1
                If bsiRepTemplate.ItemLinks(c).Item.Tag = rTemplateDefault Then
                    RepTemplate_Changed(bsiRepTemplate.ItemLinks(c), Nothing)
                    bolExit = True
                    Exit For
                End If
            Next
        End If

        If Not bolExit And bsiRepTemplate.ItemLinks.Count > 0 Then
            RepTemplate_Changed(bsiRepTemplate.ItemLinks(0), Nothing)
        End If
        ' With only one template there is nothing to choose, so the menu is hidden. For example,
        ' the default plus two more files gives three entries and shows the menu.
        bsiRepTemplate.Visibility = If(bsiRepTemplate.ItemLinks.Count > 1, BarItemVisibility.Always, BarItemVisibility.Never)
    End Sub

    Private Sub InitExportTypes()
        Return
    End Sub

    ''' <summary>
    ''' Copies the chosen template's caption, path and name into the menu, and its path into the
    ''' preview and export buttons. When called directly, e is Nothing and sender is the item link,
    ''' whose Item is read late-bound.
    ''' </summary>
    Private Sub RepTemplate_Changed(sender As Object, e As ItemClickEventArgs)
        If e Is Nothing Then
            bsiRepTemplate.Caption = sender.Item.Caption
            bsiRepTemplate.Tag = sender.Item.Tag
            bsiRepTemplate.Name = sender.Item.Name
        Else
            bsiRepTemplate.Caption = e.Item.Caption
            bsiRepTemplate.Tag = e.Item.Tag
            bsiRepTemplate.Name = e.Item.Name
        End If
        bbiPreview.Tag = bsiRepTemplate.Tag
        bbiExport.Tag = bsiRepTemplate.Tag
    End Sub
#End Region

    ''' <summary>
    ''' Value True is browse mode, with navigation, export and close enabled. False is edit mode,
    ''' where gvBMD and the client fields become editable and only save and cancel stay usable.
    ''' </summary>
    Private Sub EnableButtons(ByVal Value As Boolean)
        gvBMD.OptionsBehavior.Editable = Not Value
        bbiBearbeiten.Enabled = Value
        bbiSpeichern.Enabled = Not Value
        bbiAbbrechen.Enabled = Not Value
        bbiUberleiten.Enabled = Value
        rpgSpecialAktionen.Enabled = Value
        deMonthYear.Enabled = Value
        tlRechJournal.Enabled = Value
        bbiClose.Enabled = Value
        grpMandantInfo.Enabled = Not Value

#Region "SEPA Welvonia Copy"
        ' Rereads the setting each time the mode changes. RefreshGrid uses this flag to decide
        ' whether to filter by association.
        bolFBGZuordnungVorhanden = CBool(GetSetting("SEPA_FBG_ZUORDNUNG_VORHANDEN", "Number"))
#End Region
    End Sub

    ''' <summary>
    ''' Builds the type tree: one root with a text tag, and one child per permitted contribution
    ''' type ordered by LDNR. Each child carries the type ID as its tag, which RefreshGrid gathers
    ''' from the checked nodes. Visibility per node then comes from the user rights.
    ''' </summary>
    Private Sub refreshTV()

        Dim MainNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        Dim CatNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        Dim SubNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        Dim ParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing 'Das ist der "Root" Node, TreeList hat aber nur einen Parent Node ohne Eltern.

        MainNode = tlRechJournal.AppendNode(New Object() {ColString("25")}, ParentNode)
        MainNode.HasChildren = True
        MainNode.Tag = "Beiträge"

        Dim TempTab As DataTable = C_Data.Table("select LANG, ID, NUMMER from  T_BEITRAGTYP where UNZULASSIG = 0 ORDER BY LDNR")
        For i As Integer = 0 To TempTab.Rows.Count - 1
            CatNode = tlRechJournal.AppendNode(New Object() {TempTab.Rows(i)("LANG").ToString}, MainNode)
            CatNode.HasChildren = True
            CatNode.Tag = TempTab.Rows(i)("ID").ToString
            CatNode.HasChildren = False
        Next i
        TempTab = Nothing
        Dim t As DevExpress.XtraTreeList.Nodes.TreeListNodes

        t = tlRechJournal.Nodes
        treeviewRecursive(t)

        tlRechJournal.ExpandToLevel(0)
        tlRechJournal.OptionsView.RootCheckBoxStyle = DevExpress.XtraTreeList.NodeCheckBoxStyle.Radio
        tlRechJournal.OptionsView.CheckBoxStyle = DevExpress.XtraTreeList.DefaultNodeCheckBoxStyle.Check
        tlRechJournal.OptionsView.RootCheckBoxStyle = DevExpress.XtraTreeList.NodeCheckBoxStyle.Check
        tlRechJournal.Refresh()
    End Sub

    Private Sub refreshMandant(ByVal ID_ADR As Integer)

        Dim strSQL As String

        strSQL = ""
        ' TOP 1 with this ordering prefers the account flagged for fees, then invoice, then
        ' credit. The bank rows not permitted are left out in the join, so the address is still
        ' found when it has no permitted bank row, and then the bank fields come back empty.
        strSQL = "select TOP 1 isnull(VORNAME + ' ', '')  + isnull(name,'') as Name, " & vbCr _
            & " strasse, isnull(PLZ + ' ', '')   + isnull(ORT,'') as ORT, " & vbCr _
            & " ADR_BANK.GLAUBIGER_ID, " & vbCr _
            & " ADR_BANK.IBAN, " & vbCr _
            & " T_BLZ.KURZ as Bank, " & vbCr _
            & " T_BLZ.BIC " & vbCr _
            & " from adr  " & vbCr _
            & " left join ADR_BANK on adr.id = ADR_BANK.ID_ADR and ISNULL(ADR_BANK.UNZULASSIG,0) = 0 " & vbCr _
            & " Left Join T_BLZ on ADR_BANK.ID_T_BLZ = T_BLZ.ID " & vbCr _
            & " where adr.ID = " & ID_ADR & " " & vbCr _
            & " order by ADR_BANK.BEITRAEGE desc, ADR_BANK.RECHNUNG desc, ADR_BANK.GUTSCHRIFT desc "

        Dim TempTab As DataTable = C_Data.Table(strSQL)

        ' The query returns at most one row because of TOP 1. When the address is not found, the
        ' loop does not run and the text boxes keep their previous values.
        For i = 0 To TempTab.Rows.Count - 1
            Me.txtMandant.Text = TempTab.Rows(i)("Name").ToString
            Me.txtStrasse.Text = TempTab.Rows(i)("strasse").ToString
            Me.txtPLZOrt.Text = TempTab.Rows(i)("ORT").ToString
            Me.txtBank.Text = TempTab.Rows(i)("Bank").ToString
            Me.txtBIC.Text = TempTab.Rows(i)("BIC").ToString
            Me.txtIBAN.Text = TempTab.Rows(i)("IBAN").ToString
            Me.txtGlaubID.Text = TempTab.Rows(i)("GLAUBIGER_ID").ToString
        Next
        TempTab = Nothing

    End Sub

    ''' <summary>
    ''' Walks the tree depth first. Each node gets the default images and a visibility taken from
    ''' its Tag through C_Rights. The recursion continues only into nodes that have children.
    ''' </summary>
    Private Shared Sub treeviewRecursive(ByRef tnc As DevExpress.XtraTreeList.Nodes.TreeListNodes)
        For Each tn As DevExpress.XtraTreeList.Nodes.TreeListNode In tnc
            tn.ImageIndex = 0
            tn.SelectImageIndex = 1
            tn.Visible = True
            tn.Visible = C_Rights.IsNodeVisible(tn.Tag)
            If tn.Nodes.Count Then treeviewRecursive(tn.Nodes)
        Next
    End Sub

End Class
