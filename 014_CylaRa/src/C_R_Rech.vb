' Builds the content of printed documents for a header record in RECH_KOPF: money and quantity
' totals as formatted strings, an RTF text whose text-block codes are expanded, and XtraReports
' table rows for the wood section (RECH_HOLZ) and the goods section. Every query goes through
' c_data.Table, and numbers are turned into text with c_format.to_string before they leave a
' method. The wood rows come from GenTabrowHolzNew, driven by RECH_KOPF.CONFIG_HOLZ. The goods
' rows come from GenTabrowWaren, driven by CONFIG_WAREN, which relies on GenWarenDt to produce
' detail, subtotal and total rows tagged with a level. Both row builders return an array whose
' element 0 is the header row and report how many trailing fixed columns they appended.
Imports WfpLoc.C_Loc
Imports WfpDAL
Imports JalreVik.C_Gen
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraBars
Imports PelviRio
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

''' <summary>
''' Holds no fields, so each call works only from its arguments and fresh database reads.
''' </summary>
Public Class C_R_Rech


#Region " Berechnungen "

    ''' <summary>
    ''' Returns the goods total of one header: NETTOPREIS_WAREN when IST_NETTO = 1, else the sum of
    ''' MENGE * PREIS_EINH over its RECH_WAREN rows. The LEFT JOIN ON 1=1 attaches the single
    ''' aggregate row to the header row, and the "0" prefix keeps the literal numeric (ID 5 becomes
    ''' 05).
    ''' </summary>
    Public Function SumArticel(ByVal ID As Integer) As String
        Dim strRes As String = ""
        Dim tmpdt As DataTable
        tmpdt = c_data.Table("SELECT CASE WHEN RECH_KOPF.IST_NETTO =1 THEN " & _
        "  RECH_KOPF.NETTOPREIS_WAREN  ELSE RW.PREIS END SUM_PREIS " & _
        " FROM RECH_KOPF  LEFT JOIN ( SELECT SUM(MENGE * RECH_WAREN.PREIS_EINH) " & _
        " PREIS FROM  RECH_WAREN WHERE ID_RECH_KOPF =0" & CStr(ID) & " )  RW ON 1=1 " & _
        " WHERE RECH_KOPF.ID = " & CStr(ID))


        ' An unknown header yields no row, so the result stays the empty string.
        If tmpdt.Rows.Count > 0 Then
            strRes = c_format.to_string(tmpdt.Rows(0).Item(0), "#,##0.00")
        End If
        tmpdt = Nothing
        Return strRes
    End Function

    ''' <summary>
    ''' Returns False only when the header has no RECH_WAREN rows; COUNT without GROUP BY always
    ''' returns exactly one row, so Rows(0) exists.
    ''' </summary>
    Public Function ShowArticelTable(ByVal ID As Integer) As Boolean
        Dim bolRes As Boolean = True
        Dim tmpdt As DataTable
        tmpdt = c_data.Table("SELECT COUNT(ID) FROM RECH_WAREN WHERE ID_RECH_KOPF =0" & CStr(ID))

        If tmpdt.Rows(0).Item(0) = 0 Then bolRes = False


        Return bolRes
    End Function


    ''' <summary>
    ''' Sums the quantities of non-subtotal wood rows per unit short name and joins them, e.g. two
    ''' units give "1,250.500 A, 3.000 B". The function name itself is the accumulator, so no rows
    ''' return "".
    ''' </summary>
    Public Function SumHolzMengen(ByVal ID As Integer) As String
        Dim tmpDt As DataTable
        tmpDt = c_data.Table("SELECT SUM(RECH_HOLZ.MENGE) AS MENGE, T_ME.KURZ " & _
                " FROM RECH_HOLZ " & _
                " LEFT JOIN T_ME ON T_ME.ID = RECH_HOLZ.ID_T_ME " & _
                " WHERE ID_RECH_KOPF = 0" & CStr(ID) & " and SUBTOTAL =0 " & _
                " GROUP BY T_ME.KURZ ")
        SumHolzMengen = ""
        For i As Integer = 0 To tmpDt.Rows.Count - 1
            ' The separator is added only once something is already in the result.
            SumHolzMengen &= IIf(SumHolzMengen = "", "", ", ") & c_format.to_string(tmpDt.Rows(i).Item("MENGE"), "#,##0.000") & " " & tmpDt.Rows(i).Item("KURZ").ToString
        Next
    End Function

    ''' <summary>
    ''' Returns NETTOPREIS_HOLZ for net headers; otherwise it sums, over top-level wood rows (no
    ''' ID_RECH_HOLZ_ABSCHLAG, SUBTOTAL = 0), each row's PREIS plus the PREIS of the rows reached
    ''' through RECH_HOLZ_HAB and RECH_HOLZ_ABSCHLAG. The GROUP BY in MAIN keeps each pair of wood
    ''' row and ABSCHLAG ID once, so a linked row is not counted twice. Example: a row of 1000 with
    ''' linked rows of -50 and -20 adds 930; ISNULL lets rows without links add their own price.
    ''' </summary>
    Public Function SumHolzPrice(ByVal ID As Integer) As String
        Dim strRes As String = ""
        Dim tmpdt As DataTable
        tmpdt = c_data.Table("SELECT CASE WHEN RECH_KOPF.IST_NETTO =1 THEN " & _
        "RECH_KOPF.NETTOPREIS_HOLZ ELSE H.PREIS END SUM_PREIS  " & _
        " FROM RECH_KOPF " & _
        " LEFT JOIN ( SELECT SUM(ISNULL(RECH_HOLZ.PREIS,0)+ISNULL(A.PREIS,0)) AS PREIS FROM RECH_HOLZ LEFT JOIN (SELECT MAIN.ID_RECH_HOLZ,SUM(RECH_HOLZ.PREIS) AS PREIS FROM " & _
        "(SELECT RECH_HOLZ_HAB.ID_RECH_HOLZ, RECH_HOLZ_ABSCHLAG.ID " & _
        "FROM RECH_HOLZ_HAB INNER JOIN RECH_HOLZ_ABSCHLAG ON RECH_HOLZ_ABSCHLAG.ID_RECH_HOLZ_ABSCHLAG_KOPF = RECH_HOLZ_HAB.ID_RECH_HOLZ_ABSCHLAG_KOPF " & _
        "WHERE RECH_HOLZ_HAB.ID_RECH_KOPF = 0" & CStr(ID) & " GROUP BY RECH_HOLZ_HAB.ID_RECH_HOLZ, RECH_HOLZ_ABSCHLAG.ID) MAIN INNER JOIN RECH_HOLZ ON RECH_HOLZ.ID_RECH_HOLZ_ABSCHLAG = MAIN.ID " & _
        "GROUP BY MAIN.ID_RECH_HOLZ) A ON A.ID_RECH_HOLZ = RECH_HOLZ.ID WHERE ID_RECH_HOLZ_ABSCHLAG IS NULL AND SUBTOTAL = 0 And ID_RECH_KOPF = 0" & CStr(ID) & " ) H ON 1=1 " & _
        " WHERE RECH_KOPF.ID = 0" & CStr(ID))

        If tmpdt.Rows.Count > 0 Then
            strRes = c_format.to_string(tmpdt.Rows(0).Item(0), "#,##0.00")
        End If


        Return strRes

    End Function

    ''' <summary>
    ''' Returns, through STK and Kub, the summed pieces and volume of the HAB rows linked to the
    ''' header via RECH_HOLZ_HAB. Both outputs are reset first, so the caller never sees stale
    ''' values.
    ''' </summary>
    Public Sub SumHolzStuck_Kub(ByRef STK As String, ByRef Kub As String, ByVal ID As Integer)
        STK = ""
        Kub = ""
        Dim tmpdt As DataTable
        tmpdt = c_data.Table("SELECT SUM(STK) AS STUCK, SUM(KUBATUR) AS KUB " & _
                " FROM HAB " & _
                " LEFT JOIN RECH_HOLZ_HAB ON RECH_HOLZ_HAB.ID_HAB = HAB.ID " & _
                " WHERE RECH_HOLZ_HAB.ID_RECH_KOPF = 0" & CStr(ID))

        ' The aggregate has no GROUP BY, so one row comes back even when nothing is linked.
        If tmpdt.Rows.Count > 0 Then
            STK = c_format.to_string(tmpdt.Rows(0).Item("STUCK"), "#,##0.00")
            Kub = c_format.to_string(tmpdt.Rows(0).Item("KUB"), "#,##0.00")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Loads obj (RTF bytes or DBNull) into rec. When bolView is set and there is text, every
    ''' T_TEXTBAUSTEIN code (KURZ) found in the document is replaced by its LANG text or by the
    ''' result of the scalar SQL function named in PACKAGE_AUFRUF. ID is only used as a function
    ''' argument.
    ''' </summary>
    Public Sub FillZustexfRTF(ByVal ID As Integer, ByRef rec As RichEditControl, ByVal obj As Object, ByVal bolView As Boolean)
        ' For DBNull this sets empty text and so clears the previous content; a byte array is then
        ' overwritten by LoadDocument.
        rec.Text = obj.ToString
        If Not IsDBNull(obj) Then
            ' Any non-DBNull value is cast to Byte(), so callers must pass RTF bytes.
            Dim tmpstream As New IO.MemoryStream(CType(obj, Byte()))
            rec.Document.LoadDocument(tmpstream, DevExpress.XtraRichEdit.DocumentFormat.Rtf)
        End If

        If rec.Text <> "" And bolView = True Then
            Dim rt As DataTable = c_data.Table("SELECT KURZ,LANG,PACKAGE_AUFRUF FROM T_TEXTBAUSTEIN")
            For i As Integer = 0 To rt.Rows.Count - 1
                ' Only codes that occur in the document are resolved, so unused codes cost no
                ' database call.
                If rec.Document.FindAll(rt.Rows(i).Item("KURZ").ToString, DevExpress.XtraRichEdit.API.Native.SearchOptions.None).Length > 0 Then
                    Dim strFcn As String = rt.Rows(i).Item("PACKAGE_AUFRUF").ToString.Trim
                    If strFcn <> "" Then
                        Dim strFnct As String = ""
                        ' Splits a call written as "name(args)": "dbo.F('A',X)" gives strFnct
                        ' "dbo.F" and strFcn "'A',X". Without a closing parenthesis at the end,
                        ' strFnct stays empty and the existence check below decides.
                        If InStr(strFcn, "(") <> 0 And Right(strFcn, 1) = ")" Then
                            strFnct = Mid(strFcn, 1, InStr(strFcn, "(") - 1)
                            strFcn = Mid(strFcn, InStr(strFcn, "(") + 1)
                            strFcn = Mid(strFcn, 1, strFcn.Length - 1)
                        End If
                        ' Accepts the name only if it resolves to an object that is not a stored
                        ' procedure, since the call is made inside a SELECT. Quotes are doubled so
                        ' the name stays one literal.
                        If c_data.Table(" SELECT  COUNT(name)  FROM dbo.sysobjects  WHERE   id = OBJECT_ID(N'" & _
                         Replace(strFnct, "'", "''") & "')  AND OBJECTPROPERTY(id, N'IsProcedure') = 0 ").Rows(0).Item(0) > 0 Then

                            ' Quoted arguments are passed on as literals, and every other argument
                            ' is replaced by ID. For ID 42, "'A',X" becomes "'A',42".
                            Dim alPara() As String = strFcn.Split(",")
                            Dim strPara As String = ""
                            For l As Integer = 0 To UBound(alPara)
                                strFcn = alPara(l).ToString.Trim
                                If Left(strFcn, 1) = "'" And Right(strFcn, 1) = "'" Then
                                    strFcn = Mid(strFcn, 2, strFcn.Length - 2)
                                    strPara &= IIf(strPara = "", "", ",") & "'" & strFcn & "'"
                                Else
                                    strPara &= IIf(strPara = "", "", ",") & CStr(ID)
                                End If
                            Next
                            ' A failing call puts the text "Fehler!!!" into the document instead
                            ' of raising.
                            Try
                                strFcn = c_data.Table(" SELECT " & strFnct & "(" & strPara & ")").Rows(0).Item(0).ToString
                            Catch ex As Exception
                                strFcn = "Fehler!!!"
                            End Try

                        Else
                            ' No matching function: the code is replaced by this fixed text.
                            strFcn = "[Ergebnis ist nicht definiert$]"
                        End If


                    Else
                        ' No function configured: the plain long text is used.
                        strFcn = rt.Rows(i).Item("LANG").ToString
                    End If
                    ' ReplaceAll changes every occurrence of the code, not only the first.
                    rec.Document.ReplaceAll(rt.Rows(i).Item("KURZ").ToString, strFcn, DevExpress.XtraRichEdit.API.Native.SearchOptions.None)
                End If
            Next
            rt = Nothing
        End If
    End Sub

#Region " Gen Tabrows "

    ''' <summary>
    ''' Kept as the public entry point; all work is done by GenTabrowHolzNew.
    ''' </summary>
    Public Function GenTabrowHolz(ByVal pIdRechKopf As Integer, ByVal pIstLieferschein As Boolean, ByRef pFixColsByRef As Integer, ByVal pLanguage As String) As XRTableRow()
        Return GenTabrowHolzNew(pIdRechKopf, pIstLieferschein, pFixColsByRef, pLanguage)
    End Function

    ''' <summary>
    ''' Builds the wood table rows: a header row at index 0, then one row per RECH_HOLZ record, plus
    ''' group rows in brokerage cases. If the config lists no columns, only the empty header row is
    ''' returned and pFixColsByRef is not touched. Otherwise pFixColsByRef receives the number of
    ''' fixed trailing columns: 4, or 3 for a delivery note.
    ''' </summary>
    Public Function GenTabrowHolzNew(ByVal pIdRechKopf As Integer, ByVal pIstLieferschein As Boolean, ByRef pFixColsByRef As Integer, ByVal pLanguage As String) As XRTableRow()
        Dim NOK_Cap As String
        Dim NEK_Cap As String

        Dim rdt As DataTable
        Dim StrSql As String
        Dim strCols As String = ""
        Dim alColCaptions As ArrayList
        Dim strCap As String
        Dim intMe As Integer = 0
        Dim intMw2 As Integer = 0


        Dim aryConfig() As String
        Dim aryZiel() As String

        Dim tcoll As New Collection
        Dim arrRow() As DevExpress.XtraReports.UI.XRTableRow
        Dim istVermittlung As Boolean = False

        ' Default price captions come from the loaded caption set; setPreisColumnCaptions replaces
        ' them when the currency has its own price text.
        tcoll = LoadColString(2, "575,723,724,725", pLanguage)
        NOK_Cap = tcoll.Item("725")
        NEK_Cap = tcoll.Item("724")

        setPreisColumnCaptions(pIdRechKopf, NOK_Cap, NEK_Cap)


        rdt = c_data.Table("SELECT CONFIG_HOLZ FROM RECH_KOPF WHERE ID  = " & CStr(pIdRechKopf))
        ' CONFIG_HOLZ is "ids|…|n": part 0 holds the column ids separated by ';', and part 2 is
        ' the first subtotal level. ReDim Preserve ensures three entries, so missing parts read as
        ' Nothing instead of failing. Example "3;5;7||2" gives three ids and intMw2 = 2.
        aryConfig = Split(rdt.Rows(0).Item(0).ToString, "|")
        ReDim Preserve aryConfig(2)
        aryZiel = Split(IIf(IsNothing(aryConfig(0)), "", aryConfig(0)), ";")
        intMw2 = Val("0" & IIf(IsNothing(aryConfig(2)), "", aryConfig(2).ToString))

        ReDim arrRow(0)
        arrRow(0) = New XRTableRow


        ' An empty part 0 splits into a single "", which means no configured columns.
        If aryZiel.Count = 1 AndAlso aryZiel(0) = "" Then
            Return arrRow
        Else

            ' Per-header captions for COL1..COL12; row 0 is assumed to exist.
            StrSql = "SELECT COLUMN_NAME1,COLUMN_NAME2,COLUMN_NAME3,COLUMN_NAME4,COLUMN_NAME5,COLUMN_NAME6,COLUMN_NAME7,COLUMN_NAME8,COLUMN_NAME9,COLUMN_NAME10,COLUMN_NAME11,COLUMN_NAME12 FROM RECH_HOLZ_COLUMN_NAMES WHERE ID_RECH_KOPF=" & pIdRechKopf
            rdt = New DataTable
            rdt = c_data.Table(StrSql)

            ' When another language is requested, captions are replaced by the names of the
            ' matching RECH_HDS entries in that language. Only positions 0 to 11 are changed, and
            ' only for positive ids with a non-empty name; the ComboBox only serves as a holder
            ' for the list.
            If pLanguage <> "" AndAlso pLanguage <> WfpLoc.C_Loc.Language Then
                Dim cb As New ComboBox
                cb.Items.Clear()
                ComboTypFill(TypGen("RECH_HDS"), cb, pLanguage)
                For ii As Integer = 0 To aryZiel.Count - 1
                    Dim id2f As Integer = Val("0" & Trim(aryZiel(ii)))
                    If id2f > 0 AndAlso ii <= 11 Then
                        Dim tmpstr As String = (From tmpl In cb.Items.Cast(Of PelviRio.MyList) Where tmpl.ID = id2f).FirstOrDefault?.Name
                        If tmpstr <> "" Then
                            rdt.Rows(0).Item(ii) = tmpstr
                        End If
                    End If
                Next
            End If


            alColCaptions = New ArrayList

            StrSql = ""


            ' At most twelve configured columns, matching COL1..COL12.
            If UBound(aryZiel) > 11 Then ReDim Preserve aryZiel(11)

            ' The first id that GetColumn does not resolve ends the loop, and later ids are
            ' dropped. pcID is kept in alColCaptions as that column's format; an empty format
            ' makes the cell left-aligned raw text. Header cell i, query column COLi+1 and
            ' alColCaptions index i must stay aligned.
            For i As Integer = 0 To UBound(aryZiel)
                Dim pcID As String = ""
                strCap = GetColumn(TypGen("RECH_HDS"), aryZiel(i), False, False, pcID)
                If strCap = "" Then
                    Exit For
                Else
                    StrSql &= "RECH_HOLZ.COL" & CStr(i + 1) & ","
                    alColCaptions.Add(pcID)
                    arrRow(UBound(arrRow)).Cells.Add(GenTabHeaderCell(rdt.Rows(0).Item(i).ToString, pcID, i = 0))
                End If
            Next
            ' The fixed columns follow in the same order as the SELECT below (quantity, unit,
            ' optional unit price, price). The data loop reads cells by position, so this order
            ' and the query order must match.
            arrRow(UBound(arrRow)).Cells.Add(GenTabHeaderCell(tcoll.Item("575"), "0.000", False))
            alColCaptions.Add("#,##0.000")

            arrRow(UBound(arrRow)).Cells.Add(GenTabHeaderCell(tcoll.Item("723"), "", False))
            alColCaptions.Add("")

            If Not pIstLieferschein Then
                arrRow(UBound(arrRow)).Cells.Add(GenTabHeaderCell(NEK_Cap, "0.00", False))
                alColCaptions.Add("#,##0.00")
            End If
            arrRow(UBound(arrRow)).Cells.Add(GenTabHeaderCell(NOK_Cap, "0.00", False))
            alColCaptions.Add("#,##0.00")


            ' Columns after PREIS (SUBTOTAL, ID, BEZEICHNUNG) are read only by name, because the
            ' cell loop stops at alColCaptions.Count - 1.
            StrSql = "SELECT  " & StrSql & "RECH_HOLZ.MENGE,T_ME.KURZ," & _
                        IIf(Not pIstLieferschein, "RECH_HOLZ.PREIS_EINH,", "") & _
                    "RECH_HOLZ.PREIS,RECH_HOLZ.SUBTOTAL, RECH_HOLZ.ID,RECH_HOLZ_ABSCHLAG.BEZEICHNUNG"
            StrSql &= " FROM RECH_HOLZ "
            StrSql &= " LEFT JOIN T_ME ON T_ME.ID = RECH_HOLZ.ID_T_ME"
            StrSql &= " LEFT JOIN RECH_HOLZ_ABSCHLAG ON RECH_HOLZ_ABSCHLAG.ID = RECH_HOLZ.ID_RECH_HOLZ_ABSCHLAG"
            StrSql &= " WHERE RECH_HOLZ.ID_RECH_KOPF = " & pIdRechKopf
            StrSql &= " ORDER BY RECH_HOLZ.ID"


            Dim tmpdt As DataTable
            ' ISNULL turns a header without a business case into a non-brokerage case.
            tmpdt = c_data.Table("SELECT ISNULL(T_GESCHAEFTSFALL.IST_VERMITTLUNG,0)  IST_VERMITTLUNG" & _
                        " FROM RECH_KOPF" & _
                        " LEFT JOIN T_GESCHAEFTSFALL ON T_GESCHAEFTSFALL.ID= RECH_KOPF.ID_T_GESCHAEFTSFALL" & _
                        " WHERE RECH_KOPF.ID=" & CStr(pIdRechKopf))
            If tmpdt.Rows.Count > 0 Then
                istVermittlung = tmpdt.Rows(0).Item("IST_VERMITTLUNG")
            End If
            tmpdt = Nothing

            Dim rt As DataTable = c_data.Table(StrSql)

            ' For brokerage headers, the smallest ID per COL1 value among top-level rows marks the
            ' start of a group. With ID 10 and 11 having COL1 "A" and ID 12 having "B", rows 10
            ' and 12 get a group row before them.
            StrSql = "SELECT MIN(ID) AS ID FROM RECH_HOLZ " & _
                        " WHERE ID_RECH_HOLZ_ABSCHLAG IS NULL" & _
                        " AND ID_RECH_KOPF = " & pIdRechKopf & _
                        " GROUP BY COL1 ORDER BY ID"
            rdt = c_data.Table(StrSql)

            With rt
                Dim bolBlock As FontStyle
                Dim iSub As Integer
                ' Every row of rt produces a table row.
                For i As Integer = 0 To .Rows.Count - 1

                    ' The group row is bold, has a single cell showing COL1 and carries a tag, so
                    ' the later column removal leaves it alone.
                    If istVermittlung Then
                        If rdt.Select("ID = " & .Rows(i).Item("ID")).Length > 0 Then
                            ReDim Preserve arrRow(UBound(arrRow) + 1)
                            arrRow(UBound(arrRow)) = New XRTableRow With {.Tag = "IST_VERMITTLUNG_GROUP"}
                            Dim fontXx As FontStyle = FontStyle.Bold
                            arrRow(UBound(arrRow)).Font = New Font(arrRow(UBound(arrRow)).Font.Name, arrRow(UBound(arrRow)).Font.Size, fontXx)
                            Dim NewTCell As New XRTableCell
                            NewTCell.WordWrap = True
                            NewTCell.TextAlignment = TextAlignment.MiddleLeft
                            NewTCell.WidthF = 1
                            NewTCell.Text = .Rows(i).Item("COL1").ToString
                            NewTCell.BorderWidth = 1
                            NewTCell.BorderDashStyle = BorderDashStyle.Double
                            NewTCell.Borders = BorderSide.Top Or BorderSide.Bottom

                            arrRow(UBound(arrRow)).Cells.Add(NewTCell)
                        End If
                    End If

                    ReDim Preserve arrRow(UBound(arrRow) + 1)
                    arrRow(UBound(arrRow)) = New XRTableRow
                    ' SUBTOTAL 0 is a normal row and resets intMe to -1. A run of subtotal rows
                    ' then counts down from intMw2: with intMw2 = 3, three subtotal rows get
                    ' levels 3, 2 and 1.
                    iSub = .Rows(i).Item("SUBTOTAL")
                    If iSub = 0 Then
                        bolBlock = FontStyle.Regular
                        intMe = -1
                    Else
                        bolBlock = FontStyle.Bold
                        intMe = IIf(intMe = -1, intMw2, intMe - 1)
                        iSub = intMe
                    End If
                    arrRow(UBound(arrRow)).Font = New Font(arrRow(UBound(arrRow)).Font.Name, arrRow(UBound(arrRow)).Font.Size, bolBlock)

                    For y As Integer = 0 To alColCaptions.Count - 1

                        Dim NewTCell As New XRTableCell
                        Dim strval As String = ""
                        ' The second-to-last fixed cell shows the deduction name instead of its
                        ' value when BEZEICHNUNG is set. That is the unit price column, or the
                        ' unit column for a delivery note.
                        If y = alColCaptions.Count - 2 AndAlso .Rows(i).Item("BEZEICHNUNG").ToString <> "" Then
                            NewTCell.TextAlignment = TextAlignment.MiddleRight
                            strval = .Rows(i).Item("BEZEICHNUNG").ToString
                        ElseIf alColCaptions(y) = "" Then
                            NewTCell.TextAlignment = TextAlignment.MiddleLeft
                            strval = .Rows(i).Item(y).ToString
                        Else
                            If y <> 0 Then
                                NewTCell.TextAlignment = TextAlignment.MiddleRight
                            End If
                            ' Configured COLn columns are shown unformatted; only the fixed
                            ' numeric columns go through their format.
                            If .Columns(y).ColumnName = "COL" & CStr(y + 1) Then
                                strval = .Rows(i).Item(y).ToString
                            Else
                                strval = c_format.to_string(.Rows(i).Item(y), alColCaptions(y))
                            End If
                        End If
                        ' Long texts are cut to 47 characters plus "...", i.e. 50 in total.
                        If strval.Length > 50 Then strval = strval.Substring(0, 47) & "..."
                        NewTCell.Text = strval

                        ' A subtotal row of level L gets a dotted top border on cells from index L
                        ' - 1 onward; level 2 starts at the second cell.
                        If iSub <> 0 AndAlso iSub <= y + 1 Then
                            NewTCell.BorderWidth = 1
                            NewTCell.BorderDashStyle = BorderDashStyle.Dot
                            NewTCell.Borders = BorderSide.Top
                        End If
                        NewTCell.WidthF = 1
                        arrRow(UBound(arrRow)).Cells.Add(NewTCell)
                    Next

                Next
            End With
            ' Counts quantity, unit and price, plus the unit price when this is not a delivery
            ' note.
            pFixColsByRef = 3 + IIf(Not pIstLieferschein, 1, 0) 'Menge Me Nok, Nek

            ' In brokerage mode, COL1 already appears in the group rows, so the first cell is
            ' removed from the header and every data row. Tag Is Nothing is tested first so that
            ' OrElse skips comparing Nothing.
            If istVermittlung Then
                For i As Integer = 0 To arrRow.Count - 1
                    If arrRow(i).Tag Is Nothing OrElse arrRow(i).Tag <> "IST_VERMITTLUNG_GROUP" Then
                        arrRow(i).DeleteCell(arrRow(i).Cells(0))
                    End If
                Next
            End If


            Return arrRow
        End If


    End Function

    ''' <summary>
    ''' Builds the goods table rows from CONFIG_WAREN ("ids|flag|groups") plus the fixed ids in
    ''' colToList. GenWarenDt supplies detail rows with level 0 and subtotal rows with a higher
    ''' level. A column with id 905 is not shown as a cell; its text becomes an extra wrapped row
    ''' below its detail row. Returns the header row at index 0 and sets pFixColsByRef.
    ''' </summary>
    Public Function GenTabrowWaren(ByVal pIdRechKopf As Integer, ByVal pIstLieferschein As Boolean, ByRef pFixColsByRef As Integer, ByVal pLanguage As String) As XRTableRow()
        Dim rdt As DataTable
        Dim strSql As String
        Dim istTysEA As Boolean = False
        Dim alColCols As ArrayList
        Dim intMenge2f As Integer = 0
        Dim intMw2 As Integer = 0
        Dim aryConfig() As String
        Dim aryZiel() As String
        Dim hideString As String
        Dim showRef As Boolean
        Dim intMwst2 As Integer
        Dim arrRows() As DevExpress.XtraReports.UI.XRTableRow
        Dim cb_rechfadoc As New ComboBox
        ' Id 106 is left out for delivery notes, so the fixed part has six ids including 194, or
        ' seven.
        Dim colToList As String = IIf(pIstLieferschein = False, "107;112;106;126;125;114", "107;112;126;125;114")
        colToList &= ";194" 'waehrung
        ' The combo holds the RECHFADOC entries in the requested language and is used to look up
        ' header captions by id.
        ComboTypFill("RECHFADOC", cb_rechfadoc, pLanguage)

        strSql = "SELECT CONFIG_WAREN FROM RECH_KOPF WHERE ID  = " & CStr(pIdRechKopf)
        Dim tt As Boolean = False
        rdt = c_data.Table(strSql)
        ' Without a stored config, default ids are used with no grouping and no subtotal levels.
        If IsDBNull(rdt.Rows(0).Item(0)) Then
            hideString = "105;103"
            showRef = False
            intMwst2 = 0
        Else
            ' ReDim Preserve ensures three parts. "101;102|1|2" gives the id list "101;102",
            ' showRef True and two groups; a missing part 2 becomes CInt("0") = 0.
            aryConfig = Split(rdt.Rows(0).Item(0), "|")
            ReDim Preserve aryConfig(2)
            hideString = (aryConfig(0))
            showRef = aryConfig(1) = "1"
            intMwst2 = CInt("0" & aryConfig(2))
        End If
        rdt = Nothing
        ReDim arrRows(0)
        arrRows(0) = New XRTableRow
        alColCols = New ArrayList
        ' The ';' is inserted only when both lists are non-empty, e.g. "105;103;107;…;194".
        Dim alHideCol() As String = (Split(hideString & IIf(colToList = "", "", IIf(hideString = "", "", ";") & colToList), ";"))
        Dim alWaren As New ArrayList
        If alHideCol.Count = 1 AndAlso alHideCol(0) = "" Then
            Return arrRows

        Else


            Dim kk As Integer = -1

            ' Only ids that GetColumn resolves go to alWaren and alColCols. Later code indexes
            ' alHideCol, alColCols and the tdt columns by the same position, so it relies on every
            ' id resolving. tt records whether id 905 is present.
            For i As Integer = 0 To UBound(alHideCol)
                If CInt("0" & alHideCol(i).ToString) = 905 Then tt = True
                If CInt("0" & alHideCol(i).ToString) = 194 Then kk = i 'waehrung position
                Dim strColCaption As String = ""
                Dim strCol As String = GetColumn(TypGen("RECHFADOC"), alHideCol(i), False, False, strColCaption)

                If strCol <> "" Then
                    alWaren.Add(alHideCol(i))
                    alColCols.Add(strColCaption)
                End If
            Next


            Dim strMenge As String = ""
            Dim iKubatur As Double = 0
            Dim zeAnz As Integer = 0
            Dim GroupHead As Boolean
            Dim alRowGroup As New List(Of Integer)
            ' tdt has one column per resolved id plus a final level column: 0 for detail rows,
            ' above 0 for subtotals, -1 for the closing total row.
            Dim tdt As DataTable = GenWarenDt("RECHFADOC", "", "RECH_KOPF.ID = " & pIdRechKopf, alWaren, showRef, intMwst2)
            tdt.Rows(tdt.Rows.Count - 1).Delete() 'dump anzahl subtotal

            Dim showAllColumns As Boolean = True

            ' When the value column three from the end (four when the 194 column exists) is empty
            ' or zero in every row, showAllColumns stays True. That column and the one before it
            ' are then hidden, and the fixed count drops by 2.
            For i As Integer = 0 To tdt.Rows.Count - 1
                If (tdt.Rows(i).Item(tdt.Columns.Count - 3 + IIf(kk = -1, 0, -1)).ToString <> "" AndAlso c_format.to_string(tdt.Rows(i).Item(tdt.Columns.Count - 3 + IIf(kk = -1, 0, -1)), alColCols(tdt.Columns.Count - 3 + IIf(kk = -1, 0, -1))) <> 0) Then
                    showAllColumns = False
                    Exit For
                End If
            Next
            ' Example without delivery note: seven ids in colToList, minus 1 for the 194 column,
            ' gives 6, or 4 when the two columns are hidden.
            pFixColsByRef = UBound(Split(colToList, ";")) + 1 + IIf(showAllColumns, -2, 0) + IIf(kk = -1, 0, -1)

            ' The 194 column is last and is never shown, so the loop stops before it. When the
            ' columns are not hidden, the last header gets the caption of key 1822 instead of the
            ' combo name.
            For n As Integer = 0 To alWaren.Count - 1 + IIf(kk = -1, 0, -1)
                Dim strTCaption As String = ""
                If Not showAllColumns AndAlso n = alWaren.Count - 1 + IIf(kk = -1, 0, -1) Then 'checked cols
                    strTCaption = LoadColString(0, "1822", pLanguage).Item("1822")
                Else
                    For y As Integer = 0 To cb_rechfadoc.Items.Count - 1
                        If alHideCol(n).ToString = cb_rechfadoc.Items(y).id.ToString Then
                            strTCaption = cb_rechfadoc.Items(y).Name
                            Exit For
                        End If
                    Next
                End If

                ' Header cells are skipped for the two hidden columns and for the 905 column, so
                ' the header matches the data cells below.
                If Not (showAllColumns AndAlso ((n = alWaren.Count - 2 + IIf(kk = -1, 0, -1)) Or n = alWaren.Count - 3 + IIf(kk = -1, 0, -1))) AndAlso CInt("0" & alHideCol(n).ToString) <> 905 Then
                    arrRows(UBound(arrRows)).Cells.Add(GenTabHeaderCell(strTCaption, alColCols(n), n = 0))
                End If
            Next

            Dim strBez As String = ""

            For i As Integer = 0 To tdt.Rows.Count - 1
                strBez = ""
                ' Subtotal rows (level not 0) blank the fifth column from the end (sixth with the
                ' 194 column) before rendering.
                If tdt.Rows(i).Item(tdt.Columns.Count - 1) <> 0 Then
                    tdt.Rows(i).Item(tdt.Columns.Count - 5 + IIf(kk = -1, 0, -1)) = System.DBNull.Value
                End If

                ReDim Preserve arrRows(UBound(arrRows) + 1)
                arrRows(UBound(arrRows)) = New XRTableRow

                ' Detail rows are recorded in alRowGroup as candidates for a bottom border;
                ' subtotal rows are bold.
                Dim intVitbUnderline As Integer = tdt.Rows(i).Item(tdt.Columns.Count - 1)
                zeAnz = tdt.Rows.Count
                Dim bolBlock As FontStyle
                If intVitbUnderline = 0 Then
                    GroupHead = False
                    alRowGroup.Add(UBound(arrRows))
                    bolBlock = FontStyle.Regular
                Else
                    GroupHead = True
                    bolBlock = FontStyle.Bold
                End If

                arrRows(UBound(arrRows)).Font = New Font(arrRows(UBound(arrRows)).Font.Name, arrRows(UBound(arrRows)).Font.Size, bolBlock)

                ' Stops before the level column and, when present, the 194 column.
                For v As Integer = 0 To tdt.Columns.Count - 2 + IIf(kk = -1, 0, -1)
                    If Not (showAllColumns AndAlso ((v = tdt.Columns.Count - 3 + IIf(kk = -1, 0, -1)) Or (v = tdt.Columns.Count - 4 + IIf(kk = -1, 0, -1)))) Then

                        If CInt("0" & alHideCol(v).ToString) = 905 Then
                            strBez = tdt.Rows(i).Item(v).ToString

                        Else
                            Dim NewTCell As New XRTableCell
                            Dim specText As String = ""

                            If alColCols(v) = "" Then
                                NewTCell.TextAlignment = TextAlignment.MiddleLeft
                                specText = tdt.Rows(i).Item(v).ToString
                            Else
                                If v <> 0 Then NewTCell.TextAlignment = TextAlignment.MiddleRight
                                ' When the 194 column exists, values of id 107 take 0–4 decimals
                                ' from it. A "2" gives "#,##0.00", so 1234.5 prints as "1,234.50";
                                ' any other value falls back to the column format.
                                If CInt("0" & alHideCol(v).ToString) = 107 AndAlso kk <> -1 Then
                                    Select Case tdt.Rows(i).Item(kk).ToString
                                        Case "0"
                                            specText = c_format.to_string(tdt.Rows(i).Item(v), "#,##0")
                                        Case "1"
                                            specText = c_format.to_string(tdt.Rows(i).Item(v), "#,##0.0")
                                        Case "2"
                                            specText = c_format.to_string(tdt.Rows(i).Item(v), "#,##0.00")
                                        Case "3"
                                            specText = c_format.to_string(tdt.Rows(i).Item(v), "#,##0.000")
                                        Case "4"
                                            specText = c_format.to_string(tdt.Rows(i).Item(v), "#,##0.0000")
                                        Case Else
                                            specText = c_format.to_string(tdt.Rows(i).Item(v), alColCols(v))
                                    End Select
                                Else
                                    specText = c_format.to_string(tdt.Rows(i).Item(v), alColCols(v))
                                End If
                            End If
                            ' A subtotal of level L gets a dotted top border on its first L + 1
                            ' cells; level 1 marks cells 0 and 1.
                            If intVitbUnderline <> 0 And intVitbUnderline + 1 > v Then
                                NewTCell.BorderWidth = 1
                                NewTCell.BorderDashStyle = BorderDashStyle.Dot
                                NewTCell.Borders = BorderSide.Top
                            End If

                            NewTCell.Text = specText
                            NewTCell.WidthF = 1
                            arrRows(UBound(arrRows)).Cells.Add(NewTCell)
                        End If
                    End If
                Next
                ' When a description follows, the border moves from the detail row to the
                ' description row added below.
                If strBez <> "" Then alRowGroup.Remove(UBound(arrRows))

                If strBez <> "" Then
                    ReDim Preserve arrRows(UBound(arrRows) + 1)

                    arrRows(UBound(arrRows)) = New XRTableRow With {.Tag = "IST_WAREN_BESCHREIBUNG"}

                    Dim NewTCell As New XRTableCell
                    NewTCell.TextAlignment = TextAlignment.MiddleLeft
                    NewTCell.WidthF = 1
                    NewTCell.WordWrap = True
                    NewTCell.CanGrow = True
                    NewTCell.CanShrink = True
                    ' XRTableCell derives from XRLabel, and the cast gives access to Multiline.
                    CType(NewTCell, XRLabel).Multiline = True

                    NewTCell.Text = strBez
                    arrRows(UBound(arrRows)).Cells.Add(NewTCell)
                    ' Adds one empty cell per fixed column after the description cell.
                    For w As Integer = 0 To pFixColsByRef - 1
                        arrRows(UBound(arrRows)).Cells.Add(New XRTableCell With {.WidthF = 1})
                    Next
                    alRowGroup.Add(UBound(arrRows))
                End If
            Next
            tdt = Nothing

            ' Only when id 905 is configured do detail and description rows get a solid bottom
            ' line, and only on the cells before the fixed columns.
            For u As Integer = 0 To UBound(arrRows)
                If tt AndAlso alRowGroup.Contains(u) Then
                    For w As Integer = 0 To arrRows(u).Cells.Count - pFixColsByRef - 1
                        arrRows(u).Cells(w).BorderWidth = 1
                        arrRows(u).Cells(w).BorderDashStyle = BorderDashStyle.Solid
                        arrRows(u).Cells(w).Borders = BorderSide.Bottom
                    Next
                End If
            Next

            ComboTypFill("RECH_HDS", cb_rechfadoc, "")

            Return arrRows
        End If
    End Function
#End Region


#Region " Private Funktionen "

    ''' <summary>
    ''' Builds a one-line description of a HAB_KOPF record and an address. Segments for name, number
    ''' and names, company, postcode and place, street, tax ids, tax code and certificates are
    ''' separated by '|', then trimmed, and empty ones are dropped before joining with ", ".
    ''' </summary>
    Private Function GetGroupHeaderText(ByVal pIdHabKopf As Integer, ByVal pIdAdr As Integer) As String

        Dim tcoll As Collection = LoadColString(2, "342,22,710,711,24,712,432", "")

        Dim ff As String = ""

        ' MAIN is built from the two literal ids, so one row comes back even when neither record
        ' exists. FOR XML PATH joins the certificates valid on the HAB date with "; ", and STUFF
        ' removes the leading two characters.
        Dim rdt As DataTable = c_data.Table("SELECT HAB_KOPF.NAME  AS HAB_NAME," & _
                                   "ADR.NUMMER ADR_NUMMER , " & _
                                   "ADR.NAME ADR_NAME , " & _
                                   "ADR.VORNAME ,ADR.FIRMA ,ADR.PLZ  ,ADR.ORT  ,ADR.STRASSE ,ADR.STEUERNUMMER ,ADR.UID_NUMMER , " & _
                                   "CASE WHEN ADR.ID_T_MWST IS NULL THEN N'nicht vorhanden' else T_MWST.KURZ end ADR_MWST, " & _
                                    " ZERT = stuff((select '; ' + T_ZERT_ART.LANG + ' ,' + ADR_ZERT.NUMMER " & _
                                    " FROM ADR_ZERT  " & _
                                    " LEFT JOIN T_ZERT_ART ON T_ZERT_ART.ID = ADR_ZERT.ID_T_ZERT_ART " & _
                                    " WHERE ADR_ZERT.ID_ADR = MAIN.ID_ADR AND HAB_KOPF.DATUM_HAB between ISNULL(ADR_ZERT.DAT_VON, HAB_KOPF.DATUM_HAB) AND ISNULL(ADR_ZERT.DAT_BIS, HAB_KOPF.DATUM_HAB) " & _
                                    " FOR XML PATH('')), 1, 2, '')   " & _
                                    "FROM ( SELECT " & CStr(pIdHabKopf) & " as ID_HAB_KOPF,  " & CStr(pIdAdr) & " as ID_ADR ) MAIN " & _
                                    " LEFT JOIN HAB_KOPF ON HAB_KOPF.ID= MAIN.ID_HAB_KOPF " & _
                                    " LEFT JOIN ADR ON ADR.ID = MAIN.ID_ADR " & _
                                    " LEFT JOIN T_MWST ON T_MWST.ID = ADR.ID_T_MWST")
        Dim zeile As String = ""
        Dim zz As String

        With rdt.Rows(0)

            ' Empty name or number print as "leer", so those two segments never disappear.
            zz = tcoll.Item("432") & ": " & IIf(.Item("HAB_NAME").ToString = "", "leer", .Item("HAB_NAME").ToString)

            zeile = tcoll.Item("22") & ": " & IIf(.Item("ADR_NUMMER").ToString = "", "leer", .Item("ADR_NUMMER").ToString)
            If Not IsDBNull(.Item("ADR_NAME")) Then
                zeile &= " " & .Item("ADR_NAME").ToString
            End If

            If Not IsDBNull(.Item("VORNAME")) Then
                zeile &= " " & .Item("VORNAME").ToString
            End If
            zeile &= "|"

            If Not IsDBNull(.Item("FIRMA")) Then
                zeile &= " " & .Item("FIRMA").ToString
            End If
            zeile &= "|"

            If Not IsDBNull(.Item("PLZ")) Then
                zeile &= " " & .Item("PLZ").ToString
            End If
            If Not IsDBNull(.Item("ORT")) Then
                zeile &= " " & .Item("ORT").ToString
            End If
            zeile &= "|"

            If Not IsDBNull(.Item("STRASSE")) Then
                zeile &= " " & .Item("STRASSE").ToString
            End If

            zeile &= "|"
            If Not IsDBNull(.Item("STEUERNUMMER")) Then
                zeile &= " " & tcoll.Item("710") & ": " & .Item("STEUERNUMMER").ToString
            End If

            zeile &= "|"
            If Not IsDBNull(.Item("UID_NUMMER")) Then
                zeile &= " " & tcoll.Item("711") & ": " & .Item("UID_NUMMER").ToString
            End If

            zeile &= "|"
            If Not IsDBNull(.Item("ADR_MWST")) Then
                zeile &= " " & tcoll.Item("712") & ": " & .Item("ADR_MWST").ToString
            End If

            zeile &= "|"
            If Not IsDBNull(.Item("ZERT")) Then
                zeile &= " " & tcoll.Item("24") & ": " & .Item("ZERT").ToString
            End If

        End With


        ' Example: "A: x", "B: 12 N V", "|", " Y" becomes "A: x, B: 12 N V, Y".
        Dim za As String() = Split(zz & "|" & zeile, "|")
        For i As Integer = 0 To za.Count - 1
            If Trim(za(i)) <> "" Then ff &= IIf(ff = "", "", ", ") & Trim(za(i))
        Next

        Return ff
    End Function


    ''' <summary>
    ''' Header cells of text columns (empty format) and the first cell align left; numeric columns
    ''' align right.
    ''' </summary>
    Private Function GenTabHeaderCell(ByVal pCap As String, ByVal pStrFormat As String, ByVal pFirstCell As Boolean) As XRTableCell
        Dim newTCell As New XRTableCell
        newTCell.Text = pCap
        If pFirstCell Or pStrFormat = "" Then
            newTCell.TextAlignment = TextAlignment.MiddleLeft
        Else
            newTCell.TextAlignment = TextAlignment.MiddleRight
        End If
        newTCell.WidthF = 50
        Return newTCell
    End Function

    ''' <summary>
    ''' Only when the header's currency has a PREIS_TEXT are both captions replaced: the price
    ''' caption by that text, the unit price caption by the text plus caption 4433. Otherwise the
    ''' caller's defaults stay unchanged; the inner join gives no row when there is no currency.
    ''' </summary>
    Public Sub setPreisColumnCaptions(ByVal pIdRechKopf As Integer, ByRef pColCaptionPreisByRef As String, ByRef pColCaptionPreisEinhByRef As String)
        Dim rt As DataTable = c_data.Table("select T_WAEHRUNG.PREIS_TEXT from RECH_KOPF inner join T_WAEHRUNG" & _
                " on T_WAEHRUNG.ID = RECH_KOPF.ID_T_WAEHRUNG WHERE RECH_KOPF.ID= 0" & CStr(pIdRechKopf))
        If rt.Rows.Count > 0 AndAlso rt.Rows(0).Item("PREIS_TEXT").ToString <> "" Then
            Dim coll As Collection = LoadColString(2, "4433", "")

            pColCaptionPreisByRef = rt.Rows(0).Item("PREIS_TEXT").ToString
            pColCaptionPreisEinhByRef = rt.Rows(0).Item("PREIS_TEXT").ToString & " " & coll("4433")
        End If
        rt = Nothing
    End Sub

    ''' <summary>
    ''' Returns RECH_KOPF.LANGUAGE, or "" when it is empty or the header is missing; the ADR join
    ''' does not change the result.
    ''' </summary>
    Public Function getLanguage(ByVal pIdRechKopf As Integer) As String
        Dim rt As DataTable = c_data.Table("SELECT RECH_KOPF.LANGUAGE " & _
                             " FROM RECH_KOPF" & _
        " LEFT JOIN ADR ON ADR.ID = RECH_KOPF.ID_ADR_KU " & _
        " WHERE RECH_KOPF.ID=0" & CStr(pIdRechKopf))
        If rt.Rows.Count > 0 AndAlso rt.Rows(0).Item("LANGUAGE").ToString <> "" Then
            Return rt.Rows(0).Item("LANGUAGE").ToString
        Else
            rt = Nothing
            Return ""
        End If
    End Function

#End Region

#Region " DT Gen "

    ''' <summary>
    ''' Reads goods rows for the type of pNodeTag, one column per id in pAlId. Columns for which
    ''' GetColumn with its two True flags returns something act as group keys; the rest are value
    ''' columns. The result has columns Col0..ColN plus a level column. Without pGrouping every
    ''' source row is copied with level 0. With it, one row is emitted per closed group, then
    ''' subtotal rows per level, then a total row with level -1. Returns Nothing when the type is
    ''' unknown or no column resolves.
    ''' </summary>
    Public Function GenWarenDt(pNodeTag As String, ByVal pStrFrom As String, ByVal pStrWhere As String, ByVal pAlId As ArrayList, ByVal pGrouping As Boolean, ByVal pNumberOfGroups As Integer) As DataTable

        GenWarenDt = Nothing
        If TypGen(pNodeTag) <> "" Then
            Dim strcol As String = ""
            Dim strSort As String = " RECH_WAREN.ORDNUNG "


            Select Case TypGen(pNodeTag)
                Case "VERTRAG"
                    strSort = " VERTRAG_WAREN.ORDNUNG "
                Case "AUFTRAG"
                    strSort = " AUFTRAG_WAREN.ORDNUNG "
            End Select

            Dim aListBoolSum As New ArrayList()
            Dim aListStrResult As New ArrayList()

            For i As Integer = 0 To pAlId.Count - 1

                Dim strfor As String = ""

                Dim strAl As String = GetColumn(TypGen(pNodeTag), CInt(pAlId.Item(i)), False, False, strfor)

                strcol = InsertToStr(strcol, strAl)
                pStrFrom = GetFrom(TypGen(pNodeTag), CInt(pAlId.Item(i)), pStrFrom)

                aListBoolSum.Add(GetColumn(TypGen(pNodeTag), CInt(pAlId.Item(i)), True, True, "") <> "")
                aListStrResult.Add(strfor)

                ' Key columns are also sorted by their select position after ORDNUNG; keys at
                ' positions 0 and 2 add ",1,3".
                If aListBoolSum(aListBoolSum.Count - 1) Then
                    strSort &= IIf(strSort = "", "", ",") & i + 1
                End If

            Next

            If strcol <> "" Then
                ' Reserves the level column at index pAlId.Count in the result.
                strcol &= ",CAST(0 as int) AS LEVELOFGROUP"
                Dim strSql As String = "SELECT " & strcol & " FROM " & pStrFrom & IIf(pStrWhere = "", "", " WHERE " & pStrWhere) & IIf(strSort = "", "", " ORDER BY " & strSort)
                Dim dtSub As DataTable = New DataTable()
                GenWarenDt = New DataTable()
                Dim dt As DataTable = c_data.Table(strSql)

                ' Columns are renamed Col0.., keeping their types, so callers address them by
                ' position.
                For i As Integer = 0 To dt.Columns.Count - 1
                    dtSub.Columns.Add("Col" & CStr(i), dt.Columns.Item(i).DataType)
                    GenWarenDt.Columns.Add("Col" & CStr(i), dt.Columns.Item(i).DataType)
                Next

                ' Accumulator rows: 0 for the current group, X + 1 for subtotal level X + 1, and
                ' the last one for the grand total.
                For i As Integer = 0 To pNumberOfGroups + 1
                    GenWarenDt.Rows.Add(GenWarenDt.NewRow)
                Next

                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim lastSumCol As Integer = -1

                    For j As Integer = 0 To aListBoolSum.Count - 1

                        If aListBoolSum.Item(j) = False Then
                            If Not IsDBNull(dt.Rows(i).Item(j)) Then
                                ' Without grouping, row 0 is not accumulated. A value with a
                                ' format is passed through c_format.to_string before it is stored
                                ' or added.
                                For X As Integer = IIf(pGrouping, 0, 1) To GenWarenDt.Rows.Count - 1
                                    If Not IsDBNull(dt.Rows(i).Item(j)) Then
                                        If IsDBNull(GenWarenDt.Rows(X).Item(j)) Then
                                            If aListStrResult.Item(j) = "" Then
                                                GenWarenDt.Rows(X).Item(j) = dt.Rows(i).Item(j)
                                            Else
                                                GenWarenDt.Rows(X).Item(j) = c_format.to_string(dt.Rows(i).Item(j), aListStrResult.Item(j))
                                            End If
                                        Else
                                            If aListStrResult.Item(j) = "" Then
                                                GenWarenDt.Rows(X).Item(j) += dt.Rows(i).Item(j)
                                            Else
                                                GenWarenDt.Rows(X).Item(j) += c_format.to_string(dt.Rows(i).Item(j), aListStrResult.Item(j))
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' Sets lastSumCol to the first key column whose value changes to the
                            ' next row (null to value, value to null, or two different values), or
                            ' to the first key on the last row. Keys (A,x),(A,y),(B,y) give 1,
                            ' then 0, then 0.
                            If lastSumCol = -1 AndAlso (i = dt.Rows.Count - 1 OrElse (Not IsDBNull(dt.Rows(i).Item(j)) And IsDBNull(dt.Rows(i + 1).Item(j)))) Then
                                lastSumCol = j
                            ElseIf lastSumCol = -1 AndAlso (IsDBNull(dt.Rows(i).Item(j)) And Not IsDBNull(dt.Rows(i + 1).Item(j))) Then
                                lastSumCol = j
                            Else
                                If lastSumCol = -1 AndAlso (Not IsDBNull(dt.Rows(i).Item(j)) AndAlso Not IsDBNull(dt.Rows(i + 1).Item(j)) AndAlso dt.Rows(i).Item(j) <> dt.Rows(i + 1).Item(j)) Then lastSumCol = j
                            End If
                        End If

                    Next

                    ' With grouping, a row is emitted only when a group closes. Key columns come
                    ' from the current source row and value columns from accumulator 0, which is
                    ' cleared for the next group.
                    If Not pGrouping OrElse lastSumCol >= 0 Then
                        Dim dr As DataRow = dtSub.NewRow
                        For j As Integer = 0 To aListBoolSum.Count - 1
                            If Not pGrouping OrElse aListBoolSum.Item(j) = True Then
                                dr.Item(j) = dt.Rows(i).Item(j)
                            Else
                                dr.Item(j) = GenWarenDt.Rows(0).Item(j)
                                GenWarenDt.Rows(0).Item(j) = DBNull.Value

                            End If
                            If Not IsDBNull(dr.Item(j)) AndAlso aListStrResult.Item(j) <> "" Then
                                dr.Item(j) = c_format.to_string(dr.Item(j), aListStrResult.Item(j))
                            End If
                        Next
                        dr.Item(aListBoolSum.Count) = 0
                        dtSub.Rows.Add(dr)
                        ' Subtotals run from the innermost level outward down to lastSumCol. With
                        ' two groups and lastSumCol 0, X is 1 then 0, giving levels 2 then 1. Keys
                        ' are filled only up to X, and each accumulator used is cleared.
                        If lastSumCol >= 0 AndAlso lastSumCol <= pNumberOfGroups Then
                            For X As Integer = pNumberOfGroups - 1 To lastSumCol Step -1
                                dr = dtSub.NewRow
                                For j As Integer = 0 To aListBoolSum.Count - 1
                                    If aListBoolSum.Item(j) = True Then
                                        If j <= X Then dr.Item(j) = dt.Rows(i).Item(j)
                                    Else
                                        dr.Item(j) = GenWarenDt.Rows(X + 1).Item(j)
                                        GenWarenDt.Rows(X + 1).Item(j) = DBNull.Value
                                    End If
                                    If Not IsDBNull(dr.Item(j)) AndAlso aListStrResult.Item(j) <> "" Then
                                        dr.Item(j) = c_format.to_string(dr.Item(j), aListStrResult.Item(j))
                                    End If
                                Next
                                dr.Item(aListBoolSum.Count) = X + 1
                                dtSub.Rows.Add(dr)
                            Next
                        End If
                    End If
                Next

                ' The grand total row has no keys and level -1; it is added only when at least one
                ' row was produced.
                If dtSub.Rows.Count <> 0 Then
                    Dim dr As DataRow = dtSub.NewRow
                    For j As Integer = 0 To aListBoolSum.Count - 1
                        If aListBoolSum.Item(j) <> True Then
                            dr.Item(j) = GenWarenDt.Rows(pNumberOfGroups + 1).Item(j)
                            GenWarenDt.Rows(pNumberOfGroups + 1).Item(j) = DBNull.Value
                        End If
                        If Not IsDBNull(dr.Item(j)) AndAlso aListStrResult.Item(j) <> "" Then
                            dr.Item(j) = c_format.to_string(dr.Item(j), aListStrResult.Item(j))
                        End If
                    Next
                    dr.Item(aListBoolSum.Count) = -1
                    dtSub.Rows.Add(dr)
                End If

                dt = Nothing
                ' The result is dtSub; the accumulator table is not returned.
                GenWarenDt = dtSub
            End If
        End If
    End Function

#End Region

End Class
