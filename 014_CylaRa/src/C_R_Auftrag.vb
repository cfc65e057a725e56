' Builds the goods table of an order report as DevExpress table rows: one header row, then one row
' per goods line. GenTabrowWaren finds the goods block for an order head and type, reads its
' column and tax configuration, appends a fixed list of column ids, keeps only the ids the column
' catalogue resolves, and gets the data from C_R_Rech.GenWarenDt. When no row holds a nonzero sum
' value, the two sum-related columns are left out of both header and body. The number of trailing
' fixed columns goes back to the caller through FixCols, and GenTabHeaderCell builds the header
' cells with the same alignment rule as the body cells.
Imports DevExpress.XtraReports.UI

Public Class C_R_Auftrag

    Function GenTabrowWaren(ID_KOPF As Integer, strTyp As String, ByRef FixCols As Integer) As XRTableRow()
        Dim opkoet = 0
        ' Only the first matching block is used; when there is none, opkoet stays 0 and the later
        ' queries look up ID 0.
        Dim dtKP = WfpDAL.C_Data.Table("SELECT AUFTRAG_KOPF_WAREN.ID  FROM AUFTRAG_KOPF_WAREN  WHERE AUFTRAG_KOPF_WAREN.ID_AUFTRAG_KOPF=0" & ID_KOPF & " AND TYP = '" & Replace(strTyp, "'", "''") & "'")
        If dtKP.Rows.Count > 0 Then opkoet = dtKP.Rows(0)("ID").ToString
        dtKP = Nothing
        Dim Module_Name = "AUFTRAGE"
        Dim OriginalRelTabSave As New ComboBox
        Dim OriginalRelTabSaveSTring = "107;112;106;126;125;114"
        ' Fills the combo with the module's column ids and names; the header loop looks captions
        ' up here by id.
        JalreVik.C_Gen.ComboTypFill(Module_Name, OriginalRelTabSave, "")
        Dim Tax As Boolean
        Dim strComb As String
        Dim Steuerart As Integer
        Dim dt As DataTable = WfpDAL.C_Data.Table("SELECT CONFIG_WAREN FROM AUFTRAG_KOPF_WAREN WHERE ID  = " & opkoet)
        ' CONFIG_WAREN has the form "columns|tax flag|tax kind"; without it the default columns
        ' 105 and 103 are used, untaxed.
        If dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0).Item(0)) Then
            strComb = "105;103"
            Tax = False
            Steuerart = 0
        Else
            Dim astrComb() As String = Split(dt.Rows(0).Item(0), "|")
            ' Padding to three entries turns missing parts into Nothing, so a value of just
            ' "105;103" still gives Tax False and Steuerart 0.
            ReDim Preserve astrComb(2)
            strComb = astrComb(0)
            Tax = astrComb(1) = "1"
            ' The "0" prefix turns an empty part into 0, while "2" becomes "02", i.e. 2.
            Steuerart = "0" & astrComb(2)
        End If
        dt = Nothing
        Dim xrtages() As XRTableRow = New XRTableRow() {
            New XRTableRow}
        'We have to add All Header and All Zeilen details as one and here all were generated as one array of rows 
        'Build the Header
        Dim OrderCombs As New ArrayList
        ' With the default config this gives "105;103;107;112;106;126;125;114", eight ids.
        Dim aColsName() As String = Split(strComb & IIf(OriginalRelTabSaveSTring = "", "", IIf(strComb = "", "", ";") & OriginalRelTabSaveSTring), ";")
        Dim aColsIndex As New ArrayList
        If aColsName.Count = 1 AndAlso aColsName(0) = "" Then
            GenTabrowWaren = xrtages
            Exit Function
        End If
        For i = 0 To UBound(aColsName)
            Dim Colkey = ""
            ' Ids that GetColumn does not resolve are dropped; Colkey is the format key, empty for
            ' plain text, so OrderCombs stays index-aligned with aColsIndex.
            If JalreVik.C_Gen.GetColumn(JalreVik.C_Gen.TypGen(Module_Name), aColsName(i), False, False, Colkey) <> "" Then
                aColsIndex.Add(aColsName(i))
                OrderCombs.Add(Colkey)
            End If
        Next
        Dim C_R_Rechnung As New C_R_Rech
        Dim dtauftragwaren As DataTable = C_R_Rechnung.GenWarenDt(Module_Name, JalreVik.C_Gen.GetFrom(JalreVik.C_Gen.TypGen(Module_Name), 100, ""), "AUFTRAG_WAREN.ID IN (SELECT AUFTRAG_WAREN.ID FROM AUFTRAG_KOPF_WAREN INNER JOIN AUFTRAG_WAREN ON AUFTRAG_WAREN.ID_AUFTRAG_KOPF = AUFTRAG_KOPF_WAREN.ID_AUFTRAG_KOPF AND AUFTRAG_KOPF_WAREN.TYP = AUFTRAG_WAREN.TYP WHERE AUFTRAG_KOPF_WAREN.ID = " & opkoet & ")", aColsIndex, Tax, Steuerart)
        ' The last row of the returned table is deleted and not rendered.
        dtauftragwaren.Rows(dtauftragwaren.Rows.Count - 1).Delete()
        Dim HideSumme = True
        For i = 0 To dtauftragwaren.Rows.Count - 1
            ' Only column Count-3 is checked; the first nonempty value that formats to nonzero
            ' keeps the sum columns visible.
            If dtauftragwaren.Rows(i).Item(dtauftragwaren.Columns.Count - 3).ToString <> "" AndAlso PelviRio.c_format.to_string(dtauftragwaren.Rows(i).Item(dtauftragwaren.Columns.Count - 3), OrderCombs(dtauftragwaren.Columns.Count - 3)) <> 0 Then
                HideSumme = False
                Exit For
            End If
        Next

        ' Six fixed ids give 6, or 4 when the two sum columns are hidden.
        FixCols = UBound(Split(OriginalRelTabSaveSTring, ";")) + 1 + IIf(HideSumme, -2, 0)
        'Build the Header
        For i = 0 To OrderCombs.Count - 1
            Dim Cap As String = ""
            If HideSumme = False AndAlso i = OrderCombs.Count - 1 Then
                ' With sums shown, the last column's caption is localized text 1822 instead of the
                ' catalogue name.
                Cap = WfpLoc.C_Loc.LoadColString(0, "1822", "")("1822")
            Else
                For j = 0 To OriginalRelTabSave.Items.Count - 1
                    If aColsIndex(i).ToString = OriginalRelTabSave.Items(j).id.ToString Then
                        Cap = OriginalRelTabSave.Items(j).Name
                        Exit For
                    End If
                Next
            End If
            ' When hiding, the header skips the second and third last columns, which line up with
            ' body columns Count-3 and Count-4 as long as the data table has one trailing row-type
            ' column more than OrderCombs.
            If HideSumme = False OrElse Not (i = OrderCombs.Count - 2 Or i = OrderCombs.Count - 3) Then
                xrtages(UBound(xrtages)).Cells.Add(GenTabHeaderCell(Cap, OrderCombs(i)))
            End If
        Next i

        For iRow = 0 To dtauftragwaren.Rows.Count - 1 'iRow means the index of rows
            ' Rows with a nonzero type are drawn bold below and get column Count-5 emptied.
            If dtauftragwaren.Rows(iRow).Item(dtauftragwaren.Columns.Count - 1) <> 0 Then
                dtauftragwaren.Rows(iRow).Item(dtauftragwaren.Columns.Count - 5) = System.DBNull.Value
            End If
            ReDim Preserve xrtages(UBound(xrtages) + 1)
            xrtages(UBound(xrtages)) = New XRTableRow
            Dim fs As FontStyle
            Dim RowType As Integer = dtauftragwaren.Rows(iRow).Item(dtauftragwaren.Columns.Count - 1)
            Select Case RowType
                Case 0
                    fs = FontStyle.Regular
                Case Else
                    fs = FontStyle.Bold
            End Select
            xrtages(UBound(xrtages)).Font = New Font(xrtages(UBound(xrtages)).Font.Name, xrtages(UBound(xrtages)).Font.Size, fs)
            ' Column indexes here share OrderCombs indexes, so each cell uses the format key of
            ' its own column.
            For i = 0 To dtauftragwaren.Columns.Count - 2 ' -1 to start from 0 & -2 to exclude the last col from the loop (that was filled by rowType (DZwischensumme,.. , Value(1 for the bold style))
                If HideSumme AndAlso (i = dtauftragwaren.Columns.Count - 3 Or i = dtauftragwaren.Columns.Count - 4) Then Continue For
                Dim Tcell = New XRTableCell
                Dim Txt As String = ""
                If OrderCombs(i) = "" Then
                    Tcell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
                    Txt = dtauftragwaren.Rows(iRow).Item(i).ToString
                Else
                    Tcell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    Txt = PelviRio.c_format.to_string(dtauftragwaren.Rows(iRow).Item(i), OrderCombs(i))
                End If
                Tcell.Text = Txt
                ' Typed rows draw a dotted top border from index RowType on; e.g. RowType 3 leaves
                ' cells 0 to 2 plain and borders cells 3 onward.
                If RowType <> 0 And RowType - 1 < i Then
                    Tcell.BorderWidth = 1
                    Tcell.BorderDashStyle = DevExpress.XtraPrinting.BorderDashStyle.Dot
                    Tcell.Borders = DevExpress.XtraPrinting.BorderSide.Top
                End If
                Tcell.WidthF = 1 'we need this, else if we say 0 the Size of Cell is streachable and take the larger with as possible
                xrtages(UBound(xrtages)).Cells.Add(Tcell)
            Next i
        Next iRow
        dtauftragwaren = Nothing
        GenTabrowWaren = xrtages
    End Function
    ''' <summary>
    ''' Header cells are left-aligned for plain text columns and right-aligned for formatted ones,
    ''' starting at width 50.
    ''' </summary>
    Private Function GenTabHeaderCell(Cap As String, strFormat As String) As XRTableCell
        Dim XRTcell As New XRTableCell
        XRTcell.Text = Cap
        If strFormat = "" Then
            XRTcell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Else
            XRTcell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
        End If
        XRTcell.WidthF = 50
        GenTabHeaderCell = XRTcell
    End Function
End Class
