' Builds the warehouse report for a column-based query generator. Each selectable column has a
' numeric id. ComboTypArr lists the ids with their captions, GetColumn turns an id into a SQL
' expression with a display format and an aggregate, and GetFrom turns the same id into the joins
' that expression needs on top of T_LAGER. Fixed ids cover warehouse master data, inventory and
' booking quantities, values and the article mix. Ids from 1000 up are generated per article by
' LoadLagerArtikel into a shared list, filled on first use by whichever of the three methods needs
' it first.
Imports DevExpress.XtraGrid.Columns
Public Class C_Gen_Lager
    Inherits C_Gen
    ''' <summary>
    ''' Base for generated article columns: an article with id N gets column ids 1000 + N*10
    ''' (quantity) and 1000 + N*10 + 1 (percentage). For example, article 7 gives 1070 and 1071.
    ''' </summary>
    Public Const alLagerArtikel_ColumnID As Integer = 1000
    ''' <summary>
    ''' Shared by all instances and filled once, by LoadLagerArtikel, whenever it is found empty.
    ''' ComboTypArr, GetColumn and GetFrom all read it.
    ''' </summary>
    Protected Shared alLagerArtikel As New List(Of GeneratorColumn)
    ''' <summary>
    ''' Default column selection; every id in this string is one of the fixed cases that GetColumn
    ''' handles.
    ''' </summary>
    Public Function SetDefaultColumn() As String
        Return "6;2;23;4;24,25,20;21;22"
    End Function


    ''' <summary>
    ''' Fills the caller's combo array with id/caption/group entries. Fixed columns all share the
    ''' caption group "3170"; generated article columns follow, with their own group and True as the
    ''' last Addlv argument.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)
        ' Dictionary.Item throws if a requested key was not returned, so every key read below must
        ' appear in these id lists.
        Dim dicAr As Dictionary(Of String, StringsColumn) = C_Gen.LoadGeneratorColString(pNodeTag, 1, "3170") 'Column
        Dim dicOt As Dictionary(Of String, StringsColumn) = C_Gen.LoadGeneratorColString(pNodeTag, _
             2, "3971,4011,4002,4022,4023,3996,3997,4003,4014,4015,4016,4004,3995,4017")  'Column
        Dim c As StringsColumn = dicAr.Item("3170")

        C_Gen.Addlv(pArrComboByRef, 1, New StringsColumn("ID"), c, False)
        C_Gen.Addlv(pArrComboByRef, 2, dicOt.Item("3971"), c, False) 'Lagern
        C_Gen.Addlv(pArrComboByRef, 3, dicOt.Item("4011"), c, False)
        C_Gen.Addlv(pArrComboByRef, 4, dicOt.Item("4002"), c, False)
        C_Gen.Addlv(pArrComboByRef, 5, dicOt.Item("4022"), c, False)
        C_Gen.Addlv(pArrComboByRef, 6, dicOt.Item("4023"), c, False)
        C_Gen.Addlv(pArrComboByRef, 20, dicOt.Item("3996"), c, False) 'Anfangsbestand lt. Inv
        C_Gen.Addlv(pArrComboByRef, 21, dicOt.Item("3997"), c, False) 'Entnahmen
        C_Gen.Addlv(pArrComboByRef, 22, dicOt.Item("4003"), c, False) 'Qualität
        C_Gen.Addlv(pArrComboByRef, 23, dicOt.Item("4014"), c, False) 'ergebnisbestand
        C_Gen.Addlv(pArrComboByRef, 24, dicOt.Item("4015"), c, False) 'Letzte Zählung
        C_Gen.Addlv(pArrComboByRef, 25, dicOt.Item("4016"), c, False) 'Menge der letzten Zählung
        C_Gen.Addlv(pArrComboByRef, 26, dicOt.Item("3995"), c, False) 'Stückpreis 
        C_Gen.Addlv(pArrComboByRef, 27, dicOt.Item("4017"), c, False) 'Wert 


        If alLagerArtikel.Count = 0 Then LoadLagerArtikel()
        For i = 0 To alLagerArtikel.Count - 1
            If alLagerArtikel.Item(i).ColCaption <> "" AndAlso alLagerArtikel.Item(i).IsHidenField = False Then
                C_Gen.Addlv(pArrComboByRef, alLagerArtikel.Item(i).ColId, New StringsColumn(alLagerArtikel.Item(i).ColCaption), _
            alLagerArtikel.Item(i).ColGroup, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps a column id to a SQL expression and resets both ByRef outputs first, so an unknown id
    ''' yields empty expression, format and aggregate. The aliases L0, L1, L2, QUALITAT and LS1 used
    ''' here only exist if GetFrom has added the join for the same id.
    ''' </summary>
    Public Function GetColumn(pTyp As String, ByVal pId As Integer, ByVal pAgregate As Boolean, pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String
        Dim s As String = ""

        pstrAgregateByRef = ""
        pstrFormatByRef = ""
        Select Case pId
            Case 1
                s = "T_LAGER.ID"
                pstrFormatByRef = "0"
            Case 2
                s = "T_LAGER.KURZ"
            Case 3
                s = "T_LAGER.BESCHREIBUNG"
            Case 4
                s = "T_ME.KURZ"
            Case 5
                s = "T_LAGERBEREICH.KURZ"
            Case 6
                s = "T_LAGERGRUPPE.KURZ"
            ' Quantity from the latest inventory plus all receipts. ISNULL makes a warehouse with
            ' no inventory or no receipts count as 0 rather than turning the sum NULL.
            Case 20
                s = "ISNULL(L2.MENGE,0)+ISNULL(L0.MENGE_ZUGANG,0)"
                pstrFormatByRef = "0.000"
            Case 21
                s = "L1.MENGE_ABGANG"
                pstrFormatByRef = "0.000"
            Case 22
                s = "QUALITAT.KURZ"
            ' Current stock: inventory plus receipts minus issues. For example, 10 + 5 - 3 gives
            ' 12.000.
            Case 23
                s = "ISNULL(L2.MENGE,0)+ISNULL(L0.MENGE_ZUGANG,0)-ISNULL(L1.MENGE_ABGANG,0)"
                pstrFormatByRef = "0.000"
            Case 24
                s = "L2.DATUM"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 25
                s = "L2.MENGE"
                pstrFormatByRef = "0.000"
            ' Average unit price: the inventory value plus the receipt value, divided by the
            ' inventory quantity plus the receipt quantity. For example, (50 + 25) / (10 + 5) =
            ' 5.000000. It is NULL when the quantity is 0, to avoid dividing by zero.
            Case 26
                s = "CASE WHEN ISNULL(L2.MENGE,0)+ISNULL(L0.MENGE_ZUGANG,0) = 0 THEN NULL ELSE (ISNULL(L2.PREIS,0)+ISNULL(L0.PREIS,0))/(ISNULL(L2.MENGE,0)+ISNULL(L0.MENGE_ZUGANG,0)) END"
                pstrFormatByRef = "0.000000"
            ' Remaining value; this is the only fixed column that is summed when aggregating.
            Case 27
                s = "ISNULL(L2.PREIS,0)+ISNULL(L0.PREIS,0)-ISNULL(L1.PREIS,0)"
                pstrFormatByRef = "0.00"
                pstrAgregateByRef = "SUM"
            ' Id 19 has no expression of its own: it only exists so that GetFrom can add the L0
            ' receipts join for other columns.
            Case 19
            Case Else
                ' Linear search with no early exit, so if two generated entries shared an id, the
                ' last one would win.
                If pId >= alLagerArtikel_ColumnID Then
                    If alLagerArtikel.Count = 0 Then LoadLagerArtikel()
                    For i As Integer = 0 To alLagerArtikel.Count - 1
                        If alLagerArtikel.Item(i).ColId = pId Then
                            s = alLagerArtikel.Item(i).ColField
                            pstrAgregateByRef = alLagerArtikel.Item(i).ColAgregateTyp
                            pstrFormatByRef = alLagerArtikel.Item(i).ColFormat
                        End If
                    Next
                End If
        End Select


        Return s
    End Function

    ''' <summary>
    ''' Finds every article that appears in inventory bookings or in receipt/issue bookings, and
    ''' adds two generated columns per article to alLagerArtikel. It adds to the list without
    ''' clearing it, so callers guard it with a Count = 0 check. If no article is found the list
    ''' stays empty, and the next caller loads again.
    ''' </summary>
    Public Shared Sub LoadLagerArtikel()
        Dim dic As Microsoft.VisualBasic.Collection = WfpLoc.C_Loc.LoadColString(2, "4001,4134")

        Dim c As StringsColumn = C_Gen.LoadGeneratorColString("", 1, "3170").Item("3170") 'Column

        ' UNION ALL then GROUP BY gives each article id once, ordered by id, whichever table it
        ' came from.
        Dim s As String = "SELECT LS.ID_T_WARENKATALOG,WARENKATALOG.KURZ FROM (SELECT " & _
            "LAGERINVENTURBUCHUNG.ID_T_WARENKATALOG FROM LAGERINVENTURBUCHUNG UNION ALL SELECT " & _
            "LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG FROM LAGERBUCHUNG UNION ALL SELECT " & _
            "LAGERBUCHUNG.ID_T_WARENKATALOG_ABGANG FROM LAGERBUCHUNG) LS INNER JOIN WARENKATALOG ON " & _
            "WARENKATALOG.ID = LS.ID_T_WARENKATALOG GROUP BY LS.ID_T_WARENKATALOG,WARENKATALOG.KURZ " & _
            "ORDER BY LS.ID_T_WARENKATALOG"
        Dim dt As DataTable = WfpDAL.C_Data.Table(s)
        s = ""
        Dim sMenge As String
        ' Pivots the per-warehouse quantities: one SUM(CASE …) column named MENGE<article id> per
        ' article, next to the overall SUM(LS.MENGE).
        For i As Integer = 0 To dt.Rows.Count - 1
            s &= ",SUM(CASE WHEN LS.ID_T_WARENKATALOG = " & dt.Rows(i).Item("ID_T_WARENKATALOG") & " THEN LS.MENGE ELSE NULL END) MENGE" & dt.Rows(i).Item("ID_T_WARENKATALOG")
        Next
        ' LS1 holds, per warehouse, the latest inventory (highest LAGERINVENTUR_KOPF.ID) plus
        ' receipts plus negated issues. The filter counts bookings only in inventory warehouses or
        ' when they are not tied to an inventory head.
        sMenge = " LEFT JOIN (SELECT LS.ID_T_LAGER,SUM(LS.MENGE) MENGE" & s & " FROM (SELECT K.ID_T_LAGER," & _
            "LAGERINVENTURBUCHUNG.ID_T_WARENKATALOG,LAGERINVENTURBUCHUNG.MENGE FROM " & _
            "(SELECT LAGERINVENTUR_KOPF.ID_T_LAGER,MAX(LAGERINVENTUR_KOPF.ID) ID_LAGERINVENTUR_KOPF FROM LAGERINVENTUR_KOPF GROUP " & _
            "BY LAGERINVENTUR_KOPF.ID_T_LAGER) K INNER JOIN LAGERINVENTUR_KOPF ON LAGERINVENTUR_KOPF.ID = K.ID_LAGERINVENTUR_KOPF " & _
            "INNER JOIN LAGERINVENTURBUCHUNG ON LAGERINVENTURBUCHUNG.ID_LAGERINVENTUR_KOPF = LAGERINVENTUR_KOPF.ID UNION ALL SELECT " & _
            "LAGERBUCHUNG.ID_T_LAGER,LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG,LAGERBUCHUNG.MENGE_ZUGANG " & _
            "FROM LAGERBUCHUNG INNER JOIN T_LAGER ON T_LAGER.ID = LAGERBUCHUNG.ID_T_LAGER WHERE T_LAGER.IST_INVENTURLAGER = 1 OR LAGERBUCHUNG.ID_LAGERINVENTUR_KOPF IS NULL UNION ALL SELECT " & _
            "LAGERBUCHUNG.ID_T_LAGER,LAGERBUCHUNG.ID_T_WARENKATALOG_ABGANG,-1*LAGERBUCHUNG.MENGE_ABGANG " & _
            "FROM LAGERBUCHUNG INNER JOIN T_LAGER ON T_LAGER.ID = LAGERBUCHUNG.ID_T_LAGER WHERE T_LAGER.IST_INVENTURLAGER = 1 OR LAGERBUCHUNG.ID_LAGERINVENTUR_KOPF IS NULL) " & _
            "LS GROUP BY LS.ID_T_LAGER) LS1 ON LS1.ID_T_LAGER = T_LAGER.ID"

        ' Every generated column carries the same sMenge join text, so GetFrom's InStr check adds
        ' LS1 to the FROM clause only once, however many article columns are chosen.
        For i As Integer = 0 To dt.Rows.Count - 1
            alLagerArtikel.Add(New GeneratorColumn(alLagerArtikel_ColumnID + (dt.Rows(i).Item("ID_T_WARENKATALOG") * 10) + 0, _
                "LS1.MENGE" & dt.Rows(i).Item("ID_T_WARENKATALOG"), "0.000", sMenge, _
                dic.Item("4001") & " (" & dt.Rows(i).Item("KURZ").ToString & ")", 0, "", c))
            ' Share of this article in the warehouse total, as a percentage. For example, 30 of 40
            ' gives 75.000. It is NULL when the total is 0.
            alLagerArtikel.Add(New GeneratorColumn(alLagerArtikel_ColumnID + (dt.Rows(i).Item("ID_T_WARENKATALOG") * 10) + 1, _
                 "CASE WHEN ISNULL(LS1.MENGE,0)<>0 THEN 100.000*LS1.MENGE" & dt.Rows(i).Item("ID_T_WARENKATALOG") & "/LS1.MENGE ELSE NULL END", _
                 "0.000", sMenge, _
                 dic.Item("4134") & " (" & dt.Rows(i).Item("KURZ").ToString & ")", 0, "", c))
        Next
        dt = Nothing
    End Sub

    ''' <summary>
    ''' Returns pStrFrom with the join for this id appended, unless that exact join text is already
    ''' present. Ids that depend on other joins first add those through C_Gen.GetFrom, so one call
    ''' can append several joins.
    ''' </summary>
    Public Function GetFrom(pTyp As String, ByVal pId As Integer, ByVal pStrFrom As String, ByRef pBasicTableByRef As String) As String

        Dim s As String = ""

        pBasicTableByRef = "T_LAGER"
        Select Case pId
            Case 4 'Lager Me
                s = " LEFT JOIN T_ME ON T_ME.ID = T_LAGER.ID_T_ME"
            ' T_LAGERBEREICH is reached through T_LAGERGRUPPE, so the group join (id 6) must be in
            ' place first.
            Case 5 'Bereich
                pStrFrom = C_Gen.GetFrom(pTyp, 6, pStrFrom)
                s = " LEFT JOIN T_LAGERBEREICH ON T_LAGERBEREICH.ID = T_LAGERGRUPPE.ID_T_LAGERBEREICH"

            Case 6 ' Lagergruppe
                s = " LEFT JOIN T_LAGERGRUPPE ON T_LAGERGRUPPE.ID = T_LAGER.ID_T_LAGERGRUPPE"
            ' L0 sums receipts and their value (quantity × unit price, rounded to 2 decimals per
            ' booking) per warehouse, using the same booking filter as LS1.
            Case 19
                s = " LEFT JOIN (SELECT LAGERBUCHUNG.ID_T_LAGER,SUM(LAGERBUCHUNG.MENGE_ZUGANG) MENGE_ZUGANG,SUM(ROUND(LAGERBUCHUNG.MENGE_ZUGANG*LAGERBUCHUNG.PREIS_EINH_ZUGANG,2)) PREIS " & _
                    "FROM LAGERBUCHUNG INNER JOIN T_LAGER ON T_LAGER.ID = LAGERBUCHUNG.ID_T_LAGER WHERE T_LAGER.IST_INVENTURLAGER = 1 Or LAGERBUCHUNG.ID_LAGERINVENTUR_KOPF Is NULL " & _
                    "GROUP BY LAGERBUCHUNG.ID_T_LAGER) L0 ON L0.ID_T_LAGER = T_LAGER.ID"

            ' These columns add no join of their own (s stays empty); they only pull in L2 and L0.
            Case 20, 26
                pStrFrom = C_Gen.GetFrom(pTyp, 24, pStrFrom)
                pStrFrom = C_Gen.GetFrom(pTyp, 19, pStrFrom)
            ' L1 is the issue-side counterpart of L0: the summed issue quantity and rounded value
            ' per warehouse.
            Case 21
                s = " LEFT JOIN (SELECT LAGERBUCHUNG.ID_T_LAGER,SUM(LAGERBUCHUNG.MENGE_ABGANG) MENGE_ABGANG,SUM(ROUND(LAGERBUCHUNG.MENGE_ABGANG*LAGERBUCHUNG.PREIS_EINH_ABGANG,2)) PREIS  " & _
                    "FROM LAGERBUCHUNG INNER JOIN T_LAGER ON T_LAGER.ID = LAGERBUCHUNG.ID_T_LAGER WHERE T_LAGER.IST_INVENTURLAGER = 1 Or LAGERBUCHUNG.ID_LAGERINVENTUR_KOPF Is NULL " & _
                    "GROUP BY LAGERBUCHUNG.ID_T_LAGER) L1 ON L1.ID_T_LAGER = T_LAGER.ID"
            Case 23, 27
                pStrFrom = C_Gen.GetFrom(pTyp, 19, pStrFrom)
                pStrFrom = C_Gen.GetFrom(pTyp, 21, pStrFrom)
                pStrFrom = C_Gen.GetFrom(pTyp, 24, pStrFrom)

            ' L2 takes only each warehouse's latest inventory head (MAX of ID, not of date), and
            ' sums its quantities and rounded values.
            Case 24, 25
                s = " LEFT JOIN (SELECT K.ID_T_LAGER,SUM(LAGERINVENTURBUCHUNG.MENGE) MENGE," & _
                    "MAX(LAGERINVENTUR_KOPF.DATUM) DATUM," & _
                    "SUM(ROUND(LAGERINVENTURBUCHUNG.MENGE*LAGERINVENTURBUCHUNG.PREIS_EINH,2)) PREIS FROM " & _
                    "(SELECT LAGERINVENTUR_KOPF.ID_T_LAGER,MAX(LAGERINVENTUR_KOPF.ID) ID_LAGERINVENTUR_KOPF FROM LAGERINVENTUR_KOPF GROUP " & _
                    "BY LAGERINVENTUR_KOPF.ID_T_LAGER) K INNER JOIN LAGERINVENTUR_KOPF ON LAGERINVENTUR_KOPF.ID = K.ID_LAGERINVENTUR_KOPF " & _
                    "INNER JOIN LAGERINVENTURBUCHUNG ON LAGERINVENTURBUCHUNG.ID_LAGERINVENTUR_KOPF = LAGERINVENTUR_KOPF.ID " & _
                    "GROUP BY K.ID_T_LAGER) L2 ON L2.ID_T_LAGER = T_LAGER.ID"

            ' QUALITAT builds, per warehouse, a comma-separated list of article names with their
            ' share, such as "A (75%), B (25%)" for net quantities 30 and 10. It nets receipts (+)
            ' and issues (-) per article, adds the latest inventory, takes ABS and drops zero
            ' totals. STUFF(…, 1, 2, '') removes the leading ", ".
            Case 22 'Qualität in Prozent
                s = " LEFT JOIN (SELECT T_LAGER.ID ID_T_LAGER," & _
                    "STUFF((SELECT ', ' + WARENKATALOG.KURZ + CASE WHEN ISNULL(SUM(Q.MENGE),0)=0 THEN" & _
                                " '' ELSE  ' (' +CAST(CAST(ROUND(100*Q.MENGE/SUM(Q.MENGE) OVER(),0) as int)" & _
                                " as nvarchar(3))+'%)' END FROM" & _
                            " (SELECT A1.ID_T_WARENKATALOG,ABS(SUM(A1.MENGE)) MENGE FROM (SELECT CASE WHEN" & _
                                " LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG IS NULL THEN LAGERBUCHUNG.ID_T_WARENKATALOG_ABGANG" & _
                                " ELSE LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG END ID_T_WARENKATALOG,SUM(CASE WHEN" & _
                                " LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG IS NULL THEN -1*LAGERBUCHUNG.MENGE_ABGANG ELSE " & _
                                "LAGERBUCHUNG.MENGE_ZUGANG END)" & _
                                " MENGE FROM LAGERBUCHUNG WHERE LAGERBUCHUNG.ID_T_LAGER = T_LAGER.ID AND (T_LAGER.IST_INVENTURLAGER = 1 OR LAGERBUCHUNG.ID_LAGERINVENTUR_KOPF IS NULL) GROUP BY CASE WHEN" & _
                                " LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG IS NULL THEN LAGERBUCHUNG.ID_T_WARENKATALOG_ABGANG" & _
                                " ELSE" & _
                                " LAGERBUCHUNG.ID_T_WARENKATALOG_ZUGANG END" & _
                                " UNION ALL SELECT LAGERINVENTURBUCHUNG.ID_T_WARENKATALOG,LAGERINVENTURBUCHUNG.MENGE" & _
                                " FROM LAGERINVENTURBUCHUNG WHERE LAGERINVENTURBUCHUNG.ID_LAGERINVENTUR_KOPF" & _
                                " IN (SELECT MAX(ID) FROM LAGERINVENTUR_KOPF WHERE ID_T_LAGER = T_LAGER.ID)) A1" & _
                                " GROUP BY A1.ID_T_WARENKATALOG" & _
                                " HAVING ISNULL(SUM(A1.MENGE),0) <> 0) Q" & _
                            " INNER JOIN WARENKATALOG ON WARENKATALOG.ID = Q.ID_T_WARENKATALOG" & _
                            " GROUP BY Q.MENGE,WARENKATALOG.KURZ" & _
                            " ORDER BY WARENKATALOG.KURZ FOR XML PATH('')), 1, 2, '') KURZ" & _
                      " FROM T_LAGER) QUALITAT ON QUALITAT.ID_T_LAGER = T_LAGER.ID"

            ' Columns 1 to 3 come straight from T_LAGER and need no join.
            Case 1
            Case 2
            Case 3
            Case Else
                ' Generated article columns: an optional related join (RelationId) is added first,
                ' then the column's own join text; the search stops at the first matching id.
                If pId >= 1000 Then
                    If alLagerArtikel.Count = 0 Then LoadLagerArtikel()
                    For i As Integer = 0 To alLagerArtikel.Count - 1
                        If alLagerArtikel.Item(i).ColId = pId Then
                            If alLagerArtikel.Item(i).RelationId <> 0 Then
                                pStrFrom = C_Gen.GetFrom(pTyp, alLagerArtikel.Item(i).RelationId, pStrFrom)
                            End If
                            s &= alLagerArtikel.Item(i).SqlJoinTable
                            Exit For
                        End If
                    Next
                End If
        End Select


        ' Only when nothing has been built yet does the FROM clause start with the base table.
        If pStrFrom = "" Then pStrFrom = pBasicTableByRef
        Return pStrFrom & If(InStr(pStrFrom, s) = 0, s, "")
    End Function


End Class
