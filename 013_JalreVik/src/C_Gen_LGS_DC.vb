' Builds column definitions for a report or list generator over ANLIEFERBESTAETIGUNG records,
' keyed by numeric column ids. ComboTypArr fills the array of selectable columns, giving each id a
' caption and a group header. GetColumn turns an id into a SQL select expression and an optional
' display format. GetFrom appends the join that expression needs onto the FROM text built so far.
' An id therefore has to agree across all three methods: every table alias that GetColumn returns
' must be introduced by the join GetFrom adds for the same id, or must be the base table itself.
Imports WfpDAL.C_User
Imports System.Data.SqlClient
Imports WfpCommGl.C_Message

''' <summary>
''' Subclass of C_Gen that overloads ComboTypArr, GetColumn and GetFrom for the ANLIEFERBESTAETIGUNG
''' table, while reusing base helpers such as LoadGeneratorColString, Addlv and C_Gen.GetFrom.
''' </summary>
Public Class C_Gen_LGS_DC
    Inherits C_Gen
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fills pArrComboByRef with one Addlv call per selectable column. The integer passed to Addlv
    ''' is the same id that GetColumn and GetFrom switch on, so adding an entry here without a
    ''' matching case there yields an empty column expression.
    ''' </summary>
    Public Overloads Sub ComboTypArr(ByRef pArrComboByRef As String(,), pNodeTag As String)

        ' Group 1 is loaded with the single key 2426, and its caption (STR_ID) is the group header
        ' for every entry below except ids 101 to 112.
        Dim pArrStr1 As Dictionary(Of String, C_Gen.StringsColumn) = LoadGeneratorColString(pNodeTag, 1, "2426")
        ' Captions are read from this dictionary by key, so any key used below must appear in this
        ' comma list; if the returned dictionary lacks a key, the Dictionary indexer throws
        ' KeyNotFoundException.
        Dim pArrStr2 As Dictionary(Of String, C_Gen.StringsColumn) = LoadGeneratorColString(pNodeTag, 2, "60, 61, 62, 63, 90, 91,487, 495, 2211, 511,721,947,2198,2205,2199, 2142, 2192, 2193, 2194, 2191, 2195, 2196, 2197,2200, 2201, 2202, 2203, 2204, 2206, 2207, 2208, 2209, 2210, 2213, 2214, 2243, 2244, 2247, 2249, 2250, 2252, 2270,2454, 1874,1875,1845,1846,2630,2631,2427,2642,2644,2703,2643,2864")
        Dim STR_ID = pArrStr1("2426")
        ' A node tag of ANLIEFERBESTAETIGUNG_VORLAGE switches the list to its template variant,
        ' which changes the caption of id 2 and drops ids 46, 47, 52 to 59 and 101 to 112.
        Dim IsVorlage = pNodeTag = "ANLIEFERBESTAETIGUNG_VORLAGE"


        ' Id 1 gets a literal "ID" caption instead of a loaded one, and it is the only entry under
        ' STR_ID that passes False explicitly as the fifth argument.
        Call Addlv(pArrComboByRef, 1, New C_Gen.StringsColumn("ID"), STR_ID, False)
        ' Id 2 maps to ANLIEFERBESTAETIGUNG.NUMMER in both variants; only the caption differs,
        ' taking key 2864 for templates and 2270 otherwise.
        Call Addlv(pArrComboByRef, 2, If(IsVorlage, pArrStr2("2864"),
                                         pArrStr2("2270")), STR_ID)
        Call Addlv(pArrComboByRef, 3, pArrStr2("2193"), STR_ID)
        Call Addlv(pArrComboByRef, 4, pArrStr2("2206"), STR_ID)
        Call Addlv(pArrComboByRef, 5, pArrStr2("2207"), STR_ID)
        Call Addlv(pArrComboByRef, 6, pArrStr2("2201"), STR_ID)
        ' A two-element caption array pairs an address caption with caption 721. Each id built
        ' this way maps in GetColumn to that address's NUMMER column, for example id 7 to
        ' ADR_LIEFERANT.NUMMER. The single-caption sibling, id 6, maps to KURZBEZEICHNUNG.
        Call Addlv(pArrComboByRef, 7, New C_Gen.StringsColumn() {pArrStr2("2201"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 8, pArrStr2("2200"), STR_ID)
        Call Addlv(pArrComboByRef, 9, pArrStr2("2199"), STR_ID)
        Call Addlv(pArrComboByRef, 10, New C_Gen.StringsColumn() {pArrStr2("2199"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 11, pArrStr2("2205"), STR_ID)
        Call Addlv(pArrComboByRef, 12, New C_Gen.StringsColumn() {pArrStr2("2205"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 13, pArrStr2("2213"), STR_ID)
        Call Addlv(pArrComboByRef, 14, pArrStr2("511"), STR_ID)
        Call Addlv(pArrComboByRef, 15, pArrStr2("495"), STR_ID)
        Call Addlv(pArrComboByRef, 16, pArrStr2("2211"), STR_ID)
        Call Addlv(pArrComboByRef, 17, pArrStr2("487"), STR_ID)
        Call Addlv(pArrComboByRef, 18, pArrStr2("2249"), STR_ID)
        Call Addlv(pArrComboByRef, 19, pArrStr2("2194"), STR_ID)
        Call Addlv(pArrComboByRef, 20, pArrStr2("2250"), STR_ID)
        ' Ids 24 and 25 both use caption 2198 for ADR_KUNDE; 24, with the 721 pair, is its NUMMER
        ' and 25 is its KURZBEZEICHNUNG.
        Call Addlv(pArrComboByRef, 24, New C_Gen.StringsColumn() {pArrStr2("2198"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 25, pArrStr2("2198"), STR_ID)
        Call Addlv(pArrComboByRef, 26, pArrStr2("2202"), STR_ID)
        Call Addlv(pArrComboByRef, 27, New C_Gen.StringsColumn() {pArrStr2("2202"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 28, pArrStr2("2203"), STR_ID)
        Call Addlv(pArrComboByRef, 29, New C_Gen.StringsColumn() {pArrStr2("2203"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 30, pArrStr2("2204"), STR_ID)
        Call Addlv(pArrComboByRef, 32, pArrStr2("2195"), STR_ID)
        Call Addlv(pArrComboByRef, 35, pArrStr2("2214"), STR_ID)
        Call Addlv(pArrComboByRef, 37, pArrStr2("2209"), STR_ID)
        Call Addlv(pArrComboByRef, 40, pArrStr2("90"), STR_ID)
        Call Addlv(pArrComboByRef, 41, pArrStr2("947"), STR_ID)
        Call Addlv(pArrComboByRef, 42, pArrStr2("60"), STR_ID)
        Call Addlv(pArrComboByRef, 43, pArrStr2("62"), STR_ID)
        Call Addlv(pArrComboByRef, 44, pArrStr2("61"), STR_ID)
        Call Addlv(pArrComboByRef, 45, pArrStr2("63"), STR_ID)

        ' Ids 46 and 47 read USERS_STORNO and DATUM_STORNO, and they are offered only outside the
        ' template variant.
        If Not IsVorlage Then
            Call Addlv(pArrComboByRef, 46, pArrStr2("2630"), STR_ID)
            Call Addlv(pArrComboByRef, 47, pArrStr2("2631"), STR_ID)
        End If
        ' Id 48 is offered in both variants; it shares the ADR_LOGISTIKANSPRECHPARTNER join with
        ' id 30, whose caption 2204 it reuses with 721.
        Call Addlv(pArrComboByRef, 48, New C_Gen.StringsColumn() {pArrStr2("2204"), pArrStr2("721")}, STR_ID)

        ' Ids 52 to 59 cover BEREITSMELDUNG, the first TRANSPORTAUFTRAG, and the release and send
        ' columns; none of them is offered for templates.
        If Not IsVorlage Then

            Call Addlv(pArrComboByRef, 52, pArrStr2("2191"), STR_ID)
            Call Addlv(pArrComboByRef, 56, pArrStr2("2192"), STR_ID)
            Call Addlv(pArrComboByRef, 57, pArrStr2("2244"), STR_ID)
            Call Addlv(pArrComboByRef, 58, pArrStr2("2243"), STR_ID)
            Call Addlv(pArrComboByRef, 59, pArrStr2("2454"), STR_ID)
        End If


        Call Addlv(pArrComboByRef, 60, pArrStr2("91"), STR_ID)
        Call Addlv(pArrComboByRef, 61, pArrStr2("1874"), STR_ID)
        Call Addlv(pArrComboByRef, 62, pArrStr2("1875"), STR_ID)
        Call Addlv(pArrComboByRef, 63, pArrStr2("1845"), STR_ID)
        Call Addlv(pArrComboByRef, 64, pArrStr2("1846"), STR_ID)
        Call Addlv(pArrComboByRef, 65, New C_Gen.StringsColumn() {pArrStr2("2703"), pArrStr2("721")}, STR_ID)
        Call Addlv(pArrComboByRef, 66, pArrStr2("2703"), STR_ID)

        If Not IsVorlage Then
            ' Ids 101 to 112 reuse the captions of the ADR-based columns, for example 2198 as for
            ' id 25, but sit under the grUni_LogistikFHP header with True as the fifth argument.
            ' They read names from the newest delivery confirmation's FHP_ADDRESS rows instead of
            ' from ADR.
            Call Addlv(pArrComboByRef, 101, pArrStr2("2198"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 102, pArrStr2("2200"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 103, pArrStr2("2201"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 104, pArrStr2("2202"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 105, pArrStr2("2642"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 106, pArrStr2("2199"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 107, pArrStr2("2644"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 108, pArrStr2("2703"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 109, pArrStr2("2203"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 110, pArrStr2("2204"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 111, pArrStr2("2643"), grUni_LogistikFHP, True)
            Call Addlv(pArrComboByRef, 112, pArrStr2("2205"), grUni_LogistikFHP, True)
        End If

    End Sub

    ''' <summary>
    ''' Returns the SQL select expression for column id pId and sets pstrFormatByRef to a display
    ''' format when one applies. pstrAgregateByRef is only cleared here. pTyp, pAgregate and
    ''' pInGroupBy do not affect the result.
    ''' </summary>
    Public Overloads Function GetColumn(pTyp As String, pId As Integer, ByVal pAgregate As Boolean,
                                       pInGroupBy As Boolean,
                                       ByRef pstrFormatByRef As String,
                                       ByRef pstrAgregateByRef As String) As String


        ' Runs on every call, before any mapping is made.
        Call C_Gen.AllowAusgangRechData()

        ' Ids with no case below return an empty string and leave both ByRef outputs empty,
        ' because they are reset before the Select.
        GetColumn = ""

        pstrAgregateByRef = ""
        pstrFormatByRef = ""

        ' Example: pId = 4 returns ANLIEFERBESTAETIGUNG.DATUM_VON with format dd.MM.yyyy and needs
        ' no join. pId = 6 returns ADR_LIEFERANT.KURZBEZEICHNUNG, which only resolves once GetFrom
        ' has added the ADR_LIEFERANT alias.
        Select Case pId
            Case 1
                ' The numeric format "0" is set only for the ID column; text columns keep an empty
                ' format.
                GetColumn = "ANLIEFERBESTAETIGUNG.ID"
                pstrFormatByRef = "0"
            Case 2
                GetColumn = "ANLIEFERBESTAETIGUNG.NUMMER"
            Case 3
                GetColumn = "ANLIEFERBESTAETIGUNG.NUMMER_EXTERN"
            Case 4
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM_VON"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 5
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM_BIS"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 6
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
                GetColumn = "ANLIEFERBESTAETIGUNG.MENGE"
                pstrFormatByRef = "0.00"
            Case 14
                GetColumn = "T_ME.KURZ"
            Case 15
                GetColumn = "T_GKL.KURZ"
            Case 16
                GetColumn = "T_HOLZSORTE.KURZ"
            Case 17
                GetColumn = "T_HOLZART.KURZ"
            Case 18
                ' AN_STATUS is the derived table that GetFrom builds for ids 18 and 20. STATUS_GER
                ' and ST_DAT are the column aliases defined inside it, so renaming them there
                ' breaks these two cases.
                GetColumn = "AN_STATUS.STATUS_GER"
            Case 19
                GetColumn = "VERTRAG_KOPF.NUMMER"
            Case 20
                GetColumn = "AN_STATUS.ST_DAT"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case Is = 22
                GetColumn = "T_TRANSPORTMITTEL.LANG"
            Case 24
                GetColumn = "ADR_KUNDE.NUMMER"
            Case 25
                GetColumn = "ADR_KUNDE.KURZBEZEICHNUNG"
            Case 26
                GetColumn = "ADR_SUBLIEFERANT.KURZBEZEICHNUNG"
            Case 27
                GetColumn = "ADR_SUBLIEFERANT.NUMMER"
            Case 28
                GetColumn = "ADR_LOGISTIKKOORDINATOR.KURZBEZEICHNUNG"
            Case 29
                GetColumn = "ADR_LOGISTIKKOORDINATOR.NUMMER"
            Case 30
                GetColumn = "ADR_LOGISTIKANSPRECHPARTNER.KURZBEZEICHNUNG"
            Case 32
                GetColumn = "T_LIEFERART.KURZ"
            Case Is = 35
                GetColumn = "ANLIEFERBESTAETIGUNG.BEMERKUNG"
            Case 37
                GetColumn = "T_TRANSPORTMITTEL.KURZ"
            Case Is = 40
                GetColumn = "ACL.KURZ"
            Case Is = 41
                GetColumn = "ACL.LANG"
            Case 42
                GetColumn = "USERS.KURZ"
            Case 43
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 44
                GetColumn = "USERS_AND.KURZ"
            Case 45
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM_ANDERUNG"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 46
                GetColumn = "USERS_STORNO.KURZ"
            Case 47
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM_STORNO"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 48
                GetColumn = "ADR_LOGISTIKANSPRECHPARTNER.NUMMER"
            Case 52
                GetColumn = "BEREITSMELDUNG.NUMMER"
            Case 56
                ' TA is the single TRANSPORTAUFTRAG row that GetFrom picks for id 56.
                GetColumn = "TA.NUMMER"
            Case 57
                GetColumn = "USERS_FREIGABE.KURZ"
            Case 58
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM_FREIGABE"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 59
                GetColumn = "ANLIEFERBESTAETIGUNG.DATUM_SENDEN"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"
            Case 60
                GetColumn = "ANLIEFERBESTAETIGUNG_ACL_ORG.KURZ"
            Case 61
                ' Ids 61 to 64 pass GEO_POSITION.GEO to database functions, which requires the
                ' GEO_POSITION join that GetFrom adds for these ids.
                GetColumn = "dbo.GetCoordinate_Y(GEO_POSITION.GEO)"
                pstrFormatByRef = "0f"
            Case 62
                GetColumn = "dbo.GetCoordinate_X(GEO_POSITION.GEO)"
                pstrFormatByRef = "0f"
            Case 63
                GetColumn = "dbo.GetCoordinate_Y_DMS(GEO_POSITION.GEO)"
            Case 64
                GetColumn = "dbo.GetCoordinate_X_DMS(GEO_POSITION.GEO)"
            Case 65
                GetColumn = "ADR_ABHOLADRESSE.NUMMER"
            Case 66
                GetColumn = "ADR_ABHOLADRESSE.KURZBEZEICHNUNG"
            Case 101
                ' The name falls back to first name plus surname when Addressname is NULL.
                ' Example: Addressname NULL, FirstName 'X', Surname NULL gives 'X '. If all three
                ' are NULL, the result is a single space rather than NULL.
                GetColumn = "ISNULL(FHP_KUNDE.Addressname, ISNULL(FHP_KUNDE.FirstName,'') + ' ' + ISNULL(FHP_KUNDE.Surname,''))  "
            Case 102
                GetColumn = "ISNULL(FHP_EINKAUFER.Addressname, ISNULL(FHP_EINKAUFER.FirstName,'') + ' ' + ISNULL(FHP_EINKAUFER.Surname,''))  "
            Case 103
                GetColumn = "ISNULL(FHP_LIEFERANT.Addressname, ISNULL(FHP_LIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_LIEFERANT.Surname,''))"
            Case 104
                GetColumn = "ISNULL(FHP_SUBLIEFERANT.Addressname, ISNULL(FHP_SUBLIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_SUBLIEFERANT.Surname,''))"
            Case 105
                GetColumn = "ISNULL(FHP_ERSTELLER.Addressname, ISNULL(FHP_ERSTELLER.FirstName,'') + ' ' + ISNULL(FHP_ERSTELLER.Surname,''))"
            Case 106
                GetColumn = "ISNULL(FHP_TRANSPORTER.Addressname, ISNULL(FHP_TRANSPORTER.FirstName,'') + ' ' + ISNULL(FHP_TRANSPORTER.Surname,''))"
            Case 107
                GetColumn = "ISNULL(FHP_FAHRER.Addressname, ISNULL(FHP_FAHRER.FirstName,'') + ' ' + ISNULL(FHP_FAHRER.Surname,''))"
            Case 108
                GetColumn = "ISNULL(FHP_ABHOLUNG.Addressname, ISNULL(FHP_ABHOLUNG.FirstName,'') + ' ' + ISNULL(FHP_ABHOLUNG.Surname,''))"
            Case 109
                GetColumn = "ISNULL(FHP_LOGISTIKKOORDINATOR.Addressname, ISNULL(FHP_LOGISTIKKOORDINATOR.FirstName,'') + ' ' + ISNULL(FHP_LOGISTIKKOORDINATOR.Surname,''))"
            Case 110
                GetColumn = "ISNULL(FHP_ANSPRECHPARTNER.Addressname, ISNULL(FHP_ANSPRECHPARTNER.FirstName,'') + ' ' + ISNULL(FHP_ANSPRECHPARTNER.Surname,''))"
            Case 111
                GetColumn = "ISNULL(FHP_FRACHTZAHLER.Addressname, ISNULL(FHP_FRACHTZAHLER.FirstName,'') + ' ' + ISNULL(FHP_FRACHTZAHLER.Surname,''))"
            Case 112
                GetColumn = "ISNULL(FHP_LIEFERUNG.Addressname, ISNULL(FHP_LIEFERUNG.FirstName,'') + ' ' + ISNULL(FHP_LIEFERUNG.Surname,''))"
        End Select

    End Function

    ''' <summary>
    ''' Returns pStrFrom with the join for column id pId appended, unless that exact join text is
    ''' already present. pBasicTableByRef is always set to the base table name.
    ''' </summary>
    Public Overloads Function GetFrom(pTyp As String, pId As Integer,
                                     pStrFrom As String,
                                     ByRef pBasicTableByRef As String) As String
        Dim pstrJoin As String = ""

        ' Set before the Select, so callers get the base table name for every id, including ids
        ' that add no join.
        pBasicTableByRef = "ANLIEFERBESTAETIGUNG"
        ' This local is never assigned, so it stays False and the Else branch below builds the
        ' result; the returned text carries no FROM keyword.
        Dim pSameAsBeforeByRef As Boolean

        Select Case pId

            Case 6, 7 '      "ADR_LIEFERANT.KURZBEZEICHNUNG"
                ' Ids 6 and 7 produce identical join text, so selecting both columns leaves just
                ' one ADR_LIEFERANT join after the InStr check below.
                pstrJoin = " LEFT JOIN ADR ADR_LIEFERANT On ADR_LIEFERANT.ID = ANLIEFERBESTAETIGUNG.ID_ADR_LIEFERANT "
            Case 8
                pstrJoin = " LEFT JOIN ADR ADR_EINKAUFER ON ADR_EINKAUFER.ID = ANLIEFERBESTAETIGUNG.ID_ADR_EINKAUFER "
            Case 9, 10
                pstrJoin = " LEFT JOIN ADR ADR_TRANSPORTER On ADR_TRANSPORTER.ID = ANLIEFERBESTAETIGUNG.ID_ADR_TRANSPORTER "
            Case 11, 12
                pstrJoin = " LEFT JOIN ADR ADR_LIEFERUNG On ADR_LIEFERUNG.ID = ANLIEFERBESTAETIGUNG.ID_ADR_LIEFERUNG "
            Case 14
                pstrJoin = " LEFT JOIN T_ME On T_ME.ID =  ANLIEFERBESTAETIGUNG.ID_T_ME "
            Case 15
                pstrJoin = " LEFT JOIN T_GKL On T_GKL.ID =  ANLIEFERBESTAETIGUNG.ID_T_GKL "
            Case 16
                pstrJoin = " LEFT JOIN T_HOLZSORTE On T_HOLZSORTE.ID =  ANLIEFERBESTAETIGUNG.ID_T_HOLZSORTE "
            Case 17
                pstrJoin = " LEFT JOIN T_HOLZART On T_HOLZART.ID =  ANLIEFERBESTAETIGUNG.ID_T_HOLZART "
            Case 18, 20
                ' AN_STATUS holds one status row per record. The inner LAST_STATUS finds the
                ' latest Status_Date among confirmations whose status id is not 40, and joining
                ' back on that date gives the status text. Because of the INNER JOINs, records
                ' with no qualifying confirmation are absent, and the outer LEFT JOIN then gives
                ' NULL for them.
                pstrJoin = " LEFT JOIN (  SELECT ANLIEFERBESTAETIGUNG.ID ,LAST_STATUS.DATUM " _
                         & "AS ST_DAT, " _
                         & "T_FHP_STATUS.LANG  STATUS_GER " _
                         & "FROM ANLIEFERBESTAETIGUNG LEFT JOIN FHP_FILE FF_STATUS ON FF_STATUS.ID_ANLIEFERBESTAETIGUNG = ANLIEFERBESTAETIGUNG.ID LEFT JOIN FHP_DELIVERY_CONFIRMATION FDC_STATUS ON FDC_STATUS.ID_FHP_FILE = FF_STATUS.ID INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = FDC_STATUS.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40 " _
                    & " INNER JOIN( SELECT ANLIEFERBESTAETIGUNG.ID ,MAX( D.Status_Date) AS DATUM FROM ANLIEFERBESTAETIGUNG LEFT JOIN FHP_FILE F ON F.ID_ANLIEFERBESTAETIGUNG = ANLIEFERBESTAETIGUNG.ID LEFT JOIN FHP_DELIVERY_CONFIRMATION D ON D.ID_FHP_FILE = F.ID INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = D.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40 GROUP BY ANLIEFERBESTAETIGUNG.ID) LAST_STATUS ON LAST_STATUS.ID = ANLIEFERBESTAETIGUNG.ID AND LAST_STATUS.DATUM = FDC_STATUS.Status_Date )  AN_STATUS On AN_STATUS.ID = ANLIEFERBESTAETIGUNG.ID"
            Case 19
                pstrJoin = " LEFT JOIN VERTRAG_KOPF On VERTRAG_KOPF.ID =  ANLIEFERBESTAETIGUNG.ID_VERTRAG_KOPF "
            Case 22
                pstrJoin = " LEFT JOIN T_TRANSPORTMITTEL On T_TRANSPORTMITTEL.ID =  ANLIEFERBESTAETIGUNG.ID_T_TRANSPORTMITTEL "
            Case 24, 25
                pstrJoin = " LEFT JOIN ADR ADR_KUNDE On ADR_KUNDE.ID = ANLIEFERBESTAETIGUNG.ID_ADR_KUNDE "
            Case 26, 27
                pstrJoin = " LEFT JOIN ADR ADR_SUBLIEFERANT On ADR_SUBLIEFERANT.ID = ANLIEFERBESTAETIGUNG.ID_ADR_SUBLIEFERANT "
            Case 28, 29
                pstrJoin = " LEFT JOIN ADR ADR_LOGISTIKKOORDINATOR On ADR_LOGISTIKKOORDINATOR.ID = ANLIEFERBESTAETIGUNG.ID_ADR_LOGISTIKKOORDINATOR "
            Case 30, 48
                pstrJoin = " LEFT JOIN ADR ADR_LOGISTIKANSPRECHPARTNER On ADR_LOGISTIKANSPRECHPARTNER.ID = ANLIEFERBESTAETIGUNG.ID_ADR_LOGISTIKANSPRECHPARTNER "
            Case 32
                ' T_LIEFERART is reached through VERTRAG_KOPF.ID_T_LIEFERART, so pstrFrom first
                ' passes through C_Gen.GetFrom with id 19, the id whose join here brings in
                ' VERTRAG_KOPF.
                pstrFrom = C_Gen.GetFrom(pTyp, 19, pstrFrom)
                pstrJoin = " LEFT JOIN T_LIEFERART  On T_LIEFERART.ID =  VERTRAG_KOPF.ID_T_LIEFERART "
            Case 37
                pstrJoin = " LEFT JOIN T_TRANSPORTMITTEL  On T_TRANSPORTMITTEL.ID =  ANLIEFERBESTAETIGUNG.ID_T_TRANSPORTMITTEL "
            Case 40, 41
                pstrJoin = " LEFT JOIN ACL ON ACL.ID = ANLIEFERBESTAETIGUNG.ID_ACL "
            Case 42
                pstrJoin = " LEFT JOIN USERS ON USERS.ID = ANLIEFERBESTAETIGUNG.ID_USERS"
            Case 44
                pstrJoin = " LEFT JOIN USERS USERS_AND ON USERS_AND.ID = ANLIEFERBESTAETIGUNG.ID_USERS_ANDERUNG"
            Case 46
                pstrJoin = " LEFT JOIN USERS USERS_STORNO ON USERS_STORNO.ID = ANLIEFERBESTAETIGUNG.ID_USERS_STORNO"
            Case 52
                pstrJoin = " LEFT JOIN BEREITSMELDUNG On BEREITSMELDUNG.ID =  ANLIEFERBESTAETIGUNG.ID_BEREITSMELDUNG "
            Case 56
                ' TA0 keeps only the smallest TRANSPORTAUFTRAG ID per record. Joining TA on that
                ' ID adds at most one row per record instead of one per transport order.
                pstrJoin = " LEFT JOIN (SELECT ID_ANLIEFERBESTAETIGUNG,MIN(ID) ID FROM TRANSPORTAUFTRAG GROUP BY ID_ANLIEFERBESTAETIGUNG) TA0 ON TA0.ID_ANLIEFERBESTAETIGUNG = ANLIEFERBESTAETIGUNG.ID LEFT JOIN TRANSPORTAUFTRAG TA On TA.ID = TA0.ID"
            Case 57
                pstrJoin = " LEFT JOIN USERS USERS_FREIGABE ON USERS_FREIGABE.ID = ANLIEFERBESTAETIGUNG.ID_USERS_FREIGABE"
            Case 60
                pstrJoin = " LEFT JOIN ACL ANLIEFERBESTAETIGUNG_ACL_ORG ON ANLIEFERBESTAETIGUNG_ACL_ORG.ID = ANLIEFERBESTAETIGUNG.ID_ACL_ORG "
            Case 61, 62, 63, 64
                pstrJoin = " LEFT JOIN GEO_POSITION  ON GEO_POSITION.ID = ANLIEFERBESTAETIGUNG.ID_GEO_POSITION "
            Case 65, 66
                pstrJoin = " LEFT JOIN ADR ADR_ABHOLADRESSE On ADR_ABHOLADRESSE.ID = ANLIEFERBESTAETIGUNG.ID_ADR_ABHOLADRESSE "
            Case 100
                ' FHP_DATA is the ID of the delivery confirmation with the latest Status_Date for
                ' this record, or NULL if there is none, since OUTER APPLY keeps records with no
                ' match. Ids 101 to 112 join against it.
                pstrJoin = " OUTER APPLY (SELECT TOP 1 FHP.ID " _
                       & " FROM dbo.FHP_DELIVERY_CONFIRMATION FHP " _
                       & "  LEFT JOIN dbo.FHP_FILE FF ON FHP.ID_FHP_FILE = FF.ID " _
                       & " WHERE FF.ID_ANLIEFERBESTAETIGUNG = ANLIEFERBESTAETIGUNG.ID " _
                       & " ORDER BY FHP.Status_Date desc) FHP_DATA "
            Case 101
                ' Each FHP id first passes pstrFrom through C_Gen.GetFrom with id 100 so that
                ' FHP_DATA is present, then joins FHP_ADDRESS filtered by one address type. The
                ' type number is pId minus 100, for example 105 gives ID_T_FHP_ADRESS_TYP = 5.
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_KUNDE ON FHP_DATA.ID = FHP_KUNDE.ID_FHP_DELIVERY_CONFIRMATION AND FHP_KUNDE.ID_T_FHP_ADRESS_TYP = 1 "
            Case 102
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_EINKAUFER ON FHP_DATA.ID = FHP_EINKAUFER.ID_FHP_DELIVERY_CONFIRMATION AND FHP_EINKAUFER.ID_T_FHP_ADRESS_TYP = 2 "
            Case 103
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERANT ON FHP_DATA.ID = FHP_LIEFERANT.ID_FHP_DELIVERY_CONFIRMATION AND FHP_LIEFERANT.ID_T_FHP_ADRESS_TYP = 3 "
            Case 104
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_SUBLIEFERANT ON FHP_DATA.ID = FHP_SUBLIEFERANT.ID_FHP_DELIVERY_CONFIRMATION AND FHP_SUBLIEFERANT.ID_T_FHP_ADRESS_TYP = 4 "
            Case 105
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_ERSTELLER ON FHP_DATA.ID = FHP_ERSTELLER.ID_FHP_DELIVERY_CONFIRMATION AND FHP_ERSTELLER.ID_T_FHP_ADRESS_TYP = 5 "
            Case 106
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_TRANSPORTER ON FHP_DATA.ID = FHP_TRANSPORTER.ID_FHP_DELIVERY_CONFIRMATION AND FHP_TRANSPORTER.ID_T_FHP_ADRESS_TYP = 6 "
            Case 107
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_FAHRER ON FHP_DATA.ID = FHP_FAHRER.ID_FHP_DELIVERY_CONFIRMATION AND FHP_FAHRER.ID_T_FHP_ADRESS_TYP = 7 "
            Case 108
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_ABHOLUNG ON FHP_DATA.ID = FHP_ABHOLUNG.ID_FHP_DELIVERY_CONFIRMATION AND FHP_ABHOLUNG.ID_T_FHP_ADRESS_TYP = 8 "
            Case 109
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_LOGISTIKKOORDINATOR ON FHP_DATA.ID = FHP_LOGISTIKKOORDINATOR.ID_FHP_DELIVERY_CONFIRMATION AND FHP_LOGISTIKKOORDINATOR.ID_T_FHP_ADRESS_TYP = 9 "
            Case 110
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_ANSPRECHPARTNER ON FHP_DATA.ID = FHP_ANSPRECHPARTNER.ID_FHP_DELIVERY_CONFIRMATION AND FHP_ANSPRECHPARTNER.ID_T_FHP_ADRESS_TYP = 10 "
            Case 111
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_FRACHTZAHLER ON FHP_DATA.ID = FHP_FRACHTZAHLER.ID_FHP_DELIVERY_CONFIRMATION AND FHP_FRACHTZAHLER.ID_T_FHP_ADRESS_TYP = 11 "
            Case 112
                pstrFrom = C_Gen.GetFrom(pTyp, 100, pstrFrom)
                pstrJoin = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERUNG ON FHP_DATA.ID = FHP_LIEFERUNG.ID_FHP_DELIVERY_CONFIRMATION AND FHP_LIEFERUNG.ID_T_FHP_ADRESS_TYP = 12 "
        End Select

        ' An empty FROM text starts from the bare base table, so the first join is appended
        ' directly after ANLIEFERBESTAETIGUNG.
        If pStrFrom = "" Then pStrFrom = pBasicTableByRef
        If pSameAsBeforeByRef Then
            GetFrom = " FROM " & pStrFrom & IIf(InStr(pStrFrom, pstrJoin) = 0, pstrJoin, "")
        Else
            ' The duplicate check is a plain substring match on the exact join text. Example:
            ' pStrFrom "ANLIEFERBESTAETIGUNG" with id 6 gains the ADR_LIEFERANT join; a later call
            ' with id 7 finds that text and adds nothing. For ids without a case, pstrJoin is
            ' empty and pStrFrom is returned unchanged.
            GetFrom = pStrFrom & IIf(InStr(pStrFrom, pstrJoin) = 0, pstrJoin, "")
        End If

    End Function
End Class
