' Builds the field catalogue for plan reports over FMP_KOPF, turning a numeric field id into a
' caption entry, a qualified SQL column with its display format, and the LEFT JOIN text that
' column needs. ComboTypArr registers the ids with captions and a group column, and the node tag
' decides which measure-table block joins the shared header, link-table and work-order fields.
' GetColumn and GetFrom are keyed on the same ids, and every id ComboTypArr registers has a Case
' in GetColumn. GetFrom grows a FROM clause one join at a time and skips join text it already
' contains, so several fields can share one join.
Imports WfpLoc

''' <summary>
''' Subclass of C_Gen that supplies the plan-specific tables. The loading and Addlv helpers it calls
''' are reached through the C_Gen name, and GetFrom also calls C_Gen.GetFrom to pull in a
''' prerequisite join before adding its own.
''' </summary>
Public Class C_Gen_PlanFMP
    Inherits C_Gen


    ''' <summary>
    ''' Fills pArrComboByRef through C_Gen.Addlv with one entry per selectable field: an id string,
    ''' a caption column and a group column. The ids are the keys GetColumn and GetFrom take later,
    ''' so changing a number here without changing both Select blocks breaks the link between a
    ''' caption and its SQL. Header, link-table and work-order entries are added for every node tag.
    ''' Only the block whose tag matches pNodeTag exactly is added on top of these.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)

      Dim pColString As Dictionary(Of String, StringsColumn)
      ' Loads the group-heading columns for level 1 of pNodeTag. Each key read into a local below
      ' must appear in this list, because the Dictionary indexer throws KeyNotFoundException for a
      ' missing key.
      pColString = C_Gen.LoadGeneratorColString(pNodeTag, 1, "3091,3092,3093,3094,3095,3096,3097,3100, 3773")

      ' Each local is the group column passed to Addlv for one block. 3091 groups ids 1-39 and
      ' 71-93, 3100 groups 40-51, and 3096, 3093, 3094, 3095 and 3097 group the beetle, harvest,
      ' care, planting and other-measure blocks. 3773 groups 801-836.
      Dim pKopf As StringsColumn = pColString("3091")
      Dim pPfl As StringsColumn = pColString("3100")
      Dim pFrei As StringsColumn = pColString("3092")
      Dim pHoe As StringsColumn = pColString("3093")
      Dim pFlaece As StringsColumn = pColString("3094")
      Dim pPfla As StringsColumn = pColString("3095")
      Dim pRettling As StringsColumn = pColString("3096")
      Dim pSonst As StringsColumn = pColString("3097")
      Dim pAA As StringsColumn = pColString("3773")

      Dim pStrCol As Dictionary(Of String, StringsColumn)
      ' Loads the caption columns for level 2. Every key used as pStrCol("...") below must be in
      ' this concatenated list. For example, 3056 appears only in the last segment and is needed
      ' by id 802. Adding a field means adding its key here as well as its Addlv call.
      pStrCol = C_Gen.LoadGeneratorColString(pNodeTag, 2, " 60, 61, 62, 63, 90,91,947,3020,2244,3098,3099, 3038,3049,3083,3047,3082,3044,3081,3042,3080,3055,3054,3053,3063,3037,3062,3061,3060,3065,3064,331,446, 3036,3035,3034,3052,3051,3050,3041,3040,3039,3059,3058,3057,3105,3107,3106,3045," & _
                                                   " 3089,3090,3731,3087,3088,3084,3086," &
        " 3142,3144,3141,3140,3139,3138,3137,3136," &
        " 3147,3148,3145,3146," &
        " 3132,3133,3135,3134,3149,3150," &
        " 3439,3440,3441,3442,3443,3438,341,1071, 3761, 3450,3452,3451,3444,3445,3447,3446,3448,3449,3760,3759, 3106, 3045, 3758, 3055, 3054, 3056, 3063, 3037, 3064,  3762, 3764, 3765, 3766,3490,1377")

      ' Id 1 is the only entry whose caption is built on the spot from the literal "ID" rather
      ' than taken from the loaded captions. GetColumn maps it to FMP_KOPF.ID.
      Call C_Gen.Addlv(pArrComboByRef, CStr(1), New StringsColumn("ID"), pKopf, False)

      ' Ids 2-39 are header fields. They are either plain FMP_KOPF columns or KURZ/LANG/NUMMER
      ' columns of lookup tables that GetFrom joins to FMP_KOPF. The id order here is the order in
      ' which they are added, not the numeric order of their caption keys.
      Call C_Gen.Addlv(pArrComboByRef, CStr(2), pStrCol("3038"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(3), pStrCol("90"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(4), pStrCol("947"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(5), pStrCol("62"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(6), pStrCol("60"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(7), pStrCol("63"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(8), pStrCol("61"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(9), pStrCol("91"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(10), pStrCol("3020"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(11), pStrCol("2244"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(12), pStrCol("3099"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(13), pStrCol("3098"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(14), pStrCol("3049"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(15), pStrCol("3083"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(16), pStrCol("3047"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(17), pStrCol("3082"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(18), pStrCol("3044"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(19), pStrCol("3081"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(20), pStrCol("3042"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(21), pStrCol("3080"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(22), pStrCol("3107"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(23), pStrCol("3106"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(24), pStrCol("3105"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(25), pStrCol("3045"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(26), pStrCol("3055"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(27), pStrCol("3054"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(28), pStrCol("3053"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(29), pStrCol("3063"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(30), pStrCol("3037"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(31), pStrCol("331"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(32), pStrCol("446"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(33), pStrCol("3062"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(34), pStrCol("3061"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(35), pStrCol("3060"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(36), pStrCol("3065"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(37), pStrCol("3064"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(38), pStrCol("3490"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(39), pStrCol("1377"), pKopf, False)


        ' Ids 40-51 are the three free dates, texts, numbers and bits of FMP_KOPF, in that order.
        ' Ids 819-830 reuse the same caption keys for the matching FMP_AA_KOPF fields.
        Call C_Gen.Addlv(pArrComboByRef, CStr(40), pStrCol("3052"), pPfl, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(41), pStrCol("3051"), pPfl, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(42), pStrCol("3050"), pPfl, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(43), pStrCol("3036"), pPfl, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(44), pStrCol("3035"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(45), pStrCol("3034"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(46), pStrCol("3041"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(47), pStrCol("3040"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(48), pStrCol("3039"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(49), pStrCol("3059"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(50), pStrCol("3058"), pPfl, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(51), pStrCol("3057"), pPfl, False)
      ' The three triples 71-73, 81-83 and 91-93 each read one link table (executing addresses,
      ' procedures, tools). Caption 3731 is reused for the BEMERKUNG column of all three. The base
      ' ids 70, 80 and 90 are not registered here because they exist only to produce the
      ' link-table join in GetFrom.
      Call C_Gen.Addlv(pArrComboByRef, CStr(71), pStrCol("3089"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(72), pStrCol("3090"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(73), pStrCol("3731"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(81), pStrCol("3087"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(82), pStrCol("3088"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(83), pStrCol("3731"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(91), pStrCol("3084"), pKopf, False)
      Call C_Gen.Addlv(pArrComboByRef, CStr(92), pStrCol("3086"), pKopf, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(93), pStrCol("3731"), pKopf, False)


        ' Beetle block, added only when the tag is FMP_KAEFER. Its first eight captions (3141,
        ' 3140, 3139, 3138, 3137, 3136, 3144, 3142) recur in the same order in all five measure
        ' blocks. They map in GetColumn to MASSE_SOLL, MASSE_IST, FLAECHE_SOLL_FBW,
        ' FLAECHE_IST_FBW, AUFWAND_SOLL, AUFWAND_IST, BEMERKUNG and NOTIZ of that block's table.
        If pNodeTag = "FMP_KAEFER" Then
            Call C_Gen.Addlv(pArrComboByRef, CStr(301), pStrCol("3141"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(302), pStrCol("3140"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(303), pStrCol("3139"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(304), pStrCol("3138"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(305), pStrCol("3137"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(306), pStrCol("3136"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(307), pStrCol("3144"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(308), pStrCol("3142"), pRettling, False)

            ' Ids 309-312 read two lookup tables reached through FMP_PLAN_KAEFER. GetFrom
            ' therefore joins FMP_PLAN_KAEFER first, then the lookup.
            Call C_Gen.Addlv(pArrComboByRef, CStr(309), pStrCol("3145"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(310), pStrCol("3146"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(311), pStrCol("3147"), pRettling, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(312), pStrCol("3148"), pRettling, False)

        End If
        ' Harvest block for FMP_HOLZEINSCHLAG. After the eight shared measure fields come stand,
        ' stocking goal, ranking, intervention and the HE_T_NA lookup (409-414).
        If pNodeTag = "FMP_HOLZEINSCHLAG" Then
            Call C_Gen.Addlv(pArrComboByRef, CStr(401), pStrCol("3141"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(402), pStrCol("3140"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(403), pStrCol("3139"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(404), pStrCol("3138"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(405), pStrCol("3137"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(406), pStrCol("3136"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(407), pStrCol("3144"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(408), pStrCol("3142"), pHoe, False)

            ' 3133 and 3132 caption BESTAND and BESTOCKUNGSZIEL here and again in the care block
            ' (509-510). 3149 and 3150 caption the KURZ and LANG of the T_NA lookup in both
            ' blocks, and GetFrom gives each block its own alias.
            Call C_Gen.Addlv(pArrComboByRef, CStr(409), pStrCol("3133"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(410), pStrCol("3132"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(411), pStrCol("3135"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(412), pStrCol("3134"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(413), pStrCol("3149"), pHoe, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(414), pStrCol("3150"), pHoe, False)

        End If
        ' Care block for FMP_PFLEGE. It adds the eight shared measure fields plus stand, goal,
        ' type, the PFLEGE_T_NA lookup and five tree-species lookups.
        If pNodeTag = "FMP_PFLEGE" Then
            Call C_Gen.Addlv(pArrComboByRef, CStr(501), pStrCol("3141"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(502), pStrCol("3140"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(503), pStrCol("3139"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(504), pStrCol("3138"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(505), pStrCol("3137"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(506), pStrCol("3136"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(507), pStrCol("3144"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(508), pStrCol("3142"), pFlaece, False)

            Call C_Gen.Addlv(pArrComboByRef, CStr(509), pStrCol("3133"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(510), pStrCol("3132"), pFlaece, False)

            Call C_Gen.Addlv(pArrComboByRef, CStr(511), pStrCol("3438"), pFlaece, False)

            Call C_Gen.Addlv(pArrComboByRef, CStr(512), pStrCol("3149"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(513), pStrCol("3150"), pFlaece, False)

            ' Ids 514-518 caption the five species levels. Each gets its own T_HOLZART alias in
            ' GetFrom (PFLEGE_T_HOLZART1 to 5), because one table joined five times on different
            ' FMP_PLAN_PFLEGE columns needs five distinct names.
            Call C_Gen.Addlv(pArrComboByRef, CStr(514), pStrCol("3439"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(515), pStrCol("3440"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(516), pStrCol("3441"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(517), pStrCol("3442"), pFlaece, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(518), pStrCol("3443"), pFlaece, False)

        End If

        'Vorbereitung/Pflanzung
        If pNodeTag = "FMP_PFLANZUNG" Then
            ' Planting block for FMP_PLANZUNG. Ids 609-611 are plain FMP_PLAN_PFLANZUNG columns.
            ' Ids 612-617 are six lookups, each reached through FMP_PLAN_PFLANZUNG.
            Call C_Gen.Addlv(pArrComboByRef, CStr(601), pStrCol("3141"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(602), pStrCol("3140"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(603), pStrCol("3139"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(604), pStrCol("3138"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(605), pStrCol("3137"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(606), pStrCol("3136"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(607), pStrCol("3144"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(608), pStrCol("3142"), pPfla, False)

            ' The caption keys here are not in id order (613 takes 3446, 614 takes 3447, 617 takes
            ' 3445). Each id's column is fixed by GetColumn, so the pairing shown is the one that
            ' counts.
            Call C_Gen.Addlv(pArrComboByRef, CStr(609), pStrCol("3450"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(610), pStrCol("3452"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(611), pStrCol("3451"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(612), pStrCol("3444"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(613), pStrCol("3446"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(614), pStrCol("3447"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(615), pStrCol("3448"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(616), pStrCol("3449"), pPfla, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(617), pStrCol("3445"), pPfla, False)

        End If
        If pNodeTag = "FMP_SONSTIGES" Then
            ' Other-measures block for FMP_SONSTIGES. It has the eight shared measure fields plus
            ' the T_MASSNAHME lookup under the alias SONSTIGE_T_MASSNAHME.
            Call C_Gen.Addlv(pArrComboByRef, CStr(701), pStrCol("3141"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(702), pStrCol("3140"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(703), pStrCol("3139"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(704), pStrCol("3138"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(705), pStrCol("3137"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(706), pStrCol("3136"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(707), pStrCol("3144"), pSonst, False)
            Call C_Gen.Addlv(pArrComboByRef, CStr(708), pStrCol("3142"), pSonst, False)

            Call C_Gen.Addlv(pArrComboByRef, CStr(709), pStrCol("341"), pSonst, False) ' FMP_PLAN_SONSTIGE.ID_T_MASSNAHME
            ' Id 710 is the only entry that passes an array of two caption columns instead of one.
            ' How Addlv combines them is decided there.
            Call C_Gen.Addlv(pArrComboByRef, CStr(710), New StringsColumn() {pStrCol("341"), pStrCol("1071")}, pSonst, False) 'LANG als KURZ gefordert

        End If


        'AA
        'JOIN FMP_Kopf ON AA JOIN ADR ON AA
        Call C_Gen.Addlv(pArrComboByRef, CStr(801), pStrCol("3760"), pAA, False)
        ' Ids 801-836 are work-order fields and are added for every node tag. Most read
        ' FMP_AA_KOPF, joined to the header on ID_FMP_KOPF. Id 802 is the only user of caption
        ' 3056.
        Call C_Gen.Addlv(pArrComboByRef, CStr(802), pStrCol("3056"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(803), pStrCol("3759"), pAA, False)

        ' Ids 804-806 reuse the contact-person and operations-leader captions of ids 24 and 25,
        ' plus 3758. GetFrom gives their address joins separate aliases (ADR_ANSPP_AA,
        ' ADR_EINSATZLEITER_AA, ADR_KOORDINATOR), so they can sit in one query next to the
        ' header's ADR_ANSPP and ADR_EINSATZLEITER.
        Call C_Gen.Addlv(pArrComboByRef, CStr(804), pStrCol("3106"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(805), pStrCol("3045"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(806), pStrCol("3758"), pAA, False)

        Call C_Gen.Addlv(pArrComboByRef, CStr(807), pStrCol("3055"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(808), pStrCol("3054"), pAA, False)
        ' Ids 809-811 use the captions of the planned amount, planned area and planned effort of
        ' the measure blocks. They do not read a single measure table: GetColumn maps them to
        ' columns of derived table T, which GetFrom builds from all five.
        Call C_Gen.Addlv(pArrComboByRef, CStr(809), pStrCol("3141"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(810), pStrCol("3139"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(811), pStrCol("3137"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(812), pStrCol("3063"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(813), pStrCol("3037"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(814), pStrCol("3064"), pAA, False)
        ' Ids 815-818 reuse the captions of header ids 10, 12, 11 and 13. Id 817 resolves in
        ' GetColumn and GetFrom to the same USERS_FREIGABE alias as id 11.
        Call C_Gen.Addlv(pArrComboByRef, CStr(815), pStrCol("3020"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(816), pStrCol("3099"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(817), pStrCol("2244"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(818), pStrCol("3098"), pAA, False)

        ' Ids 819-830 pair with header ids 43-45, 40-42, 46-48 and 49-51 by caption key. For
        ' example, 822 takes caption 3052 like id 40, and both map to a FREIDATUM1 column.
        Call C_Gen.Addlv(pArrComboByRef, CStr(819), pStrCol("3036"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(820), pStrCol("3035"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(821), pStrCol("3034"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(822), pStrCol("3052"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(823), pStrCol("3051"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(824), pStrCol("3050"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(825), pStrCol("3041"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(826), pStrCol("3040"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(827), pStrCol("3039"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(828), pStrCol("3059"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(829), pStrCol("3058"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(830), pStrCol("3057"), pAA, False)

        ' Ids 831 and 832 read FMP_AA_KOPF.AUSFUEHRUNG and DURCHFUEHRUNGSHINWEIS under their own
        ' captions 3761 and 3762.
        Call C_Gen.Addlv(pArrComboByRef, CStr(831), pStrCol("3761"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(832), pStrCol("3762"), pAA, False)

        ' Id 833 shares caption 3062 with header id 33, since both map to a VERKEHRSSICHERUNG
        ' column, one on FMP_KOPF and one on FMP_AA_KOPF.
        Call C_Gen.Addlv(pArrComboByRef, CStr(833), pStrCol("3062"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(834), pStrCol("3764"), pAA, False)
        Call C_Gen.Addlv(pArrComboByRef, CStr(835), pStrCol("3765"), pAA, False)

        Call C_Gen.Addlv(pArrComboByRef, CStr(836), pStrCol("3766"), pAA, False)

    End Sub
    ''' <summary>
    ''' Maps a field id to the qualified column text for the select list. The table part must be a
    ''' table or alias that GetFrom creates for the same id. The display format comes back through
    ''' pstrFormatByRef, and pstrAgregateByRef is only cleared. An id with no Case returns "" and
    ''' leaves both by-ref strings empty.
    ''' </summary>
    Public Function GetColumn(pTyp As String, pId As Integer, pAgregate As Boolean, pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String

        Dim pColString As Dictionary(Of String, StringsColumn) = C_Loc.LoadColString(0, "1294,1295")

        Dim pColumn As String = ""
        ' Both by-ref strings are cleared first, so a caller that reuses its variables across ids
        ' never keeps the format of the previous field. For example, after id 5 sets "dd.MM.yyyy",
        ' a call for id 6 returns with an empty format.
        pstrAgregateByRef = ""
        pstrFormatByRef = ""
        Dim pCase As Integer = pId


        ' Example: pId 26 returns "FMP_KOPF.DATUM_BEGINN" with format "dd.MM.yyyy". pId 52 matches
        ' no Case and returns "".
        Select Case pCase

            ' The ID column is the only one given "0x" as its format.
            Case 1 '"FMP_KOPF.ID"

                pColumn = "FMP_KOPF.ID"
                pstrFormatByRef = "0x"


            Case 2 '"FMP_KOPF.NAME"

                pColumn = "FMP_KOPF.NAME"


            ' ACL, USERS, USERS_AND, ACL_ORG, USERS_FREIGABE and USERS_GESPERRT are the aliases
            ' GetFrom declares in its joins for ids 3-13. Renaming one here without renaming it
            ' there gives SQL that refers to an unknown table.
            Case 3 '"ACL.Kurz"

                pColumn = "ACL.KURZ"

            Case 4 '"ACL.Lang"

                pColumn = "ACL.LANG"


            ' Date columns are returned with the .NET custom pattern "dd.MM.yyyy", so 2 March is
            ' shown as 02.03. followed by the four-digit year.
            Case 5 '"FMP_KOPF.DATUM"

                pColumn = "FMP_KOPF.DATUM"
                pstrFormatByRef = "dd.MM.yyyy"


            Case 6 '"USERS.KURZ"

                pColumn = "USERS.KURZ"

            Case 7 '"FMP_KOPF.DATUM_ANDERUNG"


                pColumn = "FMP_KOPF.DATUM_ANDERUNG"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 8 '"USERS_AND.KURZ"

                pColumn = "USERS_AND.KURZ"

            Case 9 '"ACL_ORG.KURZ"

                pColumn = "ACL_ORG.KURZ"

            Case 10 '"FMP_KOPF.DATUM_Freigabe"

                pColumn = "FMP_KOPF.DATUM_FREIGABE"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 11 '"USERS_FREIGABE.KURZ"

                pColumn = "USERS_FREIGABE.KURZ"

            Case 12 '"FMP_KOPF.DATUM_GESPERRT"

                pColumn = "FMP_KOPF.DATUM_GESPERRT"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 13 '"USERS_GESPERRT.KURZ"

                pColumn = "USERS_GESPERRT.KURZ"
            ' Ids 14-21 come in KURZ/LANG pairs of four lookup tables. GetFrom emits the same join
            ' string for both ids of a pair, so selecting both still yields one join.
            Case 14 '"T_FMP_MASSNAHMEN.KURZ"

                pColumn = "T_FMP_MASSNAHMEN.KURZ"

            Case 15 '"T_FMP_MASSNAHMEN.LANG"

                pColumn = "T_FMP_MASSNAHMEN.LANG"

            Case 16 '"T_FMP_DRINGLICHKEIT.KURZ"

                pColumn = "T_FMP_DRINGLICHKEIT.KURZ"

            Case 17 '"T_FMP_DRINGLICHKEIT.LANG"

                pColumn = "T_FMP_DRINGLICHKEIT.LANG"

            Case 18 '"T_FMP_MERKMAL.KURZ"

                pColumn = "T_FMP_MERKMAL.KURZ"

            Case 19 '"T_FMP_MERKMAL.LANG"

                pColumn = "T_FMP_MERKMAL.LANG"

            Case 20 '"T_FMP_SCHAEDLING.KURZ"

                pColumn = "T_FMP_SCHAEDLING.KURZ"

            Case 21 '"T_FMP_SCHAEDLING.LANG"

                pColumn = "T_FMP_SCHAEDLING.LANG"

            ' ADR appears under several aliases (ADR_ANSPP, ADR_EINSATZLEITER, ADR_WB,
            ' ADR_AUSFUEHRENDE and the work-order ones) because each alias follows a different
            ' foreign key of FMP_KOPF or FMP_AA_KOPF.
            Case 22 '"ADR_ANSPP.NUMMER"

                pColumn = "ADR_ANSPP.NUMMER"

            Case 23  '"ADR_ANSPP.KURZBEZEICHNUNG"

                pColumn = "ADR_ANSPP.KURZBEZEICHNUNG"

            Case 24 '"ADR_EINSATZLEITER.NUMMER"

                pColumn = "ADR_EINSATZLEITER.NUMMER"

            Case 25 '"ADR_EINSATZLEITER.KURZBEZEICHNUNG"


                pColumn = "ADR_EINSATZLEITER.KURZBEZEICHNUNG"
            ' Ids 26-30 and 33-37 are plain FMP_KOPF columns. GetFrom has no Case for them, so
            ' they need only the base table.
            Case 26 '"FMP_KOPF.DatumBeginn"

                pColumn = "FMP_KOPF.DATUM_BEGINN"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 27 '"FMP_KOPF.Datum_Ende"

                pColumn = "FMP_KOPF.DATUM_ENDE"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 28 '"FMP_KOPF.Datum_Turnus"

                pColumn = "FMP_KOPF.DATUM_TURNUS"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 29 '"FMP_KOPF.Foerderung"

                pColumn = "FMP_KOPF.FOERDERUNG"

            Case 30 '"FMP_KOPF.Foerder_Nummer"

                pColumn = "FMP_KOPF.FOERDER_NUMMER"

            Case 31 '"T_FWJ.KURZ"

                pColumn = "T_FWJ.KURZ"

            Case 32 '"T_FWJ.LANG"

                pColumn = "T_FWJ.LANG"

            Case 33 '"Verkehrssicherung"

                pColumn = "FMP_KOPF.VERKEHRSSICHERUNG"

            Case 34 '"Ausfallgefaehrdung"

                pColumn = "FMP_KOPF.AUSFALLGEFAEHRDUNG"

            Case 35 '"Zufaelliges_Ereignis"

                pColumn = "FMP_KOPF.ZUFAELLIGES_EREIGNIS"

            Case 36 '"Gefahrenlage"

                pColumn = "FMP_KOPF.GEFAHRENLAGE"

            Case 37 '"Bemerkung"

                pColumn = "FMP_KOPF.BEMERKUNG"


            Case 38 '"ADR_WB.NUMMER"

                pColumn = "ADR_WB.NUMMER"

            Case 39  '"ADR_WB.KURZBEZEICHNUNG"

                pColumn = "ADR_WB.KURZBEZEICHNUNG"


            ' Ids 40-51 are free fields of FMP_KOPF. Dates get "dd.MM.yyyy", numbers get "0.00",
            ' and texts and bits no format.
            Case 40


                pColumn = "FMP_KOPF.FREIDATUM1"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 41


                pColumn = "FMP_KOPF.FREIDATUM2"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 42


                pColumn = "FMP_KOPF.FREIDATUM3"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 43

                pColumn = "FMP_KOPF.FREITEXT1"


            Case 44

                pColumn = "FMP_KOPF.FREITEXT2"


            Case 45

                pColumn = "FMP_KOPF.FREITEXT3"


            Case 46

                pColumn = "FMP_KOPF.FREINUM1"
                pstrFormatByRef = "0.00"

            Case 47

                pColumn = "FMP_KOPF.FREINUM2"
                pstrFormatByRef = "0.00"

            Case 48

                pColumn = "FMP_KOPF.FREINUM3"
                pstrFormatByRef = "0.00"

            Case 49

                pColumn = "FMP_KOPF.FREIBIT1"

            Case 50

                pColumn = "FMP_KOPF.FREIBIT2"

            Case 51

                pColumn = "FMP_KOPF.FREIBIT3"

            ' Ids 71-73 read from FMP_KOPF_AUSFUEHRENDE and its ADR join, 81-83 from
            ' FMP_KOPF_VERFAHREN and T_FMP_VERFAHREN, and 91-93 from FMP_KOPF_WERKZEUG and
            ' T_FMP_WERKZEUG. Each BEMERKUNG is the link table's own column.
            Case 71 '"ADR_AUSFUEHRENDE.NUMMER"

                pColumn = "ADR_AUSFUEHRENDE.NUMMER"

            Case 72 '"ADR_AUSFUEHRENDE.KURZBEZEICHNUNG"

                pColumn = "ADR_AUSFUEHRENDE.KURZBEZEICHNUNG"

            Case 73 '"FMP_KOPF_AUSFUEHRENDE.BEMERKUNG"

                pColumn = "FMP_KOPF_AUSFUEHRENDE.BEMERKUNG"
            Case 81                 '"T_FMP_VERFAHREN.KURZ"

                pColumn = "T_FMP_VERFAHREN.KURZ"

            Case 82             '"T_FMP_VERFAHREN.LANG"

                pColumn = "T_FMP_VERFAHREN.LANG"
            Case 83               '"FMP_KOPF_VERFAHREN.BEMERKUNG"

                pColumn = "FMP_KOPF_VERFAHREN.BEMERKUNG"

            Case 91                  '"T_FMP_WERKZEUG.KURZ"

                pColumn = "T_FMP_WERKZEUG.KURZ"

            Case 92              '"T_FMP_WERKZEUG.LANG"

                pColumn = "T_FMP_WERKZEUG.LANG"

            Case 93 '"FMP_KOPF_WERKZEUG.BEMERKUNG"

                pColumn = "FMP_KOPF_WERKZEUG.BEMERKUNG"

            ' In each measure block, amounts and efforts get "0.00" and areas get "0.0000". For
            ' example, an area of 1.5 is shown as 1.5000 and an amount of 1.5 as 1.50.
            Case 301 '"FMP_PLAN_KAEFER.MASSE_SOLL"

                pColumn = "FMP_PLAN_KAEFER.MASSE_SOLL"
                pstrFormatByRef = "0.00"

            Case 302 '"FMP_PLAN_KAEFER.MASSE_IST"

                pColumn = "FMP_PLAN_KAEFER.MASSE_IST"
                pstrFormatByRef = "0.00"

            Case 303 '"FMP_PLAN_KAEFER.FLAECHE_SOLL_FBW"

                pColumn = "FMP_PLAN_KAEFER.FLAECHE_SOLL_FBW"
                pstrFormatByRef = "0.0000"

            Case 304 '"FMP_PLAN_KAEFER.FLAECHE_IST_FBW"

                pColumn = "FMP_PLAN_KAEFER.FLAECHE_IST_FBW"
                pstrFormatByRef = "0.0000"

            Case 305 '"FMP_PLAN_KAEFER.AUFWAND_SOLL"

                pColumn = "FMP_PLAN_KAEFER.AUFWAND_SOLL"
                pstrFormatByRef = "0.00"

            Case 306 '"FMP_PLAN_KAEFER.AUFWAND_IST"

                pColumn = "FMP_PLAN_KAEFER.AUFWAND_IST"
                pstrFormatByRef = "0.00"

            Case 307 '"FMP_PLAN_KAEFER.BEMERKUNG"

                pColumn = "FMP_PLAN_KAEFER.BEMERKUNG"

            Case 308 '"FMP_PLAN_KAEFER.NOTIZ"

                pColumn = "FMP_PLAN_KAEFER.NOTIZ"

            Case 309 '"T_FMP_BEFALLSKATEGORIE.KURZ"

                pColumn = "T_FMP_BEFALLSKATEGORIE.KURZ"

            Case 310 '"T_FMP_BEFALLSKATEGORIE.LANG"

                pColumn = "T_FMP_BEFALLSKATEGORIE.LANG"

            Case 311 '"T_FMP_BEHANDLUNGSMASSNAHME.KURZ"

                pColumn = "T_FMP_BEHANDLUNGSMASSNAHME.KURZ"

            Case 312 '"T_FMP_BEHANDLUNGSMASSNAHME.LANG"

                pColumn = "T_FMP_BEHANDLUNGSMASSNAHME.LANG"

            Case 401 '"FMP_PLAN_HOLZEINSCHLAG.MASSE_SOLL"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.MASSE_SOLL"
                pstrFormatByRef = "0.00"

            Case 402 '"FMP_PLAN_HOLZEINSCHLAG.MASSE_IST"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.MASSE_IST"
                pstrFormatByRef = "0.00"

            Case 403 '"FMP_PLAN_HOLZEINSCHLAG.FLAECHE_SOLL_FBW"


                pColumn = "FMP_PLAN_HOLZEINSCHLAG.FLAECHE_SOLL_FBW"
                pstrFormatByRef = "0.0000"

            Case 404 '"FMP_PLAN_HOLZEINSCHLAG.FLAECHE_IST_FBW"


                pColumn = "FMP_PLAN_HOLZEINSCHLAG.FLAECHE_IST_FBW"
                pstrFormatByRef = "0.0000"

            Case 405 '"FMP_PLAN_HOLZEINSCHLAG.AUFWAND_SOLL"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.AUFWAND_SOLL"
                pstrFormatByRef = "0.00"

            Case 406 '"FMP_PLAN_HOLZEINSCHLAG.AUFWAND_IST"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.AUFWAND_IST"
                pstrFormatByRef = "0.00"

            Case 407 '"FMP_PLAN_HOLZEINSCHLAG.BEMERKUNG"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.BEMERKUNG"

            Case 408 '"FMP_PLAN_HOLZEINSCHLAG.NOTIZ"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.NOTIZ"

            ' Ids 610 and 611 are the planting block's only date columns besides the shared ones,
            ' so they are the only ones in 609-617 that get a format.
            Case 409 '"FMP_PLAN_HOLZEINSCHLAG.BESTAND"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.BESTAND"

            Case 410 '"FMP_PLAN_HOLZEINSCHLAG.BESTOCKUNGSZIEL"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.BESTOCKUNGSZIEL"

            Case 411 '"FMP_PLAN_HOLZEINSCHLAG.EINREIHUNG"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.EINREIHUNG"
                pstrFormatByRef = "0.00"

            Case 412 '"FMP_PLAN_HOLZEINSCHLAG.EINGRIFF"

                pColumn = "FMP_PLAN_HOLZEINSCHLAG.EINGRIFF"
                pstrFormatByRef = "0.00"

            ' HE_T_NA and PFLEGE_T_NA are two aliases of T_NA. The harvest and care blocks each
            ' join it through their own plan table, and distinct names keep the two joins apart.
            Case 413 '"HE_T_NA.KURZ"


                pColumn = "HE_T_NA.KURZ"

            Case 414 '"HE_T_NA.LANG"


                pColumn = "HE_T_NA.LANG"

            Case 501 '"FMP_PLAN_PFLEGE.MASSE_SOLL"


                pColumn = "FMP_PLAN_PFLEGE.MASSE_SOLL"
                pstrFormatByRef = "0.00"

            Case 502 '"FMP_PLAN_PFLEGE.MASSE_IST"

                pColumn = "FMP_PLAN_PFLEGE.MASSE_IST"
                pstrFormatByRef = "0.00"

            Case 503 '"FMP_PLAN_PFLEGE.FLAECHE_SOLL_FBW"


                pColumn = "FMP_PLAN_PFLEGE.FLAECHE_SOLL_FBW"
                pstrFormatByRef = "0.0000"

            Case 504 '"FMP_PLAN_PFLEGE.FLAECHE_IST_FBW"


                pColumn = "FMP_PLAN_PFLEGE.FLAECHE_IST_FBW"
                pstrFormatByRef = "0.0000"

            Case 505 '"FMP_PLAN_PFLEGE.AUFWAND_SOLL"

                pColumn = "FMP_PLAN_PFLEGE.AUFWAND_SOLL"
                pstrFormatByRef = "0.00"

            Case 506 '"FMP_PLAN_PFLEGE.AUFWAND_IST"

                pColumn = "FMP_PLAN_PFLEGE.AUFWAND_IST"
                pstrFormatByRef = "0.00"

            Case 507 '"FMP_PLAN_PFLEGE.BEMERKUNG"

                pColumn = "FMP_PLAN_PFLEGE.BEMERKUNG"

            Case 508 '"FMP_PLAN_PFLEGE.NOTIZ"

                pColumn = "FMP_PLAN_PFLEGE.NOTIZ"

            Case 509 '"FMP_PLAN_PFLEGE.BESTAND"

                pColumn = "FMP_PLAN_PFLEGE.BESTAND"

            Case 510 '"FMP_PLAN_PFLEGE.BESTOCKUNGSZIEL"

                pColumn = "FMP_PLAN_PFLEGE.BESTOCKUNGSZIEL"

            Case 511 '"FMP_PLAN_PFLEGE.ART"

                pColumn = "FMP_PLAN_PFLEGE.ART"

            Case 512 '"PFLEGE_T_NA.KURZ"

                pColumn = "PFLEGE_T_NA.KURZ"

            Case 513 '"PFLEGE_T_NA.LANG"

                pColumn = "PFLEGE_T_NA.LANG"

            ' The five species columns read KURZ from five aliases of T_HOLZART. Each alias is
            ' joined on a different ID_T_HOLZART_HIERACHIE column of FMP_PLAN_PFLEGE in GetFrom.
            Case 514 '"PFLEGE_T_HOLZART1.KURZ"

                pColumn = "PFLEGE_T_HOLZART1.KURZ"

            Case 515 '"PFLEGE_T_HOLZART2.KURZ"

                pColumn = "PFLEGE_T_HOLZART2.KURZ"

            Case 516 '"PFLEGE_T_HOLZART3.KURZ"

                pColumn = "PFLEGE_T_HOLZART3.KURZ"

            Case 517 '"PFLEGE_T_HOLZART4.KURZ"

                pColumn = "PFLEGE_T_HOLZART4.KURZ"

            Case 518 '"PFLEGE_T_HOLZART5.KURZ"

                pColumn = "PFLEGE_T_HOLZART5.KURZ"

            Case 601 ' Vorbereitung / Pflanzung        '"FMP_PLAN_PFLANZUNG.MASSE_SOLL"

                pColumn = "FMP_PLAN_PFLANZUNG.MASSE_SOLL"
                pstrFormatByRef = "0.00"

            Case 602 '"FMP_PLAN_PFLANZUNG.MASSE_IST"

                pColumn = "FMP_PLAN_PFLANZUNG.MASSE_IST"
                pstrFormatByRef = "0.00"

            Case 603  '"FMP_PLAN_PFLANZUNG.FLAECHE_SOLL_FBW"


                pColumn = "FMP_PLAN_PFLANZUNG.FLAECHE_SOLL_FBW"
                pstrFormatByRef = "0.0000"

            Case 604 '"FMP_PLAN_PFLANZUNG.FLAECHE_IST_FBW"


                pColumn = "FMP_PLAN_PFLANZUNG.FLAECHE_IST_FBW"
                pstrFormatByRef = "0.0000"

            Case 605 '"FMP_PLAN_PFLANZUNG.AUFWAND_SOLL"

                pColumn = "FMP_PLAN_PFLANZUNG.AUFWAND_SOLL"
                pstrFormatByRef = "0.00"

            Case 606 '"FMP_PLAN_PFLANZUNG.AUFWAND_IST"

                pColumn = "FMP_PLAN_PFLANZUNG.AUFWAND_IST"
                pstrFormatByRef = "0.00"

            Case 607 '"FMP_PLAN_PFLANZUNG.BEMERKUNG"

                pColumn = "FMP_PLAN_PFLANZUNG.BEMERKUNG"

            Case 608 '"FMP_PLAN_PFLANZUNG.NOTIZ"

                pColumn = "FMP_PLAN_PFLANZUNG.NOTIZ"

            Case 609 '"FMP_PLAN_PFLANZUNG.QUALITAET"

                pColumn = "FMP_PLAN_PFLANZUNG.QUALITAET"

            Case 610 '"FMP_PLAN_PFLANZUNG.DATUM_LIEFERUNG"

                pColumn = "FMP_PLAN_PFLANZUNG.DATUM_LIEFERUNG"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 611 '"FMP_PLAN_PFLANZUNG.DATUM_PFLANZUNG"

                pColumn = "FMP_PLAN_PFLANZUNG.DATUM_PFLANZUNG"
                pstrFormatByRef = "dd.MM.yyyy"

            ' The PFLANZ_ prefix names the aliases GetFrom gives the planting lookups. Each alias
            ' is joined to its own ID_T_FMP_... column of FMP_PLAN_PFLANZUNG.
            Case 612 '"PFLANZ_T_FMP_Pflanzschutz.KURZ"

                pColumn = "PFLANZ_T_FMP_PFLANZSCHUTZ.KURZ"

            Case 613 '"PFLANZ_T_FMP_Pflanzverbiss.KURZ"

                pColumn = "PFLANZ_T_FMP_PFLANZVERBISS.KURZ"


            Case 614 '"PFLANZ_T_FMP_Pflanzverfahren.KURZ"

                pColumn = "PFLANZ_T_FMP_PFLANZVERFAHREN.KURZ"

            Case 615 '"Pflanz_T_FMP_Pflanzpflegestand.KURZ"

                pColumn = "PFLANZ_T_FMP_PFLANZPFLEGESTAND.KURZ"

            Case 616 '"PFLANZ_T_FMP_Pflanzzusatz.KURZ"

                pColumn = "PFLANZ_T_FMP_PFLANZZUSATZ.KURZ"

            Case 617 '"PFLANZ_T_FMP_Pflanzarbeitsstand.KURZ"

                pColumn = "PFLANZ_T_FMP_PFLANZARBEITSSTAND.KURZ"


            Case 701 '"FMP_PLAN_SONSTIGE.MASSE_SOLL"

                pColumn = "FMP_PLAN_SONSTIGE.MASSE_SOLL"
                pstrFormatByRef = "0.00"

            Case 702 '"FMP_PLAN_SONSTIGE.MASSE_IST"

                pColumn = "FMP_PLAN_SONSTIGE.MASSE_IST"
                pstrFormatByRef = "0.00"

            Case 703 '"FMP_PLAN_SONSTIGE.FLAECHE_SOLL_FBW"


                pColumn = "FMP_PLAN_SONSTIGE.FLAECHE_SOLL_FBW"
                pstrFormatByRef = "0.0000"

            Case 704 '"FMP_PLAN_SONSTIGE.FLAECHE_IST_FBW"


                pColumn = "FMP_PLAN_SONSTIGE.FLAECHE_IST_FBW"
                pstrFormatByRef = "0.0000"

            Case 705 '"FMP_PLAN_SONSTIGE.AUFWAND_SOLL"

                pColumn = "FMP_PLAN_SONSTIGE.AUFWAND_SOLL"
                pstrFormatByRef = "0.00"

            Case 706 '"FMP_PLAN_SONSTIGE.AUFWAND_IST"

                pColumn = "FMP_PLAN_SONSTIGE.AUFWAND_IST"
                pstrFormatByRef = "0.00"

            Case 707 '"FMP_PLAN_SONSTIGE.BEMERKUNG"

                pColumn = "FMP_PLAN_SONSTIGE.BEMERKUNG"

            Case 708 '"FMP_PLAN_SONSTIGE.NOTIZ"

                pColumn = "FMP_PLAN_SONSTIGE.NOTIZ"

            Case 709 '"SONSTIGE_T_MASSNAHME.KURZ"

                pColumn = "SONSTIGE_T_MASSNAHME.KURZ"

            Case 710 '"SONSTIGE_T_MASSNAHME.LANG"

                pColumn = "SONSTIGE_T_MASSNAHME.LANG"

            ' Ids 801-836 mostly read FMP_AA_KOPF, which GetFrom LEFT JOINs on ID_FMP_KOPF. If a
            ' header has several work orders, its row repeats once per work order.
            Case 801 '"FMP_AA_KOPF JOIN FMP_KOPF"

                pColumn = "FMP_AA_KOPF.NAME"

            Case 802 ' "FMP_AA_KOPF JOIN FMP_KOPF"

                pColumn = "FMP_AA_KOPF.DATUM"

            Case 803 '"FMP_AA_KOPF JOIN ADR"

                ' ADR_AUFTRAG, ADR_ANSPP_AA, ADR_EINSATZLEITER_AA and ADR_KOORDINATOR are ADR
                ' aliases that GetFrom joins to FMP_AA_KOPF, after first adding the FMP_AA_KOPF
                ' join through id 800.
                pColumn = "ADR_AUFTRAG.KURZBEZEICHNUNG"

            Case 804 '(AA) FMP_AA_KOPF JOIN ADR"

                pColumn = "ADR_ANSPP_AA.KURZBEZEICHNUNG"

            Case 805 '(AA) FMP_AA_KOPF JOIN ADR"

                pColumn = "ADR_EINSATZLEITER_AA.KURZBEZEICHNUNG"

            Case 806 '(AA) FMP_AA_KOPF JOIN ADR"

                pColumn = "ADR_KOORDINATOR.KURZBEZEICHNUNG"


            Case 807 '"FMP_AA_KOPF JOIN FMP_KOPF"


                pColumn = "FMP_AA_KOPF.DATUM_BEGINN"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 808 ' "FMP_AA_KOPF JOIN FMP_KOPF"


                pColumn = "FMP_AA_KOPF.DATUM_ENDE"
                pstrFormatByRef = "dd.MM.yyyy"

            ' T exists only when GetFrom adds the derived-table join for 809-811. Returning T.*
            ' without that join gives SQL with an undefined alias. Each value is the header's
            ' planned total across all five measure tables.
            Case 809 '"(IN SELECT SUM) FMP_AA_KOPF JOIN fmp_masnahme"

                pColumn = "T.MASSE_SOLL"
                pstrFormatByRef = "0.00"

            Case 810 '"(IN SELECT SUM) FMP_AA_KOPF JOIN fmp_masnahme"

                pColumn = "T.FLAECHE_SOLL_FBW"
                pstrFormatByRef = "0.0000"

            Case 811 '(IN SELECT SUM) FMP_AA_KOPF JOIN fmp_masnahme

                pColumn = "T.AUFWAND_SOLL"
                pstrFormatByRef = "0.00"

            Case 812 '"FMP_AA_KOPF.FOERDERUNG"

                pColumn = "FMP_AA_KOPF.FOERDERUNG"

            Case 813 '"FMP_AA_KOPF.FOERDER_NUMMER"

                pColumn = "FMP_AA_KOPF.FOERDER_NUMMER"

            Case 814 '"FMP_AA_KOPF.BEMERKUNG_Kopf"

                pColumn = "FMP_AA_KOPF.BEMERKUNG"

            Case 815 '"FMP_AA_KOPF JOIN FMP_KOPF"


                pColumn = "FMP_AA_KOPF.DATUM_FREIGABE"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 816 '"FMP_AA_KOPF JOIN FMP_KOPF"


                pColumn = "FMP_AA_KOPF.DATUM_GESPERRT"
                pstrFormatByRef = "dd.MM.yyyy"

            ' Id 817 reads USERS_FREIGABE, the same alias as id 11, which GetFrom joins on
            ' FMP_KOPF.ID_USERS_FREIGABE. Id 818 uses its own alias USERS_GESPERRT_AA on
            ' FMP_AA_KOPF.ID_USERS_GESPERRT.
            Case 817 ' "(GESAMT) FMP_KOPF JOIN USERS"


                pColumn = "USERS_FREIGABE.KURZ"

            Case 818 '"(GESAMT) FMP_KOPF JOIN USERS"


                pColumn = "USERS_GESPERRT_AA.KURZ"

            Case 819 '"FMP_KOPF JOIN FMP_AA_KOPF"

                pColumn = "FMP_AA_KOPF.FREITEXT1"

            Case 820 '"FMP_KOPF JOIN FMP_AA_KOPF"

                pColumn = "FMP_AA_KOPF.FREITEXT2"

            Case 821 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREITEXT3"

            Case 822 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREIDATUM1"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 823 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREIDATUM2"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 824 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREIDATUM3"
                pstrFormatByRef = "dd.MM.yyyy"

            ' Ids 825-827 return the free numbers of FMP_AA_KOPF and set no format.
            Case 825 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREINUM1"

            Case 826 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREINUM2"

            Case 827 '"FMP_KOPF JOIN FMP_AA_KOPF"


                pColumn = "FMP_AA_KOPF.FREINUM3"

            Case 828 '"FMP_AA_KOPF.FREIBIT1"

                pColumn = "FMP_AA_KOPF.FREIBIT1"

            Case 829 '"FMP_AA_KOPF.FREIBIT2"

                pColumn = "FMP_AA_KOPF.FREIBIT2"

            Case 830 '"FMP_AA_KOPF.FREIBIT3"

                pColumn = "FMP_AA_KOPF.FREIBIT3"

            Case 831 '"FMP_AA_KOPF.AUSFUEHRUNG"

                pColumn = "FMP_AA_KOPF.AUSFUEHRUNG"

            Case 832 '"FMP_AA_KOPF.DURCHFUEHRUNGSHINWEIS"

                pColumn = "FMP_AA_KOPF.DURCHFUEHRUNGSHINWEIS"

            Case 833 '"FMP_AA_KOPF.VERKEHRSSICHERUNG"

                pColumn = "FMP_AA_KOPF.VERKEHRSSICHERUNG"

            Case 834 '"FMP_AA_KOPF.SONSTIGES"

                pColumn = "FMP_AA_KOPF.SONSTIGES"

            Case 835 '"FMP_AA_KOPF.RETTUNGSPUNKTE"

                pColumn = "FMP_AA_KOPF.RETTUNGSPUNKTE"
            Case 836 '"FMP_AA_KOPF.RETTUNGSKETTE"

                pColumn = "FMP_AA_KOPF.RETTUNGSKETTE"

        End Select

        ' pColumn is still "" here when no Case matched, and callers get that empty string back.
        Return pColumn

    End Function

    ''' <summary>
    ''' Returns pStrFrom with the LEFT JOIN that field pId needs appended, and sets pBasicTableByRef
    ''' to FMP_KOPF. A lookup reached through a child table first passes the child's base id (70,
    ''' 80, 90, 300, 400, 500, 600, 700 or 800) to C_Gen.GetFrom, so the child's join comes before
    ''' the lookup join that refers to it. Join text already in pStrFrom is not added again, so the
    ''' caller can call once per selected field and pass each result back in.
    ''' </summary>
    Public Function GetFrom(pTyp As String, pId As Integer, pStrFrom As String, ByRef pBasicTableByRef As String) As String

        Dim pJoin As String = ""
        Dim pIsSystem As Boolean

        ' Every join below hangs off FMP_KOPF, either directly or through a child table. It also
        ' becomes the FROM text when the caller passes an empty pStrFrom.
        pBasicTableByRef = "FMP_KOPF"
        ' Ids with no Case, such as 1, 2, 5 or 40-51, leave pJoin empty and return pStrFrom
        ' unchanged, apart from the FMP_KOPF default.
        Select Case (pId)
            ' Ids 3 and 4 produce the identical string. After id 3 has added it, a call for id 4
            ' finds it with InStr and adds nothing, so the ACL alias is declared once.
            Case 3, 4

                pJoin = " LEFT JOIN ACL  ON ACL.ID = FMP_KOPF.ID_ACL "

            Case 6

                pJoin = " LEFT JOIN USERS ON USERS.ID = FMP_KOPF.ID_USERS "

            Case 8

                ' USERS is joined under a separate alias for each user role (creator, changer,
                ' releaser, locker). Each role follows a different FMP_KOPF column, and SQL needs
                ' a distinct name for each copy of the same table.
                pJoin = " LEFT JOIN USERS USERS_AND ON USERS_AND.ID = FMP_KOPF.ID_USERS_ANDERUNG "

            Case 9

                pJoin = " LEFT JOIN ACL ACL_ORG  ON ACL_ORG.ID = FMP_KOPF.ID_ACL_ORG "


            ' Id 817 shares this join with id 11, so selecting both still gives one USERS_FREIGABE
            ' join.
            Case 11, 817

                pJoin = " LEFT JOIN USERS USERS_FREIGABE ON USERS_FREIGABE.ID = FMP_KOPF.ID_USERS_FREIGABE "


            Case 13

                pJoin = " LEFT JOIN USERS USERS_GESPERRT ON USERS_GESPERRT.ID = FMP_KOPF.ID_USERS_GESPERRT "

            ' Each lookup pair joins on the matching ID_T_... column of FMP_KOPF. LEFT JOIN keeps
            ' headers whose key is null or unmatched, with null KURZ and LANG.
            Case 14, 15

                pJoin = " LEFT JOIN T_FMP_MASSNAHMEN On T_FMP_MASSNAHMEN.ID = FMP_KOPF.ID_T_FMP_MASSNAHMEN "

            Case 16, 17

                pJoin = " LEFT JOIN T_FMP_DRINGLICHKEIT On T_FMP_DRINGLICHKEIT.ID = FMP_KOPF.ID_T_FMP_DRINGLICHKEIT "

            Case 18, 19

                pJoin = " LEFT JOIN T_FMP_MERKMAL On T_FMP_MERKMAL.ID = FMP_KOPF.ID_T_FMP_MERKMAL "

            Case 20, 21

                pJoin = " LEFT JOIN T_FMP_SCHAEDLING On T_FMP_SCHAEDLING.ID = FMP_KOPF.ID_T_FMP_SCHAEDLING "

            Case 22, 23

                pJoin = " LEFT JOIN ADR ADR_ANSPP ON ADR_ANSPP.ID = FMP_KOPF.ID_ADR_ANSPP "
            Case 24, 25

                pJoin = " LEFT JOIN ADR ADR_EINSATZLEITER ON ADR_EINSATZLEITER.ID = FMP_KOPF.ID_ADR_EINSATZLEITER "
            Case 31, 32

                pJoin = " LEFT JOIN T_FWJ ON T_FWJ.ID = FMP_KOPF.ID_T_FWJ "

            Case 38, 39

                pJoin = " LEFT JOIN ADR ADR_WB ON ADR_WB.ID = FMP_KOPF.ID_ADR_WALDBESITZER"

            ' Ids 70 and 73 produce the link-table join. 70 is never registered as a field; it is
            ' the base id that 71 and 72 request first.
            Case 70, 73

                pJoin = " LEFT JOIN FMP_KOPF_AUSFUEHRENDE On FMP_KOPF_AUSFUEHRENDE.ID_FMP_KOPF =  FMP_KOPF.ID "

            Case 71, 72
                ' The ADR_AUSFUEHRENDE join below refers to FMP_KOPF_AUSFUEHRENDE in its ON
                ' clause, so that table has to be in the FROM before it. In this class, id 70
                ' produces exactly that join. Example: id 70 with an empty pStrFrom gives
                ' "FMP_KOPF" followed by the FMP_KOPF_AUSFUEHRENDE join, and id 72 then appends
                ' the ADR join.
                pStrFrom = C_Gen.GetFrom(pTyp, 70, pStrFrom)

                pJoin = " LEFT JOIN ADR ADR_AUSFUEHRENDE ON ADR_AUSFUEHRENDE.ID = FMP_KOPF_AUSFUEHRENDE.ID_ADR_AUSFUEHRENDE "

            Case 80, 83
                pJoin = " LEFT JOIN FMP_KOPF_VERFAHREN On FMP_KOPF_VERFAHREN.ID_FMP_KOPF =  FMP_KOPF.ID "

            Case 81, 82

                ' Same pattern as 71-72: id 80 yields the FMP_KOPF_VERFAHREN join that the
                ' T_FMP_VERFAHREN ON clause refers to.
                pStrFrom = C_Gen.GetFrom(pTyp, 80, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_VERFAHREN ON T_FMP_VERFAHREN.ID = FMP_KOPF_VERFAHREN.ID_T_FMP_VERFAHREN "


            Case 90, 93
                pJoin = " LEFT JOIN FMP_KOPF_WERKZEUG On FMP_KOPF_WERKZEUG.ID_FMP_KOPF =  FMP_KOPF.ID "

            Case 91, 92
                ' Same pattern with id 90 and FMP_KOPF_WERKZEUG before T_FMP_WERKZEUG.
                pStrFrom = C_Gen.GetFrom(pTyp, 90, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_WERKZEUG ON T_FMP_WERKZEUG.ID = FMP_KOPF_WERKZEUG.ID_T_FMP_WERKZEUG "

            ' The plan table's own columns need only this join. 300 itself is the base id the
            ' lookups 309-312 request first. If a header has several FMP_PLAN_KAEFER rows, the
            ' header is returned once per row.
            Case 300, 301, 302, 303, 304, 305, 306, 307, 308
                pJoin = " LEFT JOIN FMP_PLAN_KAEFER ON FMP_PLAN_KAEFER.ID_FMP_KOPF = FMP_KOPF.ID "

            Case 309, 310
                ' Ids 309-312 join lookups on FMP_PLAN_KAEFER columns, so id 300 is requested
                ' first to put FMP_PLAN_KAEFER in the FROM.
                pStrFrom = C_Gen.GetFrom(pTyp, 300, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_BEFALLSKATEGORIE ON T_FMP_BEFALLSKATEGORIE.ID= FMP_PLAN_KAEFER.ID_T_FMP_BEFALLSKATEGORIE "

            Case 311, 312
                pStrFrom = C_Gen.GetFrom(pTyp, 300, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_BEHANDLUNGSMASSNAHME ON T_FMP_BEHANDLUNGSMASSNAHME.ID= FMP_PLAN_KAEFER.ID_T_FMP_BEHANDLUNGSMASSNAHME "

            ' Ids 409-412 are plan-table columns and come under the base join. Only the T_NA
            ' lookup, 413-414, needs the extra step through id 400.
            Case 400, 401, 402, 403, 404, 405, 406, 407, 408, 409, 410, 411, 412
                pJoin = " LEFT JOIN FMP_PLAN_HOLZEINSCHLAG ON FMP_PLAN_HOLZEINSCHLAG.ID_FMP_KOPF = FMP_KOPF.ID "

            Case 413, 414

                pStrFrom = C_Gen.GetFrom(pTyp, 400, pStrFrom)

                ' T_NA is aliased HE_T_NA here and PFLEGE_T_NA in the care block. A query with
                ' fields from both blocks then joins T_NA twice under different names.
                pJoin = " LEFT JOIN T_NA HE_T_NA ON HE_T_NA.ID= FMP_PLAN_HOLZEINSCHLAG.ID_T_NA "

            ' Ids 509-511 are columns of FMP_PLAN_PFLEGE and need only this join. The lookups
            ' 512-518 request id 500 first.
            Case 500, 501, 502, 503, 504, 505, 506, 507, 508, 509, 510, 511
                pJoin = " LEFT JOIN FMP_PLAN_PFLEGE ON FMP_PLAN_PFLEGE.ID_FMP_KOPF = FMP_KOPF.ID "

            Case 512, 513

                pStrFrom = C_Gen.GetFrom(pTyp, 500, pStrFrom)

                pJoin = " LEFT JOIN T_NA PFLEGE_T_NA ON PFLEGE_T_NA.ID= FMP_PLAN_PFLEGE.ID_T_NA "

            Case 514

                pStrFrom = C_Gen.GetFrom(pTyp, 500, pStrFrom)

                ' Each species level has its own alias and join string, so picking levels 1 and 3
                ' yields two T_HOLZART joins. InStr never mistakes one for the other because the
                ' alias names differ.
                pJoin = " LEFT JOIN T_HOLZART PFLEGE_T_HOLZART1 ON PFLEGE_T_HOLZART1.ID= FMP_PLAN_PFLEGE.ID_T_HOLZART_HIERACHIE1 "

            Case 515

                pStrFrom = C_Gen.GetFrom(pTyp, 500, pStrFrom)

                pJoin = " LEFT JOIN T_HOLZART PFLEGE_T_HOLZART2 ON PFLEGE_T_HOLZART2.ID= FMP_PLAN_PFLEGE.ID_T_HOLZART_HIERACHIE2 "

            Case 516

                pStrFrom = C_Gen.GetFrom(pTyp, 500, pStrFrom)

                pJoin = " LEFT JOIN T_HOLZART PFLEGE_T_HOLZART3 ON PFLEGE_T_HOLZART3.ID= FMP_PLAN_PFLEGE.ID_T_HOLZART_HIERACHIE3 "

            Case 517

                pStrFrom = C_Gen.GetFrom(pTyp, 500, pStrFrom)

                pJoin = " LEFT JOIN T_HOLZART PFLEGE_T_HOLZART4 ON PFLEGE_T_HOLZART4.ID= FMP_PLAN_PFLEGE.ID_T_HOLZART_HIERACHIE4 "

            Case 518

                pStrFrom = C_Gen.GetFrom(pTyp, 500, pStrFrom)

                pJoin = " LEFT JOIN T_HOLZART PFLEGE_T_HOLZART5 ON PFLEGE_T_HOLZART5.ID= FMP_PLAN_PFLEGE.ID_T_HOLZART_HIERACHIE5 "

            ' Ids 609-611 are planting-table columns. The six lookups 612-617 each request id 600
            ' first and then add their own aliased join.
            Case 600, 601, 602, 603, 604, 605, 606, 607, 608, 609, 610, 611
                pJoin = " LEFT JOIN FMP_PLAN_PFLANZUNG ON FMP_PLAN_PFLANZUNG.ID_FMP_KOPF = FMP_KOPF.ID "

            Case 612

                pStrFrom = C_Gen.GetFrom(pTyp, 600, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_PFLANZSCHUTZ PFLANZ_T_FMP_PFLANZSCHUTZ ON PFLANZ_T_FMP_PFLANZSCHUTZ.ID= FMP_PLAN_PFLANZUNG.ID_T_FMP_PFLANZSCHUTZ "

            Case 613

                pStrFrom = C_Gen.GetFrom(pTyp, 600, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_PFLANZVERBISS PFLANZ_T_FMP_PFLANZVERBISS ON PFLANZ_T_FMP_PFLANZVERBISS.ID= FMP_PLAN_PFLANZUNG.ID_T_FMP_PFLANZVERBISS "

            Case 614

                pStrFrom = C_Gen.GetFrom(pTyp, 600, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_PFLANZVERFAHREN PFLANZ_T_FMP_PFLANZVERFAHREN ON PFLANZ_T_FMP_PFLANZVERFAHREN.ID= FMP_PLAN_PFLANZUNG.ID_T_FMP_PFLANZVERFAHREN "

            Case 615

                pStrFrom = C_Gen.GetFrom(pTyp, 600, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_PFLANZPFLEGESTAND PFLANZ_T_FMP_PFLANZPFLEGESTAND ON PFLANZ_T_FMP_PFLANZPFLEGESTAND.ID= FMP_PLAN_PFLANZUNG.ID_T_FMP_PFLANZPFLEGESTAND "

            Case 616

                pStrFrom = C_Gen.GetFrom(pTyp, 600, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_PFLANZZUSATZ PFLANZ_T_FMP_PFLANZZUSATZ ON PFLANZ_T_FMP_PFLANZZUSATZ.ID= FMP_PLAN_PFLANZUNG.ID_T_FMP_PFLANZZUSATZ "

            Case 617

                pStrFrom = C_Gen.GetFrom(pTyp, 600, pStrFrom)

                pJoin = " LEFT JOIN T_FMP_PFLANZARBEITSSTAND PFLANZ_T_FMP_PFLANZARBEITSSTAND ON PFLANZ_T_FMP_PFLANZARBEITSSTAND.ID= FMP_PLAN_PFLANZUNG.ID_T_FMP_PFLANZARBEITSSTAND "

            ' Base join for the other-measures table. Ids 709 and 710 request 700 first and then
            ' join T_MASSNAHME as SONSTIGE_T_MASSNAHME.
            Case 700, 701, 702, 703, 704, 705, 706, 707, 708

                pJoin = " LEFT JOIN FMP_PLAN_SONSTIGE ON FMP_PLAN_SONSTIGE.ID_FMP_KOPF = FMP_KOPF.ID "

            Case 709, 710
                pStrFrom = C_Gen.GetFrom(pTyp, 700, pStrFrom)

                pJoin = " LEFT JOIN T_MASSNAHME SONSTIGE_T_MASSNAHME ON SONSTIGE_T_MASSNAHME.ID= FMP_PLAN_SONSTIGE.ID_T_MASSNAHME "

            ' Every work-order field that is a plain FMP_AA_KOPF column maps to this one string,
            ' so any mix of them adds FMP_AA_KOPF once. 800 is the base id that the address and
            ' user joins request first.
            Case 800, 801, 802, 807, 808, 812, 813, 814, 815, 816, 819, 820, 821, 822, 823, 824, 825, 826, 827, 828, 829, 830, 831, 832, 833, 834, 835, 836
                pJoin = " LEFT JOIN FMP_AA_KOPF ON FMP_AA_KOPF.ID_FMP_KOPF = FMP_KOPF.ID "

            Case 803
                ' The four ADR joins and the USERS join for work orders follow FMP_AA_KOPF
                ' columns, so id 800 first puts FMP_AA_KOPF into the FROM.
                pStrFrom = C_Gen.GetFrom(pTyp, 800, pStrFrom)

                pJoin = " LEFT JOIN ADR ADR_AUFTRAG ON ADR_AUFTRAG.ID = FMP_AA_KOPF.ID_ADR_AUFTRAGNEHMER "


            Case 804
                pStrFrom = C_Gen.GetFrom(pTyp, 800, pStrFrom)

                pJoin = " LEFT JOIN ADR ADR_ANSPP_AA ON ADR_ANSPP_AA.ID = FMP_AA_KOPF.ID_ADR_ANSPP "

            Case 805
                pStrFrom = C_Gen.GetFrom(pTyp, 800, pStrFrom)

                pJoin = " LEFT JOIN ADR ADR_EINSATZLEITER_AA ON ADR_EINSATZLEITER_AA.ID = FMP_AA_KOPF.ID_ADR_EINSATZLEITER "

            Case 806
                pStrFrom = C_Gen.GetFrom(pTyp, 800, pStrFrom)

                pJoin = "  LEFT JOIN ADR ADR_KOORDINATOR ON ADR_KOORDINATOR.ID = FMP_AA_KOPF.ID_ADR_KOORDINATOR "

            ' Id 818 joins USERS on the work order's own lock column under USERS_GESPERRT_AA. Id
            ' 817, in contrast, shares the header's USERS_FREIGABE join above.
            Case 818
                pStrFrom = C_Gen.GetFrom(pTyp, 800, pStrFrom)

                pJoin = " LEFT JOIN USERS USERS_GESPERRT_AA ON USERS_GESPERRT_AA.ID = FMP_AA_KOPF.ID_USERS_GESPERRT "

            ' The three ids build the same string, so after one of them is added, the other two
            ' are found by InStr and not added again. The LEFT JOIN keeps headers with no measure
            ' rows, and their T columns come back null.
            Case 809, 810, 811

                ' Derived table T totals MASSE_SOLL, FLAECHE_SOLL_FBW and AUFWAND_SOLL per
                ' ID_FMP_KOPF in each of the five measure tables and stacks the results with UNION
                ' ALL. For example, two timber-harvest rows with MASSE_SOLL 10 and 5 give one T
                ' row with 15. The outer select then sums across tables, so a header that has rows
                ' in two measure tables still gets one T row.
                pJoin = " " & vbCrLf &
                    vbTab & "            LEFT JOIN (select ID_FMP_KOPF, SUM(MASSE_SOLL) MASSE_SOLL, SUM(FLAECHE_SOLL_FBW) FLAECHE_SOLL_FBW, SUM(AUFWAND_SOLL) AUFWAND_SOLL from (" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "SELECT ID_FMP_KOPF, SUM(MASSE_SOLL) MASSE_SOLL,SUM( FLAECHE_SOLL_FBW) FLAECHE_SOLL_FBW, SUM(AUFWAND_SOLL) AUFWAND_SOLL FROM FMP_PLAN_HOLZEINSCHLAG GROUP BY ID_FMP_KOPF" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "union all" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "SELECT ID_FMP_KOPF, SUM(MASSE_SOLL) MASSE_SOLL,SUM( FLAECHE_SOLL_FBW) FLAECHE_SOLL_FBW, SUM(AUFWAND_SOLL) AUFWAND_SOLL FROM FMP_PLAN_KAEFER GROUP BY ID_FMP_KOPF" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "union all" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "SELECT ID_FMP_KOPF, SUM(MASSE_SOLL) MASSE_SOLL,SUM( FLAECHE_SOLL_FBW) FLAECHE_SOLL_FBW, SUM(AUFWAND_SOLL) AUFWAND_SOLL FROM FMP_PLAN_PFLANZUNG GROUP BY ID_FMP_KOPF" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "union all" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "SELECT ID_FMP_KOPF, SUM(MASSE_SOLL) MASSE_SOLL,SUM( FLAECHE_SOLL_FBW) FLAECHE_SOLL_FBW, SUM(AUFWAND_SOLL) AUFWAND_SOLL FROM FMP_PLAN_PFLEGE GROUP BY ID_FMP_KOPF" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "union all" & vbCrLf &
                    vbTab & vbTab & vbTab & vbTab & "SELECT ID_FMP_KOPF, SUM(MASSE_SOLL) MASSE_SOLL,SUM( FLAECHE_SOLL_FBW) FLAECHE_SOLL_FBW, SUM(AUFWAND_SOLL) AUFWAND_SOLL FROM FMP_PLAN_SONSTIGE GROUP BY ID_FMP_KOPF" & vbTab & vbTab & vbTab & vbCrLf &
                    vbTab & vbTab & vbTab & "    ) M GROUP BY ID_FMP_KOPF" & vbCrLf &
                    vbTab & vbTab & "        ) T ON T.ID_FMP_KOPF = FMP_KOPF.ID "
        End Select

        ' An empty pStrFrom becomes the base table. Example: id 6 with pStrFrom "" returns
        ' "FMP_KOPF" followed by the USERS join.
        If pStrFrom = "" Then
            pStrFrom = pBasicTableByRef
        End If

        If pIsSystem Then

            Return " FROM " & pStrFrom & IIf(InStr(pStrFrom, pJoin) = 0, pJoin, "")

        Else

            ' InStr returns 0 only when pJoin is not yet in pStrFrom, so the join is appended
            ' once. Example: pStrFrom already holding the ACL join and pId 4 returns pStrFrom
            ' unchanged. An empty pJoin adds nothing, and the result carries no FROM keyword.
            Return pStrFrom & If(InStr(pStrFrom, pJoin) = 0, pJoin, "")

        End If

    End Function

End Class
