' Builds the selectable report columns for LIEFERSCHEIN data and turns a chosen numeric column id
' into a SQL select expression and the joins that expression needs. ComboTypArr passes each id,
' with a caption and a group caption, to Addlv along with the caller's array. GetColumn maps the
' same ids to a column expression, a format string and an optional aggregate marker. GetFrom maps
' them to LEFT JOIN text appended to a FROM clause rooted at LIEFERSCHEIN. The three Select Case
' blocks must agree on ids, and user-defined columns come from the shared alLieferschein list,
' which each method loads when it finds it empty.
Imports WfpLoc.C_Loc

Public Class C_Gen_LGS_TDN
  Inherits C_Gen

  ''' <summary>
  ''' Fills the caller's array for one node tag. Each Addlv call gets the by-reference array, a
  ''' numeric id, a caption (one StringsColumn, or a two-element array combining two captions) and a
  ''' group caption. The id is the value GetColumn and GetFrom later receive as pId, so changing an
  ''' id here means changing both Select Case blocks too. Ids are passed explicitly, so the order of
  ''' the calls does not decide them: 91 to 93 are added before 80 to 84.
  ''' </summary>
  Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)

    'String and Int-Columns
    Dim dic_Name As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 1, "2422, 2424,2651,2712,2856")
    ' Only the second argument differs between the two loads (1 for dic_Name, 2 for
    ' dic_Eigenschaft). Every key looked up below appears in these key lists. A key absent from
    ' the dictionary makes the Dictionary indexer throw KeyNotFoundException, so a new caption key
    ' must be added to the list as well.
    Dim dic_Eigenschaft As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2, "947, 60, 61, 62, 63, 90,91, 487, 495,511, 721,1070,1071,2768,543,544,545,546,547,548,549,550,551,552,553,554,555,556,557,558,559,560,561,562,2194,2199,2215, 2217, 2218,  2200, 2201, 2211, 2213, 2205,2209,2547,2454,1874,1875,1845,1846,432,2216,2249,2250,2545,2546,2210,2548,2093,2542,2544,2543,2191,2192,2219,2196,2197,2219,2198,2142,2220,2221,2222,2223,2212,2224,2225,2214,2630,2631,2642,2643,2644,2427,2202,2203,2204,2703,2545,2695,2696,2547,511,2864,2954,3002,3003,3253,3252,3251,3250,3249,3246,3247,3248,3775,3776,2710")

    ' True only for the exact tag LIEFERSCHEIN_VORLAGE, compared as a plain string. In that mode
    ' id 2 gets a different caption, and the blocks guarded by Not lDirectAbschub are left out:
    ' ids 25, 44, 45, 61 to 64 and 101 to 241.
    Dim lDirectAbschub As Boolean = pNodeTag = "LIEFERSCHEIN_VORLAGE"

    ' Five group captions are used below. Every id grouped under lColNameNr (16, 17, 20 to 22, 25
    ' to 38, 200 to 207) resolves in GetFrom through the LIEFERSCHEIN_DETAIL join.
    ' lColNameKundenVertrag groups ids 80 to 84, lColSrv groups ids 210 to 239, lColNameSortashop
    ' groups the user-defined columns, and lColName groups the rest.
    Dim lColName As StringsColumn = dic_Name("2422")
    Dim lColNameNr As StringsColumn = dic_Name("2424")
    Dim lColNameKundenVertrag As StringsColumn = dic_Name("2712")
    Dim lColNameSortashop As StringsColumn = dic_Name("2651")

    Dim lColSrv As StringsColumn = dic_Name("2856")

    'Kopfdaten
    Addlv(pArrComboByRef, 1, New StringsColumn("ID"), lColName)
    ' Id 1 above uses a literal caption rather than a dictionary entry. Id 2 always maps to
    ' LIEFERSCHEIN.NUMMER in GetColumn; only its caption depends on the mode, with key 2864 for
    ' LIEFERSCHEIN_VORLAGE and 2215 otherwise.
    Addlv(pArrComboByRef, 2, If(lDirectAbschub, dic_Eigenschaft("2864"), dic_Eigenschaft("2215")), lColName)
    Addlv(pArrComboByRef, 3, dic_Eigenschaft("2217"), lColName)
    Addlv(pArrComboByRef, 4, dic_Eigenschaft("2218"), lColName)
    Addlv(pArrComboByRef, 6, dic_Eigenschaft("2201"), lColName)
    ' The two-element caption pairs a field caption with caption 721. Every id built this way (7,
    ' 10, 12, 29, 50, 66, 68, 70, 75) resolves in GetColumn to a .NUMMER column of the same joined
    ' table as its single-caption sibling. For example, 6 reads ADR_LIEFERANT.KURZBEZEICHNUNG and
    ' 7 reads ADR_LIEFERANT.NUMMER, and both share one join.
    Addlv(pArrComboByRef, 7, New StringsColumn() {dic_Eigenschaft("2201"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 8, dic_Eigenschaft("2200"), lColName)
    Addlv(pArrComboByRef, 9, dic_Eigenschaft("2199"), lColName)
    Addlv(pArrComboByRef, 10, New StringsColumn() {dic_Eigenschaft("2199"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 11, dic_Eigenschaft("2205"), lColName)
    Addlv(pArrComboByRef, 12, New StringsColumn() {dic_Eigenschaft("2205"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 13, dic_Eigenschaft("2213"), lColName)
    Addlv(pArrComboByRef, 14, dic_Eigenschaft("511"), lColName)

    Addlv(pArrComboByRef, 16, dic_Eigenschaft("2211"), lColNameNr)
    Addlv(pArrComboByRef, 17, dic_Eigenschaft("487"), lColNameNr)
    Addlv(pArrComboByRef, 19, dic_Eigenschaft("2194"), lColName)
    ' Caption 511 is reused for ids 14, 20 and 84, and only the group caption tells them apart.
    ' They read T_ME, DETAIL_ME and LIEFERSCHEIN_WAREN_T_ME respectively, each through its own
    ' join alias.
    Addlv(pArrComboByRef, 20, dic_Eigenschaft("511"), lColNameNr)
    Addlv(pArrComboByRef, 21, dic_Eigenschaft("2547"), lColNameNr)
    Addlv(pArrComboByRef, 22, dic_Eigenschaft("2209"), lColNameNr)
    Addlv(pArrComboByRef, 24, dic_Eigenschaft("2454"), lColName)

    ' Id 25 reads XML_HDS.HAB_NAME, a derived table that GetFrom builds on top of the detail join;
    ' it is offered only outside template mode.
    If Not lDirectAbschub Then
      Addlv(pArrComboByRef, 25, dic_Eigenschaft("432"), lColNameNr)
    End If
    Addlv(pArrComboByRef, 26, dic_Eigenschaft("2545"), lColNameNr)
    Addlv(pArrComboByRef, 27, dic_Eigenschaft("2546"), lColNameNr)
    Addlv(pArrComboByRef, 28, dic_Eigenschaft("2210"), lColNameNr)
    Addlv(pArrComboByRef, 29, New StringsColumn() {dic_Eigenschaft("2093"), dic_Eigenschaft("721")}, lColNameNr)
    Addlv(pArrComboByRef, 30, dic_Eigenschaft("2093"), lColNameNr)
    Addlv(pArrComboByRef, 31, dic_Eigenschaft("2542"), lColNameNr)
    Addlv(pArrComboByRef, 32, dic_Eigenschaft("2544"), lColNameNr)
    Addlv(pArrComboByRef, 33, dic_Eigenschaft("2543"), lColNameNr)
    Addlv(pArrComboByRef, 34, dic_Eigenschaft("2548"), lColNameNr)

    ' Captions 62, 63, 60 and 61 appear twice. Ids 35 to 38 read the LIEFERSCHEIN_DETAIL dates and
    ' the DETAIL_USERS aliases under lColNameNr. Ids 71 to 74 read the matching fields from
    ' LIEFERSCHEIN and USERS under lColName.
    Addlv(pArrComboByRef, 35, dic_Eigenschaft("62"), lColNameNr)
    Addlv(pArrComboByRef, 36, dic_Eigenschaft("63"), lColNameNr)
    Addlv(pArrComboByRef, 37, dic_Eigenschaft("60"), lColNameNr)
    Addlv(pArrComboByRef, 38, dic_Eigenschaft("61"), lColNameNr)

    ' Ids 40 to 43 apply dbo.GetCoordinate_* functions to GEO_POSITION.GEO, and all four share the
    ' single GEO_POSITION join.
    Addlv(pArrComboByRef, 40, dic_Eigenschaft("1874"), lColName)
    Addlv(pArrComboByRef, 41, dic_Eigenschaft("1875"), lColName)
    Addlv(pArrComboByRef, 42, dic_Eigenschaft("1845"), lColName)
    Addlv(pArrComboByRef, 43, dic_Eigenschaft("1846"), lColName)

    If Not lDirectAbschub Then
      Addlv(pArrComboByRef, 44, dic_Eigenschaft("2191"), lColName)
      Addlv(pArrComboByRef, 45, dic_Eigenschaft("2192"), lColName)
    End If
    Addlv(pArrComboByRef, 46, dic_Eigenschaft("2216"), lColName)
    Addlv(pArrComboByRef, 47, dic_Eigenschaft("2196"), lColName)
    Addlv(pArrComboByRef, 48, dic_Eigenschaft("2197"), lColName)
    Addlv(pArrComboByRef, 49, dic_Eigenschaft("2219"), lColName)
    Addlv(pArrComboByRef, 50, New StringsColumn() {dic_Eigenschaft("2198"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 51, dic_Eigenschaft("2198"), lColName)
    Addlv(pArrComboByRef, 52, dic_Eigenschaft("2142"), lColName)
    Addlv(pArrComboByRef, 53, dic_Eigenschaft("2220"), lColName)
    Addlv(pArrComboByRef, 54, dic_Eigenschaft("2221"), lColName)
    Addlv(pArrComboByRef, 55, dic_Eigenschaft("2222"), lColName)
    Addlv(pArrComboByRef, 56, dic_Eigenschaft("2223"), lColName)
    Addlv(pArrComboByRef, 57, dic_Eigenschaft("2212"), lColName)
    Addlv(pArrComboByRef, 58, dic_Eigenschaft("2224"), lColName)
    Addlv(pArrComboByRef, 59, dic_Eigenschaft("2225"), lColName)
    Addlv(pArrComboByRef, 60, dic_Eigenschaft("2214"), lColName)

    ' Ids 61 and 62 read the LIEFERSCHEIN_STATUS derived table, and ids 63 and 64 read
    ' USERS_STORNO and DATUM_STORNO. All four are hidden in template mode.
    If Not lDirectAbschub Then
      Addlv(pArrComboByRef, 61, dic_Eigenschaft("2249"), lColName)
      Addlv(pArrComboByRef, 62, dic_Eigenschaft("2250"), lColName)
      Addlv(pArrComboByRef, 63, dic_Eigenschaft("2630"), lColName)
      Addlv(pArrComboByRef, 64, dic_Eigenschaft("2631"), lColName)
    End If
    Addlv(pArrComboByRef, 65, dic_Eigenschaft("2642"), lColName)
    Addlv(pArrComboByRef, 66, New StringsColumn() {dic_Eigenschaft("2642"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 67, dic_Eigenschaft("2644"), lColName)
    Addlv(pArrComboByRef, 68, New StringsColumn() {dic_Eigenschaft("2644"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 69, dic_Eigenschaft("2643"), lColName)
    Addlv(pArrComboByRef, 70, New StringsColumn() {dic_Eigenschaft("2643"), dic_Eigenschaft("721")}, lColName)

    Addlv(pArrComboByRef, 71, dic_Eigenschaft("62"), lColName)
    Addlv(pArrComboByRef, 72, dic_Eigenschaft("63"), lColName)
    Addlv(pArrComboByRef, 73, dic_Eigenschaft("60"), lColName)
    Addlv(pArrComboByRef, 74, dic_Eigenschaft("61"), lColName)

    Addlv(pArrComboByRef, 75, New StringsColumn() {dic_Eigenschaft("2703"), dic_Eigenschaft("721")}, lColName)
    Addlv(pArrComboByRef, 76, dic_Eigenschaft("2703"), lColName)
    Addlv(pArrComboByRef, 77, dic_Eigenschaft("91"), lColName)

    ' Id 78 lists the numbers of every LIEFERSCHEIN row sharing GUID_GROUPING with the current
    ' row, its own number included. GetColumn tags it with the aggregate marker FORXML.
    Addlv(pArrComboByRef, 78, dic_Eigenschaft("2954"), lColName)

    ' Ids 91 and 92 read the SUB_TDN derived table from GetFrom, while id 93 is a plain
    ' LIEFERSCHEIN column needing no join.
    Addlv(pArrComboByRef, 91, dic_Eigenschaft("3002"), lColName)
    Addlv(pArrComboByRef, 92, dic_Eigenschaft("3003"), lColName)
    Addlv(pArrComboByRef, 93, dic_Eigenschaft("2710"), lColName)

    ' Ids 80 to 84 read LIEFERSCHEIN_WAREN, joined on its ID_LIEFERSCHEIN. In GetColumn, id 83
    ' (MENGE) carries the SUM marker.
    Addlv(pArrComboByRef, 80, dic_Eigenschaft("2545"), lColNameKundenVertrag)
    Addlv(pArrComboByRef, 81, dic_Eigenschaft("2695"), lColNameKundenVertrag)
    Addlv(pArrComboByRef, 82, dic_Eigenschaft("2696"), lColNameKundenVertrag)
    Addlv(pArrComboByRef, 83, dic_Eigenschaft("2547"), lColNameKundenVertrag)
    Addlv(pArrComboByRef, 84, dic_Eigenschaft("511"), lColNameKundenVertrag)


    If Not lDirectAbschub Then
      ' Ids 101 to 112 resolve to FHP_ADDRESS names taken from the FHP_TRANSPORT_DELIVERY_NOTE
      ' with the latest Status_Date. They use the group grUni_LogistikFHP and an extra True
      ' argument instead of a local group caption.
      Addlv(pArrComboByRef, 101, dic_Eigenschaft("2198"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 102, dic_Eigenschaft("2200"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 103, dic_Eigenschaft("2201"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 104, dic_Eigenschaft("2202"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 105, dic_Eigenschaft("2642"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 106, dic_Eigenschaft("2199"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 107, dic_Eigenschaft("2644"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 108, dic_Eigenschaft("2703"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 109, dic_Eigenschaft("2203"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 110, dic_Eigenschaft("2204"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 111, dic_Eigenschaft("2643"), grUni_LogistikFHP, True)
      Addlv(pArrComboByRef, 112, dic_Eigenschaft("2205"), grUni_LogistikFHP, True)

      'Nl Loseingang
      Addlv(pArrComboByRef, 200, dic_Eigenschaft("3248"), lColNameNr)
      ' Together with id 200, ids 201 to 207 map in order to the NL_* columns of
      ' LIEFERSCHEIN_DETAIL, and all of them share the detail join. Id 207 is the only one of them
      ' summed.
      Addlv(pArrComboByRef, 201, dic_Eigenschaft("3247"), lColNameNr)
      Addlv(pArrComboByRef, 202, dic_Eigenschaft("3246"), lColNameNr)
      Addlv(pArrComboByRef, 203, dic_Eigenschaft("3253"), lColNameNr)
      Addlv(pArrComboByRef, 204, dic_Eigenschaft("3249"), lColNameNr)
      Addlv(pArrComboByRef, 205, dic_Eigenschaft("3250"), lColNameNr)
      Addlv(pArrComboByRef, 206, dic_Eigenschaft("3251"), lColNameNr)
      Addlv(pArrComboByRef, 207, dic_Eigenschaft("3252"), lColNameNr)

      'Freifelder
      Addlv(pArrComboByRef, 210, dic_Eigenschaft("548"), lColSrv)
      ' Together with id 210, ids 211 to 224 read FREIDATUM1 to 5, then FREITEXT1 to 5, then
      ' FREINUM1 to 5 from LIEFERSCHEIN_DETAIL_FREE, so caption keys 548 to 562 follow the same
      ' order.
      Addlv(pArrComboByRef, 211, dic_Eigenschaft("549"), lColSrv)
      Addlv(pArrComboByRef, 212, dic_Eigenschaft("550"), lColSrv)
      Addlv(pArrComboByRef, 213, dic_Eigenschaft("551"), lColSrv)
      Addlv(pArrComboByRef, 214, dic_Eigenschaft("552"), lColSrv)
      Addlv(pArrComboByRef, 215, dic_Eigenschaft("553"), lColSrv)
      Addlv(pArrComboByRef, 216, dic_Eigenschaft("554"), lColSrv)
      Addlv(pArrComboByRef, 217, dic_Eigenschaft("555"), lColSrv)
      Addlv(pArrComboByRef, 218, dic_Eigenschaft("556"), lColSrv)
      Addlv(pArrComboByRef, 219, dic_Eigenschaft("557"), lColSrv)
      Addlv(pArrComboByRef, 220, dic_Eigenschaft("558"), lColSrv)
      Addlv(pArrComboByRef, 221, dic_Eigenschaft("559"), lColSrv)
      Addlv(pArrComboByRef, 222, dic_Eigenschaft("560"), lColSrv)
      Addlv(pArrComboByRef, 223, dic_Eigenschaft("561"), lColSrv)
      Addlv(pArrComboByRef, 224, dic_Eigenschaft("562"), lColSrv)
      ' Ids 225 to 239 come in threes per related table. Table n (1 to 5, caption 543 to 547)
      ' gives KURZ with caption 1070, LANG with 1071 and BESCHREIBUNG with 2768. For example, id
      ' 225 + 3*2 = 231 is DETAIL_T_RELTABLE3.KURZ, captioned 545 with 1070.
      Addlv(pArrComboByRef, 225, New StringsColumn() {dic_Eigenschaft("543"), dic_Eigenschaft("1070")}, lColSrv)
      Addlv(pArrComboByRef, 226, New StringsColumn() {dic_Eigenschaft("543"), dic_Eigenschaft("1071")}, lColSrv)
      Addlv(pArrComboByRef, 227, New StringsColumn() {dic_Eigenschaft("543"), dic_Eigenschaft("2768")}, lColSrv)
      Addlv(pArrComboByRef, 228, New StringsColumn() {dic_Eigenschaft("544"), dic_Eigenschaft("1070")}, lColSrv)
      Addlv(pArrComboByRef, 229, New StringsColumn() {dic_Eigenschaft("544"), dic_Eigenschaft("1071")}, lColSrv)
      Addlv(pArrComboByRef, 230, New StringsColumn() {dic_Eigenschaft("544"), dic_Eigenschaft("2768")}, lColSrv)
      Addlv(pArrComboByRef, 231, New StringsColumn() {dic_Eigenschaft("545"), dic_Eigenschaft("1070")}, lColSrv)
      Addlv(pArrComboByRef, 232, New StringsColumn() {dic_Eigenschaft("545"), dic_Eigenschaft("1071")}, lColSrv)
      Addlv(pArrComboByRef, 233, New StringsColumn() {dic_Eigenschaft("545"), dic_Eigenschaft("2768")}, lColSrv)
      Addlv(pArrComboByRef, 234, New StringsColumn() {dic_Eigenschaft("546"), dic_Eigenschaft("1070")}, lColSrv)
      Addlv(pArrComboByRef, 235, New StringsColumn() {dic_Eigenschaft("546"), dic_Eigenschaft("1071")}, lColSrv)
      Addlv(pArrComboByRef, 236, New StringsColumn() {dic_Eigenschaft("546"), dic_Eigenschaft("2768")}, lColSrv)
      Addlv(pArrComboByRef, 237, New StringsColumn() {dic_Eigenschaft("547"), dic_Eigenschaft("1070")}, lColSrv)
      Addlv(pArrComboByRef, 238, New StringsColumn() {dic_Eigenschaft("547"), dic_Eigenschaft("1071")}, lColSrv)
      Addlv(pArrComboByRef, 239, New StringsColumn() {dic_Eigenschaft("547"), dic_Eigenschaft("2768")}, lColSrv)

      'Freigabedatem
      Addlv(pArrComboByRef, 240, dic_Eigenschaft("3776"), lColName)
      ' Ids 240 and 241 read LIEFERSCHEIN.DATUM_FREIGABE and the USERS_FREIGABE user.
      Addlv(pArrComboByRef, 241, dic_Eigenschaft("3775"), lColName)


    End If


    'Add User defined Columns
    If alLieferschein.Count = 0 Then
      ' alLieferschein is loaded lazily here and in both other methods, so whichever method runs
      ' first triggers the load. If the list is still empty afterwards, the loop adds nothing.
      LoadAlLieferschein()
    End If
    For i As Integer = 0 To alLieferschein.Count - 1
      ' Each user-defined entry brings its own ColId and ColCaption. GetColumn and GetFrom look it
      ' up again by ColId, but only in their Case Is >= alLieferschein_ColumnID branch. A ColId
      ' below that threshold, or one equal to a fixed id, is therefore answered by another branch
      ' or by none.
      Addlv(pArrComboByRef, alLieferschein(i).ColId, New StringsColumn(alLieferschein(i).ColCaption), lColNameSortashop)
    Next
  End Sub

  ''' <summary>
  ''' Returns the SQL expression for one column id. pstrFormatByRef receives a format string, and
  ''' pstrAgregateByRef receives SUM, FORXML or an empty string. An id without a case returns an
  ''' empty string, with both outputs empty.
  ''' </summary>
  Public Function GetColumn(pTyp As String, pId As Integer, pAgregate As Boolean, pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String

    Dim lstrCol As String = ""
    ' Both outputs are cleared first, so a case that sets neither of them, such as id 2, does not
    ' leave the caller's earlier values in place.
    pstrAgregateByRef = ""
    pstrFormatByRef = ""
    ' This is loaded on every call, although only ids 56 and 57 use it.
    Dim lcolLoc = WfpLoc.C_Loc.LoadColString(0, "1294,1295")

    ' Ids with no case, such as 5, 15, 18 or 39, fall through with lstrCol still empty, and so
    ' does id 100, whose case has no body.
    Select Case pId
      Case 1 'ID
        ' The format "0" shows the id as a whole number without decimals.
        lstrCol = "LIEFERSCHEIN.ID"
        pstrFormatByRef = "0"

      Case 2 'Nummer
        lstrCol = "LIEFERSCHEIN.NUMMER"

      Case 3 'Nummer-Extern
        lstrCol = "LIEFERSCHEIN.NUMMER_EXTERN"

      Case 4 'Datum
        lstrCol = "LIEFERSCHEIN.DATUM_LIEFERSCHEIN"
        ' Date-only fields use dd.MM.yyyy. Timestamps such as 24, 35, 36, 71, 72 and 240 add
        ' HH:mm:ss.
        pstrFormatByRef = "dd.MM.yyyy"

      Case 6 'Lieferant
        lstrCol = "ADR_LIEFERANT.KURZBEZEICHNUNG"

      Case 7 'Lieferant-Nummer
        lstrCol = "ADR_LIEFERANT.NUMMER"

      Case 8 'Einkäufer
        lstrCol = "ADR_EINKAUFER.KURZBEZEICHNUNG"

      Case 9 'Transporter
        lstrCol = "ADR_TRANSPORTER.KURZBEZEICHNUNG"

      Case 10 'Transporter-Nummer
        lstrCol = "ADR_TRANSPORTER.NUMMER"

      Case 11 'Lieferung
        lstrCol = "ADR_LIEFERUNG.KURZBEZEICHNUNG"

      Case 12 'Lieferung-Nummer
        lstrCol = "ADR_LIEFERUNG.NUMMER"

      Case 13 ' Menge
        lstrCol = "LIEFERSCHEIN.MENGE"
        pstrFormatByRef = "0.00"

      Case 14 'ME
        lstrCol = "T_ME.KURZ"

      Case 16 'Holzsorte
        lstrCol = "T_HOLZSORTE.KURZ"

      Case 17 'Holzart
        lstrCol = "T_HOLZART.KURZ"

      ' VERTRAG_KOPF is reachable only through TRANSPORTAUFTRAG, which GetFrom joins first for
      ' this id.
      Case 19 'Kundenvertral-Nummer
        lstrCol = "VERTRAG_KOPF.NUMMER"

      Case 20 'Detail-Me
        lstrCol = "DETAIL_ME.KURZ"

      Case 21 'Detail-Menge
        lstrCol = "LIEFERSCHEIN_DETAIL.MENGE"
        ' Ids 21, 31, 83 and 207 are the only fixed ids marked SUM, and 78 is the only one marked
        ' FORXML. All other fixed ids leave the aggregate empty.
        pstrAgregateByRef = "SUM"
        pstrFormatByRef = "0.00"

      Case 22 'Transportmittel
        lstrCol = "T_TRANSPORTMITTEL.KURZ"

      Case 23 'Transportmittel
        lstrCol = "T_TRANSPORTMITTEL.LANG"

      Case 24 'Datum Senden
        lstrCol = "LIEFERSCHEIN.DATUM_SENDEN"
        pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

      Case 25 'Hab-Nummer
        ' HAB_NAME is already a comma-separated list built per detail id in the XML_HDS derived
        ' table.
        lstrCol = "XML_HDS.HAB_NAME"

      Case 26 'Ordnung
        lstrCol = "LIEFERSCHEIN_DETAIL.ORDNUNG"

      Case 27 'Projekt Nummer
        lstrCol = "LIEFERSCHEIN_DETAIL.PROJEKT_NUMMER"

      Case 28 'Transportmittel-Nummer
        lstrCol = "LIEFERSCHEIN_DETAIL.TRANSPORTMITTEL_NR"

      Case 29 'Auftrag Nummer
        lstrCol = "AUFTRAG_KOPF.NUMMER"

      Case 30 'Auftrag Name
        lstrCol = "AUFTRAG_KOPF.NAME"

      Case 31 'Stück
        lstrCol = "LIEFERSCHEIN_DETAIL.STUCK"
        pstrAgregateByRef = "SUM"
        pstrFormatByRef = "0"

      Case 32 'Lager
        lstrCol = "LIEFERSCHEIN_DETAIL.LAGER"

      Case 33 'Lagerplatz-Nummer
        lstrCol = "LIEFERSCHEIN_DETAIL.LAGER_NR"

      Case 34 'Bemerkung
        lstrCol = "LIEFERSCHEIN_DETAIL.BEMERKUNG"

      Case 35 'Datum
        lstrCol = "LIEFERSCHEIN_DETAIL.DATUM"
        pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

      Case 36 'Datum-Änderung
        lstrCol = "LIEFERSCHEIN_DETAIL.DATUM_ANDERUNG"
        pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

      Case 37 'USER_Detail
        lstrCol = "DETAIL_USERS.KURZ"

      Case 38 'USER_Detail_Ändeung
        lstrCol = "DETAIL_USERS_AND.KURZ"

      Case 40 ' Geo-Koordinate
        lstrCol = "dbo.GetCoordinate_Y(GEO_POSITION.GEO)"
        pstrFormatByRef = "0f"

      Case 41 ' Geo-Koordinat
        lstrCol = "dbo.GetCoordinate_X(GEO_POSITION.GEO)"
        pstrFormatByRef = "0f"

      Case 42 ' Geo-Koordinat-dms
        lstrCol = "dbo.GetCoordinate_Y_DMS(GEO_POSITION.GEO)"

      Case 43 ' Geo-Koordinate-dms
        lstrCol = "dbo.GetCoordinate_X_DMS(GEO_POSITION.GEO)"

      Case 44 ' Bereitsmeldung-Nummer
        lstrCol = "BEREITSMELDUNG.NUMMER"

      Case 45 ' Transportauftrag-Nummer
        lstrCol = "TRANSPORTAUFTRAG.NUMMER"

      Case 46 ' Lieferschein-Nummer An
        lstrCol = "LIEFERSCHEIN.NUMMER_AN"

      Case 47 ' Zertifizierung1
        lstrCol = "LIEFERSCHEIN.ZERTIFIZIERUNG1"

      Case 48 ' Zertifizierung2
        lstrCol = "LIEFERSCHEIN.ZERTIFIZIERUNG2"

      Case 49 ' Nummer-Deklarationskodex
        lstrCol = "LIEFERSCHEIN.NUMMER_DCN"

      Case 50
        lstrCol = "ADR_KUNDE.NUMMER"

      Case 51
        lstrCol = "ADR_KUNDE.KURZBEZEICHNUNG"

      Case 52
        lstrCol = "ADR_LAGERPLATZ.LAGERNAME"

      Case 53 'Revier
        lstrCol = "LIEFERSCHEIN.REVIER"

      Case 54 'Kreis 
        lstrCol = "LIEFERSCHEIN.HERKUNFT"

      Case 55 'Bela.-Anzahl
        lstrCol = "LIEFERSCHEIN.BELADEPUNKTE"

      Case 56 'Schneeketten
        ' The two localized captions are inlined into the SQL as quoted literals, so the column
        ' shows text rather than the flag. Any value other than 1, NULL included, takes the ELSE
        ' text.
        lstrCol = "(CASE WHEN LIEFERSCHEIN.IST_SNOWCHAINS = 1 THEN '" & lcolLoc("1294") & "' ELSE '" & lcolLoc("1295") & "' END) "

      Case 57 'Vorfr
        lstrCol = "(CASE WHEN LIEFERSCHEIN.IST_VORFRACHT = 1 THEN '" & lcolLoc("1294") & "' ELSE '" & lcolLoc("1295") & "' END)"

      Case 58 ' Restmenge
        lstrCol = "LIEFERSCHEIN.RESTMENGE"
        pstrFormatByRef = "0.00"

      Case 59 'Me-Restmenge
        lstrCol = "T_ME_RM.KURZ"

      Case 60 'Bemerkung
        lstrCol = "LIEFERSCHEIN.BEMERKUNG"

      Case 61 'Kunden-Dispo
        ' Ids 61 and 62 both read LIEFERSCHEIN_STATUS, so they share one derived-table join.
        lstrCol = "LIEFERSCHEIN_STATUS.STATUS_GER"

      Case 62 'Kunden-Dispo-Datum
        lstrCol = "LIEFERSCHEIN_STATUS.STATUS_DATUM"

      Case 63 'Storno by
        lstrCol = "USERS_STORNO.KURZ"

      Case 64 'Datum-Storno
        lstrCol = "LIEFERSCHEIN.DATUM_STORNO"
        pstrFormatByRef = "dd.MM.yyyy"

      Case 65 ' Kürzel- Erstellder
        lstrCol = "ADR_ERSTELLER.KURZBEZEICHNUNG"

      Case 66 ' Nummer- Erstellder
        lstrCol = "ADR_ERSTELLER.NUMMER"

      Case 67 ' Kürzel- Fahrer
        lstrCol = "ADR_FAHRER.KURZBEZEICHNUNG"

      Case 68 ' Nummer- Fahrer
        lstrCol = "ADR_FAHRER.NUMMER"

      Case 69 ' Kürzel- Frachtzahler
        lstrCol = "ADR_FRACHTZAHLER.KURZBEZEICHNUNG"

      Case 70 ' Nummer- Frachtzahler
        lstrCol = "ADR_FRACHTZAHLER.NUMMER"

      Case 71 'Datum
        lstrCol = "LIEFERSCHEIN.DATUM"
        pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

      Case 72 'Datum-Änderung
        lstrCol = "LIEFERSCHEIN.DATUM_ANDERUNG"
        pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

      Case 73 'Usersame
        lstrCol = "USERS.KURZ"

      Case 74 'User-Andert
        lstrCol = "USERS_AND.KURZ"

      Case 75
        lstrCol = "ADR_ABHOLADRESSE.NUMMER"

      Case 76
        lstrCol = "ADR_ABHOLADRESSE.KURZBEZEICHNUNG"

      Case 77
        lstrCol = "LIEFERSCHEIN_ACL_ORG.KURZ"

      Case 78
        ' FOR XML PATH('') concatenates the numbers, each preceded by ', '. STUFF then removes the
        ' first two characters, so numbers A and B give ', A, B' and finally 'A, B'. A row whose
        ' GUID_GROUPING is NULL matches no row, itself included, so the result is NULL.
        lstrCol = "STUFF((SELECT ', ' + LTRIM(RTRIM(LI_GROUP.NUMMER)) FROM LIEFERSCHEIN M   INNER JOIN LIEFERSCHEIN LI_GROUP ON LI_GROUP.GUID_GROUPING  =M.GUID_GROUPING WHERE M.ID = LIEFERSCHEIN.ID FOR XML PATH('')), 1, 2, '')"
        pstrAgregateByRef = "FORXML"

      Case 80
        lstrCol = "LIEFERSCHEIN_WAREN.ORDNUNG"

      Case 81
        lstrCol = "LIEFERSCHEIN_WAREN.NUMMER"

      Case 82
        lstrCol = "LIEFERSCHEIN_WAREN.BEZEICHNUNG"

      Case 83
        lstrCol = "LIEFERSCHEIN_WAREN.MENGE"
        pstrFormatByRef = "0.00"
        pstrAgregateByRef = "SUM"

      Case 84
        lstrCol = "LIEFERSCHEIN_WAREN_T_ME.KURZ"

      Case 91
        lstrCol = "SUB_TDN.LIEFERSCHEIN_ORIG"

      Case 92
        lstrCol = "SUB_TDN.LIEFERSCHEIN_SUB"

      Case 93
        lstrCol = "LIEFERSCHEIN.KUNDE_VERTRAG_NR"

      ' Id 100 yields no column. GetFrom uses it only as the prerequisite that adds the FHP_DATA
      ' apply for ids 101 to 112.
      Case 100

      'Adressen
      Case 101
        ' Falls back to FirstName + ' ' + Surname when Addressname is NULL, with each missing part
        ' replaced by ''. For example, FirstName NULL and Surname 'X' give ' X'.
        lstrCol = "ISNULL(FHP_KUNDE.Addressname, ISNULL(FHP_KUNDE.FirstName,'') + ' ' + ISNULL(FHP_KUNDE.Surname,''))  "
      Case 102
        lstrCol = "ISNULL(FHP_EINKAUFER.Addressname, ISNULL(FHP_EINKAUFER.FirstName,'') + ' ' + ISNULL(FHP_EINKAUFER.Surname,''))  "
      Case 103
        lstrCol = "ISNULL(FHP_LIEFERANT.Addressname, ISNULL(FHP_LIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_LIEFERANT.Surname,''))"
      Case 104
        lstrCol = "ISNULL(FHP_SUBLIEFERANT.Addressname, ISNULL(FHP_SUBLIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_SUBLIEFERANT.Surname,''))"
      Case 105
        lstrCol = "ISNULL(FHP_ERSTELLER.Addressname, ISNULL(FHP_ERSTELLER.FirstName,'') + ' ' + ISNULL(FHP_ERSTELLER.Surname,''))"
      Case 106
        lstrCol = "ISNULL(FHP_TRANSPORTER.Addressname, ISNULL(FHP_TRANSPORTER.FirstName,'') + ' ' + ISNULL(FHP_TRANSPORTER.Surname,''))"
      Case 107
        lstrCol = "ISNULL(FHP_FAHRER.Addressname, ISNULL(FHP_FAHRER.FirstName,'') + ' ' + ISNULL(FHP_FAHRER.Surname,''))"
      Case 108
        lstrCol = "ISNULL(FHP_ABHOLUNG.Addressname, ISNULL(FHP_ABHOLUNG.FirstName,'') + ' ' + ISNULL(FHP_ABHOLUNG.Surname,''))"
      Case 109
        lstrCol = "ISNULL(FHP_LOGISTIKKOORDINATOR.Addressname, ISNULL(FHP_LOGISTIKKOORDINATOR.FirstName,'') + ' ' + ISNULL(FHP_LOGISTIKKOORDINATOR.Surname,''))"
      Case 110
        lstrCol = "ISNULL(FHP_ANSPRECHPARTNER.Addressname, ISNULL(FHP_ANSPRECHPARTNER.FirstName,'') + ' ' + ISNULL(FHP_ANSPRECHPARTNER.Surname,''))"
      Case 111
        lstrCol = "ISNULL(FHP_FRACHTZAHLER.Addressname, ISNULL(FHP_FRACHTZAHLER.FirstName,'') + ' ' + ISNULL(FHP_FRACHTZAHLER.Surname,''))"
      Case 112
        lstrCol = "ISNULL(FHP_LIEFERUNG.Addressname, ISNULL(FHP_LIEFERUNG.FirstName,'') + ' ' + ISNULL(FHP_LIEFERUNG.Surname,''))"


      'Los-Eingang
      Case 200 'GUID_POLTER_REF 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_POLTER_ID"
        pstrFormatByRef = "0x"

      Case 201 'POLTER_NR 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_POLTER_NR"

      Case 202 'LOS 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_LOS"

      Case 203 'LISTE 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_LISTE"

      Case 204 'LKW_NR 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_LKW_NR"

      Case 205 'FAHRER 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_FAHRER"

      Case 206 'WAGGON 
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_WAGGON"

      Case 207 'MENGE_IST_REST
        lstrCol = "LIEFERSCHEIN_DETAIL.NL_MENGE_REST"
        pstrFormatByRef = "0.00"
        pstrAgregateByRef = "SUM"

      'Freifelder Liefer-Detail
      Case 210 ' Freidatum 1 
        ' Free date fields get dd.MM.yyyy and free numbers get 0.00, while free texts get no
        ' format.
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREIDATUM1"
        pstrFormatByRef = "dd.MM.yyyy"

      Case 211 'Freidatum 2 
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREIDATUM2"
        pstrFormatByRef = "dd.MM.yyyy"

      Case 212 ' Freidatum 3 
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREIDATUM3"
        pstrFormatByRef = "dd.MM.yyyy"

      Case 213 'Freidatum 4
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREIDATUM4"
        pstrFormatByRef = "dd.MM.yyyy"

      Case 214 ' Freidatum 5
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREIDATUM5"
        pstrFormatByRef = "dd.MM.yyyy"

      Case 215 'Freitext 1
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREITEXT1"

      Case 216 'Freitext 2
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREITEXT2"

      Case 217 'Freitext 3
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREITEXT3"

      Case 218 'Freitext 4
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREITEXT4"

      Case 219 'Freitext 5
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREITEXT5"

      Case 220 'Freinum 1
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREINUM1"
        pstrFormatByRef = "0.00"

      Case 221 'Freinum 2
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREINUM2"
        pstrFormatByRef = "0.00"

      Case 222 'Freinum 3
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREINUM3"
        pstrFormatByRef = "0.00"

      Case 223 ' Freinum 4
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREINUM4"
        pstrFormatByRef = "0.00"

      Case 224 'Freinum 5
        lstrCol = "LIEFERSCHEIN_DETAIL_FREE.FREINUM5"
        pstrFormatByRef = "0.00"

      Case 225 'Me-Reltable 1
        ' Each DETAIL_T_RELTABLEn alias is a separate join of T_RELTABLE, so the three ids of one
        ' table (KURZ, LANG, BESCHREIBUNG) share one join.
        lstrCol = "DETAIL_T_RELTABLE1.KURZ"

      Case 226 'Me-Reltable 1
        lstrCol = "DETAIL_T_RELTABLE1.LANG"

      Case 227 'Me-Reltable 1
        lstrCol = "DETAIL_T_RELTABLE1.BESCHREIBUNG"

      Case 228 'Me-Reltable 2
        lstrCol = "DETAIL_T_RELTABLE2.KURZ"

      Case 229 'Me-Reltable 2
        lstrCol = "DETAIL_T_RELTABLE2.LANG"

      Case 230 'Me-Reltable 2
        lstrCol = "DETAIL_T_RELTABLE2.BESCHREIBUNG"

      Case 231 'Me-Reltable 3
        lstrCol = "DETAIL_T_RELTABLE3.KURZ"

      Case 232 'Me-Reltable 3
        lstrCol = "DETAIL_T_RELTABLE3.LANG"

      Case 233 'Me-Reltable 3
        lstrCol = "DETAIL_T_RELTABLE3.BESCHREIBUNG"

      Case 234 'Me-Reltable 4
        lstrCol = "DETAIL_T_RELTABLE4.KURZ"

      Case 235 'Me-Reltable 4
        lstrCol = "DETAIL_T_RELTABLE4.LANG"

      Case 236 'Me-Reltable 4
        lstrCol = "DETAIL_T_RELTABLE4.BESCHREIBUNG"

      Case 237 'Me-Reltable 5
        lstrCol = "DETAIL_T_RELTABLE5.KURZ"

      Case 238 'Me-Reltable 5
        lstrCol = "DETAIL_T_RELTABLE5.LANG"

      Case 239 'Me-Reltable 5
        lstrCol = "DETAIL_T_RELTABLE5.BESCHREIBUNG"

      Case 240 'Datum Freigabe
        lstrCol = "LIEFERSCHEIN.DATUM_FREIGABE"
        pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

      Case 241 'User-Freigabe 
        lstrCol = "USERS_FREIGABE.KURZ"

      ' Select Case takes the first matching case, so this branch only receives ids at or above
      ' alLieferschein_ColumnID that no fixed case matched. The loop does not stop at a match, so
      ' when two entries share a ColId the last one's field and format remain. With no match, the
      ' result stays empty.
      Case Is >= alLieferschein_ColumnID
        'Add User defined Columns
        If alLieferschein.Count = 0 Then
          LoadAlLieferschein()
        End If
        For i As Integer = 0 To alLieferschein.Count - 1
          If alLieferschein(i).ColId = pId Then
            lstrCol = alLieferschein(i).ColField
            ' A user-defined column never carries an aggregate marker, and its format comes from
            ' the entry itself.
            pstrAgregateByRef = ""
            pstrFormatByRef = alLieferschein(i).ColFormat
          End If
        Next

    End Select

    Return lstrCol
  End Function

  ''' <summary>
  ''' Returns pStrFrom extended by the join that pId's column needs, and sets pBasicTableByRef to
  ''' LIEFERSCHEIN. The return value is the input plus the new join, so feeding it back as pStrFrom
  ''' for the next id accumulates one FROM clause. Dependent cases first pass a prerequisite id (15,
  ''' 18, 80, 100 or 210) through the three-argument GetFrom. The table their ON clause references
  ''' then precedes their own join.
  ''' </summary>
  Public Overloads Function GetFrom(pTyp As String, pId As Integer, pStrFrom As String, ByRef pBasicTableByRef As String) As String
    Dim lWithFrom As Boolean
    Dim lstrAddFromTables As String = ""

    ' The base table is always LIEFERSCHEIN, and it also seeds an empty pStrFrom before the join
    ' is appended.
    pBasicTableByRef = "LIEFERSCHEIN"

    Select Case pId

      ' Ids that share one join, here 6 and 7, produce identical text. The substring check at the
      ' end therefore adds it only once when both are selected.
      Case 6, 7 'Lieferant
        lstrAddFromTables = " LEFT JOIN ADR ADR_LIEFERANT On ADR_LIEFERANT.ID = LIEFERSCHEIN.ID_ADR_LIEFERANT "

      Case 8 'Einkäufer
        lstrAddFromTables = " LEFT JOIN ADR ADR_EINKAUFER ON ADR_EINKAUFER.ID = LIEFERSCHEIN.ID_ADR_EINKAUFER "

      Case 9, 10 'Transporter
        lstrAddFromTables = " LEFT JOIN ADR ADR_TRANSPORTER On ADR_TRANSPORTER.ID = LIEFERSCHEIN.ID_ADR_TRANSPORTER "

      Case 11, 12 'Lieferung
        lstrAddFromTables = " LEFT JOIN ADR ADR_LIEFERUNG On ADR_LIEFERUNG.ID = LIEFERSCHEIN.ID_ADR_LIEFERUNG "

      Case 14 'ME
        lstrAddFromTables = " LEFT JOIN T_ME On T_ME.ID =  LIEFERSCHEIN.ID_T_ME "

      ' Every column on LIEFERSCHEIN_DETAIL shares this join. Id 15 has no GetColumn case of its
      ' own and is the prerequisite that the other detail-dependent cases pass.
      Case 15, 31, 32, 33, 34, 35, 36, 200, 201, 202, 203, 204, 205, 206, 207, 21, 26, 27, 28
        lstrAddFromTables = " LEFT JOIN LIEFERSCHEIN_DETAIL On LIEFERSCHEIN_DETAIL.ID_LIEFERSCHEIN =  LIEFERSCHEIN.ID"

      Case 16 'Holzsorte
        ' The prerequisite goes into pStrFrom first because this ON clause references
        ' LIEFERSCHEIN_DETAIL. In the other order, T_HOLZSORTE would be joined before the table it
        ' refers to.
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_HOLZSORTE On T_HOLZSORTE.ID =  LIEFERSCHEIN_DETAIL.ID_T_HOLZSORTE "

      Case 17 'Holzart
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_HOLZART On T_HOLZART.ID =  LIEFERSCHEIN_DETAIL.ID_T_HOLZART "

      ' Id 18 has no column of its own. It carries the same TRANSPORTAUFTRAG join text as 45, so
      ' id 19 can chain through it, and the two never add the join twice.
      Case 45, 18 ' Transportauftrag
        lstrAddFromTables = " LEFT JOIN TRANSPORTAUFTRAG On TRANSPORTAUFTRAG.ID =  LIEFERSCHEIN.ID_TRANSPORTAUFTRAG "

      Case 19 'Kundenvertrag-Nummer
        ' TRANSPORTAUFTRAG is chained first because VERTRAG_KOPF is joined on
        ' TRANSPORTAUFTRAG.ID_VERTRAG_KOPF.
        pStrFrom = GetFrom(pTyp, 18, pStrFrom)
        lstrAddFromTables = " LEFT JOIN VERTRAG_KOPF On VERTRAG_KOPF.ID =  TRANSPORTAUFTRAG.ID_VERTRAG_KOPF "

      Case 20
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = "  LEFT JOIN T_ME AS DETAIL_ME On DETAIL_ME.ID =  LIEFERSCHEIN_DETAIL.ID_T_ME "

      Case 22, 23 ' TRANSPORTMITTEL
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_TRANSPORTMITTEL On T_TRANSPORTMITTEL.ID =  LIEFERSCHEIN_DETAIL.ID_T_TRANSPORTMITTEL"

      ' DATUM_SENDEN lives on LIEFERSCHEIN, so no join is needed. The same holds for unlisted ids
      ' such as 1 to 4, 13 or 46 to 49.
      Case 24

      Case 25 'Hab Nummer
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        ' XML_HDS holds, per detail id, the distinct trimmed HAB_KOPF names, each prefixed with
        ' '#!'. Replace turns the markers into ', ' and STUFF strips the leading two characters,
        ' so names A and B give '#!A#!B', then ', A, B', then 'A, B'. HAB_NAME depends only on the
        ' id, so the outer DISTINCT collapses the rows the HAB join repeats into one per detail
        ' id.
        lstrAddFromTables = "  LEFT JOIN    (   SELECT DISTINCT DETAIL_XML.ID, " &
                                                                  " ( SELECT  STUFF(Replace((SELECT DISTINCT '#!' + LTRIM(RTRIM(HAB_KOPF.NAME)) AS [text()]" &
                                                                                                " FROM LIEFERSCHEIN_DETAIL" &
                                                                                                " LEFT JOIN HAB ON HAB.ID_LIEFERSCHEIN_DETAIL = LIEFERSCHEIN_DETAIL.ID" &
                                                                                                " LEFT JOIN HAB_KOPF ON HAB_KOPF.ID= HAB.ID_HAB_KOPF" &
                                                                          " WHERE LIEFERSCHEIN_DETAIL.ID = DETAIL_XML.ID" &
                                                                          " FOR XML PATH('')),'#!',', '), 1, 2, '')" &
                                                                      " ) HAB_NAME" &
                                         " FROM LIEFERSCHEIN_DETAIL DETAIL_XML" &
                                         " LEFT JOIN HAB ON DETAIL_XML.ID = HAB.ID_LIEFERSCHEIN_DETAIL" &
                                         " ) XML_HDS ON XML_HDS.ID = LIEFERSCHEIN_DETAIL.ID"

      Case 29, 30 ' Auftrag
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN AUFTRAG_KOPF On AUFTRAG_KOPF.ID =  LIEFERSCHEIN_DETAIL.ID_AUFTRAG_KOPF"

      Case 37 ' USER_DETAIL
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN USERS DETAIL_USERS On DETAIL_USERS.ID =  LIEFERSCHEIN_DETAIL.ID_USERS"

      Case 38 ' USER_DETAIL_AND
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN USERS DETAIL_USERS_AND On DETAIL_USERS_AND.ID =  LIEFERSCHEIN_DETAIL.ID_USERS_ANDERUNG"

      Case 40, 41, 42, 43 ' Geo-Koordinaten
        ' All four geo ids share this one GEO_POSITION join.
        lstrAddFromTables = " LEFT JOIN GEO_POSITION  ON GEO_POSITION.ID = LIEFERSCHEIN.ID_GEO_POSITION "

      Case 44 ' Bereitsmeldung-Nummer
        lstrAddFromTables = " LEFT JOIN BEREITSMELDUNG  ON BEREITSMELDUNG.ID = LIEFERSCHEIN.ID_BEREITSMELDUNG "

      Case 50, 51 '1833 Kunde
        lstrAddFromTables = " LEFT JOIN ADR ADR_KUNDE On ADR_KUNDE.ID = LIEFERSCHEIN.ID_ADR_KUNDE "

      Case 52 '1835-Lagerplatz
        lstrAddFromTables = " LEFT JOIN ADR_LAGERPLATZ On ADR_LAGERPLATZ.ID = LIEFERSCHEIN.ID_ADR_LAGERPLATZ "

      Case 59 'Me
        lstrAddFromTables = " LEFT JOIN T_ME T_ME_RM On T_ME_RM.ID = LIEFERSCHEIN.ID_T_ME_RM "

      Case 61, 62 ' STATUS und Datum
        ' LIEFERSCHEIN_STATUS gives each LIEFERSCHEIN the status text and date of its
        ' FHP_TRANSPORT_DELIVERY_NOTE row with the latest Status_Date, ignoring status id 40.
        ' LAST_STATUS finds MAX(Status_Date) per LIEFERSCHEIN, and the outer query keeps the row
        ' with that date. The INNER JOINs drop LIEFERSCHEIN rows without such a status, so the
        ' outer LEFT JOIN yields NULLs for them.
        lstrAddFromTables = " LEFT JOIN (" &
                            "  SELECT LIEFERSCHEIN.ID" &
                            " ,LAST_STATUS.DATUM AS STATUS_DATUM" &
                            ", T_FHP_STATUS.LANG  STATUS_GER" &
                             " FROM LIEFERSCHEIN" &
                            " LEFT JOIN FHP_FILE FF_STATUS ON FF_STATUS.ID_LIEFERSCHEIN = LIEFERSCHEIN.ID" &
                            " LEFT JOIN FHP_TRANSPORT_DELIVERY_NOTE FTDN_STATUS ON FTDN_STATUS.ID_FHP_FILE = FF_STATUS.ID" &
                            " INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = FTDN_STATUS.ID_T_FHP_STATUS" &
                                                " AND T_FHP_STATUS.ID <> 40 " &
                            " INNER JOIN( SELECT LIEFERSCHEIN.ID ,MAX( D.Status_Date ) AS DATUM" &
                            " FROM LIEFERSCHEIN" &
                            " LEFT JOIN FHP_FILE F ON F.ID_LIEFERSCHEIN = LIEFERSCHEIN.ID" &
                            " LEFT JOIN FHP_TRANSPORT_DELIVERY_NOTE D ON D.ID_FHP_FILE = F.ID" &
                            " INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = D.ID_T_FHP_STATUS" &
                                       " AND T_FHP_STATUS.ID <> 40" &
                            " GROUP BY LIEFERSCHEIN.ID) LAST_STATUS ON LAST_STATUS.ID = LIEFERSCHEIN.ID" &
                            " AND LAST_STATUS.DATUM = FTDN_STATUS.Status_Date" &
                            " )  LIEFERSCHEIN_STATUS On LIEFERSCHEIN_STATUS.ID = LIEFERSCHEIN.ID"

      Case 63 ' Storno-By
        lstrAddFromTables = " LEFT JOIN USERS USERS_STORNO ON USERS_STORNO.ID = LIEFERSCHEIN.ID_USERS_STORNO"

      Case 66, 65 ' Erstellder
        lstrAddFromTables = " LEFT JOIN ADR ADR_ERSTELLER ON ADR_ERSTELLER.ID= LIEFERSCHEIN.ID_ADR_ERSTELLER "

      Case 67, 68 'Fahrer
        lstrAddFromTables = " LEFT JOIN ADR ADR_FAHRER ON ADR_FAHRER.ID = LIEFERSCHEIN.ID_ADR_FAHRER "

      Case 69, 70 'Frachtzahler
        lstrAddFromTables = " LEFT JOIN ADR ADR_FRACHTZAHLER ON ADR_FRACHTZAHLER.ID = LIEFERSCHEIN.ID_ADR_FRACHTZAHLER "

      Case 73 'User
        ' USERS is joined here without an alias, so id 73 reads USERS.KURZ. Ids 74, 63, 241, 37
        ' and 38 join the same table again under their own aliases.
        lstrAddFromTables = " LEFT JOIN USERS On USERS.ID =  LIEFERSCHEIN.ID_USERS"

      Case 74 'User
        lstrAddFromTables = " LEFT JOIN USERS USERS_AND On USERS_AND.ID =  LIEFERSCHEIN.ID_USERS_ANDERUNG"

      Case 75, 76
        lstrAddFromTables = " LEFT JOIN ADR ADR_ABHOLADRESSE On ADR_ABHOLADRESSE.ID = LIEFERSCHEIN.ID_ADR_ABHOLADRESSE "

      Case 77
        lstrAddFromTables = " LEFT JOIN ACL LIEFERSCHEIN_ACL_ORG ON LIEFERSCHEIN_ACL_ORG.ID = LIEFERSCHEIN.ID_ACL_ORG "

      'Andere Tabellen für die AnleistDetail 
      Case 80, 81, 82, 83
        ' Id 80 doubles as the prerequisite that id 84 passes before joining its T_ME alias.
        lstrAddFromTables = " LEFT JOIN LIEFERSCHEIN_WAREN  On LIEFERSCHEIN_WAREN.ID_LIEFERSCHEIN =  LIEFERSCHEIN.ID"

      Case 84 'T_ME Waren
        pStrFrom = GetFrom(pTyp, 80, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_ME LIEFERSCHEIN_WAREN_T_ME On LIEFERSCHEIN_WAREN_T_ME.ID =  LIEFERSCHEIN_WAREN.ID_T_ME"

      Case 90 'NEt_Sub
        lstrAddFromTables = " LEFT JOIN LIEFERSCHEIN SUBLIEFERSCHEIN ON SUBLIEFERSCHEIN.ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT= LIEFERSCHEIN.ID "

      Case 91, 92
        ' M collects each LIEFERSCHEIN id that is referenced by
        ' ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT or has that column set. A row pointing at O gets O's
        ' number as LIEFERSCHEIN_ORIG, and its LIEFERSCHEIN_SUB comes from S2, the rows pointing
        ' at O. A row referenced by S gets S's number as LIEFERSCHEIN_SUB, and O2 resolves back to
        ' the row itself. Example: if row 11 points at row 10, both rows show ORIG = number of 10
        ' and SUB = number of 11. Rows outside M get NULLs.
        lstrAddFromTables = " LEFT JOIN  (SELECT LIEFERSCHEIN.ID" &
                       "   ,LIEFERSCHEIN_ORIG=" &
                       "  CASE WHEN O.ID IS NOT NULL THEN O.NUMMER" &
                       " WHEN S.ID IS NOT NULL THEN O2.NUMMER" &
                       " END" &
                       "" &
                       "  ,LIEFERSCHEIN_SUB=" &
                       "  CASE WHEN S.ID IS NOT NULL THEN S.NUMMER" &
                       " WHEN O.ID IS NOT NULL THEN S2.NUMMER" &
                       " END" &
                       " " &
                       "  FROM" &
                       " ( SELECT ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT ID from LIEFERSCHEIN " &
                       " WHERE ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT IS NOT NULL " &
                       " UNION " &
                       " SELECT ID from LIEFERSCHEIN " &
                       " WHERE ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT IS NOT NULL   " &
                       " ) M " &
                       " INNER JOIN LIEFERSCHEIN ON LIEFERSCHEIN.ID = M.ID " &
                       " LEFT JOIN LIEFERSCHEIN O ON O.ID =  " &
                       " LIEFERSCHEIN.ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT " &
                       " LEFT JOIN LIEFERSCHEIN S ON S.ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT = " &
                       " LIEFERSCHEIN.ID " &
                       " LEFT JOIN LIEFERSCHEIN O2 ON O2.ID =S.ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT " &
                       " LEFT JOIN LIEFERSCHEIN S2 ON S2.ID_LIEFERSCHEIN_ORIG_FUER_SUBFRACHT =O.ID " &
                       " ) SUB_TDN ON SUB_TDN.ID= LIEFERSCHEIN.ID "


      Case 100 ' BASIS_DATA                         
        ' FHP_DATA.ID is the FHP_TRANSPORT_DELIVERY_NOTE with the latest Status_Date among those
        ' linked through FHP_FILE. TOP 1 keeps at most one row, so the address joins do not
        ' multiply rows. OUTER APPLY keeps LIEFERSCHEIN rows that have no such note, with
        ' FHP_DATA.ID NULL, and their address columns then come out NULL.
        lstrAddFromTables = " OUTER APPLY (SELECT TOP 1 FHP.ID " &
                            " FROM dbo.FHP_TRANSPORT_DELIVERY_NOTE FHP " &
                            "  LEFT JOIN dbo.FHP_FILE FF ON FHP.ID_FHP_FILE = FF.ID " &
                            " WHERE FF.ID_LIEFERSCHEIN = LIEFERSCHEIN.ID " &
                            " ORDER BY FHP.Status_Date desc) FHP_DATA "

      Case 101 ' KUNDE
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        ' Each address alias filters one ID_T_FHP_ADRESS_TYP value, 1 to 12 in the order of ids
        ' 101 to 112. A new address kind therefore needs its own alias, type filter and matching
        ' ISNULL expression in GetColumn.
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_KUNDE ON FHP_DATA.ID = FHP_KUNDE.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_KUNDE.ID_T_FHP_ADRESS_TYP = 1 "

      Case 102 ' EINKAEUFER
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_EINKAUFER ON FHP_DATA.ID = FHP_EINKAUFER.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_EINKAUFER.ID_T_FHP_ADRESS_TYP = 2 "

      Case 103 ' LIEFERANT
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERANT ON FHP_DATA.ID = FHP_LIEFERANT.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_LIEFERANT.ID_T_FHP_ADRESS_TYP = 3 "

      Case 104 ' SUBLIEFERANT
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_SUBLIEFERANT ON FHP_DATA.ID = FHP_SUBLIEFERANT.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_SUBLIEFERANT.ID_T_FHP_ADRESS_TYP = 4 "

      Case 105 ' ERSTELLER
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_ERSTELLER ON FHP_DATA.ID = FHP_ERSTELLER.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_ERSTELLER.ID_T_FHP_ADRESS_TYP = 5 "

      Case 106 ' TRANSPORTER
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_TRANSPORTER ON FHP_DATA.ID = FHP_TRANSPORTER.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_TRANSPORTER.ID_T_FHP_ADRESS_TYP = 6 "

      Case 107 ' FAHRER
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_FAHRER ON FHP_DATA.ID = FHP_FAHRER.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_FAHRER.ID_T_FHP_ADRESS_TYP = 7 "

      Case 108 ' ABHOLUNG
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_ABHOLUNG ON FHP_DATA.ID = FHP_ABHOLUNG.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_ABHOLUNG.ID_T_FHP_ADRESS_TYP = 8 "

      Case 109 ' LOGISTIKKOORDINATOR
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_LOGISTIKKOORDINATOR ON FHP_DATA.ID = FHP_LOGISTIKKOORDINATOR.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_LOGISTIKKOORDINATOR.ID_T_FHP_ADRESS_TYP = 9 "

      Case 110 ' ANSPRECHPARTNER
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_ANSPRECHPARTNER ON FHP_DATA.ID = FHP_ANSPRECHPARTNER.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_ANSPRECHPARTNER.ID_T_FHP_ADRESS_TYP = 10 "

      Case 111 'FRACHTZAHLER
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_FRACHTZAHLER ON FHP_DATA.ID = FHP_FRACHTZAHLER.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_FRACHTZAHLER.ID_T_FHP_ADRESS_TYP = 11 "

      Case 112 'LIEFERUNG
        pStrFrom = GetFrom(pTyp, 100, pStrFrom)
        lstrAddFromTables = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERUNG ON FHP_DATA.ID = FHP_LIEFERUNG.ID_FHP_TRANSPORT_DELIVERY_NOTE AND FHP_LIEFERUNG.ID_T_FHP_ADRESS_TYP = 12 "


      Case 210, 211, 212, 213, 214, 215, 216, 217, 218, 219, 220, 221, 222, 223, 224
        ' LIEFERSCHEIN_DETAIL_FREE hangs off LIEFERSCHEIN_DETAIL, so id 15 is passed first. Id 210
        ' then serves as the prerequisite for the reltable ids.
        pStrFrom = GetFrom(pTyp, 15, pStrFrom)
        lstrAddFromTables = " LEFT JOIN LIEFERSCHEIN_DETAIL_FREE ON LIEFERSCHEIN_DETAIL_FREE.ID_LIEFERSCHEIN_DETAIL = LIEFERSCHEIN_DETAIL.ID "

      Case 225, 226, 227
        ' Passes 210, whose case joins LIEFERSCHEIN_DETAIL_FREE after the detail join, ahead of
        ' this T_RELTABLE join whose ON clause references LIEFERSCHEIN_DETAIL_FREE.
        pStrFrom = GetFrom(pTyp, 210, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_RELTABLE DETAIL_T_RELTABLE1 ON DETAIL_T_RELTABLE1.ID = LIEFERSCHEIN_DETAIL_FREE.ID_T_RELTABLE1 "

      Case 228, 229, 230
        pStrFrom = GetFrom(pTyp, 210, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_RELTABLE DETAIL_T_RELTABLE2 ON DETAIL_T_RELTABLE2.ID = LIEFERSCHEIN_DETAIL_FREE.ID_T_RELTABLE2 "

      Case 231, 232, 233
        pStrFrom = GetFrom(pTyp, 210, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_RELTABLE DETAIL_T_RELTABLE3 ON DETAIL_T_RELTABLE3.ID = LIEFERSCHEIN_DETAIL_FREE.ID_T_RELTABLE3 "

      Case 234, 235, 236
        pStrFrom = GetFrom(pTyp, 210, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_RELTABLE DETAIL_T_RELTABLE4 ON DETAIL_T_RELTABLE4.ID = LIEFERSCHEIN_DETAIL_FREE.ID_T_RELTABLE4 "

      Case 237, 238, 239
        pStrFrom = GetFrom(pTyp, 210, pStrFrom)
        lstrAddFromTables = " LEFT JOIN T_RELTABLE DETAIL_T_RELTABLE5 ON DETAIL_T_RELTABLE5.ID = LIEFERSCHEIN_DETAIL_FREE.ID_T_RELTABLE5 "

      Case 241 ' USER_Freigabe
        lstrAddFromTables = " LEFT JOIN USERS USERS_FREIGABE ON USERS_FREIGABE.ID = LIEFERSCHEIN.ID_USERS_FREIGABE "


      ' User-defined columns also get the detail join first. SqlAddTable is taken only when its
      ' text is not already in pStrFrom, while SqlJoinTable is always appended. The combined text
      ' still goes through the final substring check, so it is skipped if it already appears as a
      ' whole.
      Case Is >= alLieferschein_ColumnID
        'Add User defined Columns
        If alLieferschein.Count = 0 Then
          LoadAlLieferschein()
        End If
        For i As Integer = 0 To alLieferschein.Count - 1
          If alLieferschein(i).ColId = pId Then
            pStrFrom = GetFrom(pTyp, 15, pStrFrom)
            If InStr(pStrFrom, alLieferschein(i).SqlAddTable) = 0 Then
              lstrAddFromTables = alLieferschein(i).SqlAddTable
            End If
            lstrAddFromTables = lstrAddFromTables & alLieferschein(i).SqlJoinTable
          End If
        Next

    End Select

    ' An empty pStrFrom starts the clause with the base table. For example, id 6 with an empty
    ' pStrFrom returns 'LIEFERSCHEIN LEFT JOIN ADR ADR_LIEFERANT On ...'.
    If pStrFrom = "" Then pStrFrom = pBasicTableByRef

    If lWithFrom Then
      GetFrom = " FROM " & pStrFrom & IIf(InStr(pStrFrom, lstrAddFromTables) = 0, lstrAddFromTables, "")
    Else
      ' The join is appended only when InStr finds no identical copy of it in pStrFrom, which
      ' keeps shared or repeated joins single. This works only if every case joining the same
      ' alias uses exactly the same text. An empty lstrAddFromTables, as for ids 1 or 24, makes
      ' InStr return 1 on the non-empty pStrFrom, so the input comes back unchanged.
      GetFrom = pStrFrom & IIf(InStr(pStrFrom, lstrAddFromTables) = 0, lstrAddFromTables, "")
    End If
  End Function


End Class
