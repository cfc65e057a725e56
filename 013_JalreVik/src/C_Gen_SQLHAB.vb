' Builds SQL batch text that selects HAB_KOPF rows with an optional filter and a prefix full-text
' search, and provides helpers for SQL comparison predicates, comma-separated column lists,
' list-view entry arrays, generic ID lookup in combo items, and generated column definitions.
' SQLHAB chains temporary ID tables into a final SELECT and drops them at the end, so the text
' must run as one batch. GetSQLHabVermarktung reads the shared alHAB list and loads it first when
' it is empty. LoadAlHabart appends one aggregating column per HAB type to the shared alHABART
' list.
Imports System.Xml.Serialization
Imports PelviRio
Imports MelriTo
Imports LanreTo
Imports WfpLoc
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports WfpDAL
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports WfpCommGlDx
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository

Partial Public Class C_Gen
    ''' <summary>
    ''' Example: pStrWhere "X=1" and no full-text term give "SELECT HAB_KOPF.ID INTO #TT_ID FROM
    ''' HAB_KOPF WHERE X=1", then "SELECT HAB_KOPF.ID FROM HAB_KOPF WHERE HAB_KOPF.ID IN (SELECT
    ''' #TT_ID.ID FROM #TT_ID)", then "DROP TABLE #TT_ID".
    ''' </summary>
    Public Shared Function SQLHAB(ByVal pStrSelect As String, ByVal pStrFrom As String, ByVal pStrWhere As String, ByVal pFullText As String) As String
        ' Without full-text support the term is emptied, so no CONTAINS clause or full-text temp
        ' table is generated.
        If C_SharedData.isFullTextInstalled = False Then pFullText = ""
        ' Single quotes are doubled for the SQL literal and double quotes are removed, because the
        ' term is wrapped as the quoted prefix phrase "term*" inside CONTAINS.
        pFullText = Replace(Replace(pFullText, "'", "''"), """", "")
        Dim sql As String
        Dim SqlCode As String = ""
        If pStrWhere <> "" Then
            ' Selects HAB_KOPF.ID, so a custom pStrFrom has to include HAB_KOPF.
            SqlCode = "SELECT HAB_KOPF.ID INTO #TT_ID FROM " & IIf(pStrFrom = "", "HAB_KOPF", pStrFrom) & " WHERE " + pStrWhere
        End If
        ' Collects matching head IDs separately from HAB_KOPF, HAB_LOS_KOPF, and HAB joined with
        ' HAB_ZUSATZ, narrowing each by #TT_ID when a filter was given.
        If pFullText <> "" Then
            SqlCode = SqlCode +
            IIf(SqlCode = "", "", vbCrLf) + "SELECT HAB_KOPF.ID INTO #TT_ID_HAB_KOPF FROM HAB_KOPF WHERE " + IIf(pStrWhere = "", "", "HAB_KOPF.ID IN (SELECT #TT_ID.ID FROM #TT_ID) AND ") + "CONTAINS(HAB_KOPF.*,'""" + pFullText + "*""') " + vbCrLf +
                              "SELECT HAB_LOS_KOPF.ID_HAB_KOPF INTO #TT_ID_HAB_LOS_KOPF FROM HAB_LOS_KOPF WHERE " + IIf(pStrWhere = "", "", "HAB_LOS_KOPF.ID_HAB_KOPF IN (SELECT #TT_ID.ID FROM #TT_ID) AND ") + "CONTAINS(HAB_LOS_KOPF.*,'""" + pFullText + "*""') " + vbCrLf +
                              "SELECT HAB.ID_HAB_KOPF INTO #TT_ID_HAB FROM HAB LEFT JOIN HAB_ZUSATZ ON HAB_ZUSATZ.ID_HAB = HAB.ID WHERE " + IIf(pStrWhere = "", "", "HAB.ID_HAB_KOPF IN (SELECT #TT_ID.ID FROM #TT_ID) AND ") + "CONTAINS(HAB.*,'""" + pFullText + "*""') OR " + "CONTAINS(HAB_ZUSATZ.*,'""" + pFullText + "*""')"
        End If
        ' Empty select and from arguments fall back to HAB_KOPF.ID and HAB_KOPF.
        SqlCode = SqlCode +
            IIf(SqlCode = "", "", vbCrLf) + "SELECT " + IIf(pStrSelect = "", "HAB_KOPF.ID", pStrSelect) + vbCrLf +
                      " FROM " + IIf(pStrFrom = "", "HAB_KOPF", pStrFrom)

        ' With neither a filter nor a search term, the final query has no WHERE clause and returns
        ' every row of the source.
        If Not (pStrWhere = "" And pFullText = "") Then
            If pStrWhere <> "" And pFullText = "" Then
                SqlCode = SqlCode + vbCrLf + " WHERE HAB_KOPF.ID IN (SELECT #TT_ID.ID FROM #TT_ID)"
            Else
                ' A head matches the search if any of the three full-text temp tables holds its
                ' ID; with a filter, it must also be in #TT_ID.
                SqlCode = SqlCode + vbCrLf +
                " WHERE " + IIf(pStrWhere = "", "", "HAB_KOPF.ID IN (SELECT ID FROM #TT_ID) AND ") +
                " (HAB_KOPF.ID IN (SELECT #TT_ID_HAB_KOPF.ID FROM #TT_ID_HAB_KOPF) OR HAB_KOPF.ID IN (SELECT #TT_ID_HAB_LOS_KOPF.ID_HAB_KOPF FROM #TT_ID_HAB_LOS_KOPF) OR HAB_KOPF.ID IN (SELECT #TT_ID_HAB.ID_HAB_KOPF FROM #TT_ID_HAB))"
            End If
        End If
        ' Each DROP uses the same condition as the SELECT INTO that created its table, so exactly
        ' the created tables are removed.
        SqlCode = SqlCode +
            IIf(pStrWhere = "", "", vbCrLf + "DROP TABLE #TT_ID") + IIf(pFullText = "", "", vbCrLf + "DROP TABLE #TT_ID_HAB_KOPF") + IIf(pFullText = "", "", vbCrLf + "DROP TABLE #TT_ID_HAB_LOS_KOPF") + IIf(pFullText = "", "", vbCrLf + "DROP TABLE #TT_ID_HAB")
        sql = SqlCode
        Return sql
    End Function
    ''' <summary>
    ''' Builds one equality predicate for a column from a value; the format string selects text,
    ''' date, or numeric comparison.
    ''' </summary>
    Public Shared Function IsStr(ByVal pColumn As String, ByVal pGetFormat As String, ByVal pValueObject As Object) As String
        Dim strRet As String = ""
        ' Database nulls become IS NULL, since "= NULL" never matches in SQL.
        If IsDBNull(pValueObject) = True Then
            strRet = pColumn + " IS NULL"
        Else
            Select Case pGetFormat
                Case ""
                    ' Text values are quoted with embedded single quotes doubled.
                    strRet = pColumn + String.Format(" = '{0}'", Replace(pValueObject, "'", "''"))
                Case "dd.MM.yyyy"
                    If pValueObject.GetType.Name = "String" Then
                        ' Both sides are cast to date so a time part in the column does not
                        ' prevent a match; non-string values are first formatted as dd.MM.yyyy.
                        strRet = "CAST(" + pColumn + " AS date) = " + c_format.TransDate_toSQL(pValueObject)
                    Else
                        strRet = "CAST(" + pColumn + " AS date) = " + c_format.TransDate_toSQL((Format(pValueObject, "dd.MM.yyyy")))
                    End If
                Case Else
                    ' Any other format is treated as numeric, and a decimal comma becomes a point:
                    ' "1,5" gives "col = 1.5".
                    strRet = pColumn + " = " + Replace(pValueObject, ",", ".")
            End Select
        End If
        Return strRet
    End Function
    ''' <summary>
    ''' Appends a value with ", " between entries: ("A","B") gives "A, B", ("","B") gives "B", and
    ''' an empty value returns pStr unchanged.
    ''' </summary>
    Public Shared Function InsertToStr(ByVal pStr As String, ByVal pvalue As String) As String
        Dim strRet As String = pStr + IIf(pvalue = "", "", IIf(pStr = "", "", ", ") + pvalue)
        Return strRet
    End Function
    ''' <summary>
    ''' Adds pValue to a comma-separated list unless it is already there. The result is rejoined
    ''' with "," and no spaces, with square brackets and empty entries removed: ("a, f(b,c)", "d")
    ''' gives "a,f(b,c),d".
    ''' </summary>
    Public Shared Function InsertToStr2(ByVal pStr As String, ByVal pValue As String) As String
        Dim Z As Integer
        Dim ret As String
        pValue = Trim(pValue) : pStr = Trim(pStr)
        pValue = Replace(pValue, "[", "") : pValue = Replace(pValue, "]", "")
        pStr = Replace(pStr, "[", "") : pStr = Replace(pStr, "]", "")
        ' Only shows a message; processing continues with the same input.
        If Left(pStr, 5) = "FROM " Then
            MsgBox("ERROR in Sub InsertToStr2")
        End If
        Dim arr() As String
        If pStr = "" Then
            arr = Split("", ",", , 0)
        Else
            ReDim arr(0)
            Dim brackets As Integer = 0

            ' Copies characters into the current entry and starts a new entry at each comma
            ' outside parentheses, so function arguments stay in one entry.
            For Z = 1 To Len(pStr)
                arr(UBound(arr)) = arr(UBound(arr)) + Mid(pStr, Z, 1)
                Select Case Mid(pStr, Z, 1)
                    Case "("
                        brackets = brackets + 1
                    Case ")"
                        brackets = brackets - 1
                    Case ","
                        If brackets = 0 Then
                            ' Removes the comma just copied before opening the next entry.
                            arr(UBound(arr)) = Left(arr(UBound(arr)), Len(arr(UBound(arr))) - 1)
                            ReDim Preserve arr(UBound(arr) + 1)
                        End If
                End Select
            Next Z
        End If


        Dim ip As Integer = -1
        For Z = 0 To UBound(arr)
            arr(Z) = Trim(arr(Z))
        Next Z
        If pValue <> "" Then
            For Z = 0 To UBound(arr)
                ' Compares against the trimmed entries, so "a" matches an existing " a ".
                If arr(Z) = pValue Then ip = Z : Exit For
            Next Z
            If ip = -1 Then
                ip = UBound(arr) + 1
                ReDim Preserve arr(ip)
                arr(ip) = pValue
            End If
        End If
        ret = ""
        For Z = 0 To UBound(arr)
            ' Skips empty entries, so "a,,b" comes back as "a,b".
            If arr(Z) <> "" Then
                ret = ret + IIf(ret = "", "", ",") + arr(Z)
            End If
        Next Z
        Return ret
    End Function
    ''' <summary>
    ''' arrCombo holds one column per entry, with row 0 as ID, row 1 as text, row 2 as group
    ''' caption, and row 3 as trimmed group suffix.
    ''' </summary>
    Private Shared Sub AddlvInternal(ByRef arrCombo(,) As String, ByVal ID As String, ByVal txt As String, ByVal Group As String, ByVal GroupSufix As String)
        ' While the first ID cell still reads as zero, the first column is filled in place; after
        ' that, each call grows the array by one column.
        If arrCombo(0, 0) <> 0 Then : ReDim Preserve arrCombo(3, UBound(arrCombo, 2) + 1) : End If
        arrCombo(0, UBound(arrCombo, 2)) = ID
        arrCombo(1, UBound(arrCombo, 2)) = txt
        arrCombo(2, UBound(arrCombo, 2)) = Group
        arrCombo(3, UBound(arrCombo, 2)) = Trim(GroupSufix)
    End Sub
    Protected Shared Sub Addlv(ByRef arrCombo(,) As String, ByVal ID As String, ByVal columnString As StringsColumn)
        ' A single column without a group is filed under the group "Basis$".
        Addlv(arrCombo, ID, {columnString}, New StringsColumn("Basis$"))
    End Sub
    Protected Shared Sub Addlv(ByRef arrCombo(,) As String, ByVal ID As String, ByVal columnString As StringsColumn, ByVal GroupString As StringsColumn, Optional ByVal AddFixGroupSuffix As Boolean = False)
        Addlv(arrCombo, ID, {columnString}, GroupString, AddFixGroupSuffix)
    End Sub
    ''' <summary>
    ''' Joins the column captions with spaces for the entry text. Example: captions "Menge" and
    ''' "Netto" with group LV caption "HAB" give "Menge Netto HAB" when AddFixGroupSuffix is set or
    ''' any column is universal, otherwise "Menge Netto".
    ''' </summary>
    Protected Shared Sub Addlv(ByRef arrCombo(,) As String, ByVal ID As String, ByVal arrColumnString() As StringsColumn, ByVal GroupString As StringsColumn, Optional ByVal AddFixGroupSuffix As Boolean = False)
        Dim strName As String = ""
        Dim ifIsUniversal As Boolean = False
        For Z As Integer = 0 To arrColumnString.Count - 1
            strName = strName & IIf(strName = "", "", " ") & arrColumnString(Z).Caption
            If ifIsUniversal = False Then
                ifIsUniversal = arrColumnString(Z).IsUniversal
            End If
        Next
        If AddFixGroupSuffix = True Then
            strName = Trim(strName) + IIf(Trim(GroupString.LVCaption) <> "", " " & Trim(GroupString.LVCaption), "")
        Else
            If ifIsUniversal = True Then
                strName = Trim(strName) + IIf(Trim(GroupString.LVCaption) <> "", " " & Trim(GroupString.LVCaption), "")
            End If
        End If
        AddlvInternal(arrCombo, ID, strName, GroupString.Caption, GroupString.LVCaption)
    End Sub

    Shared Function getGenID(ByVal cmbMain As ComboBox, ByVal node As String, ByVal field As String) As Integer
        ':::COMMENT:::
        ':Diese Funktion verwendet um generische Id zurueckzuholen

        ':::Parameters:::
        ' cmbMain: Hier übertragen wir unsere Combo
        ' node: Mit node werten wir aus, welche Tabelle wir extrahieren müssen
        ' field: Und field ist die Feldbezeichnung für welche wir die Id holen wollen

        ':::Beispiel:::
        ' ergebniss = getGenID(ComboBox,HAB,Typ) -- Wir suchen VOL, LOS oder HABPool -> Übergabe Id
        Dim genID As Integer = 0
        Dim cmp As Boolean
        For i As Integer = 0 To cmbMain.Items.Count - 1
            If C_Gen.GetColumn(node, DirectCast(cmbMain.Items(i), MyList).ID, False, False, "") = field Then
                genID = DirectCast(cmbMain.Items(i), MyList).ID
                Return genID
            End If
        Next
        ' Reached whenever the exact pass found nothing; it falls back to the first item whose
        ' column text contains field, and the result stays 0 if none does.
        If cmp = False Then
            For i As Integer = 0 To cmbMain.Items.Count - 1
                If C_Gen.GetColumn(node, DirectCast(cmbMain.Items(i), MyList).ID, False, False, "").Contains(field) Then
                    genID = DirectCast(cmbMain.Items(i), MyList).ID
                    Exit For
                End If
            Next
        End If

        Return genID
    End Function
    ''' <summary>
    ''' Builds a temporary ComboBox filled with the node's types and searches it like the overload
    ''' above.
    ''' </summary>
    Shared Function getGenID(ByVal node As String, ByVal field As String) As Integer
        Dim cmbMain As New ComboBox
        ComboTypFill(node, cmbMain)
        Return getGenID(cmbMain, node, field)
    End Function
    ''' <summary>
    ''' Each element is a six-slot object array in fixed order: ID, decoded SQL, format, join table,
    ''' caption, and added table.
    ''' </summary>
    Public Shared Function GetSQLHabVermarktung() As ArrayList
        If alHAB.Count = 0 Then LoadAlHab()
        Dim retArr As New ArrayList
        For i As Integer = 0 To alHAB.Count - 1
            Dim obj(5) As Object
            obj(0) = alHAB(i).ColId ' Id für die Ubersetzung
            obj(1) = C_Gen.GetColumn("HAB", alHAB(i).ColId, False, False) ' SQL-Kode für die Entschlusselung
            obj(2) = alHAB(i).ColFormat
            obj(3) = alHAB(i).SqlJoinTable  ' Siehe TfmGridSqlPivot.pLoadData()
            obj(4) = alHAB(i).ColCaption
            obj(5) = alHAB(i).SqlAddTable   ' Siehe TfmGridSqlPivot.pLoadData()
            retArr.Add(obj)
        Next
        Return retArr
    End Function
    ''' <summary>
    ''' Appends one generated column per HAB type, with the ID offset by alHABART_ColumnID. For type
    ''' ID 3 the expression is "(CASE WHEN HAB.ID_T_HABART= 3 THEN HAB.KUBATUR ELSE NULL END)", and
    ''' SUM over it totals the kubature of that type only.
    ''' </summary>
    Protected Shared Sub LoadAlHabart()
        Dim colStr As Collection = C_Loc.LoadColString(0, "2106")
        Dim Dta As DataTable = C_Data.Table("SELECT ID,LANG FROM T_HABART")
        For i As Integer = 0 To Dta.Rows.Count - 1
            alHABART.Add(New GeneratorColumn(alHABART_ColumnID + Dta.Rows(i).Item("ID"), "(CASE WHEN HAB.ID_T_HABART= " & Dta.Rows(i).Item("ID") & " THEN HAB.KUBATUR ELSE NULL END)", "0.000", "", colStr.Item("2106") & "-" & Dta.Rows(i).Item("LANG"), "") With {.ColAgregateTyp = "SUM"})
        Next
        Dta = Nothing
    End Sub
End Class
