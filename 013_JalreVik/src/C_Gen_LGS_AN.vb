''' <summary>
''' Builds the column catalogue for a report over ANNAHMESCHEIN records, where a numeric id is the
''' key shared by all three methods. ComboTypArr fills the selectable-entry array, pairing each id
''' with localized caption columns and a grouping column. GetColumn turns an id into the SQL select
''' expression plus an optional display format and aggregate. GetFrom turns the same id into the
''' LEFT JOIN or OUTER APPLY it needs, first pulling in a prerequisite join through C_Gen.GetFrom
''' when the join refers to another joined table. Adding or renumbering an entry therefore means
''' changing all three methods consistently.
''' </summary>
Public Class C_Gen_LGS_AN
    Inherits C_Gen
    ''' <summary>
    ''' Registers one entry per report column, with ids not contiguous. When the template node tag
    ''' is passed, several entries are left out, and one caption is swapped.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef As String(,), pNodeTag As String)
        ' Loads three text columns with parameter 1 that serve as the fourth Addlv argument. Which
        ' of them an entry gets separates entries with the same caption but different source
        ' tables, such as ids 14, 20 and 84.
        Dim larrColsText As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 1, "2713,2714,2715")
        Dim rlangText As StringsColumn = larrColsText("2713")
        Dim liefertext As StringsColumn = larrColsText("2714")
        Dim strpahntext As StringsColumn = larrColsText("2715")
        ' Template mode applies only when the tag matches exactly. It then hides ids 24, 44-46,
        ' 49, 61-64 and 101-112, and changes the caption of id 2. GetColumn and GetFrom still
        ' answer those ids regardless.
        Dim isVorlage As Boolean = pNodeTag = "ANNAHMESCHEIN_VORLAGE"

        ' Every key later read through larrCols must appear in this list. Dictionary's indexer
        ' throws KeyNotFoundException for a missing key, so a new caption key has to be added here
        ' as well as at its Addlv call.
        Dim larrCols As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2,
            "947, 60, 61, 62, 63, 90,91, 487, 495,511, 721,2194,2199,2215, " +
            "2217, 2218,  2200, 2201, 2211, 2213, 2205,2209,2547,2454,1874,1875,1845,1846,2216,2249,2250,2545,2546,2210,2548,2093,2542,2544,2543,2191,2192,2219,2196,2197,2219,2198,2142,2220,2221,2222,2223,2212,2224,2225,2214,2630,2631,2642,2643,2644,2427,2202,2203,2204,2703,2545,2695,2696,2547,511,2716,2711,2706,2216,2717,2718,2719,2720,2721,2722,2723,2724,2725,2726,2727,2728,2864")


        ' Id 1 uses a literal "ID" column built in place instead of a localized text, so no key is
        ' needed for it.
        Addlv(pArrComboByRef, 1, New StringsColumn("ID"), rlangText, False)

        ' Id 2 always selects ANNAHMESCHEIN.NUMMER; only its caption differs, taken from key 2864
        ' in template mode and 2216 otherwise.
        Addlv(pArrComboByRef, 2, If(isVorlage, larrCols("2864"), larrCols("2216")), rlangText, False)
        Addlv(pArrComboByRef, 3, larrCols("2711"), rlangText, False)
        Addlv(pArrComboByRef, 4, larrCols("2706"), rlangText, False)


        Addlv(pArrComboByRef, 6, larrCols("2201"), rlangText, False)
        ' The two-column array form pairs an entity caption with key 721 for the NUMMER variant of
        ' an address. For example, id 6 is ADR_LIEFERANT.KURZBEZEICHNUNG with caption 2201, and id
        ' 7 is ADR_LIEFERANT.NUMMER with 2201 plus 721. The same pattern repeats for ids 9/10,
        ' 11/12, 29/30, 50/51, 65-70 and 75/76.
        Addlv(pArrComboByRef, 7, New StringsColumn() {larrCols("2201"), larrCols("721")}, rlangText, False)

        Addlv(pArrComboByRef, 8, larrCols("2200"), rlangText, False)
        Addlv(pArrComboByRef, 9, larrCols("2199"), rlangText, False)
        Addlv(pArrComboByRef, 10, New StringsColumn() {larrCols("2199"), larrCols("721")}, rlangText, False)

        Addlv(pArrComboByRef, 11, larrCols("2205"), rlangText, False)
        Addlv(pArrComboByRef, 12, New StringsColumn() {larrCols("2205"), larrCols("721")}, rlangText, False)

        Addlv(pArrComboByRef, 13, larrCols("2213"), rlangText, False)
        ' Ids 14 and 20 share caption key 511 but read different unit tables, header T_ME versus
        ' DETAIL_ME. Only the grouping column, rlangText versus liefertext, tells them apart.
        Addlv(pArrComboByRef, 14, larrCols("511"), rlangText, False)

        ' Entries using liefertext from here on read ANNAHMESCHEIN_DETAIL or tables joined through
        ' it. In GetFrom, each of them forces the detail join via id 15.
        Addlv(pArrComboByRef, 16, larrCols("2211"), liefertext, False)
        Addlv(pArrComboByRef, 17, larrCols("487"), liefertext, False)

        Addlv(pArrComboByRef, 19, larrCols("2194"), rlangText, False)
        Addlv(pArrComboByRef, 20, larrCols("511"), liefertext, False)


        ' Id 21 sums ANNAHMESCHEIN_DETAIL.MENGE. Because detail is a one-to-many join, it yields
        ' one row per detail line unless the query groups.
        Addlv(pArrComboByRef, 21, larrCols("2547"), liefertext, False)
        Addlv(pArrComboByRef, 22, larrCols("2209"), liefertext, False)

        If Not isVorlage Then
            ' DATUM_SENDEN (id 24) is offered only outside template mode and is shown with date
            ' and time.
            Addlv(pArrComboByRef, 24, larrCols("2454"), rlangText, False)
        End If

        Addlv(pArrComboByRef, 26, larrCols("2545"), liefertext, False)
        Addlv(pArrComboByRef, 27, larrCols("2546"), liefertext, False)
        Addlv(pArrComboByRef, 28, larrCols("2210"), liefertext, False)
        Addlv(pArrComboByRef, 29, New StringsColumn() {larrCols("2093"), larrCols("721")}, liefertext, False)
        Addlv(pArrComboByRef, 30, larrCols("2093"), liefertext, False)
        Addlv(pArrComboByRef, 31, larrCols("2542"), liefertext, False)
        Addlv(pArrComboByRef, 32, larrCols("2544"), liefertext, False)
        Addlv(pArrComboByRef, 33, larrCols("2543"), liefertext, False)
        Addlv(pArrComboByRef, 34, larrCols("2548"), liefertext, False)
        ' Ids 35-38 reuse caption keys 62, 63, 60 and 61, which ids 71-74 also use. Here they
        ' point at detail-level timestamps and users, while 71-74 point at the header.
        Addlv(pArrComboByRef, 35, larrCols("62"), liefertext, False)
        Addlv(pArrComboByRef, 36, larrCols("63"), liefertext, False)
        Addlv(pArrComboByRef, 37, larrCols("60"), liefertext, False)
        Addlv(pArrComboByRef, 38, larrCols("61"), liefertext, False)

        ' Ids 40-43 read coordinates through database functions applied to GEO_POSITION.GEO. All
        ' four share a single GEO_POSITION join in GetFrom.
        Addlv(pArrComboByRef, 40, larrCols("1874"), rlangText, False)
        Addlv(pArrComboByRef, 41, larrCols("1875"), rlangText, False)
        Addlv(pArrComboByRef, 42, larrCols("1845"), rlangText, False)
        Addlv(pArrComboByRef, 43, larrCols("1846"), rlangText, False)


        If Not isVorlage Then
            ' Ids 44-46 depend on the BEREITSMELDUNG, TRANSPORTAUFTRAG and ANLIEFERBESTAETIGUNG
            ' links and are hidden in template mode.
            Addlv(pArrComboByRef, 44, larrCols("2191"), rlangText, False)
            Addlv(pArrComboByRef, 45, larrCols("2192"), rlangText, False)
            Addlv(pArrComboByRef, 46, larrCols("2219"), rlangText, False)
        End If

        Addlv(pArrComboByRef, 47, larrCols("2196"), rlangText, False)
        Addlv(pArrComboByRef, 48, larrCols("2197"), rlangText, False)
        If Not isVorlage Then
            Addlv(pArrComboByRef, 49, larrCols("2215"), rlangText, False)
        End If

        ' Id 50 is ADR_KUNDE.NUMMER and id 51 its KURZBEZEICHNUNG. Here the NUMMER entry comes
        ' first, unlike the supplier pair 6/7.
        Addlv(pArrComboByRef, 50, New StringsColumn() {larrCols("2198"), larrCols("721")}, rlangText, False)
        Addlv(pArrComboByRef, 51, larrCols("2198"), rlangText, False)


        Addlv(pArrComboByRef, 52, larrCols("2142"), rlangText, False)

        ' Ids 53-55 are plain header columns. Ids 56-58 are header flags that GetColumn renders as
        ' one of two localized texts.
        Addlv(pArrComboByRef, 53, larrCols("2220"), rlangText, False)
        Addlv(pArrComboByRef, 54, larrCols("2221"), rlangText, False)
        Addlv(pArrComboByRef, 55, larrCols("2222"), rlangText, False)
        Addlv(pArrComboByRef, 56, larrCols("2223"), rlangText, False)

        Addlv(pArrComboByRef, 57, larrCols("2212"), rlangText, False)
        Addlv(pArrComboByRef, 58, larrCols("2716"), rlangText, False)

        Addlv(pArrComboByRef, 60, larrCols("2214"), rlangText, False)
        If Not isVorlage Then
            ' Ids 61 and 62 come from the derived ANNAHMESCHEIN_STATUS table built in GetFrom. Ids
            ' 63 and 64 are the storno user and date.
            Addlv(pArrComboByRef, 61, larrCols("2249"), rlangText, False)
            Addlv(pArrComboByRef, 62, larrCols("2250"), rlangText, False)
            Addlv(pArrComboByRef, 63, larrCols("2630"), rlangText, False)
            Addlv(pArrComboByRef, 64, larrCols("2631"), rlangText, False)
        End If

        Addlv(pArrComboByRef, 65, larrCols("2642"), rlangText, False)
        ' Ids 65-70 pair KURZBEZEICHNUNG and NUMMER for three further ADR roles, each joined under
        ' its own alias.
        Addlv(pArrComboByRef, 66, New StringsColumn() {larrCols("2642"), larrCols("721")}, rlangText, False)
        Addlv(pArrComboByRef, 67, larrCols("2644"), rlangText, False)
        Addlv(pArrComboByRef, 68, New StringsColumn() {larrCols("2644"), larrCols("721")}, rlangText, False)
        Addlv(pArrComboByRef, 69, larrCols("2643"), rlangText, False)
        Addlv(pArrComboByRef, 70, New StringsColumn() {larrCols("2643"), larrCols("721")}, rlangText, False)

        ' Ids 71-74 are the header creation/change timestamps and users. They get the same caption
        ' keys as 35-38 but the rlangText group.
        Addlv(pArrComboByRef, 71, larrCols("62"), rlangText, False)
        Addlv(pArrComboByRef, 72, larrCols("63"), rlangText, False)
        Addlv(pArrComboByRef, 73, larrCols("60"), rlangText, False)
        Addlv(pArrComboByRef, 74, larrCols("61"), rlangText, False)

        ' Here NUMMER (id 75) again precedes KURZBEZEICHNUNG (id 76) for the pickup address. Id 77
        ' reads the ACL organisation alias.
        Addlv(pArrComboByRef, 75, New StringsColumn() {larrCols("2703"), larrCols("721")}, rlangText, False)
        Addlv(pArrComboByRef, 76, larrCols("2703"), rlangText, False)
        Addlv(pArrComboByRef, 77, larrCols("91"), rlangText, False)


        'Position
        Addlv(pArrComboByRef, 80, larrCols("2545"), strpahntext, False)
        ' Ids 80-84 read ANNAHMESCHEIN_WAREN rows and are grouped under strpahntext. Id 80 reuses
        ' caption 2545 and id 83 reuses 2547, both also used by detail entries, so the group
        ' column is what distinguishes them.
        Addlv(pArrComboByRef, 81, larrCols("2695"), strpahntext, False)
        Addlv(pArrComboByRef, 82, larrCols("2696"), strpahntext, False)
        Addlv(pArrComboByRef, 83, larrCols("2547"), strpahntext, False)
        Addlv(pArrComboByRef, 84, larrCols("511"), strpahntext, False)

        'FHP Pivot
        If Not isVorlage Then
            ' Ids 101-112 are the only entries passing True and grouping under grUni_LogistikFHP.
            ' Each one resolves a different FHP_ADDRESS role from the latest acceptance note found
            ' by GetFrom id 100.
            Addlv(pArrComboByRef, 101, larrCols("2198"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 102, larrCols("2200"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 103, larrCols("2201"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 104, larrCols("2202"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 105, larrCols("2642"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 106, larrCols("2199"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 107, larrCols("2644"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 108, larrCols("2703"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 109, larrCols("2203"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 110, larrCols("2204"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 111, larrCols("2643"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 112, larrCols("2205"), grUni_LogistikFHP, True)
        End If

        ' Ids 120-131 map straight onto ANNAHMESCHEIN columns with no join. Ids 126-128, 130 and
        ' 131 are summed with two decimals.
        Addlv(pArrComboByRef, 120, larrCols("2717"), rlangText, False)
        Addlv(pArrComboByRef, 121, larrCols("2718"), rlangText, False)
        Addlv(pArrComboByRef, 122, larrCols("2719"), rlangText, False)
        Addlv(pArrComboByRef, 123, larrCols("2720"), rlangText, False)
        Addlv(pArrComboByRef, 124, larrCols("2721"), rlangText, False)
        Addlv(pArrComboByRef, 125, larrCols("2722"), rlangText, False)
        Addlv(pArrComboByRef, 126, larrCols("2723"), rlangText, False)
        Addlv(pArrComboByRef, 127, larrCols("2724"), rlangText, False)
        Addlv(pArrComboByRef, 128, larrCols("2725"), rlangText, False)
        Addlv(pArrComboByRef, 129, larrCols("2726"), rlangText, False)
        Addlv(pArrComboByRef, 130, larrCols("2727"), rlangText, False)
        Addlv(pArrComboByRef, 131, larrCols("2728"), rlangText, False)

    End Sub
    ''' <summary>
    ''' Returns the SQL select expression for an entry id and sets the display format and aggregate
    ''' through the ByRef arguments. pTyp, pAgregate and pInGroupBy do not influence the result
    ''' here.
    ''' </summary>
    Public Function GetColumn(pTyp As String,
                            pId As Integer,
                            pAgregate As Boolean,
                            pInGroupBy As Boolean,
                            ByRef pstrFormatByRef As String,
                            ByRef pstrAgregateByRef As String) As String
        ' The two texts are loaded on every call but are only spliced into the CASE expressions of
        ' ids 56-58.
        Dim larrColsText As Collection = WfpLoc.C_Loc.LoadColString(0, "1294,1295")

        ' Resetting all three outputs first means an id with no Case returns an empty expression
        ' with no format and no aggregate. Examples are 5, 15, 18, 25, 39, 59 and 85-100.
        GetColumn = ""
        pstrAgregateByRef = ""
        pstrFormatByRef = ""

        Select Case pId
            Case 1
                ' Format strings are .NET numeric or date patterns: "0" for whole numbers, "0.00"
                ' for two decimals, and "dd.MM.yyyy" with an optional time for dates.
                GetColumn = "ANNAHMESCHEIN.ID"
                pstrFormatByRef = "0"
            Case 2
                GetColumn = "ANNAHMESCHEIN.NUMMER"
            Case 3
                GetColumn = "ANNAHMESCHEIN.NUMMER_EXTERN"

            Case 4
                GetColumn = "ANNAHMESCHEIN.DATUM_ANNAHMESCHEIN"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 6
                ' Any expression qualified by an alias such as ADR_LIEFERANT is valid only if
                ' GetFrom was called with the same id, because that call creates the alias.
                GetColumn = "ADR_LIEFERANT.KURZBEZEICHNUNG"

            Case 7
                GetColumn = "ADR_LIEFERANT.NUMMER"

            Case 8
                GetColumn = "ADR_EINKAUFER.KURZBEZEICHNUNG"

            Case 9
                GetColumn = "ADR_TRANSPORTER.KURZBEZEICHNUNG"

            Case 10
                GetColumn = "ADR_TRANSPORTER.NUMMER"

            Case 11
                GetColumn = "ADR_LIEFERUNG.KURZBEZEICHNUNG"
            Case 12
                GetColumn = "ADR_LIEFERUNG.NUMMER"

            Case 13
                GetColumn = "ANNAHMESCHEIN.MENGE"
                pstrFormatByRef = "0.00"
            Case 14
                GetColumn = "T_ME.KURZ"

            Case 16
                GetColumn = "T_HOLZSORTE.KURZ"
            Case 17
                GetColumn = "T_HOLZART.KURZ"

            Case 19
                GetColumn = "VERTRAG_KOPF.NUMMER"

            Case 20
                GetColumn = "DETAIL_ME.KURZ"

            Case 21
                GetColumn = "ANNAHMESCHEIN_DETAIL.MENGE"
                ' "SUM" marks quantity columns for aggregation, used for MENGE, STUCK and the
                ' weight columns 126-131 except 129.
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0.00"
            Case 22
                GetColumn = "T_TRANSPORTMITTEL.KURZ"

            Case 23
                GetColumn = "T_TRANSPORTMITTEL.LANG"

            Case 24
                GetColumn = "ANNAHMESCHEIN.DATUM_SENDEN"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

            Case 26
                GetColumn = "ANNAHMESCHEIN_DETAIL.ORDNUNG"
            Case 27
                GetColumn = "ANNAHMESCHEIN_DETAIL.PROJEKT_NUMMER"
            Case 28
                GetColumn = "ANNAHMESCHEIN_DETAIL.TRANSPORTMITTEL_NR"
            Case 29
                GetColumn = "AUFTRAG_KOPF.NUMMER"
            Case 30
                GetColumn = "AUFTRAG_KOPF.NAME"

            Case 31
                GetColumn = "ANNAHMESCHEIN_DETAIL.STUCK"
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0"
            Case 32
                GetColumn = "ANNAHMESCHEIN_DETAIL.LAGER"
            Case 33
                GetColumn = "ANNAHMESCHEIN_DETAIL.LAGER_NR"

            Case 34
                GetColumn = "ANNAHMESCHEIN_DETAIL.BEMERKUNG"

            Case 35
                GetColumn = "ANNAHMESCHEIN_DETAIL.DATUM"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 36
                GetColumn = "ANNAHMESCHEIN_DETAIL.DATUM_ANDERUNG"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 37
                GetColumn = "DETAIL_USERS.KURZ"

            Case 38
                GetColumn = "DETAIL_USERS_AND.KURZ"


            Case 40
                ' Ids 40 and 41 get format "0f", while the DMS variants in 42 and 43 return text
                ' and get no format.
                GetColumn = "dbo.GetCoordinate_Y(GEO_POSITION.GEO)"
                pstrFormatByRef = "0f"
            Case 41
                GetColumn = "dbo.GetCoordinate_X(GEO_POSITION.GEO)"
                pstrFormatByRef = "0f"

            Case 42
                GetColumn = "dbo.GetCoordinate_Y_DMS(GEO_POSITION.GEO)"
            Case 43
                GetColumn = "dbo.GetCoordinate_X_DMS(GEO_POSITION.GEO)"

            Case 44
                GetColumn = "BEREITSMELDUNG.NUMMER"
            Case 45
                GetColumn = "TRANSPORTAUFTRAG.NUMMER"
            Case 46
                GetColumn = "ANLIEFERBESTAETIGUNG.NUMMER"
            Case 47
                GetColumn = "ANNAHMESCHEIN.ZERTIFIZIERUNG1"
            Case 48
                GetColumn = "ANNAHMESCHEIN.ZERTIFIZIERUNG2"

            Case 49
                GetColumn = "LIEFERSCHEIN.NUMMER"

            Case 50
                GetColumn = "ADR_KUNDE.NUMMER"
            Case 51
                GetColumn = "ADR_KUNDE.KURZBEZEICHNUNG"

            Case 52
                GetColumn = "ADR_LAGERPLATZ.LAGERNAME"


            Case 53
                GetColumn = "ANNAHMESCHEIN.REVIER"
            Case 54
                GetColumn = "ANNAHMESCHEIN.HERKUNFT"
            Case 55
                GetColumn = "ANNAHMESCHEIN.BELADEPUNKTE"

            Case 56
                ' The flag column is compared to 1. Any other value, including NULL, yields the
                ' second text (key 1295), so missing data shows the same as 0.
                GetColumn = "(CASE WHEN ANNAHMESCHEIN.IST_SNOWCHAINS = 1 THEN '" & larrColsText("1294") & "' ELSE '" & larrColsText("1295") & "' END) "

            Case 57
                GetColumn = "(CASE WHEN ANNAHMESCHEIN.IST_VORFRACHT = 1 THEN '" & larrColsText("1294") & "' ELSE '" & larrColsText("1295") & "' END)"

            Case 58
                GetColumn = "(CASE WHEN ANNAHMESCHEIN.IST_WARENANNAHME = 1 THEN '" & larrColsText("1294") & "' ELSE '" & larrColsText("1295") & "' END)"

            Case 60
                GetColumn = "ANNAHMESCHEIN.BEMERKUNG"
            Case 61

                ' STATUS_GER and STATUS_DATUM are columns of the derived table that GetFrom builds
                ' for ids 61 and 62, not of a base table.
                GetColumn = "ANNAHMESCHEIN_STATUS.STATUS_GER"
            Case 62
                GetColumn = "ANNAHMESCHEIN_STATUS.STATUS_DATUM"
            Case 63
                GetColumn = "USERS_STORNO.KURZ"
            Case 64
                GetColumn = "ANNAHMESCHEIN.DATUM_STORNO"
                pstrFormatByRef = "dd.MM.yyyy"


            Case 65
                GetColumn = "ADR_ERSTELLER.KURZBEZEICHNUNG"

            Case 66
                GetColumn = "ADR_ERSTELLER.NUMMER"

            Case 67
                GetColumn = "ADR_FAHRER.KURZBEZEICHNUNG"
            Case 68
                GetColumn = "ADR_FAHRER.NUMMER"


            Case 69
                GetColumn = "ADR_FRACHTZAHLER.KURZBEZEICHNUNG"

            Case 70
                GetColumn = "ADR_FRACHTZAHLER.NUMMER"

            Case 71
                GetColumn = "ANNAHMESCHEIN.DATUM"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 72
                GetColumn = "ANNAHMESCHEIN.DATUM_ANDERUNG"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

            Case 73
                GetColumn = "USERS.KURZ"
            Case 74
                GetColumn = "USERS_AND.KURZ"

            Case 75
                GetColumn = "ADR_ABHOLADRESSE.NUMMER"
            Case 76
                GetColumn = "ADR_ABHOLADRESSE.KURZBEZEICHNUNG"

            Case 77
                GetColumn = "ANNAHMESCHEIN_ACL_ORG.KURZ"


                'POSITION
            Case 80
                ' Position entries select from ANNAHMESCHEIN_WAREN, one row per line item. Id 83
                ' sums MENGE with two decimals.
                GetColumn = "ANNAHMESCHEIN_WAREN.ORDNUNG"
            Case 81
                GetColumn = "ANNAHMESCHEIN_WAREN.NUMMER"
            Case 82
                GetColumn = "ANNAHMESCHEIN_WAREN.BEZEICHNUNG"
            Case 83
                GetColumn = "ANNAHMESCHEIN_WAREN.MENGE"
                pstrFormatByRef = "0.00"
                pstrAgregateByRef = "SUM"
            Case 84
                GetColumn = "ANNAHMESCHEIN_WAREN_T_ME.KURZ"

                'FHP
                'Kunde
            Case 101
                ' Shows Addressname when present. Otherwise it joins first name and surname with a
                ' space, turning each NULL part into an empty string. For example, NULL
                ' Addressname, FirstName 'X' and NULL Surname give 'X '.
                GetColumn = "ISNULL(FHP_KUNDE.Addressname, ISNULL(FHP_KUNDE.FirstName,'') + ' ' + ISNULL(FHP_KUNDE.Surname,''))  "
                'Einkäufer	CustomerPurchaseAddress
            Case 102
                GetColumn = "ISNULL(FHP_EINKAUFER.Addressname, ISNULL(FHP_EINKAUFER.FirstName,'') + ' ' + ISNULL(FHP_EINKAUFER.Surname,''))  "
                'Lieferant	ContractorAddress
            Case 103
                GetColumn = "ISNULL(FHP_LIEFERANT.Addressname, ISNULL(FHP_LIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_LIEFERANT.Surname,''))"
                'Subcontracted	SubContractorAddress
            Case 104
                GetColumn = "ISNULL(FHP_SUBLIEFERANT.Addressname, ISNULL(FHP_SUBLIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_SUBLIEFERANT.Surname,''))"
                'Ersteller	CustomerAddress
            Case 105
                GetColumn = "ISNULL(FHP_ERSTELLER.Addressname, ISNULL(FHP_ERSTELLER.FirstName,'') + ' ' + ISNULL(FHP_ERSTELLER.Surname,''))"
                'Transporter	TransportCompanyAddress
            Case 106
                GetColumn = "ISNULL(FHP_TRANSPORTER.Addressname, ISNULL(FHP_TRANSPORTER.FirstName,'') + ' ' + ISNULL(FHP_TRANSPORTER.Surname,''))"
            Case 107
                GetColumn = "ISNULL(FHP_FAHRER.Addressname, ISNULL(FHP_FAHRER.FirstName,'') + ' ' + ISNULL(FHP_FAHRER.Surname,''))"
                'Abholung	PickupAddress
            Case 108
                GetColumn = "ISNULL(FHP_ABHOLUNG.Addressname, ISNULL(FHP_ABHOLUNG.FirstName,'') + ' ' + ISNULL(FHP_ABHOLUNG.Surname,''))"
                'Logistikkoordinator	LogisticsCoOrdinatorAddress
            Case 109
                GetColumn = "ISNULL(FHP_LOGISTIKKOORDINATOR.Addressname, ISNULL(FHP_LOGISTIKKOORDINATOR.FirstName,'') + ' ' + ISNULL(FHP_LOGISTIKKOORDINATOR.Surname,''))"
                'Ansprechpartner	ContactAddress
            Case 110
                GetColumn = "ISNULL(FHP_ANSPRECHPARTNER.Addressname, ISNULL(FHP_ANSPRECHPARTNER.FirstName,'') + ' ' + ISNULL(FHP_ANSPRECHPARTNER.Surname,''))"
                'Frachtzahler	FreightCompanyAddress
            Case 111
                GetColumn = "ISNULL(FHP_FRACHTZAHLER.Addressname, ISNULL(FHP_FRACHTZAHLER.FirstName,'') + ' ' + ISNULL(FHP_FRACHTZAHLER.Surname,''))"
                'Lieferung	DeliveryAddress
            Case 112
                GetColumn = "ISNULL(FHP_LIEFERUNG.Addressname, ISNULL(FHP_LIEFERUNG.FirstName,'') + ' ' + ISNULL(FHP_LIEFERUNG.Surname,''))"

            Case 120
                ' Ids 120-131 read header columns directly, so GetFrom adds no join for them.
                GetColumn = "ANNAHMESCHEIN.UA_ID"
            Case 121
                GetColumn = "ANNAHMESCHEIN.FUHR_ID"
            Case 122
                GetColumn = "ANNAHMESCHEIN.MESS_DATUM"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 123
                GetColumn = "ANNAHMESCHEIN.MESS_TIME_IN"
            Case 124
                GetColumn = "ANNAHMESCHEIN.MESS_TIME_OUT"
            Case 125
                GetColumn = "ANNAHMESCHEIN.KU_UEBRNR_ID"
            Case 126
                GetColumn = "ANNAHMESCHEIN.FUHR_BRUTTO"
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0.00"
            Case 127
                GetColumn = "ANNAHMESCHEIN.FUHR_TARA"
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0.00"
            Case 128
                GetColumn = "ANNAHMESCHEIN.FUHR_NETTO"
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0.00"

            Case 129
                GetColumn = "ANNAHMESCHEIN.EH_GES_MENGE"


            Case 130
                GetColumn = "ANNAHMESCHEIN.EINGABE_BRUTTO"
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0.00"
            Case 131
                GetColumn = "ANNAHMESCHEIN.EINGABE_TARA"
                pstrAgregateByRef = "SUM"
                pstrFormatByRef = "0.00"

        End Select
    End Function

    ''' <summary>
    ''' Returns the FROM text needed for one entry id by appending that id's join to pStrFrom. The
    ''' base table name is always reported back through pBasicTableByRef.
    ''' </summary>
    Public Function GetFrom(pTyp As String,
                       pId As Integer,
                       pStrFrom As String,
                       ByRef pBasicTableByRef As String) As String
        Dim strJoin As String = ""
        Dim testMakro As Boolean
        pBasicTableByRef = "ANNAHMESCHEIN"

        Select Case pId
            ' ADR is joined under a separate alias per role, so supplier, buyer, transporter and
            ' others can all appear in one query. The KURZBEZEICHNUNG and NUMMER ids of a role
            ' share one join.
            Case 6, 7
                strJoin = " LEFT JOIN ADR ADR_LIEFERANT On ADR_LIEFERANT.ID = ANNAHMESCHEIN.ID_ADR_LIEFERANT "
            Case 8
                strJoin = " LEFT JOIN ADR ADR_EINKAUFER ON ADR_EINKAUFER.ID = ANNAHMESCHEIN.ID_ADR_EINKAUFER "
            Case 9, 10
                strJoin = " LEFT JOIN ADR ADR_TRANSPORTER On ADR_TRANSPORTER.ID = ANNAHMESCHEIN.ID_ADR_TRANSPORTER "
            Case 11, 12
                strJoin = " LEFT JOIN ADR ADR_LIEFERUNG On ADR_LIEFERUNG.ID = ANNAHMESCHEIN.ID_ADR_LIEFERUNG "
            Case 14
                strJoin = " LEFT JOIN T_ME On T_ME.ID =  ANNAHMESCHEIN.ID_T_ME "

            ' Id 15 is not offered in ComboTypArr. It exists so that entries reading
            ' detail-dependent tables can request the ANNAHMESCHEIN_DETAIL join as a prerequisite.
            Case 15, 21, 26, 27, 28, 31, 32, 33, 34, 35, 36
                strJoin = " LEFT JOIN ANNAHMESCHEIN_DETAIL On ANNAHMESCHEIN_DETAIL.ID_ANNAHMESCHEIN =  ANNAHMESCHEIN.ID"

            Case 16
                ' The T_HOLZSORTE join references ANNAHMESCHEIN_DETAIL, so the detail join (id 15)
                ' is requested through C_Gen.GetFrom first and its result replaces pStrFrom. Only
                ' then is the dependent join appended, keeping SQL join order valid.
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                strJoin = " LEFT JOIN T_HOLZSORTE On T_HOLZSORTE.ID =  ANNAHMESCHEIN_DETAIL.ID_T_HOLZSORTE "
            Case 17
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                strJoin = " LEFT JOIN T_HOLZART On T_HOLZART.ID =  ANNAHMESCHEIN_DETAIL.ID_T_HOLZART "

            Case 18, 45
                ' Ids 18 and 45 produce identical join text. The containment check at the end
                ' therefore recognises the TRANSPORTAUFTRAG join whichever of them added it, and
                ' id 19 can rely on it via id 18.
                strJoin = " LEFT JOIN TRANSPORTAUFTRAG On TRANSPORTAUFTRAG.ID =  ANNAHMESCHEIN.ID_TRANSPORTAUFTRAG "
            Case 19
                pStrFrom = C_Gen.GetFrom(pTyp, 18, pStrFrom)
                strJoin = " LEFT JOIN VERTRAG_KOPF On VERTRAG_KOPF.ID =  TRANSPORTAUFTRAG.ID_VERTRAG_KOPF "

            Case 20
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                ' T_ME is already used unaliased by header id 14. The detail unit therefore needs
                ' the DETAIL_ME alias so both can be present in one query, and the position unit
                ' uses a third alias in id 84.
                strJoin = "  LEFT JOIN T_ME AS DETAIL_ME On DETAIL_ME.ID =  ANNAHMESCHEIN_DETAIL.ID_T_ME "

            Case 22, 23
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                strJoin = " LEFT JOIN T_TRANSPORTMITTEL On T_TRANSPORTMITTEL.ID =  ANNAHMESCHEIN_DETAIL.ID_T_TRANSPORTMITTEL"
            Case 29, 30
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                strJoin = " LEFT JOIN AUFTRAG_KOPF On AUFTRAG_KOPF.ID =  ANNAHMESCHEIN_DETAIL.ID_AUFTRAG_KOPF"

            Case 37
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                ' USERS is likewise joined under distinct aliases for detail creator, detail
                ' changer, header creator (unaliased, id 73), header changer and storno user.
                strJoin = " LEFT JOIN USERS DETAIL_USERS On DETAIL_USERS.ID =  ANNAHMESCHEIN_DETAIL.ID_USERS"

            Case 38
                pStrFrom = C_Gen.GetFrom(pTyp, 15, pStrFrom)
                strJoin = " LEFT JOIN USERS DETAIL_USERS_AND On DETAIL_USERS_AND.ID =  ANNAHMESCHEIN_DETAIL.ID_USERS_ANDERUNG"


            Case 40, 41, 42, 43
                ' All four coordinate ids share this single join, so selecting several adds it
                ' only once.
                strJoin = " LEFT JOIN GEO_POSITION  ON GEO_POSITION.ID = ANNAHMESCHEIN.ID_GEO_POSITION "

            Case 44
                strJoin = " LEFT JOIN BEREITSMELDUNG  ON BEREITSMELDUNG.ID = ANNAHMESCHEIN.ID_BEREITSMELDUNG "

            Case 46
                strJoin = " LEFT JOIN ANLIEFERBESTAETIGUNG  ON ANLIEFERBESTAETIGUNG.ID = ANNAHMESCHEIN.ID_ANLIEFERBESTAETIGUNG "
            Case 49
                strJoin = " LEFT JOIN LIEFERSCHEIN  ON LIEFERSCHEIN.ID = ANNAHMESCHEIN.ID_LIEFERSCHEIN "


            Case 50, 51
                strJoin = " LEFT JOIN ADR ADR_KUNDE On ADR_KUNDE.ID = ANNAHMESCHEIN.ID_ADR_KUNDE "

            Case 52
                strJoin = " LEFT JOIN ADR_LAGERPLATZ On ADR_LAGERPLATZ.ID = ANNAHMESCHEIN.ID_ADR_LAGERPLATZ "

            Case 61, 62
                ' The derived table keeps, for each ANNAHMESCHEIN, the acceptance note whose
                ' Status_Date equals the latest Status_Date among its notes. Status id 40 is
                ' excluded both when taking the MAX and when picking the row. The inner joins drop
                ' records without a matching status, and the outer LEFT JOIN then yields NULL
                ' status for them.
                strJoin = " LEFT JOIN (  SELECT ANNAHMESCHEIN.ID ,LAST_STATUS.DATUM AS STATUS_DATUM, T_FHP_STATUS.LANG  STATUS_GER" &
                            " FROM ANNAHMESCHEIN" &
                            " LEFT JOIN FHP_FILE FF_STATUS ON FF_STATUS.ID_ANNAHMESCHEIN = ANNAHMESCHEIN.ID" &
                            " LEFT JOIN FHP_ACCEPTANCE_NOTE FAN_STATUS ON FAN_STATUS.ID_FHP_FILE = FF_STATUS.ID" &
                            " INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = FAN_STATUS.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40 " &
                            " INNER JOIN( SELECT ANNAHMESCHEIN.ID ,MAX(A.Status_Date) AS DATUM FROM ANNAHMESCHEIN LEFT JOIN FHP_FILE F ON F.ID_ANNAHMESCHEIN = ANNAHMESCHEIN.ID" &
                            " LEFT JOIN FHP_ACCEPTANCE_NOTE A ON A.ID_FHP_FILE = F.ID INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = A.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40" &
                            " GROUP BY ANNAHMESCHEIN.ID) LAST_STATUS ON LAST_STATUS.ID = ANNAHMESCHEIN.ID AND LAST_STATUS.DATUM = FAN_STATUS.Status_Date ) " &
                            " ANNAHMESCHEIN_STATUS On ANNAHMESCHEIN_STATUS.ID = ANNAHMESCHEIN.ID"

            Case 63
                strJoin = " LEFT JOIN USERS USERS_STORNO ON USERS_STORNO.ID = ANNAHMESCHEIN.ID_USERS_STORNO"
            Case 65, 66
                strJoin = " LEFT JOIN ADR ADR_ERSTELLER ON ADR_ERSTELLER.ID= ANNAHMESCHEIN.ID_ADR_ERSTELLER "
            Case 67, 68
                strJoin = " LEFT JOIN ADR ADR_FAHRER ON ADR_FAHRER.ID = ANNAHMESCHEIN.ID_ADR_FAHRER "
            Case 69, 70
                strJoin = " LEFT JOIN ADR ADR_FRACHTZAHLER ON ADR_FRACHTZAHLER.ID = ANNAHMESCHEIN.ID_ADR_FRACHTZAHLER "


            Case 73
                strJoin = " LEFT JOIN USERS On USERS.ID =  ANNAHMESCHEIN.ID_USERS"

            Case 74
                strJoin = " LEFT JOIN USERS USERS_AND On USERS_AND.ID =  ANNAHMESCHEIN.ID_USERS_ANDERUNG"

            Case 75, 76
                strJoin = " LEFT JOIN ADR ADR_ABHOLADRESSE On ADR_ABHOLADRESSE.ID = ANNAHMESCHEIN.ID_ADR_ABHOLADRESSE "
            Case 77
                strJoin = " LEFT JOIN ACL ANNAHMESCHEIN_ACL_ORG ON ANNAHMESCHEIN_ACL_ORG.ID = ANNAHMESCHEIN.ID_ACL_ORG "

                'Position
            Case 80, 81, 82, 83
                strJoin = " LEFT JOIN ANNAHMESCHEIN_WAREN  On ANNAHMESCHEIN_WAREN.ID_ANNAHMESCHEIN =  ANNAHMESCHEIN.ID"
            Case 84
                pStrFrom = C_Gen.GetFrom(pTyp, 80, pStrFrom)
                strJoin = " LEFT JOIN T_ME ANNAHMESCHEIN_WAREN_T_ME On ANNAHMESCHEIN_WAREN_T_ME.ID =  ANNAHMESCHEIN_WAREN.ID_T_ME"

                'FHP
            Case 100
                ' OUTER APPLY with TOP 1 ordered by Status_Date descending picks the most recent
                ' acceptance note per ANNAHMESCHEIN. When there is none, FHP_DATA.ID is NULL and
                ' every address join for ids 101-112 yields NULL.
                strJoin = " OUTER APPLY (SELECT TOP 1 FHP.ID  FROM dbo.FHP_ACCEPTANCE_NOTE FHP " &
                       "  LEFT JOIN dbo.FHP_FILE FF ON FHP.ID_FHP_FILE = FF.ID  WHERE FF.ID_ANNAHMESCHEIN = ANNAHMESCHEIN.ID " &
                        " ORDER BY FHP.Status_Date desc) FHP_DATA "
                'Kunde
            Case 101
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                ' The address role is selected by ID_T_FHP_ADRESS_TYP inside the ON clause rather
                ' than a WHERE. A missing role then keeps the report row with NULL columns instead
                ' of removing it. Ids 101-112 map to type values 1-12 in order.
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_KUNDE ON FHP_DATA.ID = FHP_KUNDE.ID_FHP_ACCEPTANCE_NOTE AND FHP_KUNDE.ID_T_FHP_ADRESS_TYP = 1 "
                'Einkäufer	CustomerPurchaseAddress
            Case 102
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_EINKAUFER ON FHP_DATA.ID = FHP_EINKAUFER.ID_FHP_ACCEPTANCE_NOTE AND FHP_EINKAUFER.ID_T_FHP_ADRESS_TYP = 2 "
                'Lieferant	ContractorAddress
            Case 103
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERANT ON FHP_DATA.ID = FHP_LIEFERANT.ID_FHP_ACCEPTANCE_NOTE AND FHP_LIEFERANT.ID_T_FHP_ADRESS_TYP = 3 "
                'Subcontracted	SubContractorAddress
            Case 104
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_SUBLIEFERANT ON FHP_DATA.ID = FHP_SUBLIEFERANT.ID_FHP_ACCEPTANCE_NOTE AND FHP_SUBLIEFERANT.ID_T_FHP_ADRESS_TYP = 4 "
                'Ersteller	CustomerAddress
            Case 105
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_ERSTELLER ON FHP_DATA.ID = FHP_ERSTELLER.ID_FHP_ACCEPTANCE_NOTE AND FHP_ERSTELLER.ID_T_FHP_ADRESS_TYP = 5 "
                'Transporter	TransportCompanyAddress
            Case 106
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_TRANSPORTER ON FHP_DATA.ID = FHP_TRANSPORTER.ID_FHP_ACCEPTANCE_NOTE AND FHP_TRANSPORTER.ID_T_FHP_ADRESS_TYP = 6 "
            Case 107
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_FAHRER ON FHP_DATA.ID = FHP_FAHRER.ID_FHP_ACCEPTANCE_NOTE AND FHP_FAHRER.ID_T_FHP_ADRESS_TYP = 7 "
                'Abholung	PickupAddress
            Case 108
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_ABHOLUNG ON FHP_DATA.ID = FHP_ABHOLUNG.ID_FHP_ACCEPTANCE_NOTE AND FHP_ABHOLUNG.ID_T_FHP_ADRESS_TYP = 8 "
                'Logistikkoordinator	LogisticsCoOrdinatorAddress
            Case 109
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_LOGISTIKKOORDINATOR ON FHP_DATA.ID = FHP_LOGISTIKKOORDINATOR.ID_FHP_ACCEPTANCE_NOTE AND FHP_LOGISTIKKOORDINATOR.ID_T_FHP_ADRESS_TYP = 9 "
                'Ansprechpartner	ContactAddress
            Case 110
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_ANSPRECHPARTNER ON FHP_DATA.ID = FHP_ANSPRECHPARTNER.ID_FHP_ACCEPTANCE_NOTE AND FHP_ANSPRECHPARTNER.ID_T_FHP_ADRESS_TYP = 10 "
                'Frachtzahler	FreightCompanyAddress
            Case 111
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_FRACHTZAHLER ON FHP_DATA.ID = FHP_FRACHTZAHLER.ID_FHP_ACCEPTANCE_NOTE AND FHP_FRACHTZAHLER.ID_T_FHP_ADRESS_TYP = 11 "
                'Lieferung	DeliveryAddress
            Case 112
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                strJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERUNG ON FHP_DATA.ID = FHP_LIEFERUNG.ID_FHP_ACCEPTANCE_NOTE AND FHP_LIEFERUNG.ID_T_FHP_ADRESS_TYP = 12 "

        End Select

        ' When no previous joins exist, the base table name becomes the starting text. For
        ' example, id 8 with empty input gives "ANNAHMESCHEIN LEFT JOIN ADR ADR_EINKAUFER ...".
        If pStrFrom = "" Then
            pStrFrom = pBasicTableByRef
        End If

        If testMakro Then
            GetFrom = " FROM " & pStrFrom & IIf(InStr(pStrFrom, strJoin) = 0, strJoin, "")
        Else
            ' The join is appended only when InStr cannot find its exact text in pStrFrom.
            ' Requesting id 21 after id 26, for example, returns pStrFrom unchanged. Any
            ' whitespace difference in the text would defeat this check and duplicate the alias.
            GetFrom = pStrFrom & IIf(InStr(pStrFrom, strJoin) = 0, strJoin, "")
        End If
    End Function

End Class
