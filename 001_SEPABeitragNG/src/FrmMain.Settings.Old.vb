' Shows addresses of one category in the gvBMD grid and manages its editing, with a header button
' that appends rows and a row button that removes them. It also copies tax details into a row when
' a tax code is picked, switches the form between edit and view mode, writes two CSV exports to a
' configured folder, and creates contribution entries for the checked nodes of the journal tree.
' Deleted row IDs are collected in alDel, which the Bearbeiten button renews at the start of each
' edit session. Saving commits the open editor, stores the purpose text, then runs the Abbrechen
' handler, which re-enables the buttons and reloads the grid.
Imports DevExpress.XtraEditors.Controls
Imports System.Text
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Drawing
Imports System.Windows.Forms.VisualStyles
Imports DevExpress.Skins
Imports MelriTo
Imports WfpCommGlDx
Imports WfpLoc
Imports WfpDAL
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Reloads gcBMD from the address query, configures each column by field name and then
    ''' refocuses the row whose ID equals SelID; passing 0 skips the refocus.
    ''' </summary>
    Private Sub RefreshGridBMD(ByVal SelID As Int32)
        Dim OCRow As Integer
        Dim strSQL As String
        Dim SplitButtonEdit As RepositoryItemButtonEdit
        ' Only addresses flagged as allowed and linked to the first category whose TYP matches
        ' 'WBFBG' are listed. strWhereALCFilter is spliced in before ORDER BY, so it must be empty
        ' or begin with AND.
        strSQL = "
        SELECT ADR.ID,
        NULL AS EDIT,
        ADR.NUMMER,
        ADR.KURZBEZEICHNUNG,
        ADR.STRASSE,
        ADR.PLZ,
        ADR.ORT
        FROM ADR
        inner join ADR_KAT on adr.id = ADR_KAT.ID_ADR
        WHERE adr.UNZULASSIG = 0 AND ADR_KAT.ID_T_KAT_ADRESS in (select top 1 id from t_kat_adress where t_kat_adress.TYP like 'WBFBG') 
           " & strWhereALCFilter & "
        order by ADR.NUMMER "
        ' Binding a new table regenerates the view's columns, so the column loop below must run
        ' after this assignment.
        gcBMD.DataSource = C_Data.Table(strSQL)

        With Me.gvBMD
            For i = 0 To .Columns.Count - 1
                .Columns(i).OptionsColumn.AllowMove = False
                .Columns(i).OptionsColumn.AllowShowHide = False
                .Columns(i).OptionsColumn.AllowMove = False
                ' The query yields ID, EDIT, NUMMER, KURZBEZEICHNUNG, STRASSE, PLZ and ORT. Those
                ' without their own case fall to Case Else and become read-only with the field
                ' name as caption. The other named cases take effect only when the view holds
                ' columns of those names.
                Select Case (.Columns(i).FieldName)
                    Case "ID"
                        .Columns(i).Visible = False
                    Case "EDIT"
                        .Columns(i).Visible = False
                        .Columns(i).OptionsColumn.AllowEdit = True
                        .Columns(i).OptionsColumn.AllowSort = DefaultBoolean.False
                        .Columns(i).OptionsFilter.AllowFilter = False
                        .Columns(i).Caption = " "
                        .Columns(i).Width = 25
                        .Columns(i).OptionsColumn.AllowSize = False
                        ' Each reload builds a fresh button editor and attaches DeleteRow to it,
                        ' so a click on a row's button removes that row.
                        SplitButtonEdit = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
                        SplitButtonEdit.Buttons(0).Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Right
                        SplitButtonEdit.TextEditStyle = TextEditStyles.DisableTextEditor
                        AddHandler SplitButtonEdit.ButtonClick, AddressOf DeleteRow
                        .Columns(i).ColumnEdit = SplitButtonEdit
                        .Columns(i).ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
                    Case "SACHKONTO_BMD"
                        .Columns(i).OptionsColumn.AllowEdit = True
                        .Columns(i).Caption = "Sachkonto BMD"
                        .Columns(i).ColumnEdit = C_GridDX.FormatColText(10)
                    Case "BEZEICHNUNG"
                        .Columns(i).OptionsColumn.AllowEdit = True
                        .Columns(i).Caption = "Bezeichnung"
                        .Columns(i).ColumnEdit = C_GridDX.FormatColText(200)
                    Case "IST_ARTIKEL"
                        .Columns(i).OptionsColumn.AllowEdit = True
                        .Columns(i).Caption = "Ist Artikel"
                        .Columns(i).ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
                    Case "ID_T_MWST"
                        .Columns(i).OptionsColumn.AllowEdit = True
                        .Columns(i).Caption = "Steuercode BMD"
                        .Columns(i).ColumnEdit = C_GridDX.FormatLookUpEdit(C_Data.Table("SELECT ID, STEUERCODE,NUMMER,PROZENT,LANG FROM T_MWST WHERE ISNULL(T_MWST.UNZULASSIG,0)=0 ORDER BY LDNR"))
                        ' Picking a tax code in this lookup raises Mwst, which fills the matching
                        ' tax fields of the focused row.
                        AddHandler DirectCast(.Columns(i).ColumnEdit, RepositoryItemLookUpEdit).EditValueChanged, AddressOf Mwst
                    Case Else
                        .Columns(i).BestFit()
                        .Columns(i).OptionsColumn.AllowEdit = False
                        .Columns(i).Caption = .Columns(i).FieldName
                End Select
            Next
        End With

        Me.gvBMD.ClearGrouping()
        Me.gcBMD.ForceInitialize()

        Me.gvBMD.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvBMD.OptionsView.ShowFooter = False
        Me.gvBMD.OptionsView.ShowGroupPanel = False

        Me.gvBMD.OptionsBehavior.Editable = True

        If SelID <> 0 Then
            ' OCRow is still 0 here, so the search starts at row handle 0. LocateByDisplayText
            ' returns Int32.MinValue when no row shows SelID in the ID column, and the focus is
            ' then left unchanged.
            OCRow = gvBMD.LocateByDisplayText(OCRow, gvBMD.Columns("ID"), SelID)
            If OCRow <> Int32.MinValue Then
                gvBMD.FocusedRowHandle = OCRow
            End If
        End If

    End Sub

    ''' <summary>
    ''' For the EDIT header, this shifts the caption right by the button width plus 4 pixels so the
    ''' text clears the button. It draws the header, restores the original caption rectangle, then
    ''' paints an Up-arrow button on top. Setting Handled suppresses the default header drawing.
    ''' </summary>
    Private Sub gvBMD_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles gvBMD.CustomDrawColumnHeader
        If (Not e.Column Is Nothing) AndAlso (e.Column.FieldName = "EDIT") Then
            Dim editorButtonBounds As Rectangle = GetButtonBoundsByHeaderBounds(e.Bounds)
            Dim captionRect As Rectangle = e.Info.CaptionRect
            Dim normalCaption As Rectangle = captionRect
            captionRect.Offset(4 + editorButtonBounds.Width, 0)
            captionRect.Width -= (4 + editorButtonBounds.Width)
            e.Info.CaptionRect = captionRect
            e.Painter.DrawObject(CType(e.Info, HeaderObjectInfoArgs))
            e.Info.CaptionRect = normalCaption
            Dim buttonState As ObjectState = ObjectState.Normal
            Dim buttonArgs As New EditorButtonObjectInfoArgs(e.Cache, New EditorButton(ButtonPredefines.Up), e.Appearance)
            buttonArgs.Bounds = editorButtonBounds
            buttonArgs.State = buttonState
            Dim buttonPainter As EditorButtonPainter = EditorButtonHelper.GetPainter(BorderStyles.Default, Me.gcBMD.LookAndFeel.ActiveLookAndFeel)
            buttonPainter.DrawObject(buttonArgs)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Example: header bounds at 0,0 sized 25x20 shrink to 2,2 sized 21x16, and the width is then
    ''' forced to 20. The painter and the mouse test both use this result, so drawn and clickable
    ''' areas match.
    ''' </summary>
    Private Function GetButtonBoundsByHeaderBounds(ByVal headerBounds As Rectangle) As Rectangle
        Dim result As Rectangle = headerBounds
        result.Inflate(-2, -2)
        result.Width = 20
        Return result
    End Function

    Private Sub gvBMD_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gvBMD.MouseDown
        ' Uses the current cursor position converted to grid coordinates, then hit-tests it. A new
        ' row is added only when the point lies inside the drawn EDIT header button.
        Dim mousePosition As Point = gcBMD.PointToClient(Control.MousePosition)
        Dim hi As GridHitInfo = gvBMD.CalcHitInfo(mousePosition)
        If hi.Column IsNot Nothing AndAlso hi.Column.FieldName = "EDIT" AndAlso GetButtonBoundsByHeaderBounds(Me.GetColumnHeaderBounds(hi.Column)).Contains(mousePosition) Then
            gvBMD.AddNewRow()
        End If
    End Sub
    Private Function GetColumnHeaderBounds(ByVal col As GridColumn) As Rectangle
        If col Is Nothing Then
            ' For a Rectangle return type Nothing yields an empty rectangle, which contains no
            ' point.
            Return Nothing
        End If
        Dim gridViewInfo As GridViewInfo = CType(gvBMD.GetViewInfo(), GridViewInfo)
        Return gridViewInfo.ColumnsInfo(col).Bounds
    End Function

    Private Sub DeleteRow()

        ' A row without an ID has not been stored yet, so only rows with an existing ID are queued
        ' in alDel before the row is removed from the grid.
        If gvBMD.GetFocusedRowCellValue("ID").ToString = "" Then
        Else
            alDel.Add(gvBMD.GetFocusedRowCellValue("ID"))
        End If

        gvBMD.DeleteRow(gvBMD.FocusedRowHandle)

    End Sub

    ''' <summary>
    ''' sender is the lookup editor and is read late-bound. Its EditValue is the chosen T_MWST ID,
    ''' and Rows(0) requires that ID to exist in T_MWST.
    ''' </summary>
    Private Sub Mwst(sender As Object, e As EventArgs)
        Dim dtTmp As DataTable


        dtTmp = C_Data.Table("SELECT T_MWST.NUMMER,T_MWST.PROZENT,T_MWST.LANG FROM T_MWST WHERE ID = " & sender.editvalue)
        gvBMD.SetFocusedRowCellValue("NUMMER", dtTmp.Rows(0).Item("NUMMER").ToString)
        gvBMD.SetFocusedRowCellValue("PROZENT", dtTmp.Rows(0).Item("PROZENT"))
        gvBMD.SetFocusedRowCellValue("LANG", dtTmp.Rows(0).Item("LANG").ToString)

        dtTmp = Nothing


    End Sub


    Private Sub bbiBearbeiten_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiBearbeiten.ItemClick

        ' A fresh list starts every edit session, so IDs queued by DeleteRow belong only to the
        ' current session.
        alDel = New ArrayList

        EnableButtons(False)

    End Sub


    Private Sub bbiAbbrechen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAbbrechen.ItemClick

        EnableButtons(True)
        RefreshGridBMD(0)

    End Sub


    Private Sub bbiSpeichern_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSpeichern.ItemClick

        ' Closing the editor and updating the row commits a pending cell edit before the rest of
        ' the save runs.
        gvBMD.CloseEditor()
        gvBMD.UpdateCurrentRow()

        C_Optionen.SetText("SEPA_MGBEITRAG_VERWENDUNGSZWECK", txtVerwendungszweck.EditValue)

        ' Ends the save by reusing the cancel path, which re-enables the buttons and reloads the
        ' grid from the database.
        bbiAbbrechen.PerformClick()

    End Sub


    Private Sub gvBMD_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles gvBMD.CustomDrawCell
        Dim ci As GridCellInfo = CType(e.Cell, GridCellInfo)
        ' Read-only columns get the skin's disabled-control background.
        If e.Column.OptionsColumn.ReadOnly Then
            ci.Appearance.BackColor = currentSkin.Colors.GetColor(CommonColors.DisabledControl)
        End If

        Select Case e.Column.FieldName
            Case "SACHKONTO_BMD", "ID_T_HOLZSORTE", "ID_T_MWST"
                ' An empty value in any of these three key columns is marked with a critical error
                ' icon and a localized message.
                If sender.GetRowCellValue(e.RowHandle, e.Column.FieldName).ToString = "" Then
                    C_GridDX.ErrorCell(e, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical, WfpLoc.C_Loc.MeldungText("FE-GL-10"))
                End If
        End Select
    End Sub

    Private Sub bbiEinstellungen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiEinstellungen.ItemClick
        Dim Aendern As Boolean
        Dim frmEinstell As New FrmEinstellungen

        ' The settings dialog returns True when changes were made, and only then are the buttons
        ' re-enabled.
        Aendern = frmEinstell.Run()
        frmEinstell.Dispose()
        If Aendern Then EnableButtons(Aendern)

    End Sub

    Private Sub ExportUmsetzungen()
        Dim PfadFibu As String
        Dim strPfad As String
        Dim strFile As IO.StreamWriter
        Dim dtTmp As DataTable


        PfadFibu = C_Optionen.GetText("PFAD_FIBU_BMD")

        ' An empty folder option or a missing folder shows a message and ends the export before
        ' any file is touched.
        If PfadFibu = "" Then
            C_MssgBox.Meldung("FE-G1-24{" & ColString("1799") & "}", ucMssgBoxTyp.Info, "", "")
            Exit Sub
        End If
        If IO.Directory.Exists(PfadFibu) = False Then
            C_MssgBox.Meldung("FE-GL-58{" & PfadFibu & "}", ucMssgBoxTyp.Info, "", "")
            Exit Sub
        End If

        If Strings.Right(PfadFibu, 1) <> "\" Then PfadFibu = PfadFibu & "\"

        strPfad = PfadFibu & "Kostenstellen.csv"
        ' The file is opened in append mode, so each export adds its lines to the end of an
        ' existing Kostenstellen.csv.
        strFile = New IO.StreamWriter(strPfad, True, Encoding.UTF8)

        dtTmp = C_Data.Table("exec [cust_wfp_FIBU_ADDISON_Umsetzung_Export]")
        For i = 0 To dtTmp.Rows.Count - 1
            ' Only the first column of each result row is written, one line per row.
            strFile.WriteLine(dtTmp.Rows(i)(0).ToString)
        Next
        dtTmp = Nothing

        strFile.Close()

    End Sub

    Private Sub ExportAdr()
        Dim PfadFibu As String
        Dim strPfad As String
        Dim strFile As IO.StreamWriter
        Dim dtTmp As DataTable


        PfadFibu = C_Optionen.GetText("PFAD_FIBU_BMD")

        If PfadFibu = "" Then
            C_MssgBox.Meldung("FE-G1-24{" & ColString("1799") & "}", ucMssgBoxTyp.Info, "", "")
            Exit Sub
        End If
        If IO.Directory.Exists(PfadFibu) = False Then
            C_MssgBox.Meldung("FE-GL-58{" & PfadFibu & "}", ucMssgBoxTyp.Info, "", "")
            Exit Sub
        End If

        If Strings.Right(PfadFibu, 1) <> "\" Then PfadFibu = PfadFibu & "\"

        ' The name is prefixed with the current time as year-month-day_hour-minute-second. Each
        ' export therefore gets its own file unless two exports fall within the same second.
        strPfad = PfadFibu & Now.ToString("yyyyMMdd_HHmmss") & "_" & "Adressen" & ".csv"
        strFile = New IO.StreamWriter(strPfad, True, Encoding.UTF8)

        dtTmp = C_Data.Table("exec [cust_wfp_FIBU_ADDISON_DebiKredi]")
        For i = 0 To dtTmp.Rows.Count - 1
            strFile.WriteLine(dtTmp.Rows(i)(0).ToString)    ' DebiKredi
        Next
        dtTmp = Nothing

        strFile.Close()

    End Sub

    Private Sub gcJournal_Click(sender As Object, e As EventArgs) Handles gcJournal.Click

    End Sub

    Private Sub lcMonatszeitraum_Click(sender As Object, e As EventArgs) Handles lcMonatszeitraum.Click

    End Sub


    Private Sub bbiErstellen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiErstellen.ItemClick

        Dim Beitragsart As String = ""
        Dim AdrID As String = ""
        Dim ErstellenFuerZahlart As String = beiErstellenFuerZahlart.EditValue

        ' When EditValue is Nothing, the string stays Nothing, and VB treats Nothing = "" as True,
        ' so this check also covers no selection.
        If ErstellenFuerZahlart = "" Then
            MsgBox("Sie müssen erst auswählen, für welche Zahlart Sie die Belege erstellen wollen." & vbCr & "Beitragserstellung abgebrochen.")
            Exit Sub
        End If

        ' Or evaluates all three tests. Any missing value aborts before anything is inserted.
        If beBelegnummerStart.EditValue Is Nothing Or deBelegdatum.EditValue Is Nothing Or deFaelligkeit.EditValue Is Nothing Then
            MsgBox("Eine Startnummer für Belegnummer, das Belegdatum und das Fälligkeitsdatum muss eingegeben werden." & vbCr & "Beitragserstellung abgebrochen.")
            Exit Sub
        End If

        Dim alleSelectedBeitr As List(Of DevExpress.XtraTreeList.Nodes.TreeListNode) = tlRechJournal.GetAllCheckedNodes
        Dim BeitragsartGefunden As Boolean = False

        For Each selectedBeitrag As DevExpress.XtraTreeList.Nodes.TreeListNode In alleSelectedBeitr
            ' The node Tag carries the contribution type and its first cell the address ID.
            ' Prefixing "0" turns a Tag of "5" into "05" and an empty Tag into "0".
            Beitragsart = selectedBeitrag.Tag
            If Beitragsart <> "" Then BeitragsartGefunden = True
            AdrID = selectedBeitrag(0).ToString
            InsertBeitragInWFP32Table("0" & Beitragsart, AdrID, ErstellenFuerZahlart)
            ' The journal grid is reloaded after every single insert, not once after the loop.
            RefreshGrid(0)
        Next

        ' BeitragsartGefunden is set when any checked node has a nonempty Tag. It stays False when
        ' no node was checked or when every Tag was empty, and then SetBelegNummern is skipped,
        ' even though any inserts have already run.
        If Not BeitragsartGefunden Then
            MsgBox("Es wurde kein Beitragstyp ausgewählt.")
            Exit Sub
        End If

        ' Document numbers are assigned only after all checked nodes have been inserted.
        SetBelegNummern()

    End Sub


End Class
