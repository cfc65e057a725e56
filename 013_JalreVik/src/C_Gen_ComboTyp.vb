' Builds and runs the SQL behind a generator list grid, and fills type-selection controls from a
' type array. LoadListView takes one of two paths. For FREIOBJEKTE it reads field metadata for a
' physical table. For other types it picks combo items whose ids were requested and resolves each
' through GetColumn and GetFrom. Both paths build the SELECT, FROM, GROUP BY and ORDER BY text,
' store it in GVstrSQL, and may bind the result to the grid. ComboTypFill and ComboTypText both
' read the id/text array produced by ComboTypArr. LoadListView and ComboTypFill also reset the
' shared generator column lists.
Imports LanreTo
Imports MelriTo.C_SharedData
Imports MelriTo
Imports WfpCommGlDx.C_GridDX

Partial Public Class C_Gen

#Region "Variablen"

#End Region

#Region "Subs / Funktionen"
    ''' <summary>
    ''' Builds the query from the requested column ids, or from table metadata for free objects.
    ''' pGrouping switches every column to its grouped expression and adds a GROUP BY.
    ''' pRefreshDataSource decides whether the query is run and the grid reconfigured, or only
    ''' written to GVstrSQL.
    ''' </summary>
    Public Shared Sub LoadListView(pGrouping As Boolean, pArrListOfId As ArrayList, pArrListOfPreviewRowID As ArrayList, pNodeTag As String,
                                   pStrFrom As String, pStrWhere As String,
                                   ByRef pGcLvByRef As DevExpress.XtraGrid.GridControl, ByRef pCbMainByRef As ComboBox, pSelFieldID As Integer, pRefreshDataSource As Boolean, pIstIZ As Boolean)
        Dim i As Integer
        Dim ii As Integer
        Dim colName As String
        Dim strFROM As String
        Dim strSELECT As String = ""
        Dim strGROUPBY As String
        Dim strSORTBY As String = ""
        Dim arrListOfColums As New ArrayList
        Dim dtTAB As DataTable
        Dim strSUBSELECT As String = ""
        Dim GCgvFields As List(Of String)
        Dim GCgvCardPreview As DevExpress.XtraGrid.Views.Grid.GridView
        Dim GCgvCardPreviewDataSource As DataTable

        ' GVstrSQL is cleared first, so an early exit or an empty column list leaves no stale
        ' query behind.
        GVstrSQL = ""

        If C_Gen.TypGen(pNodeTag) = "" Then
            Exit Sub
        End If

        strSELECT = ""
        strGROUPBY = ""
        strSORTBY = ""
        strSUBSELECT = ""

        ' These shared lists are recreated on every call, so entries from an earlier call are
        ' dropped.
        alHABART = New List(Of GeneratorColumn)
        alHabZert = New List(Of GeneratorColumn)
        alHAB = New List(Of GeneratorColumn)
        alRech = New List(Of GeneratorColumn)
        alHabVertrag = New List(Of GeneratorColumn)
        alLieferschein = New List(Of GeneratorColumn)

        '___________ färberfordernis _________

        Dim IdsBest As List(Of String) = (From x As Object In pArrListOfId.Cast(Of Object)() Select s = x.ToString).ToList()
        ' Ids are compared as text from here on, both against combo item ids and against grid
        ' column ids.
        Dim IdsPrev As List(Of String) = (From x As Object In pArrListOfPreviewRowID.Cast(Of Object)() Select s = x.ToString).ToList()

        If C_Gen.TypGen(pNodeTag) = "FREIOBJEKTE" Then
            ' Everything after the first 12 characters of pNodeTag is used as the physical table
            ' name, with quotes doubled. Fields without LDNR sort after numbered ones, treated as
            ' 10000, and ties fall back to ID.
            strFROM = "SELECT GEO_TYP_OBJECT_FIELD.FIELD_NAME_LOGIC,GEO_TYP_OBJECT_FIELD.FIELD_NAME_PHYSICAL,GEO_TYP_OBJECT_FIELD.DATA_TYPE,GEO_TYP_OBJECT_FIELD.FK_NAME_T_GEO_TYP_RELTABLE" &
                        " FROM GEO_TYP_OBJECT_TABLE INNER JOIN GEO_TYP_OBJECT_FIELD" &
                        " ON GEO_TYP_OBJECT_FIELD.ID_GEO_TYP_OBJECT_TABLE = GEO_TYP_OBJECT_TABLE.ID" &
                        " WHERE GEO_TYP_OBJECT_TABLE.TABLE_NAME_PHYSICAL = '" & Replace(Mid(pNodeTag, 13), "'", "''") & "' AND GEO_TYP_OBJECT_FIELD.IST_SYSTEM = 0 ORDER BY ISNULL(GEO_TYP_OBJECT_FIELD.LDNR,10000),GEO_TYP_OBJECT_FIELD.ID"

            dtTAB = WfpDAL.C_Data.Table(strFROM)
            ' If the table has no non-system fields, strSELECT stays empty and no query is built
            ' further down.
            If dtTAB.Rows.Count > 0 Then
                pStrFrom = Mid(pNodeTag, 13)
                ' The ACL condition text is used from its sixth character on.
                pStrWhere = Mid(C_Selection.ACL_ORG(pStrFrom, ID_ACL), 6)
                For i = 0 To dtTAB.Rows.Count - 1
                    colName = Mid(pNodeTag, 13) & "." & dtTAB.Rows(i)("FIELD_NAME_PHYSICAL").ToString
                    strSORTBY = ""

                    If dtTAB.Rows(i)("DATA_TYPE").ToString.ToUpper = "text".ToUpper Then
                        ' Text columns are cast to nvarchar(MAX) because SQL Server cannot group
                        ' by the text type.
                        colName = "CAST(" & colName & " AS nvarchar(MAX))"
                    End If

                    '#Fremdschluesselauflösung
                    If Not IsDBNull(dtTAB.Rows(i)("FK_NAME_T_GEO_TYP_RELTABLE")) Then
                        ' Each foreign-key field gets its own join alias, for example T_GEO2 for
                        ' the third field, so several lookups into the same table do not collide.
                        ' The LANG column of that join is shown instead of the raw key.
                        pStrFrom = pStrFrom & " LEFT JOIN T_GEO_TYP_RELTABLE T_GEO" & i & " ON T_GEO" & i & ".ID = " & colName
                        colName = "T_GEO" & i & ".LANG"
                    End If

                    ' Each entry is {column id, caption, sort/format}. Here the ids are positions
                    ' 1..n, and the appended ID column gets n+1.
                    arrListOfColums.Add(New Object() {i + 1, dtTAB.Rows(i)("FIELD_NAME_LOGIC").ToString, strSORTBY})

                    strSELECT = InsertToStr(strSELECT, colName)
                    strGROUPBY = InsertToStr2(strGROUPBY, colName)
                Next
                'ID Unternehmen/Organisation mit hinzufügen
                arrListOfColums.Add(New Object() {dtTAB.Rows.Count + 1, "ID", ""})
                strSELECT = InsertToStr(strSELECT, Mid(pNodeTag, 13) & ".ID")
                strGROUPBY = InsertToStr2(strGROUPBY, Mid(pNodeTag, 13) & ".ID")
            End If
            dtTAB = Nothing

        Else
            ' Outside IZ mode the combo item named ID is added first, so it becomes the first grid
            ' column.
            If Not pIstIZ Then
                For ii = 0 To pCbMainByRef.Items.Count - 1
                    If pCbMainByRef.Items(ii).Name = "ID" Then
                        'Pflichtfeld hinzufügen
                        strSORTBY = ""
                        Call GetColumn(C_Gen.TypGen(pNodeTag), pCbMainByRef.Items(ii).id, False, False, strSORTBY)
                        arrListOfColums.Add(New Object() {pCbMainByRef.Items(ii).id, pCbMainByRef.Items(ii).Name, strSORTBY})
                    End If
                Next
            End If
            ' The union drops duplicates and keeps first-seen order, best ids first. For example,
            ' best {3,5} and preview {5,9} give 3, 5, 9. Ids with no matching combo item are
            ' skipped.
            For i = 0 To IdsBest.Union(IdsPrev).ToList.Count - 1
                For ii = 0 To pCbMainByRef.Items.Count - 1
                    If IdsBest.Union(IdsPrev).ToList(i).ToString = pCbMainByRef.Items(ii).id.ToString Then
                        strSORTBY = ""
                        Call GetColumn(C_Gen.TypGen(pNodeTag), pCbMainByRef.Items(ii).id, False, False, strSORTBY)
                        arrListOfColums.Add(New Object() {pCbMainByRef.Items(ii).id, pCbMainByRef.Items(ii).Name, strSORTBY})
                        Exit For
                    End If
                Next
            Next
            'Datenabfrage aufbauen
            For i = 0 To arrListOfColums.Count - 1
                Dim str1 As String
                Dim str2 As String
                ' str1 is the plain expression and str2 the grouped one. When they differ, both
                ' get the alias AGR plus the index, so the result column has a stable name in
                ' either mode.
                str1 = GetColumn(C_Gen.TypGen(pNodeTag), arrListOfColums(i)(0), False, False)
                str2 = GetColumn(C_Gen.TypGen(pNodeTag), arrListOfColums(i)(0), True, False)
                If str1 <> str2 Then
                    'NEU 24.5.2004
                    If C_Gen.TypGen(pNodeTag) = "ZEIT" And arrListOfColums(i)(0) = 1 Then
                        str1 = str1
                        str2 = str2 & " AS ID"
                    Else
                        str1 = str1 & " AS AGR" & i
                        str2 = str2 & " AS AGR" & i
                    End If
                End If
                strFROM = GetColumn(C_Gen.TypGen(pNodeTag), arrListOfColums(i)(0), pGrouping, False)
                ' If no expression exists for this mode, a quoted marker naming the type and id is
                ' selected instead. The query still runs and the grid shows which column is
                ' undefined.
                If strFROM = "" Then strFROM = $"'!!!{C_Gen.TypGen(pNodeTag)} = {arrListOfColums(i)(0)}!!!'" Else strFROM = IIf(pGrouping, str2, str1)

                strSELECT = InsertToStr(strSELECT, strFROM)

                ' GetFrom receives the FROM text built so far and returns it, extended as this
                ' column needs.
                pStrFrom = GetFrom(C_Gen.TypGen(pNodeTag), arrListOfColums(i)(0), pStrFrom)

                ' The GROUP BY fragment is requested from GetColumn with the fourth argument set
                ' to True.
                strGROUPBY = InsertToStr2(strGROUPBY, GetColumn(C_Gen.TypGen(pNodeTag), arrListOfColums(i)(0), pGrouping, True))

            Next
        End If

        If strSELECT <> "" Then

            'Sprezialfeld SELID wird mit in den Selekt übernommen
            '** 8.7.2004
            If pSelFieldID <> 0 Then
                Dim strSelFieldName As String
                strSelFieldName = GetColumn(C_Gen.TypGen(pNodeTag), pSelFieldID, False, False)
                pStrFrom = GetFrom(C_Gen.TypGen(pNodeTag), pSelFieldID, pStrFrom)

                If pGrouping = True Then
                    ' In a group, IZ_SEL_ID is kept only when exactly one non-null value exists.
                    ' Values 4 and 7 give a count of 2 and therefore NULL.
                    strSELECT = strSELECT & ",(CASE WHEN COUNT(" & strSelFieldName & ")=1 THEN MIN(" & strSelFieldName & ") ELSE NULL END) AS IZ_SEL_ID"
                Else
                    strSELECT = strSELECT & "," & strSelFieldName & " AS IZ_SEL_ID"
                End If

            End If

            Select Case C_Gen.TypGen(pNodeTag)
                ' These types get neither GROUP BY nor ORDER BY. All other types sort by the
                ' group-by list, even when grouping is off.
                Case "SP_TBL", "TBL_KLR", "TBL_ELD", "TBL_FOERDER", "TBL_FBW", "TBL_FMP", "TBL"
                    strGROUPBY = ""
                    strSUBSELECT = ""
                Case Else
                    strSUBSELECT = strGROUPBY
            End Select
            ' GROUP BY is added only when grouping is on and the list is non-empty. ORDER BY is
            ' added whenever strSUBSELECT is non-empty.
            strFROM = "SELECT " & strSELECT & " FROM " & pStrFrom & IIf(pStrWhere = "", "", " WHERE " & pStrWhere) & IIf(pGrouping = False Or strGROUPBY = "", "", " GROUP BY " & strGROUPBY) & IIf(strSUBSELECT = "", "", " ORDER BY " & strSUBSELECT)
            GVstrSQL = strFROM

            ' Without a refresh the query is only stored in GVstrSQL and the grid is left
            ' unchanged.
            If pRefreshDataSource Then
                GCgvCardPreview = CType(pGcLvByRef.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
                GCgvCardPreviewDataSource = WfpDAL.C_Data.Table(strFROM)
                pGcLvByRef.DataSource = GCgvCardPreviewDataSource
                GCgvCardPreview.OptionsCustomization.AllowQuickHideColumns = False

                ' Ids requested only for the preview become hidden columns.
                GCgvFields = IdsPrev.Except(IdsBest).ToList
                With GCgvCardPreview
                    ' Grid column ii is assumed to match entry ii of arrListOfColums. IZ_SEL_ID
                    ' comes after all of them, so it stays outside this loop.
                    For ii = 0 To arrListOfColums.Count - 1
                        Dim strColID As String = arrListOfColums(ii)(0)
                        ' The tag combines position and id. Position 2 with id 58 gives col2_58.
                        .Columns(ii).Tag = "col" & ii & "_" & strColID
                        .Columns(ii).OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains
                        .Columns(ii).OptionsColumn.AllowMove = True
                        .Columns(ii).Caption = arrListOfColums(ii)(1)

                        ' This compares the full node tag, not TypGen, so only AUFTRAGE column 58
                        ' gets a percentage progress bar instead of the normal formatting.
                        If pNodeTag = "AUFTRAGE" AndAlso strColID = 58 Then
                            With .Columns(ii)
                                Dim repositoryItemProgressBar2 As New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
                                repositoryItemProgressBar2.ShowTitle = True
                                repositoryItemProgressBar2.PercentView = True
                                repositoryItemProgressBar2.ProgressViewStyle = DevExpress.XtraEditors.Controls.ProgressViewStyle.Solid

                                .ColumnEdit = repositoryItemProgressBar2
                            End With
                        Else
                            gvColumnFormat(.Columns(ii), arrListOfColums(ii)(2))
                        End If

                        ' Outside IZ mode, the ID and GREY columns and the preview-only columns
                        ' are hidden and locked against moving.
                        If Not pIstIZ Then
                            Select Case .Columns(ii).FieldName
                                Case "ID", "GREY"
                                    .Columns(ii).Visible = False
                                    .Columns(ii).OptionsColumn.AllowMove = False 'siehe CustomizationForm_Close
                                Case Else
                                    If (From c As String In GCgvFields Select c Where c = strColID).Any Then
                                        .Columns(ii).Visible = False
                                        .Columns(ii).OptionsColumn.AllowMove = False
                                    End If
                            End Select
                        End If
                    Next
                End With
                ' Preview rows are shown only when preview ids were passed.
                GCgvCardPreview.OptionsView.ShowPreview = IdsPrev.Count > 0
                GCgvCardPreview.OptionsView.AutoCalcPreviewLineCount = True
                If pSelFieldID <> 0 Then
                    GCgvCardPreview.Columns("IZ_SEL_ID").Visible = False
                End If
                t = pNodeTag
                ' Only free-object grids are sized to their contents.
                If C_Gen.TypGen(pNodeTag) = "FREIOBJEKTE" Then GCgvCardPreview.BestFitColumns()
            End If
        End If
    End Sub

    ''' <summary>Combo mit Typ-Auswahl Füllen</summary>
    Public Shared Sub ComboTypFill(pNodeTag As String, ByRef pObjByRef As Object)
        '08 07 09 Abfrage ComboBoxEdit ergänzt
        Dim lvItem As ListViewItem = Nothing
        Dim lv As ListView
        Dim strObjectName As String
        Dim i As Integer
        Dim cb As ComboBox
        Dim ccb As DevExpress.XtraEditors.Repository.RepositoryItemComboBox

        alHABART = New List(Of GeneratorColumn)
        alHabZert = New List(Of GeneratorColumn)
        alHAB = New List(Of GeneratorColumn)
        alRech = New List(Of GeneratorColumn)
        alHabVertrag = New List(Of GeneratorColumn)
        alLieferschein = New List(Of GeneratorColumn)

        ' The array holds rows 0 id, 1 text, 2 and 3 extra values, with one seeded entry per
        ' column index. ComboTypArr then fills it for the node tag.
        Dim arrTyp(3, 0) As String
        arrTyp(0, 0) = 0
        arrTyp(1, 0) = ""
        arrTyp(2, 0) = ""
        arrTyp(3, 0) = ""

        Call ComboTypArr(arrTyp, pNodeTag)

        ' The target is chosen by exact runtime type name. Any other control type falls through
        ' and gets no items.
        strObjectName = pObjByRef.GetType.Name

        Select Case strObjectName
            Case "ListView"
                lv = pObjByRef
                lv.Items.Clear()
                ' füllen
                For i = 0 To UBound(arrTyp, 2)
                    lvItem = New ListViewItem
                    lvItem.Text = arrTyp(1, i)
                    lvItem.Tag = arrTyp(0, i)
                    lv.Items.Add(lvItem)
                Next

                lv = Nothing
            Case "ComboBox"
                cb = pObjByRef  'Form mit ComboBox
                cb.Items.Clear()
                ' Füllen
                For i = 0 To UBound(arrTyp, 2)
                    ' ComboBox items carry all four rows of an entry.
                    cb.Items.Add(New MelriTo.MyList(arrTyp(1, i), arrTyp(0, i), arrTyp(2, i), arrTyp(3, i)))
                Next

                cb = Nothing
            Case "ComboBoxEdit"
                ccb = CType(pObjByRef, DevExpress.XtraEditors.ComboBoxEdit).Properties

                ccb.Items.Clear()
                ' füllen
                For i = 0 To UBound(arrTyp, 2)
                    ' ComboBoxEdit items carry only the text and the id.
                    ccb.Items.Add(New MelriTo.MyList(arrTyp(1, i), arrTyp(0, i)))
                Next

                ccb = Nothing
        End Select

    End Sub

    ''' <summary>Gibt den Typ alls Text zurück.</summary>
    Public Shared Function ComboTypText(pNodeTag As String, ByRef pIdByRef As Integer) As String
        Dim strTypText As String
        Dim arrTyp(3, 0) As String
        Dim i As Integer

        arrTyp(0, 0) = 0
        arrTyp(1, 0) = ""
        arrTyp(2, 0) = ""
        arrTyp(3, 0) = ""
        ComboTypArr(arrTyp, pNodeTag)

        strTypText = ""
        For i = 0 To UBound(arrTyp, 2)
            ' The first entry whose numeric id equals pIdByRef gives the text. With no match the
            ' result is an empty string.
            If CDbl(arrTyp(0, i)) = pIdByRef Then
                strTypText = arrTyp(1, i)
                Exit For
            End If
        Next

        Return strTypText
    End Function
#End Region

End Class
