' Backs the settings and maintenance side of the main form, which combines an editable address
' grid, ribbon handlers for edit, cancel, save and settings, CSV exports and the creation of
' contribution records. Entering edit mode creates a fresh `alDel` list. `DeleteRow` records
' removed IDs in that list, and cancel and save both finish by reloading the grid through
' `RefreshGridBMD(0)`. Path and text settings come through `GetSetting`, which reads the
' `cust_sepa_mgbeitrag` row of the current `ID_ACL` and otherwise falls back to a typed lookup.
' The header of the `EDIT` column is drawn with a plus button, and `gvBMD_MouseDown` tests clicks
' against the same rectangle to add rows.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports CalbeTra.C_GlobalCore
Imports WfpCommGlDx.C_GridDX
Imports WfpLoc.C_Loc
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns

Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.Skins
Imports DevExpress.XtraEditors

Imports WfpDAL.C_Data
Imports MelriTo.C_SharedData
Imports MelriTo.C_Optionen
Imports MelriTo.C_MssgBox
Imports MelriTo.C_Path
Imports System.IO
Imports System.Text
Imports WfpOpenXMLCore.C_OpenXML
Imports DevExpress.XtraPrinting
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.ComponentModel
Imports DevExpress.XtraReports.UI
Imports DevExpress.Data.Filtering
Imports DevExpress.DataAccess.Wizard.Services
Imports DevExpress.XtraRichEdit.Fields

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Converts German umlauts and ß into two-letter forms and strips acute and grave accents from
    ''' vowels and Y, so "Müßig Élan" becomes "Muessig Elan". Any other character, for example â or
    ''' ñ, passes through unchanged. The function name serves as the running result variable, and
    ''' each `Replace` works on the output of the previous one.
    ''' </summary>
    Private Function ReplaceUmlaute(ByVal strString As String) As String
        ReplaceUmlaute = strString
        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ä", "AE")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ö", "OE")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ü", "UE")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ä", "ae")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ö", "oe")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ü", "ue")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ß", "ss")

        ReplaceUmlaute = Replace(ReplaceUmlaute, "Á", "A")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "À", "A")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "á", "a")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "à", "a")

        ReplaceUmlaute = Replace(ReplaceUmlaute, "É", "E")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "È", "E")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "é", "e")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "è", "e")

        ReplaceUmlaute = Replace(ReplaceUmlaute, "Í", "I")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ì", "I")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "í", "i")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ì", "i")

        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ó", "O")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ò", "O")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ó", "o")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ò", "o")

        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ú", "U")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ù", "U")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ú", "u")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ù", "u")

        ReplaceUmlaute = Replace(ReplaceUmlaute, "Ý", "Y")
        ReplaceUmlaute = Replace(ReplaceUmlaute, "ý", "y")

        Return ReplaceUmlaute
    End Function

    ''' <summary>
    ''' Reads a Text setting and shows a critical message if it is empty or its directory does not
    ''' exist. The value is still returned in both cases, so callers get a path even when the folder
    ''' is missing.
    ''' </summary>
    Private Function GetPathFromSetting(ByVal strSetting As String) As String

        GetPathFromSetting = GetSetting(strSetting, "Text")

        If (GetPathFromSetting = "") Then
            Meldung("Pfad nicht eingestellt: " & strSetting, MelriTo.ucMssgBoxTyp.Critical, "", "")
        Else
            If Not Directory.Exists(GetPathFromSetting) Then
                Meldung("FE-GL-58{" & GetPathFromSetting & "}", MelriTo.ucMssgBoxTyp.Critical, "", "")
            End If
        End If

        ' A backslash is appended only to non-empty values, so "C:\Export" becomes "C:\Export\"
        ' and callers can concatenate a file name directly, while an empty setting stays "".
        If (GetPathFromSetting <> "") Then
            If Microsoft.VisualBasic.Right(GetPathFromSetting, 1) <> "\" Then GetPathFromSetting += "\"
        End If

    End Function

    ''' <summary>
    ''' Loads every address not flagged UNZULASSIG whose category is the first `t_kat_adress` id
    ''' with TYP 'WBFBG', then rebuilds the column setup from whatever columns the query returned.
    ''' `SelID` chooses the row to focus afterwards, and 0 means none.
    ''' </summary>
    Private Sub RefreshGridBMD(SelID As Integer)

        ' `strWhereALCFilter` is spliced inside the WHERE clause before ORDER BY, so it must be
        ' empty or start with a connective such as AND.
        Dim strSQL = "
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


        gcBMD.DataSource = Table(strSQL)


        With gvBMD

            For col = 0 To .Columns.Count - 1
                .Columns(col).OptionsColumn.AllowMove = False
                .Columns(col).OptionsColumn.AllowShowHide = False
                .Columns(col).OptionsColumn.AllowMove = False
                Select Case .Columns(col).FieldName

                    Case "ID"
                        .Columns(col).Visible = False

                    ' `EDIT` is a NULL placeholder column that carries a delete button. With
                    ' `ShowForFocusedRow`, the button only appears on the focused row, which is
                    ' the row `DeleteRow` acts on. Each refresh creates a new editor and handler.
                    Case "EDIT"
                        .Columns(col).Visible = False
                        .Columns(col).OptionsColumn.AllowEdit = True
                        .Columns(col).OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
                        .Columns(col).OptionsFilter.AllowFilter = False
                        .Columns(col).Caption = " "
                        .Columns(col).Width = 25
                        .Columns(col).OptionsColumn.AllowSize = False
                        Dim BtnDelete As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
                        BtnDelete.Buttons(0).Kind = ButtonPredefines.Delete
                        BtnDelete.TextEditStyle = TextEditStyles.HideTextEditor
                        AddHandler BtnDelete.ButtonClick, Sub()
                                                              DeleteRow()
                                                          End Sub
                        .Columns(col).ColumnEdit = BtnDelete
                        .Columns(col).ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedRow

                    Case "SACHKONTO_BMD"
                        .Columns(col).OptionsColumn.AllowEdit = True
                        .Columns(col).Caption = "Sachkonto BMD"
                        .Columns(col).ColumnEdit = FormatColText((10))

                    Case "BEZEICHNUNG"
                        .Columns(col).OptionsColumn.AllowEdit = True
                        .Columns(col).Caption = "Bezeichnung"
                        .Columns(col).ColumnEdit = FormatColText((200))

                    Case "IST_ARTIKEL"
                        .Columns(col).OptionsColumn.AllowEdit = True
                        .Columns(col).Caption = "Ist Artikel"
                        .Columns(col).ColumnEdit = New RepositoryItemCheckEdit

                    ' The lookup lists `T_MWST` rows whose UNZULASSIG is null or 0, ordered by
                    ' LDNR. Picking a value fires `Mwst`, which copies NUMMER, PROZENT and LANG
                    ' into the same row.
                    Case "ID_T_MWST"
                        .Columns(col).OptionsColumn.AllowEdit = True
                        .Columns(col).Caption = "Steuercode BMD"
                        .Columns(col).ColumnEdit = FormatLookUpEdit(Table("SELECT ID, STEUERCODE,NUMMER,PROZENT,LANG FROM T_MWST WHERE ISNULL(T_MWST.UNZULASSIG,0)=0 ORDER BY LDNR"))
                        AddHandler .Columns(col).ColumnEdit.EditValueChanged, AddressOf Mwst

                    ' Any column not named above becomes read-only, is sized to its content and
                    ' uses the raw field name as its caption.
                    Case Else
                        .Columns(col).BestFit()
                        .Columns(col).OptionsColumn.AllowEdit = False
                        .Columns(col).Caption = .Columns(col).FieldName
                End Select
            Next

            .ClearGrouping()
            gcBMD.ForceInitialize()
            .OptionsSelection.EnableAppearanceFocusedCell = False
            .OptionsView.ShowFooter = False
            .OptionsView.ShowGroupPanel = False
            .OptionsBehavior.Editable = True

            ' Under VB conversion, any nonzero `SelID` counts as True. The search starts at row
            ' handle 0, matches the display text of the ID column, and returns `Integer.MinValue`
            ' when nothing matches, in which case focus is left unchanged.
            If SelID Then
                Dim rowHandle As Integer
                rowHandle = .LocateByDisplayText(rowHandle, .Columns("ID"), CStr(SelID))
                If Not rowHandle = Integer.MinValue Then .FocusedRowHandle = rowHandle
            End If


        End With
    End Sub

    ''' <summary>
    ''' Only the `EDIT` header is custom drawn. The caption is shifted right by the button width
    ''' plus 4 px, the default header is painted, and then `CaptionRect` is restored so later layout
    ''' passes see the original bounds. The plus button is drawn last, and `e.Handled` stops the
    ''' default painting from covering it. `buttonState` is never assigned, so the button is drawn
    ''' in the enum's default state.
    ''' </summary>
    Private Sub gvBMD_CustomDrawColumnHeader(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles gvBMD.CustomDrawColumnHeader
        If e.Column Is Nothing OrElse e.Column.FieldName <> "EDIT" Then Return
        Dim buttonBounds As Rectangle = GetButtonBoundsByHeaderBounds(e.Bounds)
        Dim layoutBounds As Rectangle = e.Info.CaptionRect, defaultLayoutBounds As Rectangle = layoutBounds
        layoutBounds.Offset(4 + buttonBounds.Width, 0)
        layoutBounds.Width -= 4 + buttonBounds.Width
        e.Info.CaptionRect = layoutBounds
        e.Painter.DrawObject(e.Info)
        e.Info.CaptionRect = defaultLayoutBounds
        Dim buttonState As ObjectState
        Dim buttonViewInfo As New EditorButtonObjectInfoArgs(e.Cache, New EditorButton(ButtonPredefines.Plus), e.Appearance)
        buttonViewInfo.Bounds = buttonBounds
        buttonViewInfo.State = buttonState
        ' The button's appearance depends on the current Look and Feel
        EditorButtonHelper.GetPainter(BorderStyles.Default, gcBMD.LookAndFeel.ActiveLookAndFeel).DrawObject(buttonViewInfo)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Shrinks the header by 2 px on every side and then fixes the width at 20. For example, a
    ''' header at (100,0,80,24) yields (102,2,20,20). Both drawing and mouse hit-testing use this
    ''' function, so the painted and clickable areas coincide.
    ''' </summary>
    Private Function GetButtonBoundsByHeaderBounds(ByVal headerBounds As Rectangle) As Rectangle
        Dim buttonBounds As Rectangle = headerBounds
        buttonBounds.Inflate(-2, -2)
        buttonBounds.Width = 20
        Return buttonBounds
    End Function
    ''' <summary>
    ''' Adds a new row only when the cursor lies inside the plus button of the `EDIT` header. When
    ''' no column is hit, the empty rectangle inflated by -2 ends up with a negative height, so
    ''' `Contains` is False and `AndAlso` never dereferences a Nothing column.
    ''' </summary>
    Private Sub gvBMD_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gvBMD.MouseDown
        Dim pt As Point = gcBMD.PointToClient(MousePosition)
        Dim info As GridHitInfo = gvBMD.CalcHitInfo(pt)
        Dim buttonBounds As Rectangle = GetColumnHeaderBounds(info.Column)
        buttonBounds = GetButtonBoundsByHeaderBounds(buttonBounds)
        If buttonBounds.Contains(pt) AndAlso info.Column.FieldName = "EDIT" Then
            gvBMD.AddNewRow()
        End If
    End Sub
    ''' <summary>
    ''' Header bounds come from the view's current layout info, so they are valid only after the
    ''' grid has been laid out.
    ''' </summary>
    Private Function GetColumnHeaderBounds(ByVal col As GridColumn) As Rectangle
        If col Is Nothing Then Return Rectangle.Empty
        Dim viewInfo As GridViewInfo = CType(gvBMD.GetViewInfo(), GridViewInfo)
        Return viewInfo.ColumnsInfo(col).Bounds
    End Function
    ''' <summary>
    ''' `alDel` must already exist, and `bbiBearbeiten_ItemClick` creates it. A new row has a DBNull
    ''' ID, which gives "", so it is removed from the grid without being recorded.
    ''' </summary>
    Private Sub DeleteRow()
        If gvBMD.GetFocusedRowCellValue("ID").ToString <> "" Then alDel.Add(gvBMD.GetFocusedRowCellValue("ID"))
        gvBMD.DeleteRow(gvBMD.FocusedRowHandle)
    End Sub
    ''' <summary>
    ''' `sender` is the lookup editor, and its edit value is read late-bound and converted to Long.
    ''' The code reads the first row of the `T_MWST` result, so the selected ID has to exist in that
    ''' table.
    ''' </summary>
    Private Sub Mwst(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dtMWST As DataTable
        dtMWST = Table("SELECT T_MWST.NUMMER,T_MWST.PROZENT,T_MWST.LANG FROM T_MWST WHERE ID = " & CLng(sender.editvalue))
        gvBMD.SetFocusedRowCellValue("NUMMER", dtMWST.Rows(0).Item("NUMMER").ToString)
        gvBMD.SetFocusedRowCellValue("PROZENT", dtMWST.Rows(0).Item("PROZENT"))
        gvBMD.SetFocusedRowCellValue("LANG", dtMWST.Rows(0).Item("LANG").ToString)
        dtMWST = Nothing
    End Sub

    ''' <summary>
    ''' Each edit session starts with an empty deletion list. `EnableButtons` gets False here and
    ''' True from cancel, so the two handlers toggle the ribbon state.
    ''' </summary>
    Private Sub bbiBearbeiten_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiBearbeiten.ItemClick

        alDel = New ArrayList

        EnableButtons(False)

    End Sub

    Private Sub bbiAbbrechen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAbbrechen.ItemClick

        EnableButtons(True)
        RefreshGridBMD(0)

    End Sub

    ''' <summary>
    ''' `CloseEditor` and `UpdateCurrentRow` push any pending cell edit into the data source before
    ''' anything else runs. The purpose text has its quotes doubled for the SQL literal, and `&amp;
    ''' ""` turns Nothing into an empty string.
    ''' </summary>
    Private Sub bbiSpeichern_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSpeichern.ItemClick

        gvBMD.CloseEditor()
        gvBMD.UpdateCurrentRow()

        ExecuteSQL("UPDATE CUST_SEPA_MGBEITRAG SET SEPA_MGBEITRAG_VERWENDUNGSZWECK = '" & Replace(txtVerwendungszweck.EditValue & "", "'", "''") & "' WHERE ID_ACL = " & ID_ACL)

        ' Reusing the cancel click restores the buttons and reloads the grid from the database
        ' with no row selected.
        bbiAbbrechen.PerformClick()

    End Sub

    ''' <summary>
    ''' Read-only columns are painted in the skin's disabled colour. Empty values in the three
    ''' required fields, DBNull included because its ToString is "", are flagged with a critical
    ''' error marker. The drawing itself is left to the grid.
    ''' </summary>
    Private Sub gvBMD_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs) Handles gvBMD.CustomDrawCell

        Dim cell As GridCellInfo = CType(e.Cell, GridCellInfo)
        If e.Column.OptionsColumn.ReadOnly Then
            cell.Appearance.BackColor = currentSkin.Colors.GetColor(CommonColors.DisabledControl)
        End If

        cell = Nothing

        Select Case e.Column.FieldName

            Case "SACHKONTO_BMD", "ID_T_HOLZSORTE", "ID_T_MWST"

                If sender.GetRowCellValue(e.RowHandle, e.Column.FieldName).ToString = "" Then
                    ErrorCell(e, ErrorType.Critical, MeldungText("FE-GL-10"))
                End If

        End Select

    End Sub


    ''' <summary>
    ''' `Run` shows the settings form and returns whether it was saved. The form is disposed right
    ''' away, and buttons are re-enabled only on True.
    ''' </summary>
    Private Sub bbiEinstellungen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiEinstellungen.ItemClick

        Dim FrmE As New FrmEinstellungen
        Dim Speichern As Boolean

        Speichern = FrmE.Run
        FrmE.Dispose()

        If Speichern Then EnableButtons(Speichern)

    End Sub

    ''' <summary>
    ''' Stops with a message if the path setting is empty or its folder is missing. Otherwise it
    ''' writes the first column of each row returned by the stored procedure as one line of
    ''' "Kostenstellen.csv".
    ''' </summary>
    Private Sub ExportUmsetzungen()

        Dim strPfad As String
        strPfad = GetSetting("PFAD_FIBU_BMD", "Text")

        If (strPfad = "") Then
            Meldung("FE-G1-24{" & ColString("1799") & "}", MelriTo.ucMssgBoxTyp.Critical, "", "")
            Return
        End If

        If Not Directory.Exists(strPfad) Then
            Meldung("FE-GL-58{" & strPfad & "}", MelriTo.ucMssgBoxTyp.Critical, "", "")
            Return
        End If

        If Microsoft.VisualBasic.Right(strPfad, 1) <> "\" Then strPfad += "\"
        strPfad += "Kostenstellen.csv"

        ' Because append is True, repeated exports accumulate in the same file. Encoding.UTF8
        ' writes a byte-order mark only when the file starts out empty.
        Using objWriter As New StreamWriter(strPfad, True, Encoding.UTF8)


            Dim dtExport As DataTable = Table("exec [cust_wfp_FIBU_ADDISON_Umsetzung_Export]")

            For i = 0 To dtExport.Rows.Count - 1
                objWriter.WriteLine(dtExport.Rows(i)(0).ToString)
            Next

            dtExport = Nothing

            objWriter.Close()
        End Using


    End Sub

    ''' <summary>
    ''' Uses the same path checks as `ExportUmsetzungen`, but the file name carries a
    ''' yyyyMMdd_HHmmss prefix. Each run therefore gets its own file, unless two runs fall in the
    ''' same second and append to one file.
    ''' </summary>
    Private Sub ExportAdr()

        Dim strPfad As String
        strPfad = GetSetting("PFAD_FIBU_BMD", "Text")

        If (strPfad = "") Then
            Meldung("FE-G1-24{" & ColString("1799") & "}", MelriTo.ucMssgBoxTyp.Critical, "", "")
            Return
        End If

        If Not Directory.Exists(strPfad) Then
            Meldung("FE-GL-58{" & strPfad & "}", MelriTo.ucMssgBoxTyp.Critical, "", "")
            Return
        End If

        If Microsoft.VisualBasic.Right(strPfad, 1) <> "\" Then strPfad += "\"
        strPfad += Date.Now.ToString("yyyyMMdd_HHmmss") & "_Adressen.csv"

        Using objWriter As New StreamWriter(strPfad, True, Encoding.UTF8)

            Dim dtExport As DataTable = Table("exec [cust_wfp_FIBU_ADDISON_DebiKredi]")

            For i = 0 To dtExport.Rows.Count - 1

                objWriter.WriteLine(dtExport.Rows(i)(0).ToString)

            Next

            dtExport = Nothing
            objWriter.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Reads column `strSetting` of the `ID_ACL` row as a string. Any failure, such as no row or an
    ''' unknown column, is swallowed and leaves the value Nothing, which triggers the typed
    ''' fallback. A DBNull column yields "", not Nothing, so it does not fall back. The return type
    ''' is implicitly Object.
    ''' </summary>
    Private Function GetSetting(strSetting As String, Column As String)

        Dim strSQL = "SELECT * from cust_sepa_mgbeitrag where id_acl = " & ID_ACL

        Dim dtSetting As DataTable
        Dim strValue As Object
        Dim strKategorie As String

        Try
            dtSetting = Table(strSQL)

            strValue = dtSetting.Rows(0)(strSetting).ToString

        Catch ex As Exception

        End Try

        If strValue Is Nothing Then
            strKategorie = Column
            ' `ProperCase` normalises the category, so "TEXT" or "text" match "Text". An unknown
            ' category returns Nothing.
            Select Case StrConv(strKategorie, VbStrConv.ProperCase)
                Case "Text"
                    strValue = GetText(strSetting)
                Case "Number"
                    strValue = GetNumber(strSetting)
                Case "Double"
                    strValue = GetDouble(strSetting)
                Case "Date"
                    strValue = GetDate(strSetting)
            End Select

        End If

        Return strValue

    End Function

    Private Sub gcJournal_Click(sender As Object, e As EventArgs) Handles gcJournal.Click

    End Sub

    Private Sub lcMonatszeitraum_Click(sender As Object, e As EventArgs) Handles lcMonatszeitraum.Click

    End Sub

    ' Found only in FrmMain.Settings.Old.vb, which is left out of the build.
    Private Sub bbiErstellen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiErstellen.ItemClick

        Dim Beitragsart As String = ""
        Dim AdrID As String = ""
        ' An unset edit value becomes Nothing, which VB treats as equal to "", so both an empty
        ' and an unset choice abort.
        Dim ErstellenFuerZahlart As String = beiErstellenFuerZahlart.EditValue

        If ErstellenFuerZahlart = "" Then
            MsgBox("Sie müssen erst auswählen, für welche Zahlart Sie die Belege erstellen wollen." & vbCr & "Beitragserstellung abgebrochen.")
            Exit Sub
        End If

        ' The run aborts if any of the start number, voucher date or due date is missing.
        If beBelegnummerStart.EditValue Is Nothing Or deBelegdatum.EditValue Is Nothing Or deFaelligkeit.EditValue Is Nothing Then
            MsgBox("Eine Startnummer für Belegnummer, das Belegdatum und das Fälligkeitsdatum muss eingegeben werden." & vbCr & "Beitragserstellung abgebrochen.")
            Exit Sub
        End If

        ' Level-0 nodes are skipped, and only checked child nodes produce records. Each child
        ' supplies its Tag, prefixed with "0", as the contribution type and its first column as
        ' the address ID. The grid is refreshed after every insert.
        Dim alleSelectedBeitr As List(Of DevExpress.XtraTreeList.Nodes.TreeListNode) = tlRechJournal.GetAllCheckedNodes

        For Each selectedBeitrag As DevExpress.XtraTreeList.Nodes.TreeListNode In alleSelectedBeitr
            If selectedBeitrag.Level = 0 Then Continue For
            Beitragsart = selectedBeitrag.Tag
            AdrID = selectedBeitrag(0).ToString
            InsertBeitragInWFP32Table("0" & Beitragsart, AdrID, ErstellenFuerZahlart)
            RefreshGrid(0)
        Next

        ' `Beitragsart` holds the last inserted node's tag. It is still "" only if no child node
        ' was checked, and in that case `SetBelegNummern` is never called.
        If Beitragsart = "" Then
            MsgBox("Es wurde kein Beitragstyp ausgewählt.")
            Exit Sub
        End If

        SetBelegNummern()

    End Sub
End Class
