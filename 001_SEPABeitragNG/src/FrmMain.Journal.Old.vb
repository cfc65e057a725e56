' Builds the contribution journal part of the ribbon form: a report-template picker from the repx
' files in the startup folder, a tree of allowed contribution types, the client's address and bank
' fields, and a grid of documents with an expandable detail level. The checked tree nodes, the row
' selected in gvBMD and the year in deMonthYear together feed the query in RefreshGrid.
' bolFBGZuordnungVorhanden, set in EnableButtons, decides whether that query is also restricted to
' the selected gvBMD row, so EnableButtons should run before RefreshGrid. bsiRepTemplate.Tag
' carries the chosen template path on to the preview and export buttons.
Imports System.IO
Imports DevExpress.Data.Helpers
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports CalbeTra
Imports CalbeTra.c_mdi
Imports MelriTo
Imports WfpCommGlDx
Imports WfpDAL
Imports WfpLoc

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "SEPA Welvonia Copy"

#End Region

#Region "Report"
    ''' <summary>
    ''' Puts the default template first when it exists and adds every other Beitrag_*.repx after it,
    ''' then selects one. Example: Beitrag_Vorlage.repx and Beitrag_A.repx give two items, the
    ''' default is selected and the menu is shown. Only Beitrag_A.repx gives one item, which is
    ''' selected while the menu stays hidden. No file at all gives a placeholder with an empty Tag.
    ''' </summary>
    Private Sub InitReportsList()
        ' Clearing first keeps repeated calls from adding the same templates twice.
        bsiRepTemplate.ItemLinks.Clear()

        Dim strPath As String
        Dim rTemplateDefault As String
        strPath = Application.StartupPath
        rTemplateDefault = IO.Path.Combine(Application.StartupPath, "Beitrag_Vorlage.repx")
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(strPath)
        ' The pattern also matches the default template, which is why the loop below skips it by
        ' full path.
        Dim AllFiles As FileInfo() = dirInfo.GetFiles("Beitrag_*.repx")
        Dim bolExit As Boolean

        ' A missing default file resets the path to "", which the checks further down treat as "no
        ' default".
        If rTemplateDefault = "" OrElse Not IO.File.Exists(rTemplateDefault) Then
            rTemplateDefault = ""
            If AllFiles.Count = 0 Then
                ' The placeholder appears only when the folder holds no template at all. Its empty
                ' Tag then reaches the preview and export buttons.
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

        For Each f In AllFiles
            ' The default was already added first, so skipping it here avoids a duplicate entry.
            If rTemplateDefault <> f.FullName Then
                Dim item As DevExpress.XtraBars.BarItem
                item = New DevExpress.XtraBars.BarButtonItem(RibbonControl.Manager, IO.Path.GetFileNameWithoutExtension(f.FullName))
                item.Name = "bbiR_" & item.Caption
                item.Tag = f.FullName
                AddHandler item.ItemClick, AddressOf RepTemplate_Changed
                bsiRepTemplate.AddItem(item)
            End If
        Next

        ' The item is found by its Tag (the full path). The handler is then called with Nothing as
        ' event args, so it reads the item from the link passed as sender.
        If rTemplateDefault <> "" Then
            For c As Integer = 0 To bsiRepTemplate.ItemLinks.Count - 1
                If bsiRepTemplate.ItemLinks(c).Item.Tag = rTemplateDefault Then
                    RepTemplate_Changed(bsiRepTemplate.ItemLinks(c), Nothing)
                    bolExit = True
                    Exit For
                End If
            Next
        End If

        ' Falls back to the first link when there is no default or it was not found.
        If Not bolExit And bsiRepTemplate.ItemLinks.Count > 0 Then
            RepTemplate_Changed(bsiRepTemplate.ItemLinks(0), Nothing)
        End If
        ' A choice is offered only when there are at least two templates.
        bsiRepTemplate.Visibility = If(bsiRepTemplate.ItemLinks.Count > 1, BarItemVisibility.Always, BarItemVisibility.Never)
    End Sub

    Private Sub InitExportTypes()
        Return
    End Sub

    ''' <summary>
    ''' Works for two callers: a real click, which passes the item in e, and InitReportsList, which
    ''' passes a BarItemLink as sender and Nothing as e. The sender is late-bound, so it must expose
    ''' an Item.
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
        ' Preview and export read the template path from their own Tag, so both must be updated on
        ' every change.
        bbiPreview.Tag = bsiRepTemplate.Tag
        bbiExport.Tag = bsiRepTemplate.Tag
    End Sub
#End Region

    ''' <summary>
    ''' Value True is browse mode: gvBMD is read-only and navigation, transfer and the tree are
    ''' enabled. Value False is edit mode: save, cancel and the client group box become usable
    ''' instead.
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
        ' The option is re-read on each call. Any nonzero value makes RefreshGrid filter by the
        ' FBG assignment.
        bolFBGZuordnungVorhanden = C_Optionen.GetNumber("SEPA_FBG_ZUORDNUNG_VORHANDEN") <> 0
#End Region
    End Sub

    ''' <summary>
    ''' Builds one root node plus one child per allowed contribution type, ordered by LDNR. Each
    ''' child's Tag holds the type ID that RefreshGrid collects from the checked nodes.
    ''' </summary>
    Private Sub refreshTV()

        Dim MainNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        Dim CatNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        Dim SubNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
        Dim ParentNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing 'Das ist der "Root" Node, TreeList hat aber nur einen Parent Node ohne Eltern.

        ' Passing Nothing as parent appends the node at root level.
        MainNode = tlRechJournal.AppendNode(New Object() {ColString("25")}, ParentNode)
        MainNode.HasChildren = True
        MainNode.Tag = "Beiträge"

        Dim TempTab As DataTable = C_Data.Table("select LANG, ID, NUMMER from  T_BEITRAGTYP where UNZULASSIG = 0 ORDER BY LDNR")
        For i As Integer = 0 To TempTab.Rows.Count - 1
            CatNode = tlRechJournal.AppendNode(New Object() {TempTab.Rows(i)("LANG").ToString}, MainNode)
            CatNode.HasChildren = True
            ' The ID is stored as text and later concatenated into an SQL IN list.
            CatNode.Tag = TempTab.Rows(i)("ID").ToString
            ' The last assignment wins, so category nodes end up without an expand button.
            CatNode.HasChildren = False
        Next i
        TempTab = Nothing
        Dim t As DevExpress.XtraTreeList.Nodes.TreeListNodes

        t = tlRechJournal.Nodes
        ' Rights are applied after the whole tree exists, so every node, the root included, is
        ' checked.
        treeviewRecursive(t)

        tlRechJournal.ExpandToLevel(0)
        ' RootCheckBoxStyle is set twice; the second value (Check) is the one that remains.
        tlRechJournal.OptionsView.RootCheckBoxStyle = DevExpress.XtraTreeList.NodeCheckBoxStyle.Radio
        tlRechJournal.OptionsView.CheckBoxStyle = DevExpress.XtraTreeList.DefaultNodeCheckBoxStyle.Check
        tlRechJournal.OptionsView.RootCheckBoxStyle = DevExpress.XtraTreeList.NodeCheckBoxStyle.Check
        tlRechJournal.Refresh()
    End Sub

    ''' <summary>
    ''' Fills the client fields for one address. The left joins keep the address even without a bank
    ''' account. The ordering prefers an account flagged for contributions, then invoices, then
    ''' credits. TOP 1 means the loop runs at most once. With no row found, the text boxes keep
    ''' their previous values.
    ''' </summary>
    Private Sub refreshMandant(ByVal ID_ADR As Integer)

        Dim strSQL As String

        strSQL = ""
        ' isnull around "VORNAME + ' '" drops the separator when the first name is NULL, so only
        ' the name remains.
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
    ''' Sets the icons for each node and its visibility from C_Rights by node Tag, then descends
    ''' into the children. Visible is first forced True and then overwritten by the rights result.
    ''' </summary>
    Private Shared Sub treeviewRecursive(ByRef tnc As DevExpress.XtraTreeList.Nodes.TreeListNodes)
        For Each tn As DevExpress.XtraTreeList.Nodes.TreeListNode In tnc
            tn.ImageIndex = 0
            tn.SelectImageIndex = 1
            tn.Visible = True
            tn.Visible = C_Rights.IsNodeVisible(tn.Tag)
            ' A nonzero child count converts to True, so recursion only happens for nodes that
            ' have children.
            If tn.Nodes.Count Then treeviewRecursive(tn.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Reloads the journal for the checked contribution types and the selected gvBMD row. MainID,
    ''' when nonzero, is the document ID to refocus afterwards. The grid is emptied first, so
    ''' without a gvBMD selection it stays empty.
    ''' </summary>
    Private Sub RefreshGrid(ByVal MainID As Integer)

        If tlRechJournal.FocusedNode Is Nothing Then
            Exit Sub
        End If

        ' Starting with "0," keeps the IN list valid when nothing is checked. Example: checked
        ' tags 3 and 7 give "0,3,7," and, after the trim below, "0,3,7". The root is skipped
        ' because its level is 0.
        Dim strBeitragsTypen As String = "0,"
        For Each node As DevExpress.XtraTreeList.Nodes.TreeListNode In tlRechJournal.GetAllCheckedNodes
            If node.Level > 0 Then strBeitragsTypen = strBeitragsTypen & node.Tag & ","
        Next
        gcJournal.DataSource = Nothing
        gcJournal.ForceInitialize()

        'Entferne das letzte Komma
        strBeitragsTypen = strBeitragsTypen.Substring(0, strBeitragsTypen.Length - 1)

        Dim FocusedRow As Integer
        Dim intID_FBG As Integer
        'Den ausgewählten Verein Name zum drucken vorbereiten
        Try
            ' GetSelectedRows returns an empty array when nothing is selected; the resulting
            ' exception is caught and turned into 0.
            intID_FBG = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")
        Catch ex As Exception
            intID_FBG = 0
        End Try
        Dim strFBGFilter As String
        If intID_FBG > 0 Then
            ' The FBG condition is added only when the option flag is set. The booking year from
            ' deMonthYear and strWhereALCFilter are always appended.
            strFBGFilter = IIf(bolFBGZuordnungVorhanden, " AND ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & intID_FBG, " ") & " 
                        AND WFP32_DOKUMENTE.BUCHUNGSJAHR = " & deMonthYear.DateTime.Year & " 
                        " & strWhereALCFilter
            Dim strSQL As String

            ' One row per document of a checked type. The outer apply picks a single bank account
            ' valid today (a NULL DAT_BIS counts as open-ended) with the same preference as
            ' refreshMandant. A missing IBAN or BIC shows as NOTPROVIDED. KONTOINHABER falls back
            ' to Firma, Name, Vorname and NAMENSZUSATZ. A non-numeric DOC_NUMMER shows as 0. The
            ' ADR_KAT join limits the rows to addresses in the forest-owner category.
            strSQL = "select WFP32_DOKUMENTE.ID,  
                        ADR.ID as ID_ADR, 
                    CASE WHEN ADR.IST_BANKEINZUG_BEITRAG = 1 then 'BANKEINZUG' WHEN ADR.IST_RECHNUNG_BEITRAG = 1 THEN 'RECHNUNG' ELSE 'keine Angabe' end as ZAHLART, 
                    CASE WHEN ADR.IST_RECHNUNG_BEITRAG = 1 THEN 'Ja' ELSE 'Nein' end as BELEG,
                    WFP32_DOKUMENTE.BEMERKUNG, 
                    ADR_FBG.KURZBEZEICHNUNG as FBG, 
                    cast(WFP32_DOKUMENTE.DATUM as date) As [DATUM BELEG], 
                    case when isnumeric(WFP32_DOKUMENTE.DOC_NUMMER) = 1 then WFP32_DOKUMENTE.DOC_NUMMER else case when WFP32_DOKUMENTE.DOC_NUMMER = '' then '0' else '0' end end as [BELEG NR], 
                    cast(WFP32_DOKUMENTE.BUCHUNGSJAHR as numeric(4,0)) JAHR, 
                    ISNULL(ADR_BANK.MANDAT_NR,ADR.NUMMER) as NUMMER, 
                    ADR.VORNAME, ADR.NAME, ADR.STRASSE, ADR.PLZ, ADR.ORT, ADR.KURZBEZEICHNUNG, ADR.FIRMA, ADR.NAMENSZUSATZ,
                    WFP32_DOKUMENTE.HEKTAR as HEKTAR,
                    T_MITGLIEDSART.LANG as MITGLIEDSART,
                    ADR_WB.DATUM_EINTRITT as EINTRITT, 
                    ADR_WB.DATUM_AUSTRITT as AUSTRITT, 
                    ISNULL(ADR_BANK.IBAN,'NOTPROVIDED') as IBAN, 
                    ISNULL(ADR_BANK.BIC,'NOTPROVIDED') BIC ,
                    isnull(KONTOINHABER,CONCAT(isnull(ADR.Firma + ' ', ''), isnull(ADR.Name + ' ', ''),isnull(ADR.Vorname + ' ', ''), isnull(ADR.NAMENSZUSATZ, '') )) as KONTOINHABER,
                    ZAHLBETRAG, 
                    WFP32_DOKUMENTE.MWST_PROZENT as MWST,
                    WFP32_DOKUMENTE.DATUM_FALLIG as FAELLIG,
                     WFP32_DOKUMENTE.ZAHLDATUM " & vbCr & " From WFP32_DOKUMENTE " & vbCr & " inner join ADR on WFP32_DOKUMENTE.ID_ADR = ADR.ID " & vbCr & "  inner join ADR_KAT on ADR_KAT.ID_ADR = ADR.ID and ADR_KAT.ID_T_KAT_ADRESS = (select top 1 ID from T_KAT_ADRESS where IST_WALDBESITZER = 1 and UNZULASSIG = 0 and TYP = 'WALDB')  
                    outer apply (select top 1 ab.ID, ab.MANDAT_NR, ab.IBAN, ISNULL(T_BLZ.BIC,'NOTPROVIDED') as BIC, KONTOINHABER from ADR_BANK ab left join T_BLZ on ab.ID_T_BLZ = T_BLZ.ID
			            where ab.ID_ADR = ADR.ID and ab.UNZULASSIG = 0 and cast(getdate() as date) between ab.DAT_VON and isnull(ab.DAT_BIS,cast(getdate() as date)) 
			             order by ab.BEITRAEGE desc, ab.RECHNUNG desc, ab.GUTSCHRIFT desc) as ADR_BANK 
                 left join ADR_WB on ADR_WB.ID_ADR = ADR.ID 
                 left join ADR as ADR_FBG on ADR_FBG.ID = ADR_WB.ID_ADR_WBFBG
                 Left join T_MITGLIEDSART on ADR_WB.ID_T_MITGLIEDSART = T_MITGLIEDSART.ID " & vbCr & " inner join T_BEITRAGTYP on WFP32_DOKUMENTE.ART = T_BEITRAGTYP.LANG and T_BEITRAGTYP.ID in (" & strBeitragsTypen & ")" & vbCr & " where ADR.UNZULASSIG = 0  " & strFBGFilter & vbCr & " order by cast(ADR.NUMMER as numeric(15)),  CASE WHEN ADR.IST_BANKEINZUG_BEITRAG = 1 then 'BANKEINZUG' ELSE 'RECHNUNG' end "

            Dim tempTable As DataTable = C_Data.Table(strSQL)
            tempTable.TableName = "M"
            Dim set1 As DataSet = New DataSet()
            set1.Tables.Add(tempTable)

            gcJournal.DataSource = tempTable


            With gvJournal
                ' Columns are set up by field name after binding: AUSWAHL becomes an editable
                ' check box, the ID columns are hidden and every other column is read-only with
                ' its field name as caption.
                For scol As Integer = 0 To .Columns.Count - 1

                    Select Case .Columns(scol).FieldName
                        Case "AUSWAHL"
                            .Columns(scol).OptionsColumn.AllowMove = False
                            .Columns(scol).OptionsColumn.AllowGroup = DefaultBoolean.False
                            .Columns(scol).OptionsColumn.AllowSort = DefaultBoolean.False
                            .Columns(scol).OptionsColumn.AllowShowHide = False
                            .Columns(scol).OptionsColumn.AllowEdit = True
                            ' A one-value bit query supplies the Boolean column type from which
                            ' the check-box editor is built.
                            .Columns(scol).ColumnEdit = C_GridDX.FormatColChc(C_Data.Table("Select CAST(0 As bit)").Columns(0).DataType)
                            .Columns(scol).Caption = .Columns(scol).FieldName
                        Case "ID", "ID_ADR"
                            .Columns(scol).Visible = False
                        Case "ERSTELLUNGSDATUM"
                            .Columns(scol).ColumnEdit = C_GridDX.FormatColDateTime
                            .Columns(scol).OptionsColumn.AllowEdit = False
                        Case Else
                            .Columns(scol).OptionsColumn.AllowEdit = False
                            .Columns(scol).Caption = .Columns(scol).FieldName
                    End Select

                Next
            End With

            gvJournal.ClearGrouping()

            gcJournal.ForceInitialize()
            gvJournal.OptionsView.ShowFooter = True
#Region "SEPA Welvonia Copy"
            gvJournal.OptionsBehavior.Editable = True
#End Region
            gvJournal.OptionsView.ColumnAutoWidth = False


            'Wird nur beim ersten Mal beim Button click gemacht.
            If Not gvJournal.Columns("ZAHLBETRAG").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum Then

                gvJournal.Columns("ZAHLBETRAG").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
                gvJournal.Columns("ZAHLBETRAG").SummaryItem.DisplayFormat = "Summe {0:n2}"

            End If

            If MainID <> 0 Then
                ' The search starts at row 0 because FocusedRow is still 0 here. Integer.MinValue
                ' is the grid's value for "not found".
                FocusedRow = gvJournal.LocateByDisplayText(FocusedRow, gvJournal.Columns("ID"), MainID)
                If FocusedRow = Integer.MinValue Then
                    'Nichts machen lassen, weil es nicht gefunden wurde.
                Else
                    gvJournal.FocusedRowHandle = FocusedRow 'Fokussiert die Reihe
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' A level 1 node returns its own Tag and a level 2 node returns its parent's Tag. The root,
    ''' deeper levels or no focused node return 0. The Tag text is converted implicitly to Integer.
    ''' </summary>
    Private Function GetNodeKatAdr() As Integer

        If tlRechJournal.FocusedNode Is Nothing Then
            Return 0
            'Die Mandant/Kunden Kategorie Knten IDs werden beim Laden als Tag zugewiesen.
        ElseIf tlRechJournal.FocusedNode.Level = 1 Then
            'Hier wird die Hauptkategorie geladen
            Return tlRechJournal.FocusedNode.Tag
        ElseIf tlRechJournal.FocusedNode.Level = 2 Then
            Return tlRechJournal.FocusedNode.ParentNode.Tag
        Else
            Return 0
        End If

    End Function

#Region "Seit CURA 4.X.7"
    ''' <summary>
    ''' Returns True only when the category row exists and its flag is set. An unknown ID returns
    ''' False.
    ''' </summary>
    Private Function IstAusgangsrechnung(ID_T_KAT_ADRESS As Integer) As Boolean
        Dim dtSearch = New DataTable
        dtSearch = C_Data.Table(String.Format("Select tka.IST_AUSGANGSRECHNUNG FROM dbo.T_KAT_ADRESS tka WHERE tka.ID = {0}", ID_T_KAT_ADRESS))

        If dtSearch.Rows.Count <> 0 Then
            If dtSearch.Rows(0)(0) Then
                Return True 'Ist Ausgangsrechnung
            Else
                Return False 'Ist Eingangsrechnung
            End If
        End If
        Return False

    End Function
#End Region

    ''' <summary>
    ''' Stores the form and grid layout before the form is removed from the MDI handling.
    ''' </summary>
    Private Sub F_Rech_journal_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        C_Position.SaveFormDX(Me, {gcJournal})
        MDIFormClose(Me.Handle, False, 0)
    End Sub

    Private Sub bbiClose_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiClose.ItemClick
        Me.Close()
    End Sub

    Private Sub bbiPrintPreview_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiPrintPreview.ItemClick
        C_PrintXtra.DruckPreview(gcJournal, Me.Text, 1)
    End Sub

    ''' <summary>
    ''' Needs a month to be entered. It first commits any pending cell edit, then marks every row
    ''' handle from 0 to RowCount-1 as AUSWAHL and selects it. The number of marked rows is shown in
    ''' the message.
    ''' </summary>
    Private Sub bbiAuswahl_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiAuswahl.ItemClick
        If deMonthYear.Text = "" Then
            C_MssgBox.Meldung("FE-GL-42{" & lcMonatszeitraum.Text & "}", ucMssgBoxTyp.Error, "", "") 'Bitte geben Sie einen gültigen Monat ein. 
        Else
            Dim itemcount = 0
            gvJournal.UpdateCurrentRow()

            For i = 0 To gvJournal.RowCount - 1
                gvJournal.SetRowCellValue(i, "AUSWAHL", True)
                gvJournal.SelectRow(i)
                itemcount = itemcount + 1
            Next

            C_MssgBox.Meldung("In-G1-03{" & itemcount & "}", ucMssgBoxTyp.Message, "", "") 'Auswahl
        End If
    End Sub

    Private Sub tlRechJournal_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles tlRechJournal.FocusedNodeChanged

    End Sub

    Private Sub btsiBelege_CheckedChanged(sender As Object, e As ItemClickEventArgs) Handles btsiUbergeleitet.CheckedChanged

        If btsiUbergeleitet.Checked Then
            btsiUbergeleitet.Caption = ColString("1492")
        Else
            btsiUbergeleitet.Caption = ColString("1493")
        End If

        ' The focused document ID is kept so that RefreshGrid can refocus it after reloading with
        ' the new setting.
        Dim MainID As Integer
        Dim FocusedRow = 0

        If Not IsNothing(gvJournal) Then
            MainID = gvJournal.GetFocusedRowCellValue("ID")
        Else
            MainID = gvJournal.GetFocusedRowCellValue("ID")
        End If

        RefreshGrid(MainID)
    End Sub


    ''' <summary>
    ''' Only detail views opened from master rows are changed; they become read-only and lose
    ''' grouping.
    ''' </summary>
    Private Sub gcJournal_FocusedViewChanged(sender As Object, e As ViewFocusEventArgs) Handles gcJournal.FocusedViewChanged

        If e.View Is Nothing Or e.View Is gvJournal Then
            Exit Sub
        End If

        DirectCast(e.View, GridView).OptionsBehavior.Editable = False
        DirectCast(e.View, GridView).OptionsView.ShowGroupPanel = False
        DirectCast(e.View, GridView).OptionsCustomization.AllowGroup = False

    End Sub

    Private Sub deMonthYear_EditValueChanged(sender As Object, e As EventArgs) Handles deMonthYear.EditValueChanged

        gvJournal.Focus()

        ' A changed date reloads the grid for the new booking year without restoring the focus.
        RefreshGrid(0)

    End Sub

    Private Sub gvJournal_MasterRowEmpty(sender As Object, e As MasterRowEmptyEventArgs) Handles gvJournal.MasterRowEmpty
        ' Every master row reports that it has details, so every row shows an expand button.
        e.IsEmpty = False
    End Sub

    Private Sub gvJournal_MasterRowGetChildList(sender As Object, e As MasterRowGetChildListEventArgs) Handles gvJournal.MasterRowGetChildList
        ' The document ID of the expanding row selects its detail rows, which are wrapped in a
        ' DataView as the child list.
        Dim key As Integer = gvJournal.GetRowCellValue(CType(e, CustomMasterRowEventArgs).RowHandle, "ID")
        e.ChildList = New DataView(Detail(key, 1, False))
    End Sub
End Class
