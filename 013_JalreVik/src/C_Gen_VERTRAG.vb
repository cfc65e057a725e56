' Builds the list of selectable contract columns for a query generator and turns a chosen column
' id into SQL text. ComboTypArr registers each id with its caption entries and group heading in a
' two-dimensional array, and the node tag decides which groups appear. GetColumn maps the same id
' to a select expression, plus an optional display format and aggregate. GetFrom maps the id to
' the JOIN text that expression needs on top of VERTRAG_KOPF, and adds each join only once, so
' callers can feed each result back in for the next id. The three methods share only the integer
' ids, so a new column needs a matching case in all three.
Imports DevExpress.XtraEditors.Controls
Imports LanreTo
Imports MelriTo.C_Comm
Imports MelriTo.C_Comm.enumStringsColumn
Imports WfpLoc.C_Loc
Imports WfpDAL.C_DAL
Imports LanreTo.C_GlobV
Imports LanreTo.C_ComDef
Imports LanreTo.C_GlobDefC
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.TextEdit

''' <summary>
''' Ids fall into bands that follow the joined tables: below 100 mostly header data, 100–126 and
''' 146–162 goods rows, 130–135 and 159 quantity rows, 136–145 customer address, 170–174 linked
''' contracts, and 180–187 certificates.
''' </summary>
Public Class C_Gen_VERTRAG
    Inherits C_Gen


    ''' <summary>
    ''' Holds the two texts keyed "1294" and "1295", loaded through C_Loc when the instance is
    ''' built. GetColumn inlines them as the THEN and ELSE literals of the CASE expressions for ids
    ''' 46, 51 and 187.
    ''' </summary>
    Private ReadOnly ColString As Collection

    Sub New()
        ColString = C_Loc.LoadColString(0, "1294, 1295")
    End Sub

    ''' <summary>
    ''' Fills pArrComboByRef with one entry per selectable column through Addlv, passing the id, its
    ''' caption entries and its group heading. pNodeTag decides which entries appear:
    ''' VERTRAG_AUSWAHL gives the short header list, and TA_VERTRAG and KVIZ change the quantity and
    ''' price groups.
    ''' </summary>
    Overloads Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)

        ' Caption dictionary, keyed by the text ids in this list. The Dictionary indexer throws
        ' KeyNotFoundException for a missing key, so every sC("…") lookup below needs its id in
        ' this string. The order of the list does not matter to the lookups.
        Dim sC As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2, " 24, 33, 34, 60, 61, 62, 63, 73, 90, 91, 118, 120, 122, 165, 196, 197, 367, 489, 491, 497, 575, 680, 681, 682, 683 ,684, 685, 686, 687, 688, 689, 690, 691, 692, 695, 720, 721, 723, 725, 726, 734, 735, 752, 757, 759, 760, 762, 763, 764, 767, 768, 769, 770, 771, 772, 773, 774, 775, 776, 777, 778, 779, 780, 781, 782, 783, 784, 785, 786, 796, 804, 805, 806, 807, 808, 809, 810, 869, 945,947, 1000, 1002, 1004, 1006, 1007, 1009, 1010, 1011, 1070, 1071, 1546, 1556, 1557, 1562, 1550, 1764,1797, 1817, 1818, 1819, 1820, 1821, 1845, 1846, 1874, 1875, 1877, 1969, 1970, 1971, 1972, 1973, 1974, 1975,3538, 2155, 2156, 2157, 2158, 2159, 2160, 2161,2224,2682,2683,2684,2768,3312,2182,3973")
        ' Group headings. Each colLvNN below takes one of them, and every Addlv call files its
        ' entry under one of these or under grUni_Warenkatalog.
        Dim s As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 1, "2384, 2386, 2392, 2394, 2451,3537,3827")

        ' Judged by the GetColumn mapping: colLv00 covers header ids, colLv01 customer address
        ' ids, colLv02 goods-row ids, colLv03 price-row ids, colLv04 quantity-row ids, colLv05
        ' linked-contract ids and colLv06 certificate ids.
        Dim colLv00 As StringsColumn = s("2384")
        Dim colLv01 As StringsColumn = s("2451")
        Dim colLv02 As StringsColumn = s("2386")
        Dim colLv03 As StringsColumn = s("2392")
        Dim colLv04 As StringsColumn = s("2394")
        Dim colLv05 As StringsColumn = s("3537")
        Dim colLv06 As StringsColumn = s("3827")

        ' The id passed to Addlv is the key that GetColumn and GetFrom resolve, so it must match a
        ' Case there. Id 1 takes the fixed caption "ID" instead of a dictionary entry.
        Addlv(pArrComboByRef, 1, New StringsColumn("ID"), colLv00)
        Addlv(pArrComboByRef, 2, sC("762"), colLv00)
        Addlv(pArrComboByRef, 4, sC("90"), colLv00)
        Addlv(pArrComboByRef, 5, sC("947"), colLv00)

        ' The VERTRAG_AUSWAHL tag hides the user and date columns for change, lock, release and
        ' closing, the geo coordinates (64–67) and the whole detail block further down, which
        ' leaves a shorter header-only list.
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 6, sC("60"), colLv00)
        Addlv(pArrComboByRef, 7, sC("62"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 8, sC("61"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 9, sC("63"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 10, sC("806"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 11, sC("807"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 12, sC("808"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 13, sC("809"), colLv00)
        Addlv(pArrComboByRef, 14, sC("764"), colLv00)
        Addlv(pArrComboByRef, 15, sC("122"), colLv00)
        Addlv(pArrComboByRef, 16, sC("118"), colLv00)
        Addlv(pArrComboByRef, 17, sC("767"), colLv00)
        Addlv(pArrComboByRef, 18, sC("768"), colLv00)
        Addlv(pArrComboByRef, 19, sC("120"), colLv00)
        Addlv(pArrComboByRef, 20, sC("810"), colLv00)
        Addlv(pArrComboByRef, 21, sC("763"), colLv00)
        ' The customer short name is filed under colLv01 with ids 136–145, because all of them
        ' read the ADR row that is joined through ID_ADR_KU.
        Addlv(pArrComboByRef, 22, sC("796"), colLv01)
        Addlv(pArrComboByRef, 23, sC("782"), colLv00)
        Addlv(pArrComboByRef, 24, sC("781"), colLv00)
        Addlv(pArrComboByRef, 26, sC("1974"), colLv00)
        Addlv(pArrComboByRef, 27, sC("1970"), colLv00)
        Addlv(pArrComboByRef, 28, sC("1975"), colLv00)
        Addlv(pArrComboByRef, 29, sC("1971"), colLv00)

        Addlv(pArrComboByRef, 30, sC("769"), colLv00)
        Addlv(pArrComboByRef, 31, sC("770"), colLv00)
        Addlv(pArrComboByRef, 32, sC("771"), colLv00)
        Addlv(pArrComboByRef, 33, sC("772"), colLv00)
        Addlv(pArrComboByRef, 34, sC("773"), colLv00)
        Addlv(pArrComboByRef, 35, sC("774"), colLv00)
        Addlv(pArrComboByRef, 36, sC("775"), colLv00)
        Addlv(pArrComboByRef, 37, sC("776"), colLv00)
        Addlv(pArrComboByRef, 38, sC("777"), colLv00)
        Addlv(pArrComboByRef, 39, sC("778"), colLv00)
        Addlv(pArrComboByRef, 40, sC("779"), colLv00)
        Addlv(pArrComboByRef, 41, sC("780"), colLv00)

        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 42, sC("804"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 43, sC("805"), colLv00)

        Addlv(pArrComboByRef, 54, sC("1972"), colLv00)
        Addlv(pArrComboByRef, 55, sC("1973"), colLv00)

        Addlv(pArrComboByRef, 56, sC("945"), colLv00)


        Addlv(pArrComboByRef, 57, sC("2156"), colLv00)
        Addlv(pArrComboByRef, 58, sC("2157"), colLv00)

        Addlv(pArrComboByRef, 59, sC("2155"), colLv00)
        Addlv(pArrComboByRef, 60, sC("2160"), colLv00)
        Addlv(pArrComboByRef, 61, sC("2161"), colLv00)
        Addlv(pArrComboByRef, 62, sC("2158"), colLv00)
        Addlv(pArrComboByRef, 63, sC("2159"), colLv00)

        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 64, sC("1874"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 65, sC("1875"), colLv00)

        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 66, sC("1845"), colLv00)
        If pNodeTag <> "VERTRAG_AUSWAHL" Then Addlv(pArrComboByRef, 67, sC("1846"), colLv00)

        ' Ids 68–70 show the LANG text and ids 71–73 the BESCHREIBUNG of the three T_RELTABLE
        ' lookups whose KURZ is ids 39–41. They reuse captions 778–780 together with a second
        ' caption entry.
        Addlv(pArrComboByRef, 68, {sC("778"), sC("1071")}, colLv00)
        Addlv(pArrComboByRef, 69, {sC("779"), sC("1071")}, colLv00)
        Addlv(pArrComboByRef, 70, {sC("780"), sC("1071")}, colLv00)


        Addlv(pArrComboByRef, 71, {sC("778"), sC("2768")}, colLv00)
        Addlv(pArrComboByRef, 72, {sC("779"), sC("2768")}, colLv00)
        Addlv(pArrComboByRef, 73, {sC("780"), sC("2768")}, colLv00)

        Addlv(pArrComboByRef, 74, sC("91"), colLv00)


        Addlv(pArrComboByRef, 75, sC("3312"), colLv00)
        Addlv(pArrComboByRef, 76, sC("2182"), colLv00)

        ' Id 136 is registered outside the VERTRAG_AUSWAHL guard, so the customer number stays
        ' available in that mode while address ids 137–145 do not.
        Addlv(pArrComboByRef, 136, sC("1000"), colLv01)


        ' Id 78 pairs caption 122, which is also used for id 15, with entry 1071. Entry 1071 is
        ' paired with LANG columns throughout this method, and id 78 is T_NETTOTAGE.LANG.
        Addlv(pArrComboByRef, 78, {sC("122"), sC("1071")}, colLv00)
        Addlv(pArrComboByRef, 79, sC("3973"), colLv00)

        ' Every entry in this block reads a detail table (goods, quantities, prices, linked
        ' contracts, certificates) or further address fields, and all of it is left out for
        ' VERTRAG_AUSWAHL.
        If pNodeTag <> "VERTRAG_AUSWAHL" Then
            Addlv(pArrComboByRef, 137, sC("1002"), colLv01)
            Addlv(pArrComboByRef, 138, sC("1004"), colLv01)
            Addlv(pArrComboByRef, 139, sC("1006"), colLv01)
            Addlv(pArrComboByRef, 140, sC("1007"), colLv01)
            Addlv(pArrComboByRef, 141, sC("1764"), colLv01)
            Addlv(pArrComboByRef, 142, sC("869"), colLv01)
            Addlv(pArrComboByRef, 143, sC("1009"), colLv01)
            Addlv(pArrComboByRef, 144, sC("1010"), colLv01)
            Addlv(pArrComboByRef, 145, sC("1011"), colLv01)

            Addlv(pArrComboByRef, 146, sC("759"), colLv02)
            Addlv(pArrComboByRef, 147, sC("760"), colLv02)
            Addlv(pArrComboByRef, 148, sC("686"), colLv02)
            Addlv(pArrComboByRef, 149, sC("687"), colLv02)
            Addlv(pArrComboByRef, 150, sC("688"), colLv02)
            Addlv(pArrComboByRef, 151, sC("689"), colLv02)
            Addlv(pArrComboByRef, 152, sC("690"), colLv02)
            Addlv(pArrComboByRef, 153, sC("691"), colLv02)
            Addlv(pArrComboByRef, 154, sC("692"), colLv02)

            Addlv(pArrComboByRef, 155, sC("1817"), colLv02)
            Addlv(pArrComboByRef, 156, sC("1818"), colLv02)
            Addlv(pArrComboByRef, 157, sC("1819"), colLv02)
            Addlv(pArrComboByRef, 158, sC("1820"), colLv02)

            ' Ids 160–162 are the goods weights, which GetColumn marks for SUM with four decimals.
            Addlv(pArrComboByRef, 160, sC("2682"), colLv02)
            Addlv(pArrComboByRef, 161, sC("2683"), colLv02)
            Addlv(pArrComboByRef, 162, sC("2684"), colLv02)

            ' Ids 101–114 are registered out of numeric order, but each still maps by its own
            ' number in GetColumn and GetFrom.
            Addlv(pArrComboByRef, 101, sC("680"), colLv02)
            Addlv(pArrComboByRef, 102, sC("695"), colLv02)
            Addlv(pArrComboByRef, 103, sC("682"), colLv02)
            Addlv(pArrComboByRef, 104, sC("683"), colLv02)
            Addlv(pArrComboByRef, 105, sC("684"), colLv02)
            ' The catalogue number and text are filed under grUni_Warenkatalog instead of the
            ' goods group colLv02.
            Addlv(pArrComboByRef, 108, {sC("735"), sC("721")}, grUni_Warenkatalog)
            Addlv(pArrComboByRef, 109, sC("735"), grUni_Warenkatalog)
            Addlv(pArrComboByRef, 110, {sC("681"), sC("721")}, colLv02)
            Addlv(pArrComboByRef, 111, sC("681"), colLv02)
            Addlv(pArrComboByRef, 113, sC("723"), colLv02)
            Addlv(pArrComboByRef, 107, sC("575"), colLv02)
            Addlv(pArrComboByRef, 112, {sC("723"), sC("720")}, colLv02)
            Addlv(pArrComboByRef, 106, sC("685"), colLv02)
            Addlv(pArrComboByRef, 114, sC("734"), colLv02)


            Addlv(pArrComboByRef, 126, sC("1821"), colLv02)

            Addlv(pArrComboByRef, 115, sC("1556"), colLv02)
            Addlv(pArrComboByRef, 116, sC("1557"), colLv02)
            Addlv(pArrComboByRef, 117, sC("1562"), colLv02)
            ' Ids 118–123 pair caption 1550 or 1546 with entries 73, 1070 and 1071. These line up
            ' with the NUMMER, KURZ and LANG columns of T_KLR_PROJEKT and T_KLR_BETRIEBSNR in
            ' GetColumn.
            Addlv(pArrComboByRef, 118, {sC("1550"), sC("73")}, colLv02)
            Addlv(pArrComboByRef, 119, {sC("1550"), sC("1070")}, colLv02)
            Addlv(pArrComboByRef, 120, {sC("1550"), sC("1071")}, colLv02)
            Addlv(pArrComboByRef, 121, {sC("1546"), sC("73")}, colLv02)
            Addlv(pArrComboByRef, 122, {sC("1546"), sC("1070")}, colLv02)
            Addlv(pArrComboByRef, 123, {sC("1546"), sC("1071")}, colLv02)

            Addlv(pArrComboByRef, 124, sC("726"), colLv02)
            Addlv(pArrComboByRef, 125, sC("757"), colLv02)


            ' These quantity-row figures come from the dbo.f_wfp_VERTRAG_MENGEN_OFFEN_* functions,
            ' and both get the VERTRAG_MENGEN join from GetFrom.
            Addlv(pArrComboByRef, 131, sC("785"), colLv04)

            Addlv(pArrComboByRef, 159, sC("1797"), colLv04)

            ' Only TA_VERTRAG adds the transport-order remainder (132) and the three SELEKTION_NG
            ' quick-selection columns (133–135).
            If pNodeTag = "TA_VERTRAG" Then
                Addlv(pArrComboByRef, 132, sC("2224"), colLv04)
                Addlv(pArrComboByRef, 133, sC("489"), colLv04)
                Addlv(pArrComboByRef, 134, sC("491"), colLv04)
                Addlv(pArrComboByRef, 135, sC("497"), colLv04)

            End If

            ' KVIZ drops all quantity-row and price-row columns 44–53, while TA_VERTRAG keeps the
            ' quantity rows and drops the price rows. Because this sits inside the VERTRAG_AUSWAHL
            ' guard, that tag drops them as well.
            If pNodeTag <> "KVIZ" Then
                Addlv(pArrComboByRef, 44, sC("752"), colLv04)
                Addlv(pArrComboByRef, 45, sC("783"), colLv04)
                Addlv(pArrComboByRef, 46, sC("784"), colLv04)
                Addlv(pArrComboByRef, 47, sC("786"), colLv04)
                Addlv(pArrComboByRef, 48, sC("367"), colLv04)

                If pNodeTag <> "TA_VERTRAG" Then
                    ' Ids 49–52 reuse the captions of ids 44, 45, 46 and 48 (752, 783, 784, 367)
                    ' under colLv03, because they read VERTRAG_PREIS instead of VERTRAG_MENGEN.
                    Addlv(pArrComboByRef, 49, sC("752"), colLv03)

                    Addlv(pArrComboByRef, 50, sC("783"), colLv03)
                    Addlv(pArrComboByRef, 51, sC("784"), colLv03)
                    Addlv(pArrComboByRef, 52, sC("367"), colLv03)
                    Addlv(pArrComboByRef, 53, sC("725"), colLv03)
                End If
            End If


            ' The linked-contract columns are all registered with the extra True argument, and
            ' each caption starts with entry 3538.
            Addlv(pArrComboByRef, 171, {sC("3538"), sC("762")}, colLv05, True)
            Addlv(pArrComboByRef, 172, {sC("3538"), sC("796"), sC("1000")}, colLv05, True)
            Addlv(pArrComboByRef, 173, {sC("3538"), sC("796")}, colLv05, True)
            Addlv(pArrComboByRef, 174, {sC("3538"), sC("945")}, colLv05, True)


            ' The certificate columns are also registered with True. They come from VERTRAG_ZERT,
            ' ADR_ZERT and T_ZERT_ART in GetColumn.
            Addlv(pArrComboByRef, 180, sC("1877"), colLv06, True)
            Addlv(pArrComboByRef, 181, sC("34"), colLv06, True)
            Addlv(pArrComboByRef, 182, sC("196"), colLv06, True)
            Addlv(pArrComboByRef, 183, sC("197"), colLv06, True)
            Addlv(pArrComboByRef, 184, sC("33"), colLv06, True)
            Addlv(pArrComboByRef, 186, sC("1969"), colLv06, True)
            Addlv(pArrComboByRef, 187, sC("165"), colLv06, True)
        End If

    End Sub


    ''' <summary>
    ''' Returns the select expression for one id, and through the ByRef outputs a .NET display
    ''' format and an aggregate name ("SUM" or empty). Both outputs are cleared first, so an id
    ''' without a Case yields empty text everywhere and nothing is left over from a previous call.
    ''' pTyp is passed on to the nested calls.
    ''' </summary>
    Overloads Function GetColumn(pTyp As String, pId As Integer, pAgregate As Boolean, pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String

        Dim strColumn As String = ""
        pstrAgregateByRef = ""
        pstrFormatByRef = ""

        Select Case pId

            ' Every expression is qualified by the table or alias that GetFrom joins for the same
            ' id, for example USERS_AND for id 8. A column is only valid in SQL whose FROM text
            ' came from GetFrom for that id.
            Case 1 : strColumn = "VERTRAG_KOPF.ID" : pstrFormatByRef = "0"
            Case 2 : strColumn = "VERTRAG_KOPF.NUMMER"
            Case 4 : strColumn = "ACL.KURZ"
            Case 5 : strColumn = "ACL.LANG"
            Case 6 : strColumn = "USERS.KURZ"
            Case 7 : strColumn = "VERTRAG_KOPF.DATUM" : pstrFormatByRef = "dd.MM.yyyy"
            Case 8 : strColumn = "USERS_AND.KURZ"
            Case 9 : strColumn = "VERTRAG_KOPF.DATUM_ANDERUNG" : pstrFormatByRef = "dd.MM.yyyy"
            Case 10 : strColumn = "VERTRAG_KOPF.DATUM_GESPERRT" : pstrFormatByRef = "dd.MM.yyyy"
            Case 11 : strColumn = "USERS_GESPERRT.KURZ"
            Case 12 : strColumn = "VERTRAG_KOPF.DATUM_FREIGABE" : pstrFormatByRef = "dd.MM.yyyy"
            Case 13 : strColumn = "USERS_FREIGABE.KURZ"
            Case 14 : strColumn = "VERTRAG_KOPF.DATUM_VERTRAG" : pstrFormatByRef = "dd.MM.yyyy"
            Case 15 : strColumn = "VERTRAG_KOPF.NETTOTAGE" : pstrFormatByRef = "0"
            Case 16 : strColumn = "VERTRAG_KOPF.SKONTOTAGE1" : pstrFormatByRef = "0"
            Case 17 : strColumn = "VERTRAG_KOPF.DATUM_LIEFER_VON" : pstrFormatByRef = "dd.MM.yyyy"
            Case 18 : strColumn = "VERTRAG_KOPF.DATUM_LIEFER_BIS" : pstrFormatByRef = "dd.MM.yyyy"
            Case 19 : strColumn = "VERTRAG_KOPF.SKONTOTAGE2" : pstrFormatByRef = "0"
            Case 20 : strColumn = "T_RECHNUNGSART.NUMMER"
            Case 21 : strColumn = "T_RECHNUNGSART.LANG"
            Case 22 : strColumn = "ADR.KURZBEZEICHNUNG"
            Case 23 : strColumn = "VERTRAG_KOPF.BEMERKUNG_INTERN"
            Case 24 : strColumn = "VERTRAG_KOPF.BEMERKUNG_EXTERN"
            Case 25 : strColumn = "T_KAT_ADRESS.LANG"
            Case 26 : strColumn = "T_HABART.KURZ"
            Case 27 : strColumn = "T_HABART.LANG"
            Case 28 : strColumn = "T_LIEFERART.KURZ"
            Case 29 : strColumn = "T_LIEFERART.LANG"
            Case 30 : strColumn = "VERTRAG_KOPF_FREE.FREIDATUM1" : pstrFormatByRef = "dd.MM.yyyy"
            Case 31 : strColumn = "VERTRAG_KOPF_FREE.FREIDATUM2" : pstrFormatByRef = "dd.MM.yyyy"
            Case 32 : strColumn = "VERTRAG_KOPF_FREE.FREIDATUM3" : pstrFormatByRef = "dd.MM.yyyy"
            Case 33 : strColumn = "VERTRAG_KOPF_FREE.FREITEXT1"
            Case 34 : strColumn = "VERTRAG_KOPF_FREE.FREITEXT2"
            Case 35 : strColumn = "VERTRAG_KOPF_FREE.FREITEXT3"
            Case 36 : strColumn = "VERTRAG_KOPF_FREE.FREINUM1" : pstrFormatByRef = "0.00"
            Case 37 : strColumn = "VERTRAG_KOPF_FREE.FREINUM2" : pstrFormatByRef = "0.00"
            Case 38 : strColumn = "VERTRAG_KOPF_FREE.FREINUM3" : pstrFormatByRef = "0.00"
            Case 39 : strColumn = "T_RELTABLE1.KURZ"
            Case 40 : strColumn = "T_RELTABLE2.KURZ"
            Case 41 : strColumn = "T_RELTABLE3.KURZ"
            Case 42 : strColumn = "VERTRAG_KOPF.DATUM_ABGESCHLOSSEN" : pstrFormatByRef = "dd.MM.yyyy"
            Case 43 : strColumn = "USERS_ABGESCHLOSSEN.KURZ"
            Case 44 : strColumn = "VERTRAG_MENGEN.ORDNUNG"
            Case 45 : strColumn = "VERTRAG_MENGEN.BEZEICHNUNG"
            ' Yields ColString("1294") when the quantity row has a SELEKTION_NG value and
            ' ColString("1295") otherwise. That includes contracts with no VERTRAG_MENGEN row,
            ' where the LEFT JOIN gives NULL.
            Case 46 : strColumn = "(Case When VERTRAG_MENGEN.SELEKTION_NG Is Not NULL" & " Then '" & ColString("1294") & "' ELSE '" & ColString("1295") & "' END)"

            ' VERTRAG_MENGEN.ID is also the argument of the per-row functions in ids 131, 132 and
            ' 159.
            Case 130 : strColumn = "VERTRAG_MENGEN.ID"

            Case 47 : strColumn = "VERTRAG_MENGEN.MENGE" : pstrAgregateByRef = "SUM" : pstrFormatByRef = "0"
            Case 48 : strColumn = "T_ME_MENGEN.KURZ"
            Case 49 : strColumn = "VERTRAG_PREIS.ORDNUNG"
            Case 50 : strColumn = "VERTRAG_PREIS.BEZEICHNUNG"
            Case 51 : strColumn = "(CASE WHEN VERTRAG_PREIS.SELEKTION_NG IS NOT NULL" & " THEN '" & ColString("1294") & "' ELSE '" & ColString("1295") & "' END)"
            Case 52 : strColumn = "T_ME_PREIS.KURZ"
            Case 53 : strColumn = "VERTRAG_PREIS.PREIS"
            Case 54 : strColumn = "ANSPP_KU.KURZBEZEICHNUNG"
            Case 55 : strColumn = "ADR_ANSPP_WB.KURZBEZEICHNUNG"
            ' Falls back from BEZEICHNUNG_VERTRAG to LANG to KURZ. A category with
            ' BEZEICHNUNG_VERTRAG NULL and LANG set shows LANG, and one with both NULL shows KURZ.
            Case 56 : strColumn = "ISNULL(ISNULL(T_KAT_ADRESS.BEZEICHNUNG_VERTRAG,T_KAT_ADRESS.LANG),T_KAT_ADRESS.KURZ)"

            Case 57 : strColumn = "ADR_ES.KURZBEZEICHNUNG"
            Case 58 : strColumn = "ADR_LAGERPLATZ.LAGERNAME"
            Case 59 : strColumn = "T_ERFUELLUNGSORT_TYP.KURZ"
            Case 60 : strColumn = "VERTRAG_KOPF.PLZ_ES"
            Case 61 : strColumn = "VERTRAG_KOPF.ORT_ES"
            Case 62 : strColumn = "T_NATIONEN.KURZ_NATIO"
            Case 63 : strColumn = "T_BUNDESLAND.KURZ"
            ' Ids 64–67 all read the single GEO_POS join from GetFrom. Ids 64 and 65 return
            ' numbers with format "0f", while 66 and 67 call the separate _DMS functions and get
            ' no format.
            Case 64 : strColumn = "dbo.GetCoordinate_Y(GEO_POS.GEO)" : pstrFormatByRef = "0f"
            Case 65 : strColumn = "dbo.GetCoordinate_X(GEO_POS.GEO)" : pstrFormatByRef = "0f"
            Case 66 : strColumn = "dbo.GetCoordinate_Y_DMS(GEO_POS.GEO)"
            Case 67 : strColumn = "dbo.GetCoordinate_X_DMS(GEO_POS.GEO)"

            Case 68 : strColumn = "T_RELTABLE1.LANG"
            Case 69 : strColumn = "T_RELTABLE2.LANG"
            Case 70 : strColumn = "T_RELTABLE3.LANG"

            Case 71 : strColumn = "T_RELTABLE1.BESCHREIBUNG"
            Case 72 : strColumn = "T_RELTABLE2.BESCHREIBUNG"
            Case 73 : strColumn = "T_RELTABLE3.BESCHREIBUNG"


            Case 74 : strColumn = "ACL_ORG.KURZ"
            Case 75 : strColumn = "T_WAEHRUNG.KURZ"
            Case 76 : strColumn = "VERTRAG_KOPF.VERTRAG_NR_EXTERN"

            Case 78 : strColumn = "T_NETTOTAGE.LANG"

            Case 79 : strColumn = "VERTRAG_KOPF.KURS" : pstrFormatByRef = "0.0000"

            ' GetFrom also uses id 100 as the anchor that adds the VERTRAG_WAREN join for
            ' dependent ids.
            Case 100 : strColumn = "VERTRAG_WAREN.ID"

            Case 101 : strColumn = "VERTRAG_WAREN.NUMMER"
            Case 102 : strColumn = "VERTRAG_WAREN.KURZ"
            Case 103 : strColumn = "VERTRAG_WAREN.LANG"
            Case 104 : strColumn = "VERTRAG_WAREN.BEZEICHNUNG"
            Case 105 : strColumn = "VERTRAG_WAREN.BEMERKUNG"
            ' The CASE condition 1=1 makes the divisor 1, so the result is PREIS_EINH rounded to
            ' two decimals and cast to numeric(14,2). For example, 12.345 becomes 12.35. The
            ' T_MWST.PROZENT branch is not reached, but the expression still names T_MWST, so
            ' GetFrom joins it for this id.
            Case 106 : strColumn = "CAST(" &
                "ROUND(" &
                 "VERTRAG_WAREN.PREIS_EINH/" &
                "(CASE WHEN 1=1 THEN 1 ELSE ISNULL(T_MWST.PROZENT,0)/100+1 END),2)" &
             " as numeric(14,2))"
                pstrFormatByRef = "#,##0.00"

            Case 107 : strColumn = "VERTRAG_WAREN.MENGE" : pstrFormatByRef = "0.00" : pstrAgregateByRef = "SUM"
            Case 108 : strColumn = "WARENKATALOG.NUMMER"
            Case 109 : strColumn = "WARENKATALOG.LANG"
            Case 110 : strColumn = "T_WAREN_GR.NUMMER"
            Case 111 : strColumn = "T_WAREN_GR.LANG"
            Case 112 : strColumn = "WAREN_T_ME.KURZ"
            Case 113 : strColumn = "WAREN_T_ME.LANG"


            ' The line amount after discount reuses the id 106 price. Price 12.35 times quantity 3
            ' rounds to 37.05, and with RABATT 10 that becomes 37.05 × 0.9 = 33.345, rounded to
            ' 33.35. When RABATT is NULL, ISNULL makes the factor 1 and the result stays 37.05.
            Case 114 : strColumn = "ROUND(ROUND(" & GetColumn(pTyp, 106, False, False) & "*" & "VERTRAG_WAREN.MENGE" & ",2)*" & "(1-ISNULL(" & "VERTRAG_WAREN.RABATT" & ",0)/100),2)"
                pstrFormatByRef = "0.00"
                pstrAgregateByRef = "SUM"

            Case 115 : strColumn = "AUFTRAG_KOPF.NUMMER"
            Case 116 : strColumn = "AUFTRAG_KOPF.NAME"
            Case 117 : strColumn = "AUFTRAG_KOPF.BESCHREIBUNG"
            Case 118 : strColumn = "T_KLR_PROJEKT.NUMMER"
            Case 119 : strColumn = "T_KLR_PROJEKT.KURZ"
            Case 120 : strColumn = "T_KLR_PROJEKT.LANG"
            Case 121 : strColumn = "T_KLR_BETRIEBSNR.NUMMER"
            Case 122 : strColumn = "T_KLR_BETRIEBSNR.KURZ"
            Case 123 : strColumn = "T_KLR_BETRIEBSNR.LANG"
            Case 124 : strColumn = "T_MWST.KURZ"
            Case 125 : strColumn = "VERTRAG_WAREN.RABATT" : pstrFormatByRef = "0.0"

            ' The same line amount as id 114 before any discount: ROUND(12.35 × 3, 2) = 37.05.
            Case 126 : strColumn = "ROUND(" & GetColumn(pTyp, 106, False, False) & "*" & "VERTRAG_WAREN.MENGE" & ",2)"

                pstrFormatByRef = "0.00"
                pstrAgregateByRef = "SUM"

            ' Scalar function evaluated per quantity row, and the SUM aggregate totals it over
            ' grouped rows.
            Case 131 : strColumn = "dbo.f_wfp_VERTRAG_MENGEN_OFFEN_ZUGEORDNET(VERTRAG_MENGEN.ID)"
                pstrFormatByRef = "0.00"
                pstrAgregateByRef = "SUM"

            ' The function result for the quantity row minus the non-cancelled transport-order
            ' total that GetFrom joins as TA_MENGE. ISNULL turns a row with no transport orders
            ' into 0, so 100 stays 100, while 100 with orders totalling 30 gives 70.
            Case 132 : strColumn = "dbo.f_wfp_VERTRAG_MENGEN_OFFEN_ZUGEORDNET(VERTRAG_MENGEN.ID) - ISNULL(" & "TA_MENGE.MENGE" & ",0)"
                pstrFormatByRef = "0.00"

            ' Three readings of the same SELEKTION_NG value, chosen by the second argument 'HA',
            ' 'HS' or 'GKL'.
            Case 133 : strColumn = "dbo.f_wfp_SQL_QuickSelection_Column(VERTRAG_MENGEN.SELEKTION_NG,'HA')"
            Case 134 : strColumn = "dbo.f_wfp_SQL_QuickSelection_Column(VERTRAG_MENGEN.SELEKTION_NG,'HS')"
            Case 135 : strColumn = "dbo.f_wfp_SQL_QuickSelection_Column(VERTRAG_MENGEN.SELEKTION_NG,'GKL')"
            ' The address columns all read the ADR alias that GetFrom joins on ID_ADR_KU. Id 145
            ' adds the nation through a second join from ADR.
            Case 136 : strColumn = "ADR.NUMMER"
            Case 137 : strColumn = "ADR.MATCHCODE"
            Case 138 : strColumn = "ADR.FIRMA"
            Case 139 : strColumn = "ADR.VORNAME"
            Case 140 : strColumn = "ADR.NAME"
            Case 141 : strColumn = "ADR.NAMENSZUSATZ"
            Case 142 : strColumn = "ADR.ORTTEIL"
            Case 143 : strColumn = "ADR.PLZ"
            Case 144 : strColumn = "ADR.ORT"
            Case 145 : strColumn = "ADR_T_NATIONEN.KURZ_INTER"

            Case 146 : strColumn = "VERTRAG_WAREN.FREIDATUM1"
            Case 147 : strColumn = "VERTRAG_WAREN.FREIDATUM2"
            Case 148 : strColumn = "VERTRAG_WAREN.FREITEXT1"
            Case 149 : strColumn = "VERTRAG_WAREN.FREITEXT2"
            Case 150 : strColumn = "VERTRAG_WAREN.FREITEXT3"
            Case 151 : strColumn = "VERTRAG_WAREN.FREITEXT4"
            Case 152 : strColumn = "VERTRAG_WAREN.FREITEXT5"
            Case 153 : strColumn = "VERTRAG_WAREN.FREINUM1" : pstrFormatByRef = "0.00"
            Case 154 : strColumn = "VERTRAG_WAREN.FREINUM2" : pstrFormatByRef = "0.00"

            Case 155 : strColumn = "VERTRAG_WAREN.FREIBIT1"
            Case 156 : strColumn = "VERTRAG_WAREN.FREIBIT2"
            Case 157 : strColumn = "VERTRAG_WAREN.FREIBIT3"
            Case 158 : strColumn = "VERTRAG_WAREN.FREIBIT4"

            Case 159 : strColumn = "dbo.f_wfp_VERTRAG_MENGEN_OFFEN_VERRECHNET(VERTRAG_MENGEN.ID)"
                pstrFormatByRef = "0.00"
                pstrAgregateByRef = "SUM"


            Case 160 : strColumn = "VERTRAG_WAREN.GEWICHT_BRUTTO" : pstrAgregateByRef = "SUM" : pstrFormatByRef = "0.0000"
            Case 161 : strColumn = "VERTRAG_WAREN.GEWICHT_TARA" : pstrAgregateByRef = "SUM" : pstrFormatByRef = "0.0000"
            Case 162 : strColumn = "VERTRAG_WAREN.GEWICHT_NETTO" : pstrAgregateByRef = "SUM" : pstrFormatByRef = "0.0000"

            ' ZUGEORDNETE_VERTRAG is a second VERTRAG_KOPF alias reached through VERTRAG_KOPF_KV,
            ' so one contract can produce one result row per linked contract.
            Case 171 : strColumn = "ZUGEORDNETE_VERTRAG.NUMMER"
            Case 172 : strColumn = "ZUGEORDNETE_VERTRAG_ADR.NUMMER"
            Case 173 : strColumn = "ZUGEORDNETE_VERTRAG_ADR.KURZBEZEICHNUNG"
            ' The same BEZEICHNUNG_VERTRAG, LANG, KURZ fallback as id 56, applied to the linked
            ' contract's category.
            Case 174 : strColumn = "ISNULL(ISNULL(ZUGEORDNETE_VERTRAG_KAT.BEZEICHNUNG_VERTRAG,ZUGEORDNETE_VERTRAG_KAT.LANG),ZUGEORDNETE_VERTRAG_KAT.KURZ)"

            Case 180 : strColumn = "VERTRAG_ZERT.PROZENT" : pstrFormatByRef = "0"

            Case 181 : strColumn = "ADR_ZERT.NUMMER"
            Case 182 : strColumn = "ADR_ZERT.DAT_VON" : pstrFormatByRef = "dd.MM.yyyy"
            Case 183 : strColumn = "ADR_ZERT.DAT_BIS" : pstrFormatByRef = "dd.MM.yyyy"
            Case 184 : strColumn = "T_ZERT_ART.KURZ"
            Case 185 : strColumn = "T_ZERT_ART.LANG"
            Case 186 : strColumn = "ADR_ZERT.BEMERKUNG"

            ' UNZULASSIG = 1 picks ColString("1294"). Any other value, including NULL when no
            ' certificate is joined, picks ColString("1295").
            Case 187 : strColumn = "(CASE WHEN ADR_ZERT.UNZULASSIG = 1 THEN '" & ColString("1294") & "' ELSE '" & ColString("1295") & "' END)"

        End Select

        Return strColumn

    End Function

    ''' <summary>
    ''' Returns pStrFrom extended by the JOIN that the id needs, and reports the root table through
    ''' pBasicTableByRef. Ids whose table hangs off another joined table first call GetFrom for the
    ''' parent id, so the chain is built parent first. For example, id 184 adds VERTRAG_ZERT (180),
    ''' then ADR_ZERT (181), then T_ZERT_ART.
    ''' </summary>
    Overloads Function GetFrom(pTyp As String, pId As Integer, pStrFrom As String, ByRef pBasicTableByRef As String) As String

        Dim ret As String
        Dim join As String = ""
        ' Set on every call, so callers get VERTRAG_KOPF as the base table even for ids that need
        ' no join.
        pBasicTableByRef = "VERTRAG_KOPF"
        Dim blnJoinToFirstTable As Boolean

        Select Case pId
            ' An INNER JOIN, unlike the LEFT JOINs elsewhere. Once any of ids 30–41 or 68–73 is
            ' chosen, contracts without a VERTRAG_KOPF_FREE row drop out of the result. Id 3
            ' serves as the prerequisite step for the T_RELTABLE joins.
            Case 3, 30, 31, 32, 33, 34, 35, 36, 37, 38 : join = " INNER JOIN VERTRAG_KOPF_FREE" _
                & " ON VERTRAG_KOPF_FREE.ID_VERTRAG_KOPF = VERTRAG_KOPF.ID"

            ' Ids that share a table get identical join text, and the InStr check at the end
            ' relies on that to add the join only once.
            Case 4, 5 : join = " LEFT JOIN ACL ON ACL.ID = VERTRAG_KOPF.ID_ACL "

            Case 6 : join = " LEFT JOIN USERS ON USERS.ID = VERTRAG_KOPF.ID_USERS"

            Case 8 : join = " LEFT JOIN USERS USERS_AND ON USERS_AND.ID = VERTRAG_KOPF.ID_USERS_ANDERUNG"

            Case 11 : join = " LEFT JOIN USERS USERS_GESPERRT ON USERS_GESPERRT.ID = VERTRAG_KOPF.ID_USERS_GESPERRT"
            Case 13 : join = " LEFT JOIN USERS USERS_FREIGABE ON USERS_FREIGABE.ID = VERTRAG_KOPF.ID_USERS_FREIGABE"
            Case 20, 21 : join = " LEFT JOIN T_RECHNUNGSART ON T_RECHNUNGSART.ID = VERTRAG_KOPF.ID_T_RECHNUNGSART "

            ' ADR here is the customer row (ID_ADR_KU). The other ADR roles use their own aliases
            ' (ANSPP_KU, ADR_ANSPP_WB, ADR_ES), so they can be joined side by side.
            Case 22, 136, 137, 138, 139, 140, 141, 142, 143, 144 : join = " LEFT JOIN ADR ON ADR.ID = VERTRAG_KOPF.ID_ADR_KU "

            Case 25, 56 : join = " LEFT JOIN T_KAT_ADRESS ON T_KAT_ADRESS.ID = VERTRAG_KOPF.ID_T_KAT_ADRESS "

            Case 26, 27 : join = " LEFT JOIN T_HABART ON T_HABART.ID = VERTRAG_KOPF.ID_T_HABART "

            Case 28, 29 : join = " LEFT JOIN T_LIEFERART ON T_LIEFERART.ID = VERTRAG_KOPF.ID_T_LIEFERART "

            ' The T_RELTABLE joins reference VERTRAG_KOPF_FREE, so the id 3 join is put into
            ' pStrFrom before this one.
            Case 39, 68, 71 : pStrFrom = GetFrom(pTyp, 3, pStrFrom) : join = " LEFT JOIN T_RELTABLE T_RELTABLE1 ON T_RELTABLE1.ID = VERTRAG_KOPF_FREE.ID_T_RELTABLE1"
            Case 40, 69, 72 : pStrFrom = GetFrom(pTyp, 3, pStrFrom) : join = " LEFT JOIN T_RELTABLE T_RELTABLE2 ON T_RELTABLE2.ID = VERTRAG_KOPF_FREE.ID_T_RELTABLE2"

            Case 41, 70, 73 : pStrFrom = GetFrom(pTyp, 3, pStrFrom) : join = " LEFT JOIN T_RELTABLE T_RELTABLE3 ON T_RELTABLE3.ID = VERTRAG_KOPF_FREE.ID_T_RELTABLE3"

            Case 42, 43 : join = " LEFT JOIN USERS USERS_ABGESCHLOSSEN ON USERS_ABGESCHLOSSEN.ID = VERTRAG_KOPF.ID_USERS_ABGESCHLOSSEN"

            ' VERTRAG_MENGEN and VERTRAG_PREIS are one-to-many from the header. Choosing columns
            ' from several such detail tables in one query gives one row per combination of their
            ' rows.
            Case 44, 45, 46, 47, 130, 131, 133, 134, 135, 159 : join = " LEFT JOIN VERTRAG_MENGEN ON VERTRAG_MENGEN.ID_VERTRAG = VERTRAG_KOPF.ID"
            Case 49, 50, 51, 53 : join = " LEFT JOIN VERTRAG_PREIS ON VERTRAG_PREIS.ID_VERTRAG = VERTRAG_KOPF.ID"

            ' Each parent gets its own T_ME alias, so quantity units and price units can appear
            ' together. Each unit join first pulls in its parent through id 44 or 49.
            Case 48 : pStrFrom = GetFrom(pTyp, 44, pStrFrom) : join = " LEFT JOIN T_ME T_ME_MENGEN ON T_ME_MENGEN.ID = VERTRAG_MENGEN.ID_T_ME"
            Case 52 : pStrFrom = GetFrom(pTyp, 49, pStrFrom) : join = " LEFT JOIN T_ME T_ME_PREIS ON T_ME_PREIS.ID = VERTRAG_PREIS.ID_T_ME"

            Case 54 : join = " LEFT JOIN ADR ANSPP_KU ON ANSPP_KU.ID = VERTRAG_KOPF.ID_ADR_ANSPP_KU "

            Case 55 : join = " LEFT JOIN ADR ADR_ANSPP_WB ON ADR_ANSPP_WB.ID = VERTRAG_KOPF.ID_ADR_ANSPP_WB "

            Case 57 : join = " LEFT JOIN ADR ADR_ES ON ADR_ES.ID = VERTRAG_KOPF.ID_ADR_ES "

            Case 58 : join = " LEFT JOIN ADR_LAGERPLATZ ON ADR_LAGERPLATZ.ID = VERTRAG_KOPF.ID_ADR_LAGERPLATZ_ES "
            Case 59 : join = " LEFT JOIN T_ERFUELLUNGSORT_TYP on  T_ERFUELLUNGSORT_TYP.ID = VERTRAG_KOPF.ID_T_ERFUELLUNGSORT_TYP "
            Case 62 : join = " LEFT JOIN T_NATIONEN on T_NATIONEN.ID = VERTRAG_KOPF.ID_T_NATIONEN_ES "

            Case 63 : join = " LEFT JOIN T_BUNDESLAND ON T_BUNDESLAND.ID = VERTRAG_KOPF.ID_T_BUNDESLAND_ES "

            Case 64, 65, 66, 67 : join = " LEFT JOIN GEO_POSITION GEO_POS on GEO_POS.ID = VERTRAG_KOPF.ID_GEO_POSITION_ES "

            Case 74 : join = " LEFT JOIN ACL ACL_ORG ON ACL_ORG.ID = VERTRAG_KOPF.ID_ACL_ORG "

            Case 75 : join = " LEFT JOIN T_WAEHRUNG ON T_WAEHRUNG.ID = VERTRAG_KOPF.ID_T_WAEHRUNG "

            Case 78 : join = " LEFT JOIN T_NETTOTAGE ON T_NETTOTAGE.ID = VERTRAG_KOPF.ID_T_NETTOTAGE"

            ' VERTRAG_WAREN is joined on ID_VERTRAG_KOPF, while VERTRAG_MENGEN and VERTRAG_PREIS
            ' use ID_VERTRAG.
            Case 100, 101, 102, 103, 104, 105, 107, 125, 146, 147, 148, 149, 150, 151, 152, 153, 154, 155, 156, 157, 158, 160, 161, 162 : join = " LEFT JOIN VERTRAG_WAREN ON VERTRAG_WAREN.ID_VERTRAG_KOPF = VERTRAG_KOPF.ID"
            ' T_MWST is joined for ids 106, 114 and 126 because their expressions embed the id 106
            ' price, which names T_MWST.PROZENT. The VERTRAG_WAREN join is added first through id
            ' 100.
            Case 106, 114, 124, 126 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN T_MWST ON T_MWST.ID = VERTRAG_WAREN.ID_T_MWST"


            Case 108, 109 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN WARENKATALOG ON VERTRAG_WAREN.ID_WARENKATALOG_NUR_INFO = WARENKATALOG.ID"
            Case 110, 111 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN T_WAREN_GR ON VERTRAG_WAREN.ID_T_WAREN_GR = T_WAREN_GR.ID"
            Case 112, 113 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN T_ME WAREN_T_ME ON VERTRAG_WAREN.ID_T_ME = WAREN_T_ME.ID"

            Case 115, 116, 117 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN AUFTRAG_KOPF ON AUFTRAG_KOPF.ID = VERTRAG_WAREN.ID_AUFTRAG_KOPF"
            Case 118, 119, 120 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN T_KLR_PROJEKT ON T_KLR_PROJEKT.ID = VERTRAG_WAREN.ID_T_KLR_PROJEKT"
            Case 121, 122, 123 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : join = " LEFT JOIN T_KLR_BETRIEBSNR ON T_KLR_BETRIEBSNR.ID = VERTRAG_WAREN.ID_T_KLR_BETRIEBSNR"

            ' The derived table TA_MENGE sums TRANSPORTAUFTRAG.MENGE per ID_VERTRAG_MENGE and
            ' skips rows with DATUM_STORNO set. Grouping first keeps at most one row per quantity
            ' row, so this join does not multiply VERTRAG_MENGEN rows. It needs the id 44 join for
            ' VERTRAG_MENGEN.ID.
            Case 132 : pStrFrom = GetFrom(pTyp, 44, pStrFrom) : join = " LEFT JOIN " & "( " _
& " Select SUM(MENGE) As MENGE ,ID_VERTRAG_MENGE FROM TRANSPORTAUFTRAG WHERE TRANSPORTAUFTRAG.DATUM_STORNO IS NULL " _
& " GROUP BY ID_VERTRAG_MENGE " _
& " ) " & "TA_MENGE " _
& " ON " & "TA_MENGE" & ".ID_VERTRAG_MENGE" _
& " = " & "VERTRAG_MENGEN" & ".ID"

            ' The customer's nation needs the ADR join from id 22 first. That join text is
            ' identical for ids 136–144, so it is added only once.
            Case 145 : pStrFrom = GetFrom(pTyp, 22, pStrFrom) : join = " LEFT JOIN T_NATIONEN  ADR_T_NATIONEN ON ADR_T_NATIONEN.ID = ADR.ID_T_NATIONEN"

            ' Id 170 supplies the VERTRAG_KOPF_KV rows whose ID_VERTRAG_KOPF_KV is the current
            ' contract, and ids 171–174 build on it.
            Case 170 : join = " LEFT JOIN VERTRAG_KOPF_KV ON VERTRAG_KOPF_KV.ID_VERTRAG_KOPF_KV = VERTRAG_KOPF.ID"
            Case 171 : pStrFrom = GetFrom(pTyp, 170, pStrFrom) : join = " LEFT JOIN VERTRAG_KOPF " & "ZUGEORDNETE_VERTRAG" & " on " & "ZUGEORDNETE_VERTRAG" & ".ID" & " = " & "VERTRAG_KOPF_KV.ID_VERTRAG_KOPF"
            Case 172, 173 : pStrFrom = GetFrom(pTyp, 171, pStrFrom) : join = " LEFT JOIN ADR " & "ZUGEORDNETE_VERTRAG_ADR" & " on " & "ZUGEORDNETE_VERTRAG_ADR" & ".ID" & " = " & "ZUGEORDNETE_VERTRAG" & ".ID_ADR_KU"
            Case 174 : pStrFrom = GetFrom(pTyp, 171, pStrFrom) : join = " LEFT JOIN T_KAT_ADRESS " & "ZUGEORDNETE_VERTRAG_KAT" & " on " & "ZUGEORDNETE_VERTRAG_KAT" & ".ID" & " = " & "ZUGEORDNETE_VERTRAG" & ".ID_T_KAT_ADRESS"

            Case 180 : join = " LEFT JOIN VERTRAG_ZERT ON VERTRAG_ZERT.ID_VERTRAG_KOPF = VERTRAG_KOPF.ID"

            ' ADR_ZERT needs VERTRAG_ZERT (180), and ids 184 and 185 reach ADR_ZERT through id
            ' 181.
            Case 181, 182, 183, 186, 187 : pStrFrom = GetFrom(pTyp, 180, pStrFrom) : join = " LEFT JOIN ADR_ZERT ON ADR_ZERT.ID = VERTRAG_ZERT.ID_ADR_ZERT"

            Case 184, 185 : pStrFrom = GetFrom(pTyp, 181, pStrFrom) : join = " LEFT JOIN T_ZERT_ART ON T_ZERT_ART.ID = ADR_ZERT.ID_T_ZERT_ART"
            ' Ids 1 and 2 read VERTRAG_KOPF directly. Like any id without a Case, they leave join
            ' empty.
            Case 1, 2
        End Select


        ' On the first call the text starts as the base table. For example, GetFrom for id 48 with
        ' "" gives VERTRAG_KOPF, then the VERTRAG_MENGEN join from the nested id 44 call, then the
        ' T_ME_MENGEN join.
        If pStrFrom = "" Then pStrFrom = pBasicTableByRef

        If blnJoinToFirstTable Then
            ret = " FROM " & pStrFrom & IIf(InStr(pStrFrom, join) = 0, join, "")
        Else
            ' The join is appended only when its exact text is not yet in pStrFrom, so id 45 after
            ' id 44 adds nothing. With an empty join, InStr returns 1 for non-empty text, so
            ' nothing is appended and pStrFrom comes back unchanged.
            ret = pStrFrom & IIf(InStr(pStrFrom, join) = 0, join, "")
        End If


        Return ret

    End Function


End Class
