' Builds the rows of DevExpress report tables for one ANGEBOT_KOPF record: a goods table with
' optional group subtotals, and a wood table read from ANGEBOT_HOLZ. Each builder reads a
' per-record column configuration, turns it into a header row with GenTabHeaderCell, and then
' appends one XRTableRow per data row. GenTabrowWaren gets its data from GenWarenDt, which sums,
' groups and tags each row with a level number in its last column. In every array returned,
' element 0 is the header row. Bold text and dotted top borders mark the subtotal rows.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Imports JalreVik
Imports WfpDAL
Imports PelviRio

Imports WfpLoc
Imports LanreTo


Public Class C_R_Angebot

    ''' <summary>
    ''' Returns the header row followed by one row per entry of GenWarenDt's table. The column IDs
    ''' from CONFIG_WAREN come first, then the fixed strConfigHead IDs, and IDs that GetColumn
    ''' cannot resolve are dropped.
    ''' </summary>
    Public Function GenTabrowWaren(ByVal ID_ANGEBOT_Kopf As Int32) As XRTableRow()

        Dim NodeTag As String = "ANGEBOTFADOC"
        Dim cbHead As New ComboBox
        ' These IDs are always appended after the configured goods columns, so the header and data
        ' cells follow that order.
        Dim strConfigHead As String = "107;112;106;126;125;114" 'Weiteres Gruppieren ab hier

        ' Fills cbHead so that each column ID can be matched to an item whose Name becomes the
        ' header text.
        C_Gen.ComboTypFill(NodeTag, cbHead, "")

        Dim dt As DataTable
        dt = Table("SELECT CONFIG_WAREN FROM ANGEBOT_KOPF WHERE ID  = " & ID_ANGEBOT_Kopf)

        Dim strConfigWaren As String
        Dim bolConfigGrouping As Boolean
        Dim strConfigLevels As Int32

        ' Without a stored configuration, two default columns are used with grouping off and zero
        ' group levels.
        If IsDBNull(dt.Rows(0).Item(0)) Then
            strConfigWaren = "105;103"
            bolConfigGrouping = False
            strConfigLevels = 0
        Else
            Dim strTemp() As String
            ' The stored format is "columns|groupflag|levels", for example "105;103|1|2", which
            ' gives columns 105 and 103, grouping on and 2 levels. ReDim Preserve pads missing
            ' parts with Nothing, so grouping reads as off and CInt("0" & Nothing) gives 0 levels.
            strTemp = Split(dt.Rows(0).Item(0), "|")
            ReDim Preserve strTemp(2)
            strConfigWaren = strTemp(0)
            bolConfigGrouping = strTemp(1) = "1"
            strConfigLevels = CInt("0" & strTemp(2))
        End If

        dt = Nothing

        'Tabelle erzeugen
        Dim row(0) As XRTableRow
        row(0) = New XRTableRow

        Dim strDummy As ArrayList
        strDummy = New ArrayList

        Dim strConfig As String()
        ' The ";" separator is inserted only when both lists are non-empty, so no empty ID appears
        ' between them.
        strConfig = Split(strConfigWaren & IIf(strConfigHead = "", "", IIf(strConfigWaren = "", "", ";") & strConfigHead), ";")

        Dim strHeaders As New ArrayList
        ' A list holding only an empty entry means no columns, and the caller then gets just an
        ' empty header row.
        If strConfig.Count = 1 AndAlso strConfig(0) = "" Then
            Return row
        End If

        Dim var As Integer
        For var = 0 To UBound(strConfig) Step 1

            Dim strColumnName As String
            Dim strColumnCaption As String
            strColumnName = ""
            strColumnCaption = ""

            ' The value GetColumn puts into strColumnCaption serves as a format string, both for
            ' alignment and for c_format. An empty return means the ID has no column, so it gets
            ' no header cell and is not passed to GenWarenDt.
            If GetColumn(TypGen(NodeTag), strConfig(var), False, False, strColumnCaption) = "" Then
                Continue For
            End If

            ' strHeaders and strDummy are filled in step, so index i in each refers to the same
            ' data column GenWarenDt produces.
            strHeaders.Add(strConfig(var))

            ' If no cbHead item matches the ID, the header text stays empty.
            For i As Int32 = 0 To cbHead.Items.Count - 1 Step 1
                If strConfig(var).ToString = cbHead.Items(i).id.ToString Then
                    strColumnName = cbHead.Items(i).Name
                    Exit For
                End If
            Next

            strDummy.Add(strColumnCaption)

            Dim HeadCell As XRTableCell = GenTabHeaderCell(strColumnName, strColumnCaption)
            row(UBound(row)).Cells.Add(HeadCell)
        Next

        'Benötige Warentabelle zu gegebener IDAnGEBOT
        Dim Gruppierungsposition As Int32
        Dim bolNoBatchTotal As Boolean = True

        dt = GenWarenDt(NodeTag, "", "ANGEBOT_KOPF.ID = " & ID_ANGEBOT_Kopf, strHeaders, bolConfigGrouping, strConfigLevels)

        ' This removes GenWarenDt's grand-total row (level -1). Deleting a row that was only added
        ' removes it from the collection at once, so the loop below never sees it.
        If dt.Rows.Count > 0 Then dt.Rows(dt.Rows.Count - 1).Delete()

        For Me_Count As Int32 = 0 To dt.Rows.Count - 1 Step 1
            ' The last column holds the group level; on subtotal rows the fifth-from-last column
            ' is blanked.
            If dt.Rows(Me_Count).Item(dt.Columns.Count - 1) <> 0 Then
                dt.Rows(Me_Count).Item(dt.Columns.Count - 5) = DBNull.Value
            End If

            ReDim Preserve row(UBound(row) + 1)
            row(UBound(row)) = New XRTableRow

            Dim Signs As FontStyle
            Gruppierungsposition = dt.Rows(Me_Count).Item(dt.Columns.Count - 1)


            If Gruppierungsposition = 0 Then
                Signs = FontStyle.Regular
            Else
                Signs = FontStyle.Bold
            End If

            ' Level 0 (a detail row) is regular and any subtotal level is bold.
            row(UBound(row)).Font = New Font(row(UBound(row)).Font.Name, row(UBound(row)).Font.Size, Signs)

            ' The last column, the level, is not shown, so cells line up with the header row one
            ' to one.
            For col As Int32 = 0 To dt.Columns.Count - 2
                Dim cell As New XRTableCell
                Dim strTemp As String = ""
                ' A column without a format is shown as raw text, left aligned; a formatted column
                ' is right aligned and passed through c_format.to_string.
                If strDummy(col) = "" Then
                    cell.TextAlignment = TextAlignment.MiddleLeft
                    strTemp = dt.Rows(Me_Count).Item(col).ToString
                Else
                    cell.TextAlignment = TextAlignment.MiddleRight
                    strTemp = c_format.to_string(dt.Rows(Me_Count).Item(col), strDummy(col))
                    If strTemp <> "" Then
                        If strTemp <> 0 Then
                            ' A non-empty, non-zero formatted value in the third-from-last column
                            ' on any row keeps the two price-related columns visible.
                            If col = dt.Columns.Count - 3 Then
                                bolNoBatchTotal = False
                            End If
                        End If
                    End If
                End If
                cell.Text = strTemp

                ' A subtotal row of level n gets a dotted top border on columns n and after; for
                ' example level 2 marks columns 2, 3 and so on.
                If Gruppierungsposition <> 0 And Gruppierungsposition - 1 < col Then
                    cell.BorderWidth = 1
                    cell.BorderDashStyle = BorderDashStyle.Dot
                    cell.Borders = BorderSide.Top
                End If

                cell.WidthF = 1
                row(UBound(row)).Cells.Add(cell)
            Next

        Next

        dt = Nothing

        'Cell.Text == "" (nichts) wenn keine preise angezigt werden sollend
        If bolNoBatchTotal Then
            ' If no row had a non-zero value there, removing index Count-2 twice drops the two
            ' cells just before the last cell in every row, the header row included.
            For Each rowTBl As XRTableRow In row
                rowTBl.Cells.RemoveAt(rowTBl.Cells.Count - 2)
                rowTBl.Cells.RemoveAt(rowTBl.Cells.Count - 2)
            Next
        Else
            Dim ObjDummyLocColStr As Collection
            ObjDummyLocColStr = c_loc.LoadColString(0, "1822", "")
            ' Otherwise only the header text of the last column is replaced, by localized string
            ' 1822.
            row(0).Cells(row(0).Cells.Count - 1).Text = ObjDummyLocColStr.Item("1822")
        End If

        Return row

    End Function


    ''' <summary>
    ''' Returns a header row plus one row per ANGEBOT_HOLZ record of the offer. The configured COLn
    ''' columns come first, then fixed quantity, unit, unit price (left out when bolLieferschein is
    ''' true) and price columns.
    ''' </summary>
    Public Function GenTabrowHolz(ByVal ID_ANGEBOT_Kopf As Int32, ByVal bolLieferschein As Boolean) As XRTableRow()

        Dim Strsql As String

        Dim strConfigWaren() As String
        strConfigWaren = Split(Table("SELECT CONFIG_HOLZ FROM ANGEBOT_KOPF WHERE ID  = " & ID_ANGEBOT_Kopf).Rows(0).Item(0).ToString, "|")
        ' Padding to three elements ensures that element 0 exists even when the stored value has
        ' no "|".
        ReDim Preserve strConfigWaren(2)

        Dim strConfig() As String
        strConfig = Split(IIf(IsNothing(strConfigWaren(0)), "", strConfigWaren(0)), ";")

        Dim row(0) As XRTableRow
        row(0) = New XRTableRow

        If strConfig.Count = 1 AndAlso strConfig(0) = "" Then
            Return row
        End If

        Strsql = "SELECT COLUMN_NAME1,COLUMN_NAME2,COLUMN_NAME3," &
                 "COLUMN_NAME4,COLUMN_NAME5,COLUMN_NAME6,COLUMN_NAME7,COLUMN_NAME8," &
                 "COLUMN_NAME9,COLUMN_NAME10,COLUMN_NAME11,COLUMN_NAME12 FROM " &
                 "ANGEBOT_HOLZ_COLUMN_NAMES WHERE " &
                 "ID_ANGEBOT_KOPF=" & ID_ANGEBOT_Kopf

        Dim dtColNames As New DataTable
        dtColNames = Table(Strsql)

        Dim arlTabHed As New ArrayList

        Strsql = ""

        ' ANGEBOT_HOLZ_COLUMN_NAMES and ANGEBOT_HOLZ provide at most twelve name and COL columns,
        ' so any longer configuration is cut to twelve.
        If UBound(strConfig) > 11 Then
            ReDim Preserve strConfig(11)
        End If

        For Count As Integer = 0 To UBound(strConfig) Step 1

            Dim strTemp2 As String
            strTemp2 = ""
            ' Stopping at the first unresolved ID keeps the positions contiguous, so configuration
            ' entry Count always maps to ANGEBOT_HOLZ.COL(Count+1) and to COLUMN_NAME(Count+1).
            If GetColumn(TypGen("ANGEBOT_HDS"), strConfig(Count), False, False, strTemp2) = "" Then
                Exit For
            End If

            Strsql = Strsql & "ANGEBOT_HOLZ.COL" & Count + 1 & ","

            arlTabHed.Add(strTemp2)

            ' The header text comes from the offer's row in ANGEBOT_HOLZ_COLUMN_NAMES, so that row
            ' must exist once any column resolves.
            Dim HeadCell As XRTableCell = GenTabHeaderCell(dtColNames.Rows(0)(Count).ToString, strTemp2)
            row(UBound(row)).Cells.Add(HeadCell)

        Next

        Dim ObjDummyLocColStr As Collection
        ObjDummyLocColStr = c_loc.LoadColString(2, "575,723,724,725", "")

        Dim HeadCellTotal As XRTableCell

        ' In these headers the format argument only sets right alignment; the real display formats
        ' go into arlTabHed.
        HeadCellTotal = GenTabHeaderCell(ObjDummyLocColStr.Item("575"), "0.000")
        row(UBound(row)).Cells.Add(HeadCellTotal)
        arlTabHed.Add("#,##0.000")

        HeadCellTotal = GenTabHeaderCell(ObjDummyLocColStr.Item("723"), "")
        row(UBound(row)).Cells.Add(HeadCellTotal)
        arlTabHed.Add("")

        If Not bolLieferschein Then
            HeadCellTotal = GenTabHeaderCell(ObjDummyLocColStr.Item("724"), "0.00")
            row(UBound(row)).Cells.Add(HeadCellTotal)
            arlTabHed.Add("#,##0.00")
        End If

        HeadCellTotal = GenTabHeaderCell(ObjDummyLocColStr.Item("725"), "0.00")
        row(UBound(row)).Cells.Add(HeadCellTotal)
        arlTabHed.Add("#,##0.00")

        Dim intDummy_Count As Int32
        intDummy_Count = 0

        ' The selected columns after PREIS (SUBTOTAL, ID and BEZEICHNUNG) go beyond
        ' arlTabHed.Count. They are never emitted as cells and are read only by name.
        Strsql = "SELECT " & Strsql & "ANGEBOT_HOLZ.MENGE,T_ME.KURZ," &
                 IIf(bolLieferschein = False, "ANGEBOT_HOLZ.PREIS_EINH,", "") &
                 "ANGEBOT_HOLZ.PREIS,ANGEBOT_HOLZ.SUBTOTAL, ANGEBOT_HOLZ.ID," &
                 "ANGEBOT_HOLZ_ABSCHLAG.BEZEICHNUNG" &
                 " FROM ANGEBOT_HOLZ " &
                 " LEFT JOIN T_ME ON T_ME.ID = ANGEBOT_HOLZ.ID_T_ME" &
                 " LEFT JOIN ANGEBOT_HOLZ_ABSCHLAG ON ANGEBOT_HOLZ_ABSCHLAG.ID" &
                 " = ANGEBOT_HOLZ.ID_ANGEBOT_HOLZ_ABSCHLAG" &
                 " WHERE ANGEBOT_HOLZ.ID_ANGEBOT_KOPF = " & ID_ANGEBOT_Kopf &
                 " ORDER BY ANGEBOT_HOLZ.ID"

        Dim dtHolzVK As DataTable
        dtHolzVK = Table(Strsql)

        ' The loop stops at Count-2, so the last record in ID order gets no row.
        For Me_Count As Int32 = 0 To dtHolzVK.Rows.Count - 2 Step 1

            Dim Signs As FontStyle
            ReDim Preserve row(UBound(row) + 1)
            row(UBound(row)) = New XRTableRow
            Dim Subtotal As Integer

            ' Consecutive rows with a non-zero SUBTOTAL are numbered 1, 2, … and the count
            ' restarts after each regular row. For regular, sub, sub, the borders therefore start
            ' at column 0 and then at column 1.
            Subtotal = dtHolzVK.Rows(Me_Count).Item("SUBTOTAL")
            If Subtotal = 0 Then
                Signs = FontStyle.Regular
                intDummy_Count = 0
            Else
                Signs = FontStyle.Bold
                intDummy_Count = intDummy_Count + 1
                Subtotal = intDummy_Count
            End If

            row(UBound(row)).Font = New Font(row(UBound(row)).Font.Name, row(UBound(row)).Font.Size, Signs)

            For col As Int32 = 0 To arlTabHed.Count - 1
                Dim cell As New XRTableCell
                Dim strTemp1 As String
                strTemp1 = ""
                ' The second-to-last shown column is PREIS_EINH, or T_ME.KURZ on a Lieferschein.
                ' When a discount row is joined, that column shows the BEZEICHNUNG of that row
                ' instead.
                If col = arlTabHed.Count - 2 AndAlso dtHolzVK.Rows(Me_Count).Item("BEZEICHNUNG").ToString <> "" Then
                    cell.TextAlignment = TextAlignment.MiddleRight
                    strTemp1 = dtHolzVK.Rows(Me_Count).Item("BEZEICHNUNG").ToString
                ElseIf arlTabHed(col) = "" Then
                    cell.TextAlignment = TextAlignment.MiddleLeft
                    strTemp1 = dtHolzVK.Rows(Me_Count).Item(col).ToString
                Else
                    cell.TextAlignment = TextAlignment.MiddleRight
                    ' Configured COLn columns are shown unformatted even when they have a format.
                    ' Only the fixed trailing columns go through c_format.
                    If dtHolzVK.Columns(col).ColumnName = "COL" & col + 1 Then
                        strTemp1 = dtHolzVK.Rows(Me_Count).Item(col).ToString
                    Else
                        strTemp1 = c_format.to_string(dtHolzVK.Rows(Me_Count).Item(col), arlTabHed(col))
                    End If
                End If

                cell.Text = strTemp1

                If Subtotal <> 0 And Subtotal - 1 < col Then
                    cell.BorderWidth = 1
                    cell.BorderDashStyle = BorderDashStyle.Dot
                    cell.Borders = BorderSide.Top
                End If

                cell.WidthF = 1
                row(UBound(row)).Cells.Add(cell)
            Next
        Next
        dtHolzVK = Nothing

        Return row
    End Function

    ''' <summary>
    ''' Runs the query for the given column IDs and returns a copy with columns Col0..ColN, where
    ''' the last column holds the level: 0 for a detail row, 1..NumberOfGroups for a subtotal and -1
    ''' for the final grand total. Returns Nothing when TypGen gives nothing or no column resolves.
    ''' </summary>
    Public Function GenWarenDt(ByVal NodeTag As String, ByVal strFrom As String, ByVal strWhere As String,
                               ByVal alID As ArrayList, ByVal bolGrouping As Boolean,
                               ByVal NumberOfGroups As Integer) As DataTable

        Dim result As DataTable = Nothing

        If TypGen(NodeTag) = "" Then
            Return result
        End If

        Dim strSQL As String
        Dim Strorder As String

        strSQL = ""
        Strorder = " ANGEBOT_WAREN.ORDNUNG "

        If TypGen(NodeTag) = "VERTRAG" Then
            Strorder = " VERTRAG_WAREN.ORDNUNG "
        End If

        Dim alGrouping As New ArrayList
        Dim alHeader As New ArrayList

        For Count As Integer = 0 To alID.Count - 1 Step 1
            Dim strCaption As String = ""

            Dim strColName As String = GetColumn(TypGen(NodeTag), alID(Count), False, False, strCaption)
            strSQL = InsertToStr(strSQL, strColName)

            ' GetFrom receives the FROM clause built so far and returns it extended for this
            ' column.
            strFrom = GetFrom(TypGen(NodeTag), CInt(alID(Count)), strFrom)

            ' A column counts as a grouping column when the two-flag GetColumn call resolves it.
            ' Its position (Count+1) is added to ORDER BY after ORDNUNG, so equal group values
            ' arrive next to each other.
            alGrouping.Add(GetColumn(TypGen(NodeTag), CInt(alID(Count)), True, True, "") <> "")

            alHeader.Add(strCaption)

            If alGrouping(alGrouping.Count - 1) Then
                Strorder = Strorder & IIf(Strorder = "", "", ",") & Count + 1
            End If

        Next

        If strSQL = "" Then Return result

        strSQL &= ",CAST(0 as int) AS LEVELOFGROUP"

        strSQL = "SELECT " & strSQL & " FROM " & strFrom & IIf(strWhere = "", "", " WHERE " & strWhere) &
            IIf(Strorder = "", "", " ORDER BY " & Strorder)

        Dim dt1 As New DataTable
        Dim dtSum As New DataTable
        Dim dt As DataTable = Table(strSQL)

        For i As Integer = 0 To dt.Columns.Count - 1
            dt1.Columns.Add("Col" & i, dt.Columns(i).DataType)
            dtSum.Columns.Add("Col" & i, dt.Columns(i).DataType)
        Next i

        ' dtSum has NumberOfGroups+2 accumulator rows. Row 0 holds the running sum since the last
        ' emitted row and is used only with grouping, rows 1..NumberOfGroups hold the per-level
        ' subtotals, and the last row holds the grand total.
        For i As Integer = 0 To NumberOfGroups + 1
            dtSum.Rows.Add(dtSum.NewRow)
        Next

        For rows1 As Int32 = 0 To dt.Rows.Count - 1 Step 1
            Dim PlaceOfGroup As Integer = -1
            For col1 As Int32 = 0 To alGrouping.Count - 1

                If alGrouping(col1) = False Then
                    If Not IsDBNull(dt.Rows(rows1).Item(col1)) Then
                        ' Each non-null value of a non-grouping column is added to every
                        ' accumulator row at once. The first value is assigned, later ones are
                        ' added, and when the column has a format the value passes through
                        ' c_format.to_string.
                        For sumRow As Object = IIf(bolGrouping, 0, 1) To dtSum.Rows.Count - 1
                            If Not IsDBNull(dt.Rows(rows1).Item(col1)) Then
                                If IsDBNull(dtSum.Rows(sumRow).Item(col1)) Then
                                    If alHeader(col1) = "" Then
                                        dtSum.Rows(sumRow).Item(col1) = dt.Rows(rows1).Item(col1)
                                    Else
                                        dtSum.Rows(sumRow).Item(col1) = c_format.to_string(dt.Rows(rows1).Item(col1), alHeader(col1))
                                    End If
                                ElseIf alHeader(col1) = "" Then
                                    dtSum.Rows(sumRow).Item(col1) = dtSum.Rows(sumRow).Item(col1) + dt.Rows(rows1).Item(col1)
                                Else
                                    dtSum.Rows(sumRow).Item(col1) = dtSum.Rows(sumRow).Item(col1) + c_format.to_string(dt.Rows(rows1).Item(col1), alHeader(col1))
                                End If
                            End If
                        Next
                    End If
                ElseIf PlaceOfGroup = -1 Then
                    ' PlaceOfGroup becomes the first grouping column whose value changes before
                    ' the next row, counting a change between null and non-null. On the final row
                    ' it is the first grouping column. It stays -1 when no grouping column
                    ' changes.
                    If rows1 = dt.Rows.Count - 1 Then
                        PlaceOfGroup = col1
                    ElseIf Not IsDBNull(dt.Rows(rows1).Item(col1)) And IsDBNull(dt.Rows(rows1 + 1).Item(col1)) Then
                        PlaceOfGroup = col1
                    ElseIf IsDBNull(dt.Rows(rows1).Item(col1)) And Not IsDBNull(dt.Rows(rows1 + 1).Item(col1)) Then
                        PlaceOfGroup = col1
                    ElseIf Not IsDBNull(dt.Rows(rows1).Item(col1)) AndAlso Not IsDBNull(dt.Rows(rows1 + 1).Item(col1)) AndAlso dt.Rows(rows1).Item(col1) <> dt.Rows(rows1 + 1).Item(col1) Then
                        PlaceOfGroup = col1
                    End If
                End If

            Next

            ' With grouping on, a row is emitted only at a group boundary, so runs of equal group
            ' values collapse into one row that carries the sums from dtSum row 0. Row 0 is then
            ' cleared.
            If Not bolGrouping Or PlaceOfGroup >= 0 Then
                Dim dr1 = dt1.NewRow()
                For column As Int32 = 0 To alGrouping.Count - 1
                    If Not bolGrouping OrElse alGrouping(column) = True Then
                        dr1(column) = dt.Rows(rows1).Item(column)
                    Else
                        dr1(column) = dtSum.Rows(0).Item(column)
                        dtSum.Rows(0).Item(column) = DBNull.Value
                    End If
                    If Not IsDBNull(dr1(column)) Then
                        If alHeader(column) <> "" Then
                            dr1(column) = c_format.to_string(dr1(column), alHeader(column))
                        End If
                    End If
                Next
                dr1(alGrouping.Count) = 0

                dt1.Rows.Add(dr1)

                If PlaceOfGroup >= 0 Then
                    If PlaceOfGroup <= NumberOfGroups Then
                        ' Subtotal rows are added from the deepest level up, and only while i ≥
                        ' PlaceOfGroup. With NumberOfGroups = 2 and PlaceOfGroup = 0, level 2
                        ' comes from dtSum row 2 and then level 1 from row 1, and each accumulator
                        ' is cleared. With PlaceOfGroup ≥ NumberOfGroups no subtotal is added.
                        For i As Integer = NumberOfGroups - 1 To PlaceOfGroup Step -1
                            dr1 = dt1.NewRow()
                            For j As Integer = 0 To alGrouping.Count - 1
                                If alGrouping(j) = True Then
                                    ' Only grouping columns at positions up to i keep their value,
                                    ' so higher-level subtotal rows show fewer group keys.
                                    If j <= i Then
                                        dr1(j) = dt.Rows(rows1).Item(j)
                                    End If
                                Else
                                    dr1(j) = dtSum.Rows(i + 1).Item(j)
                                    dtSum.Rows(i + 1).Item(j) = DBNull.Value
                                End If
                                If Not IsDBNull(dr1(j)) Then
                                    If alHeader(j) <> "" Then
                                        dr1(j) = c_format.to_string(dr1(j), alHeader(j))
                                    End If
                                End If
                            Next
                            dr1(alGrouping.Count) = i + 1
                            dt1.Rows.Add(dr1)
                        Next
                    End If
                End If
            End If
        Next

        ' When at least one row was produced, a last row tagged -1 takes the grand totals of the
        ' non-grouping columns, and its grouping columns stay null.
        If dt1.Rows.Count <> 0 Then
            Dim dr1 = dt1.NewRow()
            For column As Int32 = 0 To alGrouping.Count - 1
                If alGrouping(column) <> True Then
                    dr1(column) = dtSum.Rows(NumberOfGroups + 1).Item(column)
                    dtSum.Rows(NumberOfGroups + 1).Item(column) = DBNull.Value
                End If
                If Not IsDBNull(dr1(column)) Then
                    If alHeader(column) <> "" Then
                        dr1(column) = c_format.to_string(dr1(column), alHeader(column))
                    End If
                End If
            Next
            dr1(alGrouping.Count) = -1
            dt1.Rows.Add(dr1)
        End If

        dt = Nothing

        Return dt1

    End Function

    ''' <summary>
    ''' Builds a header cell that is left aligned when there is no format and right aligned
    ''' otherwise. Its width of 50 differs from the width of 1 given to data cells.
    ''' </summary>
    Private Function GenTabHeaderCell(ByVal Cap As String, ByVal strFormat As String) As XRTableCell

        Dim HeadCell As New XRTableCell
        HeadCell.Text = Cap
        If strFormat = "" Then
            HeadCell.TextAlignment = TextAlignment.MiddleLeft
        Else
            HeadCell.TextAlignment = TextAlignment.MiddleRight
        End If
        HeadCell.WidthF = 50

        Return HeadCell
    End Function

End Class
