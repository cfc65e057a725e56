' Builds the column catalogue and the SQL fragments for a report generator over TRANSPORTAUFTRAG
' rows. ComboTypArr registers numbered column ids with their localized labels. GetColumn turns one
' id into a select expression, plus an optional display format and aggregate name. GetFrom turns
' the same id into the LEFT JOIN or OUTER APPLY text that makes that expression's alias available.
' The three methods share nothing but the numeric ids, so an id offered in ComboTypArr needs a
' matching case in GetColumn and, unless it reads TRANSPORTAUFTRAG directly, in GetFrom; joins
' that depend on other joins get their prerequisite join first and append their own after it.
Imports WfpLoc
''' <summary>
''' Specializes C_Gen for transport orders. GetColumn is declared Shadows, so a call through a
''' reference typed as C_Gen reaches the base member instead of this one, while GetFrom is declared
''' Overloads and sits beside the base versions.
''' </summary>
Public Class C_Gen_LGS_TO
    Inherits C_Gen
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Fills pArrComboByRef with the selectable columns for node pNodeTag by passing each id, its
    ''' label and a group header to Addlv. Labels come from two localized string dictionaries loaded
    ''' once at the top. For the tag TRANS_AUF_VORLAGE a reduced set is registered: id 2 gets a
    ''' different label, and ids 46, 47, 52, 56, 59 and the whole 101–165 block are left out.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)
        ' Loads the single string 2420 from set 1; it becomes cl0, the group argument shared by
        ' every id outside the 101–165 block.
        Dim dccolString As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 1, "2420")
        ' Every key read from colString below must appear in this list, because the Dictionary
        ' indexer throws KeyNotFoundException for an absent key; adding a column therefore means
        ' adding its string id here too.
        Dim colString As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2, "947, 60, 61, 62, 63, 90,91,487, 495, 2211,511,2211,721,2142, 2191, 2192, 2193, 2194, 2195, 2196, 2197,2199,2200, 2201, 2202, 2203, 2204,2205, 2206, 2207, 2208, 2209, 2210, 2213, 2214, 2243, 2244,  2249, 2250, 2252, 2270,2454,1874,1875,1845,1846,2630,2631,2642,2643,2644,2198,2212,2427,2703,2864,2215,3000,3001,3256,3257,3258,3259,3260,3261,3262,3263,3264,3265,3266,3267,3268,3269,3270,3358,3371,2231,3369,3361,3362,3363,2094,2095,3364,3370,3896")
        Dim cl0 As StringsColumn = dccolString("2420")
        ' Only this exact tag switches to the template set; any other tag gets the full set.
        Dim isVorlage As Boolean = (pNodeTag = "TRANS_AUF_VORLAGE")
        ' Id 1 is labelled with the literal text ID rather than a localized string; GetColumn
        ' gives it the integer format "0".
        Addlv(pArrComboByRef, 1, New StringsColumn("ID"), cl0)
        ' Both labels name the same column, TRANSPORTAUFTRAG.NUMMER; only the caption changes
        ' between template and normal mode.
        Addlv(pArrComboByRef, 2, If(isVorlage, colString("2864"), colString("2192")), cl0)
        Addlv(pArrComboByRef, 3, colString("2193"), cl0)
        Addlv(pArrComboByRef, 4, colString("2206"), cl0)
        Addlv(pArrComboByRef, 5, colString("2207"), cl0)
        Addlv(pArrComboByRef, 6, colString("2201"), cl0)
        ' The array form gives a two-part label, the party label (2201) plus string 721. Every
        ' such pair in this method labels the NUMMER column of the address table whose
        ' KURZBEZEICHNUNG carries the plain label. For example, id 6 maps to
        ' ADR_LIEFERANT.KURZBEZEICHNUNG and id 7 to ADR_LIEFERANT.NUMMER, and both are served by
        ' the same GetFrom branch.
        Addlv(pArrComboByRef, 7, New StringsColumn() {colString("2201"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 8, colString("2200"), cl0)
        Addlv(pArrComboByRef, 9, colString("2199"), cl0)
        Addlv(pArrComboByRef, 10, New StringsColumn() {colString("2199"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 11, colString("2205"), cl0)
        Addlv(pArrComboByRef, 12, New StringsColumn() {colString("2205"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 13, colString("2213"), cl0)
        Addlv(pArrComboByRef, 14, colString("511"), cl0)
        Addlv(pArrComboByRef, 15, colString("495"), cl0)
        Addlv(pArrComboByRef, 16, colString("2211"), cl0)
        Addlv(pArrComboByRef, 17, colString("487"), cl0)
        Addlv(pArrComboByRef, 18, colString("2249"), cl0)
        Addlv(pArrComboByRef, 19, colString("2194"), cl0)
        Addlv(pArrComboByRef, 20, colString("2250"), cl0)
        Addlv(pArrComboByRef, 24, colString("2252"), cl0)
        Addlv(pArrComboByRef, 25, colString("2197"), cl0)
        Addlv(pArrComboByRef, 26, colString("2202"), cl0)
        Addlv(pArrComboByRef, 27, New StringsColumn() {colString("2202"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 28, colString("2203"), cl0)
        Addlv(pArrComboByRef, 29, New StringsColumn() {colString("2203"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 30, colString("2204"), cl0)
        Addlv(pArrComboByRef, 31, colString("2142"), cl0)
        Addlv(pArrComboByRef, 32, colString("2195"), cl0)
        Addlv(pArrComboByRef, 35, colString("2214"), cl0)
        Addlv(pArrComboByRef, 36, colString("2208"), cl0)
        Addlv(pArrComboByRef, 37, colString("2209"), cl0)
        Addlv(pArrComboByRef, 40, colString("90"), cl0)
        Addlv(pArrComboByRef, 41, colString("947"), cl0)
        Addlv(pArrComboByRef, 42, colString("60"), cl0)
        Addlv(pArrComboByRef, 43, colString("62"), cl0)
        Addlv(pArrComboByRef, 44, colString("61"), cl0)
        Addlv(pArrComboByRef, 45, colString("63"), cl0)
        ' The USERS_STORNO and DATUM_STORNO columns (ids 46 and 47) are offered only outside
        ' template mode.
        If isVorlage = False Then
            Addlv(pArrComboByRef, 46, colString("2630"), cl0)
            Addlv(pArrComboByRef, 47, colString("2631"), cl0)
        End If
        ' Id 48 pairs 2204 with 721 and reads ADR_LOGISTIKANSPRECHPARTNER.NUMMER. It shares the
        ' join of id 30 in GetFrom, so ids that share a join need not be adjacent.
        Addlv(pArrComboByRef, 48, New StringsColumn() {colString("2204"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 50, colString("2196"), cl0)
        Addlv(pArrComboByRef, 51, colString("2210"), cl0)
        ' Ids 52, 56 and 59 read BEREITSMELDUNG, ANLIEFERBESTAETIGUNG (reached through the
        ' SUBTRANSPORT join) and DATUM_SENDEN; all three are dropped in template mode.
        If isVorlage = False Then
            Addlv(pArrComboByRef, 52, colString("2191"), cl0)
            Addlv(pArrComboByRef, 56, colString("2270"), cl0)
            Addlv(pArrComboByRef, 59, colString("2454"), cl0)
        End If
        ' Ids 60–63 all rely on one GEO_POSITION join. Ids 60 and 61 return numeric Y and X values
        ' with format "0f", and ids 62 and 63 return the DMS text from database functions.
        Addlv(pArrComboByRef, 60, colString("1874"), cl0)
        Addlv(pArrComboByRef, 61, colString("1875"), cl0)
        Addlv(pArrComboByRef, 62, colString("1845"), cl0)
        Addlv(pArrComboByRef, 63, colString("1846"), cl0)
        Addlv(pArrComboByRef, 65, colString("2642"), cl0)
        Addlv(pArrComboByRef, 66, New StringsColumn() {colString("2642"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 67, colString("2644"), cl0)
        Addlv(pArrComboByRef, 68, New StringsColumn() {colString("2644"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 69, colString("2643"), cl0)
        Addlv(pArrComboByRef, 70, New StringsColumn() {colString("2643"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 71, colString("2198"), cl0)
        ' Here the paired label (2703 + 721) takes the lower id, 74, and maps to
        ' ADR_ABHOLADRESSE.NUMMER, the reverse of the usual order; the plain label on 75 maps to
        ' KURZBEZEICHNUNG.
        Addlv(pArrComboByRef, 72, New StringsColumn() {colString("2198"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 73, colString("2212"), cl0)
        Addlv(pArrComboByRef, 74, New StringsColumn() {colString("2703"), colString("721")}, cl0)
        Addlv(pArrComboByRef, 75, colString("2703"), cl0)
        Addlv(pArrComboByRef, 76, colString("2215"), cl0)
        Addlv(pArrComboByRef, 77, colString("91"), cl0)
        Addlv(pArrComboByRef, 78, colString("3358"), cl0)
        Addlv(pArrComboByRef, 79, colString("3371"), cl0)
        Addlv(pArrComboByRef, 81, colString("3000"), cl0)
        Addlv(pArrComboByRef, 82, colString("3001"), cl0)
        Addlv(pArrComboByRef, 85, colString("2231"), cl0)
        Addlv(pArrComboByRef, 86, colString("3369"), cl0)
        Addlv(pArrComboByRef, 87, colString("3361"), cl0)
        Addlv(pArrComboByRef, 88, colString("3362"), cl0)
        Addlv(pArrComboByRef, 89, colString("3363"), cl0)
        Addlv(pArrComboByRef, 90, colString("3364"), cl0)
        Addlv(pArrComboByRef, 91, colString("3370"), cl0)
        Addlv(pArrComboByRef, 92, colString("2094"), cl0)
        Addlv(pArrComboByRef, 93, colString("2095"), cl0)
        Addlv(pArrComboByRef, 95, colString("3896"), cl0)

        ' The 101–165 block is grouped under grUni_LogistikFHP instead of cl0 and passes True as
        ' an extra Addlv argument. Every id in the block reads tables reached through FHP_FILE and
        ' FHP_TRANSPORT_ORDER.
        If isVorlage = False Then
            ' Ids 101–112 reuse the labels of the matching base address columns (2198 as on id 71,
            ' 2200 as on id 8, and so on). Each role therefore appears once for the
            ' TRANSPORTAUFTRAG address and once for the address stored with the newest FHP
            ' transport order.
            Addlv(pArrComboByRef, 101, colString("2198"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 102, colString("2200"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 103, colString("2201"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 104, colString("2202"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 105, colString("2642"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 106, colString("2199"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 107, colString("2644"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 108, colString("2703"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 109, colString("2203"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 110, colString("2204"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 111, colString("2643"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 112, colString("2205"), grUni_LogistikFHP, True)
            ' Ids 151–165 label the per-status dates; id 151 + k reads status value 10 × (k + 1),
            ' so 153 maps to FHP30, which is filtered on status 30.
            Addlv(pArrComboByRef, 151, colString("3256"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 152, colString("3257"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 153, colString("3258"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 154, colString("3259"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 155, colString("3260"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 156, colString("3261"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 157, colString("3262"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 158, colString("3263"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 159, colString("3264"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 160, colString("3265"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 161, colString("3266"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 162, colString("3267"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 163, colString("3268"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 164, colString("3269"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 165, colString("3270"), grUni_LogistikFHP, True)
        End If

    End Sub

    ''' <summary>
    ''' Maps a column id to its SQL select expression. Both ByRef outputs are cleared first and set
    ''' only by the cases that need them, so they come back as "" unless a case fills them; an id
    ''' with no case, such as 23 or 33, returns "". pTyp, pAgregate and pInGroupBy do not affect the
    ''' result.
    ''' </summary>
    Public Shadows Function GetColumn(pTyp As String, pId As Integer, pAgregate As Boolean, pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String
        AllowAusgangRechData()
        Dim strColumn As String = ""
        pstrAgregateByRef = ""
        pstrFormatByRef = ""
        ' Loads strings 1294 and 1295 on every call, whatever the id. Only ids 36 and 73 use them,
        ' as the texts shown for a flag equal to 1 and for any other value.
        Dim colStringGen As Collection = C_Loc.LoadColString(0, "1294,1295")
        Select Case pId
            ' Format strings follow .NET custom format patterns: "0" shows an integer, "0.00" two
            ' decimals, "dd.MM.yyyy" day, month and year.
            Case 1 : strColumn = "TRANSPORTAUFTRAG.ID" : pstrFormatByRef = "0"
            Case 2 : strColumn = "TRANSPORTAUFTRAG.NUMMER"
            Case 3 : strColumn = "TRANSPORTAUFTRAG.NUMMER_EXTERN"
            Case 4 : strColumn = "TRANSPORTAUFTRAG.DATUM_VON" : pstrFormatByRef = "dd.MM.yyyy"
            Case 5 : strColumn = "TRANSPORTAUFTRAG.DATUM_BIS" : pstrFormatByRef = "dd.MM.yyyy"
            Case 6 : strColumn = "ADR_LIEFERANT.KURZBEZEICHNUNG"
            Case 7 : strColumn = "ADR_LIEFERANT.NUMMER"
            Case 8 : strColumn = "ADR_EINKAUFER.KURZBEZEICHNUNG"
            Case 9 : strColumn = "ADR_TRANSPORTER.KURZBEZEICHNUNG"
            Case 10 : strColumn = "ADR_TRANSPORTER.NUMMER"
            Case 11 : strColumn = "ADR_LIEFERUNG.KURZBEZEICHNUNG"
            Case 12 : strColumn = "ADR_LIEFERUNG.NUMMER"
            Case 13 : strColumn = "TRANSPORTAUFTRAG.MENGE" : pstrFormatByRef = "0.00"
            Case 14 : strColumn = "T_ME.KURZ"
            Case 15 : strColumn = "T_GKL.KURZ"
            Case 16 : strColumn = "T_HOLZSORTE.KURZ"
            Case 17 : strColumn = "T_HOLZART.KURZ"
            Case 18 : strColumn = "TRANSPORTAUFTRAG_STATUS.STATUS_GER"
            Case 19 : strColumn = "VERTRAG_KOPF.NUMMER"
            ' Ids 18 and 20 both read the derived table TRANSPORTAUFTRAG_STATUS; id 20 is the
            ' Status_Date of the latest row whose status is not 40, shown with time.
            Case 20 : strColumn = "TRANSPORTAUFTRAG_STATUS.ST_DAT" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 21 : strColumn = "TRANSPORTAUFTRAG.NUMMER_AN"
            Case 22 : strColumn = "T_TRANSPORTMITTEL.LANG"
            Case 24 : strColumn = "TRANSPORTAUFTRAG.PROZENT"
            Case 25 : strColumn = "T_ZERT_ART2.KURZ"
            Case 26 : strColumn = "ADR_SUBLIEFERANT.KURZBEZEICHNUNG"
            Case 27 : strColumn = "ADR_SUBLIEFERANT.NUMMER"
            Case 28 : strColumn = "ADR_LOGISTIKKOORDINATOR.KURZBEZEICHNUNG"
            Case 29 : strColumn = "ADR_LOGISTIKKOORDINATOR.NUMMER"
            Case 30 : strColumn = "ADR_LOGISTIKANSPRECHPARTNER.KURZBEZEICHNUNG"
            Case 31 : strColumn = "ADR_LAGERPLATZ.LAGERNAME"
            Case 32 : strColumn = "T_LIEFERART.KURZ"
            Case 35 : strColumn = "TRANSPORTAUFTRAG.BEMERKUNG"
            ' Turns the flag IST_IMMER_BEFAHRBAR into one of the two localized words. Each single
            ' quote in those texts is doubled so the literal stays closed inside the SQL; for
            ' example, a text a'b is emitted as 'a''b'. Any value other than 1, NULL included,
            ' yields the 1295 text.
            Case 36 : strColumn = "(CASE WHEN TRANSPORTAUFTRAG.IST_IMMER_BEFAHRBAR = 1 THEN '" & Replace(CStr(colStringGen("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringGen("1295")), "'", "''") & "' END)"
            Case 37 : strColumn = "T_TRANSPORTMITTEL.KURZ"
            Case 40 : strColumn = "ACL.KURZ"
            Case 41 : strColumn = "ACL.LANG"
            Case 42 : strColumn = "USERS.KURZ"
            Case 43 : strColumn = "TRANSPORTAUFTRAG.DATUM" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 44 : strColumn = "USERS_AND.KURZ"
            Case 45 : strColumn = "TRANSPORTAUFTRAG.DATUM_ANDERUNG" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 46 : strColumn = "USERS_STORNO.KURZ"
            Case 47 : strColumn = "TRANSPORTAUFTRAG.DATUM_STORNO" : pstrFormatByRef = "dd.MM.yyyy"
            Case 48 : strColumn = "ADR_LOGISTIKANSPRECHPARTNER.NUMMER"
            Case 50 : strColumn = "T_ZERT_ART1.KURZ"
            Case 51 : strColumn = "TRANSPORTAUFTRAG.TRANSPORTMITTEL_NR"
            Case 52 : strColumn = "BEREITSMELDUNG.NUMMER"
            Case 53 : strColumn = "TRANSPORTAUFTRAG.NHM_NR"
            Case 54 : strColumn = "TRANSPORTAUFTRAG.GV_ID"
            Case 55 : strColumn = "TRANSPORTAUFTRAG.IST_DC"
            Case 56 : strColumn = "ANLIEFERBESTAETIGUNG.NUMMER"
            Case 57 : strColumn = "USERS_FREIGABE.KURZ"
            Case 58 : strColumn = "TRANSPORTAUFTRAG.DATUM_FREIGABE" : pstrFormatByRef = "dd.MM.yyyy"
            Case 59 : strColumn = "TRANSPORTAUFTRAG.DATUM_SENDEN" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            ' The value comes from a database function applied to the GEO column: id 60 gives Y
            ' and id 61 gives X, both formatted "0f".
            Case 60 : strColumn = "dbo.GetCoordinate_Y(GEO_POSITION.GEO)" : pstrFormatByRef = "0f"
            Case 61 : strColumn = "dbo.GetCoordinate_X(GEO_POSITION.GEO)" : pstrFormatByRef = "0f"
            Case 62 : strColumn = "dbo.GetCoordinate_Y_DMS(GEO_POSITION.GEO)"
            Case 63 : strColumn = "dbo.GetCoordinate_X_DMS(GEO_POSITION.GEO)"
            Case 65 : strColumn = "ADR_ERSTELLER.KURZBEZEICHNUNG"
            Case 66 : strColumn = "ADR_ERSTELLER.NUMMER"
            Case 67 : strColumn = "ADR_FAHRER.KURZBEZEICHNUNG"
            Case 68 : strColumn = "ADR_FAHRER.NUMMER"
            Case 69 : strColumn = "ADR_FRACHTZAHLER.KURZBEZEICHNUNG"
            Case 70 : strColumn = "ADR_FRACHTZAHLER.NUMMER"
            Case 71 : strColumn = "ADR_KUNDE.KURZBEZEICHNUNG"
            Case 72 : strColumn = "ADR_KUNDE.NUMMER"
            ' Same yes/no rendering as id 36, applied to IST_VORFRACHT.
            Case 73 : strColumn = "(CASE WHEN TRANSPORTAUFTRAG.IST_VORFRACHT = 1 THEN '" & Replace(CStr(colStringGen("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringGen("1295")), "'", "''") & "' END)"
            Case 74 : strColumn = "ADR_ABHOLADRESSE.NUMMER"
            Case 75 : strColumn = "ADR_ABHOLADRESSE.KURZBEZEICHNUNG"
            Case 76 : strColumn = "LIEFERSCHEIN.NUMMER"
            Case 77 : strColumn = "TRANSPORTAUFTRAG_ACL_ORG.KURZ"
            Case 78 : strColumn = "TRANSPORTAUFTRAG.LIEFERANT_VERTRAG_NR"
            Case 79 : strColumn = "TRANSPORTAUFTRAG.TRANSPORT_VERTRAG_NR"
            ' Values come from the SUB_TO derived table that GetFrom builds for ids 81 and 82; see
            ' the worked example there.
            Case 81 : strColumn = "SUB_TO.TRANSPORTAUFTRAG_ORIG"
            Case 82 : strColumn = "SUB_TO.TRANSPORTAUFTRAG_SUB"
            Case 85 : strColumn = "TRANSPORTAUFTRAG.KUNDE_VERTRAG_NR"
            Case 86 : strColumn = "TRANSPORTAUFTRAG.DIENSTLEISTER_VERTRAG_NR"
            Case 87 : strColumn = "TRANSPORTAUFTRAG.BESCHRAENKUNGEN"
            Case 88 : strColumn = "TRANSPORTAUFTRAG.TRANSPORT_BEDARF_NR"
            Case 89 : strColumn = "TRANSPORTAUFTRAG.LIEFERANT_PROJEKT_NR"
            Case 90 : strColumn = "VERTRAG_KUNDE.NUMMER"
            Case 91 : strColumn = "VERTRAG_TRANSPORT.NUMMER"
            Case 92 : strColumn = "AUFTRAG_KOPF.NUMMER"
            Case 93 : strColumn = "AUFTRAG_KOPF.NAME"
            Case 95 : strColumn = "MODELS_APP_KONFIG.NAME"

            ' Shows Addressname when present; otherwise it builds FirstName + ' ' + Surname with
            ' each NULL part replaced by an empty string. A NULL FirstName with Surname X
            ' therefore gives " X", and both NULL give a single space. Ids 101–112 use the same
            ' pattern, each against its own FHP_* alias.
            Case 101 : strColumn = "ISNULL(FHP_KUNDE.Addressname, ISNULL(FHP_KUNDE.FirstName,'') + ' ' + ISNULL(FHP_KUNDE.Surname,''))  "
            Case 102 : strColumn = "ISNULL(FHP_EINKAUFER.Addressname, ISNULL(FHP_EINKAUFER.FirstName,'') + ' ' + ISNULL(FHP_EINKAUFER.Surname,''))  "
            Case 103 : strColumn = "ISNULL(FHP_LIEFERANT.Addressname, ISNULL(FHP_LIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_LIEFERANT.Surname,''))"
            Case 104 : strColumn = "ISNULL(FHP_SUBLIEFERANT.Addressname, ISNULL(FHP_SUBLIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_SUBLIEFERANT.Surname,''))"
            Case 105 : strColumn = "ISNULL(FHP_ERSTELLER.Addressname, ISNULL(FHP_ERSTELLER.FirstName,'') + ' ' + ISNULL(FHP_ERSTELLER.Surname,''))"
            Case 106 : strColumn = "ISNULL(FHP_TRANSPORTER.Addressname, ISNULL(FHP_TRANSPORTER.FirstName,'') + ' ' + ISNULL(FHP_TRANSPORTER.Surname,''))"
            Case 107 : strColumn = "ISNULL(FHP_FAHRER.Addressname, ISNULL(FHP_FAHRER.FirstName,'') + ' ' + ISNULL(FHP_FAHRER.Surname,''))"
            Case 108 : strColumn = "ISNULL(FHP_ABHOLUNG.Addressname, ISNULL(FHP_ABHOLUNG.FirstName,'') + ' ' + ISNULL(FHP_ABHOLUNG.Surname,''))"
            Case 109 : strColumn = "ISNULL(FHP_LOGISTIKKOORDINATOR.Addressname, ISNULL(FHP_LOGISTIKKOORDINATOR.FirstName,'') + ' ' + ISNULL(FHP_LOGISTIKKOORDINATOR.Surname,''))"
            Case 110 : strColumn = "ISNULL(FHP_ANSPRECHPARTNER.Addressname, ISNULL(FHP_ANSPRECHPARTNER.FirstName,'') + ' ' + ISNULL(FHP_ANSPRECHPARTNER.Surname,''))"
            Case 111 : strColumn = "ISNULL(FHP_FRACHTZAHLER.Addressname, ISNULL(FHP_FRACHTZAHLER.FirstName,'') + ' ' + ISNULL(FHP_FRACHTZAHLER.Surname,''))"
            Case 112 : strColumn = "ISNULL(FHP_LIEFERUNG.Addressname, ISNULL(FHP_LIEFERUNG.FirstName,'') + ' ' + ISNULL(FHP_LIEFERUNG.Surname,''))"

            ' Status date for one FHP status, returned with the aggregate name MAX. The FHP joins
            ' may give several rows per transport order, and this date is non-NULL only on rows
            ' whose status matches, so MAX over those rows yields the latest date recorded for
            ' that status.
            Case 151 : strColumn = "FHP10.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 152 : strColumn = "FHP20.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 153 : strColumn = "FHP30.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 154 : strColumn = "FHP40.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 155 : strColumn = "FHP50.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 156 : strColumn = "FHP60.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 157 : strColumn = "FHP70.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 158 : strColumn = "FHP80.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 159 : strColumn = "FHP90.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 160 : strColumn = "FHP100.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 161 : strColumn = "FHP110.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 162 : strColumn = "FHP120.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 163 : strColumn = "FHP130.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 164 : strColumn = "FHP140.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"
            Case 165 : strColumn = "FHP150.Status_Date" : pstrFormatByRef = "dd.MM.yyyy HH:mm:ss" : pstrAgregateByRef = "MAX"

        End Select
        Return strColumn
    End Function
    ''' <summary>
    ''' Returns the FROM text needed for id pId, appended to pStrFrom, the text built so far for
    ''' earlier ids. pBasicTableByRef always comes back as TRANSPORTAUFTRAG. Join text is added only
    ''' when it is not already present, so several ids that share a join, such as 6 and 7 or 60 to
    ''' 63, add it once.
    ''' </summary>
    Public Overloads Function GetFrom(pTyp As String, pId As Integer, pStrFrom As String, ByRef pBasicTableByRef As String) As String
        Dim strFrom As String = ""
        Dim strLeft As String = ""
        ' Set before the Select so that the empty-prefix fallback below can start the query from
        ' this table.
        pBasicTableByRef = "TRANSPORTAUFTRAG"
        Dim isColumnInGroup As Boolean
        ' Each case picks the join whose alias the GetColumn expression for the same id reads. Ids
        ' that read TRANSPORTAUFTRAG directly, such as 1–5, 13, 24 and 35, leave strLeft empty.
        Select Case pId
            Case 6, 7 : strLeft = " LEFT JOIN ADR ADR_LIEFERANT On ADR_LIEFERANT.ID = TRANSPORTAUFTRAG.ID_ADR_LIEFERANT "
            Case 8 : strLeft = " LEFT JOIN ADR ADR_EINKAUFER ON ADR_EINKAUFER.ID = TRANSPORTAUFTRAG.ID_ADR_EINKAUFER "
            Case 9, 10 : strLeft = " LEFT JOIN ADR ADR_TRANSPORTER On ADR_TRANSPORTER.ID = TRANSPORTAUFTRAG.ID_ADR_TRANSPORTER "
            Case 11, 12 : strLeft = " LEFT JOIN ADR ADR_LIEFERUNG On ADR_LIEFERUNG.ID = TRANSPORTAUFTRAG.ID_ADR_LIEFERUNG "
            Case 14 : strLeft = " LEFT JOIN T_ME On T_ME.ID =  TRANSPORTAUFTRAG.ID_T_ME "
            Case 15 : strLeft = " LEFT JOIN T_GKL On T_GKL.ID =  TRANSPORTAUFTRAG.ID_T_GKL "
            Case 16 : strLeft = " LEFT JOIN T_HOLZSORTE On T_HOLZSORTE.ID =  TRANSPORTAUFTRAG.ID_T_HOLZSORTE "
            Case 17 : strLeft = " LEFT JOIN T_HOLZART On T_HOLZART.ID =  TRANSPORTAUFTRAG.ID_T_HOLZART "
            ' The derived table TRANSPORTAUFTRAG_STATUS gives each order its latest FHP status
            ' text and date. The inner LAST_STATUS query takes MAX(Status_Date) per order, and the
            ' outer query keeps the FHP_TRANSPORT_ORDER row whose Status_Date equals that maximum.
            ' Status 40 is excluded at both levels, so a newer status-40 row never becomes the
            ' latest. Orders with no other FHP status get NULL in both columns.
            Case 18, 20 : strLeft = " LEFT JOIN ( " _
                        & " SELECT TRANSPORTAUFTRAG.ID ,LAST_STATUS.DATUM AS ST_DAT, T_FHP_STATUS.LANG  STATUS_GER" _
                        & " FROM TRANSPORTAUFTRAG" _
                        & " LEFT JOIN FHP_FILE FF_STATUS ON FF_STATUS.ID_TRANSPORTAUFTRAG = TRANSPORTAUFTRAG.ID" _
                        & " LEFT JOIN FHP_TRANSPORT_ORDER FTO_STATUS  ON FTO_STATUS.ID_FHP_FILE = FF_STATUS.ID" _
                        & " INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = FTO_STATUS.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40 " _
                        & " INNER JOIN(" _
                        & " SELECT TRANSPORTAUFTRAG.ID ,MAX(   T.Status_Date ) AS DATUM" _
                        & " FROM TRANSPORTAUFTRAG" _
                        & " LEFT JOIN FHP_FILE F ON F.ID_TRANSPORTAUFTRAG = TRANSPORTAUFTRAG.ID" _
                        & " LEFT JOIN FHP_TRANSPORT_ORDER T ON T.ID_FHP_FILE = F.ID" _
                        & " INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = T.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40" _
                        & " GROUP BY TRANSPORTAUFTRAG.ID) LAST_STATUS ON LAST_STATUS.ID = TRANSPORTAUFTRAG.ID AND LAST_STATUS.DATUM = FTO_STATUS.Status_Date" _
                        & " )  TRANSPORTAUFTRAG_STATUS On TRANSPORTAUFTRAG_STATUS.ID = TRANSPORTAUFTRAG.ID"
            Case 19 : strLeft = " LEFT JOIN VERTRAG_KOPF On VERTRAG_KOPF.ID =  TRANSPORTAUFTRAG.ID_VERTRAG_KOPF "
            Case 22 : strLeft = " LEFT JOIN T_TRANSPORTMITTEL On T_TRANSPORTMITTEL.ID =  TRANSPORTAUFTRAG.ID_T_TRANSPORTMITTEL "
            Case 25 : strLeft = " LEFT JOIN T_ZERT_ART T_ZERT_ART2 On T_ZERT_ART2.ID =  TRANSPORTAUFTRAG.ID_T_ZERT_ART2 "
            Case 26, 27 : strLeft = " LEFT JOIN ADR ADR_SUBLIEFERANT On ADR_SUBLIEFERANT.ID = TRANSPORTAUFTRAG.ID_ADR_SUBLIEFERANT "
            Case 28, 29 : strLeft = " LEFT JOIN ADR ADR_LOGISTIKKOORDINATOR On ADR_LOGISTIKKOORDINATOR.ID = TRANSPORTAUFTRAG.ID_ADR_LOGISTIKKOORDINATOR "
            Case 30, 48 : strLeft = " LEFT JOIN ADR ADR_LOGISTIKANSPRECHPARTNER On ADR_LOGISTIKANSPRECHPARTNER.ID = TRANSPORTAUFTRAG.ID_ADR_LOGISTIKANSPRECHPARTNER "
            Case 31 : strLeft = " LEFT JOIN ADR_LAGERPLATZ  On ADR_LAGERPLATZ.ID =  TRANSPORTAUFTRAG.ID_ADR_LAGERPLATZ "
            ' Case 32 reads VERTRAG_KOPF.ID_T_LIEFERART, so it first requests the join for id 19
            ' and takes that result as the new pStrFrom. The call has three arguments, so it
            ' resolves to another GetFrom overload; this one needs four. The T_LIEFERART join then
            ' lands after the VERTRAG_KOPF join it refers to. Ids 56, 95, 99 and 101–165 follow
            ' the same pattern.
            Case 32 : pStrFrom = GetFrom(pTyp, 19, pStrFrom) : strLeft = " LEFT JOIN T_LIEFERART  On T_LIEFERART.ID =  VERTRAG_KOPF.ID_T_LIEFERART "
            Case 37 : strLeft = " LEFT JOIN T_TRANSPORTMITTEL  On T_TRANSPORTMITTEL.ID =  TRANSPORTAUFTRAG.ID_T_TRANSPORTMITTEL "
            Case 40, 41 : strLeft = " LEFT JOIN ACL ON ACL.ID = TRANSPORTAUFTRAG.ID_ACL "
            Case 42 : strLeft = " LEFT JOIN USERS ON USERS.ID = TRANSPORTAUFTRAG.ID_USERS"
            Case 44 : strLeft = " LEFT JOIN USERS USERS_AND ON USERS_AND.ID = TRANSPORTAUFTRAG.ID_USERS_ANDERUNG"
            Case 46 : strLeft = " LEFT JOIN USERS USERS_STORNO ON USERS_STORNO.ID = TRANSPORTAUFTRAG.ID_USERS_STORNO"
            Case 50 : strLeft = " LEFT JOIN T_ZERT_ART T_ZERT_ART1 On T_ZERT_ART1.ID =  TRANSPORTAUFTRAG.ID_T_ZERT_ART1 "
            Case 52 : strLeft = " LEFT JOIN BEREITSMELDUNG On BEREITSMELDUNG.ID =  TRANSPORTAUFTRAG.ID_BEREITSMELDUNG "
            ' Needs the SUBTRANSPORT alias from id 80. The ON clause prefers the sub order's
            ' ID_ANLIEFERBESTAETIGUNG and falls back to the order's own value when there is no sub
            ' order or its value is NULL.
            Case 56 : pStrFrom = GetFrom(pTyp, 80, pStrFrom) : strLeft = " LEFT JOIN ANLIEFERBESTAETIGUNG ON ANLIEFERBESTAETIGUNG.ID = ISNULL(SUBTRANSPORT.ID_ANLIEFERBESTAETIGUNG, TRANSPORTAUFTRAG.ID_ANLIEFERBESTAETIGUNG) "
            Case 57 : strLeft = " LEFT JOIN USERS USERS_FREIGABE ON USERS_FREIGABE.ID = TRANSPORTAUFTRAG.ID_USERS_FREIGABE"
            ' Shared by ids 60–63; once any of them has added this join, the InStr check below
            ' keeps it from being added again.
            Case 60, 61, 62, 63 : strLeft = " LEFT JOIN GEO_POSITION  ON GEO_POSITION.ID = TRANSPORTAUFTRAG.ID_GEO_POSITION "
            Case 65, 66 : strLeft = " LEFT JOIN ADR ADR_ERSTELLER ON ADR_ERSTELLER.ID= TRANSPORTAUFTRAG.ID_ADR_ERSTELLER "
            Case 67, 68 : strLeft = " LEFT JOIN ADR ADR_FAHRER ON ADR_FAHRER.ID = TRANSPORTAUFTRAG.ID_ADR_FAHRER "
            Case 69, 70 : strLeft = " LEFT JOIN ADR ADR_FRACHTZAHLER ON ADR_FRACHTZAHLER.ID = TRANSPORTAUFTRAG.ID_ADR_FRACHTZAHLER "
            Case 71, 72 : strLeft = " LEFT JOIN ADR ADR_KUNDE ON ADR_KUNDE.ID = TRANSPORTAUFTRAG.ID_ADR_KUNDE "
            Case 74, 75 : strLeft = " LEFT JOIN ADR ADR_ABHOLADRESSE On ADR_ABHOLADRESSE.ID = TRANSPORTAUFTRAG.ID_ADR_ABHOLADRESSE "
            Case 76 : strLeft = " LEFT JOIN LIEFERSCHEIN On LIEFERSCHEIN.ID_TRANSPORTAUFTRAG = TRANSPORTAUFTRAG.ID "
            Case 77 : strLeft = " LEFT JOIN ACL TRANSPORTAUFTRAG_ACL_ORG ON TRANSPORTAUFTRAG_ACL_ORG.ID = TRANSPORTAUFTRAG.ID_ACL_ORG "
            ' SUBTRANSPORT is the order whose ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT points at
            ' the current order. It is used by id 56 and is not listed in ComboTypArr.
            Case 80 : strLeft = " LEFT JOIN TRANSPORTAUFTRAG SUBTRANSPORT ON SUBTRANSPORT.ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT= TRANSPORTAUFTRAG.ID "
            ' SUB_TO gives, for every order on either side of an original/sub link, the NUMMER of
            ' the original and of the sub; M unions the ids referenced as originals with the ids
            ' of the subs. Example: order A (NUMMER 100) has sub B (NUMMER 200, pointing at A).
            ' For A, O is NULL and S is B, so ORIG = O2.NUMMER = 100 and SUB = 200. For B, O is A,
            ' so ORIG = 100 and SUB = S2.NUMMER = 200. Orders with no link are not in M and get
            ' NULL.
            Case 81, 82 : strLeft = " LEFT JOIN  (SELECT TRANSPORTAUFTRAG.ID  " _
                                  & " ,TRANSPORTAUFTRAG_ORIG=  CASE WHEN O.ID IS NOT NULL THEN O.NUMMER WHEN S.ID IS NOT NULL THEN O2.NUMMER END " _
                                  & " ,TRANSPORTAUFTRAG_SUB=  CASE WHEN S.ID IS NOT NULL THEN S.NUMMER WHEN O.ID IS NOT NULL THEN S2.NUMMER END  " _
                                  & " FROM ( SELECT ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT ID" _
                                                & " from TRANSPORTAUFTRAG " _
                                                & " WHERE ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT IS NOT NULL " _
                                                & " UNION " _
                                                & " SELECT ID" _
                                                & " from TRANSPORTAUFTRAG " _
                                                & " WHERE ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT IS NOT NULL   " _
                                      & " ) M " _
                                  & " INNER JOIN TRANSPORTAUFTRAG ON TRANSPORTAUFTRAG.ID = M.ID " _
                                  & " LEFT JOIN TRANSPORTAUFTRAG O ON O.ID =   TRANSPORTAUFTRAG.ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT " _
                                  & " LEFT JOIN TRANSPORTAUFTRAG S ON S.ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT =  TRANSPORTAUFTRAG.ID " _
                                  & " LEFT JOIN TRANSPORTAUFTRAG O2 ON O2.ID =S.ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT " _
                                  & " LEFT JOIN TRANSPORTAUFTRAG S2 ON S2.ID_TRANSPORTAUFTRAG_ORIG_FUER_SUBFRACHT =O.ID " _
                                  & " ) SUB_TO ON SUB_TO.ID= TRANSPORTAUFTRAG.ID "
            Case 90 : strLeft = " LEFT JOIN VERTRAG_KOPF VERTRAG_KUNDE On VERTRAG_KUNDE.ID =  TRANSPORTAUFTRAG.ID_VERTRAG_KOPF_KUNDE "
            Case 91 : strLeft = " LEFT JOIN VERTRAG_KOPF VERTRAG_TRANSPORT On VERTRAG_TRANSPORT.ID =  TRANSPORTAUFTRAG.ID_VERTRAG_KOPF_TRANSPORT "
            Case 92, 93 : strLeft = " LEFT JOIN AUFTRAG_KOPF  On AUFTRAG_KOPF.ID =  TRANSPORTAUFTRAG.ID_AUFTRAG_KOPF "
            Case 94 : strLeft = " LEFT JOIN FHP_APP_KONFIG_KOPF ON FHP_APP_KONFIG_KOPF.ID = TRANSPORTAUFTRAG.ID_FHP_APP_KONFIG_KOPF "
            ' The model name sits behind FHP_APP_KONFIG_KOPF, so the join for id 94 is requested
            ' first.
            Case 95 : pStrFrom = GetFrom(pTyp, 94, pStrFrom) : strLeft = " LEFT JOIN MODELS MODELS_APP_KONFIG on MODELS_APP_KONFIG.ID = FHP_APP_KONFIG_KOPF.ID_MODELS "

            ' Ids 98 and 99 have no column of their own; they build the FHP_FILE to
            ' FHP_TRANSPORT_ORDER chain that the status-date ids 151–165 hang on.
            Case 98 : strLeft = " LEFT JOIN FHP_FILE ON FHP_FILE.ID_TRANSPORTAUFTRAG = TRANSPORTAUFTRAG.ID "
            Case 99 : pStrFrom = GetFrom(pTyp, 98, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER ON FHP_TRANSPORT_ORDER.ID_FHP_FILE = FHP_FILE.ID "


            ' OUTER APPLY keeps every order and exposes FHP_DATA.ID, the FHP_TRANSPORT_ORDER with
            ' the latest Status_Date among those whose FHP_FILE belongs to the order. TOP 1 limits
            ' this to one row per order, unlike the join for id 99. Orders without such a row get
            ' NULL, and the address joins below then find nothing.
            Case 100 : strLeft = " OUTER APPLY (SELECT TOP 1 FHP.ID " _
                                 & " FROM dbo.FHP_TRANSPORT_ORDER FHP  " _
                                 & " LEFT JOIN dbo.FHP_FILE FF ON FHP.ID_FHP_FILE = FF.ID " _
                                 & " WHERE FF.ID_TRANSPORTAUFTRAG = TRANSPORTAUFTRAG.ID " _
                                 & " ORDER BY FHP.Status_Date desc) FHP_DATA "

            ' Each of ids 101–112 joins FHP_ADDRESS to FHP_DATA under its own alias, filtered on
            ' one ID_T_FHP_ADRESS_TYP value equal to the id minus 100; for example, 101 uses type
            ' 1 and 112 uses type 12.
            Case 101 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_KUNDE ON FHP_DATA.ID = FHP_KUNDE.ID_FHP_TRANSPORT_ORDER AND FHP_KUNDE.ID_T_FHP_ADRESS_TYP = 1 "
            Case 102 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_EINKAUFER ON FHP_DATA.ID = FHP_EINKAUFER.ID_FHP_TRANSPORT_ORDER AND FHP_EINKAUFER.ID_T_FHP_ADRESS_TYP = 2 "
            Case 103 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERANT ON FHP_DATA.ID = FHP_LIEFERANT.ID_FHP_TRANSPORT_ORDER AND FHP_LIEFERANT.ID_T_FHP_ADRESS_TYP = 3 "
            Case 104 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_SUBLIEFERANT ON FHP_DATA.ID = FHP_SUBLIEFERANT.ID_FHP_TRANSPORT_ORDER AND FHP_SUBLIEFERANT.ID_T_FHP_ADRESS_TYP = 4 "
            Case 105 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_ERSTELLER ON FHP_DATA.ID = FHP_ERSTELLER.ID_FHP_TRANSPORT_ORDER AND FHP_ERSTELLER.ID_T_FHP_ADRESS_TYP = 5 "
            Case 106 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_TRANSPORTER ON FHP_DATA.ID = FHP_TRANSPORTER.ID_FHP_TRANSPORT_ORDER AND FHP_TRANSPORTER.ID_T_FHP_ADRESS_TYP = 6 "
            Case 107 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_FAHRER ON FHP_DATA.ID = FHP_FAHRER.ID_FHP_TRANSPORT_ORDER AND FHP_FAHRER.ID_T_FHP_ADRESS_TYP = 7 "
            Case 108 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_ABHOLUNG ON FHP_DATA.ID = FHP_ABHOLUNG.ID_FHP_TRANSPORT_ORDER AND FHP_ABHOLUNG.ID_T_FHP_ADRESS_TYP = 8 "
            Case 109 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_LOGISTIKKOORDINATOR ON FHP_DATA.ID = FHP_LOGISTIKKOORDINATOR.ID_FHP_TRANSPORT_ORDER AND FHP_LOGISTIKKOORDINATOR.ID_T_FHP_ADRESS_TYP = 9 "
            Case 110 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_ANSPRECHPARTNER ON FHP_DATA.ID = FHP_ANSPRECHPARTNER.ID_FHP_TRANSPORT_ORDER AND FHP_ANSPRECHPARTNER.ID_T_FHP_ADRESS_TYP = 10 "
            Case 111 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_FRACHTZAHLER ON FHP_DATA.ID = FHP_FRACHTZAHLER.ID_FHP_TRANSPORT_ORDER AND FHP_FRACHTZAHLER.ID_T_FHP_ADRESS_TYP = 11 "
            Case 112 : pStrFrom = GetFrom(pTyp, 100, pStrFrom) : strLeft = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERUNG ON FHP_DATA.ID = FHP_LIEFERUNG.ID_FHP_TRANSPORT_ORDER AND FHP_LIEFERUNG.ID_T_FHP_ADRESS_TYP = 12 "

            ' FHPn is the same FHP_TRANSPORT_ORDER row joined again by ID and kept only when its
            ' status equals n, so FHPn.Status_Date is NULL on rows with any other status. For id
            ' 151 + k, n = 10 × (k + 1); for example, 165 gives FHP150.
            Case 151 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP10 ON FHP_TRANSPORT_ORDER.ID = FHP10.ID AND FHP10.ID_T_FHP_STATUS=10 "
            Case 152 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP20 ON FHP_TRANSPORT_ORDER.ID = FHP20.ID AND FHP20.ID_T_FHP_STATUS=20 "
            Case 153 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP30 ON FHP_TRANSPORT_ORDER.ID = FHP30.ID AND FHP30.ID_T_FHP_STATUS=30 "
            Case 154 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP40 ON FHP_TRANSPORT_ORDER.ID = FHP40.ID AND FHP40.ID_T_FHP_STATUS=40 "
            Case 155 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP50 ON FHP_TRANSPORT_ORDER.ID = FHP50.ID AND FHP50.ID_T_FHP_STATUS=50 "
            Case 156 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP60 ON FHP_TRANSPORT_ORDER.ID = FHP60.ID AND FHP60.ID_T_FHP_STATUS=60 "
            Case 157 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP70 ON FHP_TRANSPORT_ORDER.ID = FHP70.ID AND FHP70.ID_T_FHP_STATUS=70 "
            Case 158 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP80 ON FHP_TRANSPORT_ORDER.ID = FHP80.ID AND FHP80.ID_T_FHP_STATUS=80 "
            Case 159 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP90 ON FHP_TRANSPORT_ORDER.ID = FHP90.ID AND FHP90.ID_T_FHP_STATUS=90 "
            Case 160 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP100 ON FHP_TRANSPORT_ORDER.ID = FHP100.ID AND FHP100.ID_T_FHP_STATUS=100 "
            Case 161 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP110 ON FHP_TRANSPORT_ORDER.ID = FHP110.ID AND FHP110.ID_T_FHP_STATUS=110 "
            Case 162 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP120 ON FHP_TRANSPORT_ORDER.ID = FHP120.ID AND FHP120.ID_T_FHP_STATUS=120 "
            Case 163 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP130 ON FHP_TRANSPORT_ORDER.ID = FHP130.ID AND FHP130.ID_T_FHP_STATUS=130 "
            Case 164 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP140 ON FHP_TRANSPORT_ORDER.ID = FHP140.ID AND FHP140.ID_T_FHP_STATUS=140 "
            Case 165 : pStrFrom = GetFrom(pTyp, 99, pStrFrom) : strLeft = " LEFT JOIN FHP_TRANSPORT_ORDER FHP150 ON FHP_TRANSPORT_ORDER.ID = FHP150.ID AND FHP150.ID_T_FHP_STATUS=150 "
        End Select
        ' When nothing has been built yet, the query starts from TRANSPORTAUFTRAG. The
        ' prerequisite calls above may already have replaced pStrFrom, which is passed ByVal, so
        ' the caller's own string stays unchanged.
        If pStrFrom = "" Then pStrFrom = pBasicTableByRef
        If isColumnInGroup Then
            ' InStr looks for the exact join text in what is already there, so two cases collapse
            ' into one join only if their strings are identical. For ids without a join, strLeft
            ' is empty; InStr then returns 1 for a non-empty pStrFrom, and nothing is appended.
            strFrom = " FROM " & pStrFrom & IIf(InStr(pStrFrom, strLeft) = 0, strLeft, "")
        Else
            ' The returned text is the prefix followed by at most one new join, with no leading
            ' FROM keyword.
            strFrom = pStrFrom & IIf(InStr(pStrFrom, strLeft) = 0, strLeft, "")
        End If
        Return strFrom
    End Function

End Class
