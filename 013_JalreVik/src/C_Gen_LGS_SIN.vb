' Builds the column catalogue for a generator over BEREITSMELDUNG rows and turns a chosen column
' ID into SQL. ComboTypArr registers each selectable ID with its captions and group in the
' caller's array. For the same ID, GetColumn returns the SELECT expression and display format, and
' GetFrom returns the FROM text with the join that expression needs. The three methods are linked
' only by these numeric IDs, so an ID added in one must be handled in the others. GetFrom takes
' the FROM text built so far and appends to it, so the joins for a query build up as it is called
' once per selected column.
Imports WfpCommGl.Zw_GlFn
Imports LanreTo.C_NG_Comm

Public Class C_Gen_LGS_SIN
    Inherits C_Gen

    ''' <summary>
    ''' Fills pArrComboByRef with one Addlv entry per selectable column ID, using captions looked up
    ''' in two string dictionaries. The calls do not follow ID order. pNodeTag selects the string
    ''' set and, for BER_MEL_VORLAGE, leaves out several IDs.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef As String(,), ByVal pNodeTag As String)
        ' Loads only key 2418, which is the group caption for every ID below 101.
        Dim lt_StringsColumnZw As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 1, "2418")
        ' Every key read from lt_StringsColumn below must be in this list, because indexing a
        ' Dictionary with a missing key throws KeyNotFoundException. Add a key here before using
        ' it in a new Addlv call.
        Dim lt_StringsColumn As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2, " 60, 61, 62, 63, 90,91, 487, 495, 511, 721, 791, 947, 2198,2142, 2191, 2194, 2195, 2196, 2197, 2199, 2200, 2201, 2202, 2203, 2204, 2208, 2209, 2211, 2213, 2214, 2228, 2229, 2230, 2231, 2232, 2234, 2235, 2243, 2244, 2246, 2247, 2248, 2249, 2250, 2251, 2252, 1874,1875,1845,1846,2630,2631,2233,2454,2669,2427,2642,2644,2703,2205,2643,2864,3358,3364,3365,3359,3360")

        Dim objStringsColumn As StringsColumn
        Dim lt_Spa As Boolean

        objStringsColumn = lt_StringsColumnZw("2418")
        ' When true (node tag BER_MEL_VORLAGE), ID 2 gets caption 2864 instead of 2191, and IDs
        ' 54, 56, 57 and the whole 101 to 112 block are left out.
        lt_Spa = pNodeTag = "BER_MEL_VORLAGE"

        ' ID 1 uses a literal caption rather than a looked-up string. GetColumn maps it to
        ' BEREITSMELDUNG.ID with format 0.
        Addlv(pArrComboByRef, 1, New StringsColumn("ID"), objStringsColumn, False)
        ' This is the only caption that changes with lt_Spa instead of being dropped. Both 2864
        ' and 2191 are in the loaded list, so either branch finds its entry.
        Addlv(pArrComboByRef, 2, If(lt_Spa, lt_StringsColumn("2864"), lt_StringsColumn("2191")), objStringsColumn, False)

        Addlv(pArrComboByRef, 40, lt_StringsColumn("90"), objStringsColumn, False)
        Addlv(pArrComboByRef, 41, lt_StringsColumn("947"), objStringsColumn, False)

        Addlv(pArrComboByRef, 42, lt_StringsColumn("60"), objStringsColumn, False)
        Addlv(pArrComboByRef, 43, lt_StringsColumn("62"), objStringsColumn, False)
        Addlv(pArrComboByRef, 44, lt_StringsColumn("61"), objStringsColumn, False)
        Addlv(pArrComboByRef, 45, lt_StringsColumn("63"), objStringsColumn, False)

        Addlv(pArrComboByRef, 46, lt_StringsColumn("2630"), objStringsColumn, False)
        Addlv(pArrComboByRef, 47, lt_StringsColumn("2631"), objStringsColumn, False)

        Addlv(pArrComboByRef, 3, lt_StringsColumn("2228"), objStringsColumn, False)
        Addlv(pArrComboByRef, 4, lt_StringsColumn("2248"), objStringsColumn, False)

        Addlv(pArrComboByRef, 5, lt_StringsColumn("2229"), objStringsColumn, False)
        Addlv(pArrComboByRef, 6, lt_StringsColumn("2230"), objStringsColumn, False)

        Addlv(pArrComboByRef, 32, lt_StringsColumn("2195"), objStringsColumn, False)
        Addlv(pArrComboByRef, 33, lt_StringsColumn("2194"), objStringsColumn, False)

        Addlv(pArrComboByRef, 34, lt_StringsColumn("2231"), objStringsColumn, False)

        Addlv(pArrComboByRef, 7, lt_StringsColumn("2201"), objStringsColumn, False)
        ' A two-caption array pairs a party's name caption with caption 721. In GetColumn these
        ' IDs (8, 27, 11, 29, 48, 13, 58, 60) return the party's NUMMER column, while the
        ' single-caption partner returns KURZBEZEICHNUNG.
        Addlv(pArrComboByRef, 8, New StringsColumn() {lt_StringsColumn("2201"), lt_StringsColumn("721")}, objStringsColumn, False)

        Addlv(pArrComboByRef, 26, lt_StringsColumn("2202"), objStringsColumn, False)
        Addlv(pArrComboByRef, 27, New StringsColumn() {lt_StringsColumn("2202"), lt_StringsColumn("721")}, objStringsColumn, False)

        Addlv(pArrComboByRef, 9, lt_StringsColumn("2200"), objStringsColumn, False)
        Addlv(pArrComboByRef, 10, lt_StringsColumn("2232"), objStringsColumn, False)
        Addlv(pArrComboByRef, 11, New StringsColumn() {lt_StringsColumn("2232"), lt_StringsColumn("721")}, objStringsColumn, False)

        Addlv(pArrComboByRef, 28, lt_StringsColumn("2203"), objStringsColumn, False)
        Addlv(pArrComboByRef, 29, New StringsColumn() {lt_StringsColumn("2203"), lt_StringsColumn("721")}, objStringsColumn, False)
        Addlv(pArrComboByRef, 30, lt_StringsColumn("2204"), objStringsColumn, False)
        Addlv(pArrComboByRef, 48, New StringsColumn() {lt_StringsColumn("2204"), lt_StringsColumn("721")}, objStringsColumn, False)

        Addlv(pArrComboByRef, 12, lt_StringsColumn("2247"), objStringsColumn, False)
        Addlv(pArrComboByRef, 13, New StringsColumn() {lt_StringsColumn("2247"), lt_StringsColumn("721")}, objStringsColumn, False)
        Addlv(pArrComboByRef, 14, lt_StringsColumn("2233"), objStringsColumn, False)

        Addlv(pArrComboByRef, 20, lt_StringsColumn("2251"), objStringsColumn, False)

        Addlv(pArrComboByRef, 15, lt_StringsColumn("511"), objStringsColumn, False)

        Addlv(pArrComboByRef, 16, lt_StringsColumn("2211"), objStringsColumn, False)

        Addlv(pArrComboByRef, 17, lt_StringsColumn("487"), objStringsColumn, False)
        Addlv(pArrComboByRef, 49, lt_StringsColumn("495"), objStringsColumn, False)

        Addlv(pArrComboByRef, 18, lt_StringsColumn("2243"), objStringsColumn, False)
        Addlv(pArrComboByRef, 19, lt_StringsColumn("2244"), objStringsColumn, False)

        Addlv(pArrComboByRef, 21, lt_StringsColumn("2249"), objStringsColumn, False)
        Addlv(pArrComboByRef, 22, lt_StringsColumn("2250"), objStringsColumn, False)
        Addlv(pArrComboByRef, 23, lt_StringsColumn("2196"), objStringsColumn, False)
        Addlv(pArrComboByRef, 24, lt_StringsColumn("2252"), objStringsColumn, False)
        Addlv(pArrComboByRef, 25, lt_StringsColumn("2197"), objStringsColumn, False)
        Addlv(pArrComboByRef, 31, lt_StringsColumn("2142"), objStringsColumn, False)
        Addlv(pArrComboByRef, 35, lt_StringsColumn("2214"), objStringsColumn, False)

        Addlv(pArrComboByRef, 36, lt_StringsColumn("2208"), objStringsColumn, False)
        Addlv(pArrComboByRef, 37, lt_StringsColumn("2209"), objStringsColumn, False)
        Addlv(pArrComboByRef, 38, lt_StringsColumn("2234"), objStringsColumn, False)
        Addlv(pArrComboByRef, 39, lt_StringsColumn("2235"), objStringsColumn, False)

        Addlv(pArrComboByRef, 50, lt_StringsColumn("1874"), objStringsColumn, False)
        Addlv(pArrComboByRef, 51, lt_StringsColumn("1875"), objStringsColumn, False)

        Addlv(pArrComboByRef, 52, lt_StringsColumn("1845"), objStringsColumn, False)
        Addlv(pArrComboByRef, 53, lt_StringsColumn("1846"), objStringsColumn, False)


        ' IDs 54, 56 and 57 are skipped for BER_MEL_VORLAGE, but GetColumn and GetFrom still
        ' resolve them if they are passed in.
        If Not lt_Spa Then Addlv(pArrComboByRef, 54, lt_StringsColumn("2454"), objStringsColumn, False)



        Addlv(pArrComboByRef, 55, lt_StringsColumn("91"), objStringsColumn, False)
        If Not lt_Spa Then
            Addlv(pArrComboByRef, 56, lt_StringsColumn("2246"), objStringsColumn, False)
            Addlv(pArrComboByRef, 57, lt_StringsColumn("2669"), objStringsColumn, False)
        End If

        Addlv(pArrComboByRef, 58, New StringsColumn() {lt_StringsColumn("2198"), lt_StringsColumn("721")}, objStringsColumn, False)
        ' Caption 2198 is reused by ID 101 in the FHP block, as are 2200 to 2204 and 2703. The
        ' same label can therefore appear once in each group.
        Addlv(pArrComboByRef, 59, lt_StringsColumn("2198"), objStringsColumn, False)

        Addlv(pArrComboByRef, 60, New StringsColumn() {lt_StringsColumn("2703"), lt_StringsColumn("721")}, objStringsColumn, False)
        Addlv(pArrComboByRef, 61, lt_StringsColumn("2703"), objStringsColumn, False)

        Addlv(pArrComboByRef, 62, lt_StringsColumn("3364"), objStringsColumn, False)
        Addlv(pArrComboByRef, 63, lt_StringsColumn("3365"), objStringsColumn, False)
        Addlv(pArrComboByRef, 64, lt_StringsColumn("3358"), objStringsColumn, False)
        Addlv(pArrComboByRef, 65, lt_StringsColumn("3359"), objStringsColumn, False)
        Addlv(pArrComboByRef, 66, lt_StringsColumn("3360"), objStringsColumn, False)

        ' IDs 101 to 112 go into group grUni_LogistikFHP with the last argument True. GetColumn
        ' and GetFrom resolve each one to an address name taken from the newest FHP supply
        ' information note.
        If Not lt_Spa Then
            'File
            Addlv(pArrComboByRef, 101, lt_StringsColumn("2198"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 102, lt_StringsColumn("2200"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 103, lt_StringsColumn("2201"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 104, lt_StringsColumn("2202"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 105, lt_StringsColumn("2642"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 106, lt_StringsColumn("2199"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 107, lt_StringsColumn("2644"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 108, lt_StringsColumn("2703"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 109, lt_StringsColumn("2203"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 110, lt_StringsColumn("2204"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 111, lt_StringsColumn("2643"), grUni_LogistikFHP, True)
            Addlv(pArrComboByRef, 112, lt_StringsColumn("2205"), grUni_LogistikFHP, True)
        End If

    End Sub
    ''' <summary>
    ''' Returns the SQL SELECT expression for column pId and sets pstrFormatByRef to the .NET format
    ''' string for its value. An ID with no Case returns an empty string and an empty format. Most
    ''' expressions use an alias that GetFrom joins for the same ID; those reading BEREITSMELDUNG
    ''' directly, such as 1 to 6, 14, 24 or 43, need no join.
    ''' </summary>
    Public Function GetColumn(ByVal pTyp As String, ByVal pId As Integer, ByVal pAgregate As Boolean, ByVal pInGroupBy As Boolean, ByRef pstrFormatByRef As String, ByRef pstrAgregateByRef As String) As String
        Dim lt_String As String
        Dim lt_ColStr As Collection

        ' Reloaded on every call. Only Case 36 reads these two strings, and it embeds them as
        ' literal SQL text.
        lt_ColStr = WfpLoc.C_Loc.LoadColString(0, "1294,1295")

        ' All outputs are reset first, so an unmatched ID never leaves an earlier format in the
        ' caller's variables.
        lt_String = ""
        pstrAgregateByRef = ""
        pstrFormatByRef = ""
        ' The IDs match ComboTypArr: 1 to 66 for the main group and 101 to 112 for the FHP address
        ' group. Each Case only sets text; no query runs here.
        Select Case pId
            Case 1
                lt_String = "BEREITSMELDUNG.ID"
                pstrFormatByRef = "0"
            Case 2
                lt_String = "BEREITSMELDUNG.NUMMER"
            Case 3
                lt_String = "BEREITSMELDUNG.NUMMER_EXTERN"
            Case 4
                lt_String = "BEREITSMELDUNG.PROJEKT_NR_EXTERN"

            Case 5
                lt_String = "BEREITSMELDUNG.DATUM_VON"
                ' Date-only columns use dd.MM.yyyy, while timestamp columns such as 22, 43, 45 and
                ' 54 use dd.MM.yyyy HH:mm:ss.
                pstrFormatByRef = "dd.MM.yyyy"
            Case 6
                lt_String = "BEREITSMELDUNG.DATUM_BIS"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 7
                lt_String = "ADR_LIEFERANT.KURZBEZEICHNUNG"
            Case 8
                lt_String = "ADR_LIEFERANT.NUMMER"

            Case 9
                lt_String = "ADR_EINKAUFER.KURZBEZEICHNUNG"

            Case 10
                lt_String = "ADR_TRANSPORTER.KURZBEZEICHNUNG"
            Case 11
                lt_String = "ADR_TRANSPORTER.NUMMER"

            Case 12
                lt_String = "ADR_LIEFERUNG.KURZBEZEICHNUNG"
            Case 13
                lt_String = "ADR_LIEFERUNG.NUMMER"

            Case 14
                lt_String = "BEREITSMELDUNG.MENGE_GESAMT"
                pstrFormatByRef = "0.00"

            Case 15
                lt_String = "T_ME.KURZ"
            Case 16
                lt_String = "T_HOLZSORTE.KURZ"
            Case 17
                lt_String = "T_HOLZART.KURZ"

            Case 18
                lt_String = "BEREITSMELDUNG.DATUM_FREIGABE"
                pstrFormatByRef = "dd.MM.yyyy"
            Case 19
                lt_String = "USERS_FREIGABE.KURZ"

            Case 20
                ' Gives the open quantity: the released pickup quantity (or the total when that is
                ' NULL) minus the sum of non-cancelled transport orders (or 0 when there are
                ' none). Example: MENGE_FREIG_ABFRACHT NULL, MENGE_GESAMT 100, and orders of 30
                ' and 20 give 100 - 50 = 50. TRANSPORTAUFTRAG_MENGE is defined by GetFrom Case 20.
                lt_String = "ISNULL(BEREITSMELDUNG.MENGE_FREIG_ABFRACHT,BEREITSMELDUNG.MENGE_GESAMT) - ISNULL(TRANSPORTAUFTRAG_MENGE.MENGE,0)"
                pstrFormatByRef = "0.00"

            Case 21
                lt_String = "BEREITSMELDUNG_STATUS.STATUS_GER"
            Case 22
                lt_String = "BEREITSMELDUNG_STATUS.ST_DAT"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

            Case 23
                lt_String = "T_ZERT_ART1.KURZ"
            Case 24
                lt_String = "BEREITSMELDUNG.PROZENT"
                pstrFormatByRef = "0"
            Case 25
                lt_String = "T_ZERT_ART2.KURZ"

            Case 26
                lt_String = "ADR_SUBLIEFERANT.KURZBEZEICHNUNG"
            Case 27
                lt_String = "ADR_SUBLIEFERANT.NUMMER"
            Case 28
                lt_String = "ADR_LOGISTIKKOORDINATOR.KURZBEZEICHNUNG"
            Case 29
                lt_String = "ADR_LOGISTIKKOORDINATOR.NUMMER"
            Case 30
                lt_String = "ADR_LOGISTIKANSPRECHPARTNER.KURZBEZEICHNUNG"
            Case 31
                lt_String = "ADR_LAGERPLATZ.LAGERNAME"
            Case 32
                lt_String = "T_LIEFERART.KURZ"
            Case 33
                lt_String = "VERTRAG_KOPF.NUMMER"
            Case 34
                lt_String = "BEREITSMELDUNG.VERTRAG_NR_EXTERN"
            Case 35
                lt_String = "BEREITSMELDUNG.BEMERKUNG"
            Case 36
                ' Turns the bit flag into one of two localized texts inside a SQL CASE. Any value
                ' other than 1, including NULL, yields the 1295 text.
                lt_String = "(CASE WHEN BEREITSMELDUNG.IST_IMMER_BEFAHRBAR = 1 THEN '" & lt_ColStr("1294") & "' ELSE '" & lt_ColStr("1295") & "' END)"
            Case 37
                lt_String = "T_TRANSPORTMITTEL.KURZ"

            Case 38
                lt_String = "BEREITSMELDUNG.MENGE_FREIG_ABFRACHT"
                pstrFormatByRef = "0.00"
            Case 39
                lt_String = "BEREITSMELDUNG.MENGE_TAG"
                pstrFormatByRef = "0.00"
            Case 40
                lt_String = "ACL.KURZ"

            Case 41
                lt_String = "ACL.LANG"

            Case 42
                lt_String = "USERS.KURZ"
            Case 43
                lt_String = "BEREITSMELDUNG.DATUM"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

            Case 44
                lt_String = "USERS_AND.KURZ"
            Case 45
                lt_String = "BEREITSMELDUNG.DATUM_ANDERUNG"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

            Case 46
                lt_String = "USERS_STORNO.KURZ"
            Case 47
                lt_String = "BEREITSMELDUNG.DATUM_STORNO"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 48
                lt_String = "ADR_LOGISTIKANSPRECHPARTNER.NUMMER"
            Case 49
                lt_String = "T_GKL.KURZ"

                'GEO Daten
            Case 50
                ' Coordinates come from database functions applied to GEO_POSITION.GEO, which
                ' GetFrom Cases 50 to 53 join. The _DMS variants get no format string.
                lt_String = "dbo.GetCoordinate_Y(GEO_POSITION.GEO)"
                pstrFormatByRef = "0f"
            Case 51
                lt_String = "dbo.GetCoordinate_X(GEO_POSITION.GEO)"
                pstrFormatByRef = "0f"
            Case 52
                lt_String = "dbo.GetCoordinate_Y_DMS(GEO_POSITION.GEO)"
            Case 53
                lt_String = "dbo.GetCoordinate_X_DMS(GEO_POSITION.GEO)"
            Case 54
                lt_String = "BEREITSMELDUNG.DATUM_SENDEN"
                pstrFormatByRef = "dd.MM.yyyy HH:mm:ss"

                'Zwitter Bemeldung und Logistik

            Case 55
                lt_String = "BEREITSMELDUNG_ACL_ORG.KURZ"

            Case 56
                lt_String = "USERS_ABGESCHLOSSEN.KURZ"
            Case 57
                lt_String = "BEREITSMELDUNG.DATUM_ABGESCHLOSSEN"
                pstrFormatByRef = "dd.MM.yyyy"

            Case 58
                lt_String = "ADR_KUNDE.NUMMER"
            Case 59
                lt_String = "ADR_KUNDE.KURZBEZEICHNUNG"
            Case 60
                lt_String = "ADR_ABHOLADRESSE.NUMMER"
            Case 61
                lt_String = "ADR_ABHOLADRESSE.KURZBEZEICHNUNG"
            Case 62
                lt_String = "VERTRAG_KOPF_KUNDE.NUMMER"
            Case 63
                lt_String = "T_LIEFERART_KUNDE.KURZ"
            Case 64
                lt_String = "BEREITSMELDUNG.LIEFERANT_VERTRAG_NR"
            Case 65
                ' LI_SUM comes from GetFrom Case 65. A row without matching delivery notes yields
                ' NULL here.
                lt_String = "LI_SUM.MENGE"
                pstrFormatByRef = "0.00"

            Case 66
                ' LI_LAST comes from GetFrom Case 66 and holds the RESTMENGE of the row's latest
                ' delivery note.
                lt_String = "LI_LAST.RESTMENGE"
                pstrFormatByRef = "0.00"

            Case 101
                ' Each FHP address shows Addressname; when that is NULL it shows first name and
                ' surname joined by a space, with NULL parts treated as empty. Example:
                ' Addressname NULL, FirstName NULL, Surname 'B' gives ' B'. The FHP_ aliases exist
                ' only after GetFrom Cases 101 to 112.
                lt_String = "ISNULL(FHP_KUNDE.Addressname, ISNULL(FHP_KUNDE.FirstName,'') + ' ' + ISNULL(FHP_KUNDE.Surname,''))  "
            Case 102
                lt_String = "ISNULL(FHP_EINKAUFER.Addressname, ISNULL(FHP_EINKAUFER.FirstName,'') + ' ' + ISNULL(FHP_EINKAUFER.Surname,''))  "
            Case 103
                lt_String = "ISNULL(FHP_LIEFERANT.Addressname, ISNULL(FHP_LIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_LIEFERANT.Surname,''))"
            Case 104
                lt_String = "ISNULL(FHP_SUBLIEFERANT.Addressname, ISNULL(FHP_SUBLIEFERANT.FirstName,'') + ' ' + ISNULL(FHP_SUBLIEFERANT.Surname,''))"
            Case 105
                lt_String = "ISNULL(FHP_ERSTELLER.Addressname, ISNULL(FHP_ERSTELLER.FirstName,'') + ' ' + ISNULL(FHP_ERSTELLER.Surname,''))"
            Case 106
                lt_String = "ISNULL(FHP_TRANSPORTER.Addressname, ISNULL(FHP_TRANSPORTER.FirstName,'') + ' ' + ISNULL(FHP_TRANSPORTER.Surname,''))"
            Case 107
                lt_String = "ISNULL(FHP_FAHRER.Addressname, ISNULL(FHP_FAHRER.FirstName,'') + ' ' + ISNULL(FHP_FAHRER.Surname,''))"
            Case 108
                lt_String = "ISNULL(FHP_ABHOLUNG.Addressname, ISNULL(FHP_ABHOLUNG.FirstName,'') + ' ' + ISNULL(FHP_ABHOLUNG.Surname,''))"
            Case 109
                lt_String = "ISNULL(FHP_LOGISTIKKOORDINATOR.Addressname, ISNULL(FHP_LOGISTIKKOORDINATOR.FirstName,'') + ' ' + ISNULL(FHP_LOGISTIKKOORDINATOR.Surname,''))"
            Case 110
                lt_String = "ISNULL(FHP_ANSPRECHPARTNER.Addressname, ISNULL(FHP_ANSPRECHPARTNER.FirstName,'') + ' ' + ISNULL(FHP_ANSPRECHPARTNER.Surname,''))"
            Case 111
                lt_String = "ISNULL(FHP_FRACHTZAHLER.Addressname, ISNULL(FHP_FRACHTZAHLER.FirstName,'') + ' ' + ISNULL(FHP_FRACHTZAHLER.Surname,''))"
            Case 112
                lt_String = "ISNULL(FHP_LIEFERUNG.Addressname, ISNULL(FHP_LIEFERUNG.FirstName,'') + ' ' + ISNULL(FHP_LIEFERUNG.Surname,''))"
        End Select

        Return lt_String
    End Function
    ''' <summary>
    ''' Returns the FROM text for column pId. pStrFrom is the text built so far, and the join for
    ''' pId is appended unless the exact same join text is already in it. pBasicTableByRef is always
    ''' set to BEREITSMELDUNG, which also starts the text when pStrFrom is empty.
    ''' </summary>
    Public Function GetFrom(ByVal pTyp As String, ByVal pId As Integer, ByVal pStrFrom As String, ByRef pBasicTableByRef As String) As String
        Dim lt_String As String
        Dim lt_JoinStr As String = ""
        Dim lt_Basic As Boolean

        pBasicTableByRef = "BEREITSMELDUNG"

        Select Case pId
            ' IDs that read the same alias share one Case, so they produce identical join text.
            ' This lets the InStr check at the end add that join only once.
            Case 7, 8
                lt_JoinStr = " LEFT JOIN ADR ADR_LIEFERANT On ADR_LIEFERANT.ID = BEREITSMELDUNG.ID_ADR_LIEFERANT "
            Case 9
                lt_JoinStr = " LEFT JOIN ADR ADR_EINKAUFER ON ADR_EINKAUFER.ID = BEREITSMELDUNG.ID_ADR_EINKAUFER "
            Case 10, 11
                lt_JoinStr = " LEFT JOIN ADR ADR_TRANSPORTER On ADR_TRANSPORTER.ID = BEREITSMELDUNG.ID_ADR_TRANSPORTER "
            Case 12, 13
                lt_JoinStr = " LEFT JOIN ADR ADR_LIEFERUNG On ADR_LIEFERUNG.ID = BEREITSMELDUNG.ID_ADR_LIEFERUNG "
            Case 15
                lt_JoinStr = " LEFT JOIN T_ME On T_ME.ID =  BEREITSMELDUNG.ID_T_ME "
            Case 16
                lt_JoinStr = " LEFT JOIN T_HOLZSORTE On T_HOLZSORTE.ID =  BEREITSMELDUNG.ID_T_HOLZSORTE "
            Case 17
                lt_JoinStr = " LEFT JOIN T_HOLZART On T_HOLZART.ID =  BEREITSMELDUNG.ID_T_HOLZART "
            Case 19
                lt_JoinStr = " LEFT JOIN USERS USERS_FREIGABE On USERS_FREIGABE.ID = BEREITSMELDUNG.ID_USERS_FREIGABE"
            Case 20
                ' Sums MENGE of non-cancelled transport orders per BEREITSMELDUNG. Rows without
                ' orders get NULL, which GetColumn Case 20 turns into 0.
                lt_JoinStr = " LEFT JOIN ( Select SUM(MENGE) As MENGE ,ID_BEREITSMELDUNG FROM TRANSPORTAUFTRAG WHERE TRANSPORTAUFTRAG.DATUM_STORNO IS NULL  GROUP BY ID_BEREITSMELDUNG) TRANSPORTAUFTRAG_MENGE On TRANSPORTAUFTRAG_MENGE.ID_BEREITSMELDUNG = BEREITSMELDUNG.ID"
            Case 21, 22
                ' Builds a derived table of each row's latest status. LAST_STATUS finds the
                ' highest Status_Date over the supply information notes of the row's FHP files,
                ' ignoring status ID 40, and the outer part joins back on that date to read the
                ' status text and date. The inner joins to T_FHP_STATUS drop notes without a
                ' matching status, so rows with no such note get NULL status columns through the
                ' outer LEFT JOIN.
                lt_JoinStr = " LEFT JOIN (  SELECT BEREITSMELDUNG.ID ,LAST_STATUS.DATUM AS ST_DAT, T_FHP_STATUS.LANG  STATUS_GER FROM BEREITSMELDUNG LEFT JOIN FHP_FILE FF_STATUS ON FF_STATUS.ID_BEREITSMELDUNG = BEREITSMELDUNG.ID " &
                                                        "LEFT JOIN FHP_SUPPLY_INFORMATION_NOTE FSIN_STATUS  ON FSIN_STATUS.ID_FHP_FILE = FF_STATUS.ID INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = FSIN_STATUS.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40 " &
                                                        " INNER JOIN( SELECT BEREITSMELDUNG.ID ,MAX(  S.Status_Date) AS DATUM FROM BEREITSMELDUNG LEFT JOIN FHP_FILE F ON F.ID_BEREITSMELDUNG = BEREITSMELDUNG.ID LEFT JOIN FHP_SUPPLY_INFORMATION_NOTE S ON S.ID_FHP_FILE = F.ID INNER JOIN T_FHP_STATUS ON T_FHP_STATUS.ID = S.ID_T_FHP_STATUS AND T_FHP_STATUS.ID <> 40 GROUP BY BEREITSMELDUNG.ID) LAST_STATUS ON LAST_STATUS.ID = BEREITSMELDUNG.ID AND LAST_STATUS.DATUM = FSIN_STATUS.Status_Date " &
                                                        ")  BEREITSMELDUNG_STATUS On BEREITSMELDUNG_STATUS.ID = BEREITSMELDUNG.ID"
            Case 23
                lt_JoinStr = " LEFT JOIN T_ZERT_ART T_ZERT_ART1 On T_ZERT_ART1.ID =  BEREITSMELDUNG.ID_T_ZERT_ART1 "
            Case 25
                lt_JoinStr = " LEFT JOIN T_ZERT_ART T_ZERT_ART2 On T_ZERT_ART2.ID =  BEREITSMELDUNG.ID_T_ZERT_ART2 "
            Case 26, 27
                lt_JoinStr = " LEFT JOIN ADR ADR_SUBLIEFERANT On ADR_SUBLIEFERANT.ID = BEREITSMELDUNG.ID_ADR_SUBLIEFERANT "
            Case 28, 29
                lt_JoinStr = " LEFT JOIN ADR ADR_LOGISTIKKOORDINATOR On ADR_LOGISTIKKOORDINATOR.ID = BEREITSMELDUNG.ID_ADR_LOGISTIKKOORDINATOR "
            Case 30, 48
                lt_JoinStr = " LEFT JOIN ADR ADR_LOGISTIKANSPRECHPARTNER On ADR_LOGISTIKANSPRECHPARTNER.ID = BEREITSMELDUNG.ID_ADR_LOGISTIKANSPRECHPARTNER "
            Case 31
                lt_JoinStr = " LEFT JOIN ADR_LAGERPLATZ  On ADR_LAGERPLATZ.ID =  BEREITSMELDUNG.ID_ADR_LAGERPLATZ "
            Case 32
                ' T_LIEFERART is reached through VERTRAG_KOPF, so the join for ID 33 is requested
                ' first via C_Gen.GetFrom. That puts the VERTRAG_KOPF alias into pStrFrom before
                ' this join refers to it.
                pStrFrom = C_Gen.GetFrom(pTyp, 33, pStrFrom)
                lt_JoinStr = " LEFT JOIN T_LIEFERART  On T_LIEFERART.ID =  VERTRAG_KOPF.ID_T_LIEFERART "
            Case 33
                lt_JoinStr = " LEFT JOIN VERTRAG_KOPF  On VERTRAG_KOPF.ID =  BEREITSMELDUNG.ID_VERTRAG_KOPF "
            Case 37
                lt_JoinStr = " LEFT JOIN T_TRANSPORTMITTEL  On T_TRANSPORTMITTEL.ID =  BEREITSMELDUNG.ID_T_TRANSPORTMITTEL "
            Case 40, 41
                ' ACL is joined under its own table name for IDs 40 and 41. Case 55 joins the same
                ' table again under a separate alias for ID_ACL_ORG.
                lt_JoinStr = " LEFT JOIN ACL ON ACL.ID = BEREITSMELDUNG.ID_ACL "

            Case 42
                lt_JoinStr = " LEFT JOIN USERS ON USERS.ID = BEREITSMELDUNG.ID_USERS"
            Case 44
                lt_JoinStr = " LEFT JOIN USERS USERS_AND ON USERS_AND.ID = BEREITSMELDUNG.ID_USERS_ANDERUNG"
            Case 46
                lt_JoinStr = " LEFT JOIN USERS USERS_STORNO ON USERS_STORNO.ID = BEREITSMELDUNG.ID_USERS_STORNO"

            Case 49
                lt_JoinStr = " LEFT JOIN T_GKL  On T_GKL.ID =  BEREITSMELDUNG.ID_T_GKL "

                'GEO Daten
            Case 50, 51, 52, 53
                ' All four coordinate IDs share one join, so selecting several of them adds
                ' GEO_POSITION once.
                lt_JoinStr = " LEFT JOIN GEO_POSITION  ON GEO_POSITION.ID = BEREITSMELDUNG.ID_GEO_POSITION "
            Case 55
                lt_JoinStr = " LEFT JOIN ACL BEREITSMELDUNG_ACL_ORG ON BEREITSMELDUNG_ACL_ORG.ID = BEREITSMELDUNG.ID_ACL_ORG "

            Case 56
                lt_JoinStr = " LEFT JOIN USERS USERS_ABGESCHLOSSEN ON USERS_ABGESCHLOSSEN.ID = BEREITSMELDUNG.ID_USERS_ABGESCHLOSSEN"

            Case 58, 59
                lt_JoinStr = " LEFT JOIN ADR ADR_KUNDE On ADR_KUNDE.ID = BEREITSMELDUNG.ID_ADR_KUNDE "
            Case 60, 61
                lt_JoinStr = " LEFT JOIN ADR ADR_ABHOLADRESSE On ADR_ABHOLADRESSE.ID = BEREITSMELDUNG.ID_ADR_ABHOLADRESSE "
            Case 62
                lt_JoinStr = " LEFT JOIN VERTRAG_KOPF VERTRAG_KOPF_KUNDE ON VERTRAG_KOPF_KUNDE.ID = BEREITSMELDUNG.ID_VERTRAG_KOPF_KUNDE "
            Case 63
                ' The customer delivery type is read through VERTRAG_KOPF_KUNDE, so the join for
                ' ID 62 is requested first to define that alias.
                pStrFrom = C_Gen.GetFrom(pTyp, 62, pStrFrom)
                lt_JoinStr = " LEFT JOIN T_LIEFERART T_LIEFERART_KUNDE ON T_LIEFERART_KUNDE.ID = VERTRAG_KOPF_KUNDE.ID_T_LIEFERART "
            Case 65
                ' Sums MENGE of non-cancelled delivery notes per BEREITSMELDUNG, for GetColumn
                ' Case 65.
                lt_JoinStr = " LEFT JOIN ( SELECT SUM(MENGE) As MENGE ,ID_BEREITSMELDUNG FROM LIEFERSCHEIN WHERE LIEFERSCHEIN.DATUM_STORNO IS NULL  GROUP BY ID_BEREITSMELDUNG) LI_SUM On LI_SUM.ID_BEREITSMELDUNG = BEREITSMELDUNG.ID"
            Case 66
                ' Takes RESTMENGE from the delivery note with the latest DATUM_LIEFERSCHEIN for
                ' each BEREITSMELDUNG, by joining each note to the per-row maximum date.
                lt_JoinStr = " LEFT JOIN (  SELECT T.ID_BEREITSMELDUNG,T.RESTMENGE  FROM LIEFERSCHEIN T " &
                             " INNER JOIN ( " &
                             " SELECT ID_BEREITSMELDUNG,MAX(DATUM_LIEFERSCHEIN) as LAST_LIEFER_DATUM " &
                             " FROM LIEFERSCHEIN " &
                             " WHERE ID_BEREITSMELDUNG IS NOT NULL " &
                             " GROUP BY ID_BEREITSMELDUNG) L ON L.ID_BEREITSMELDUNG = T.ID_BEREITSMELDUNG and L.LAST_LIEFER_DATUM = T.DATUM_LIEFERSCHEIN ) LI_LAST on LI_LAST.ID_BEREITSMELDUNG = BEREITSMELDUNG.ID "

                'file
            Case 100
                ' ComboTypArr does not offer this ID; it only supplies the FHP_DATA alias for IDs
                ' 101 to 112. OUTER APPLY with TOP 1 ordered by Status_Date descending picks the
                ' newest supply information note per row. When there is none, FHP_DATA.ID is NULL,
                ' no address row matches, and the GetColumn expression yields a single space.
                lt_JoinStr = " OUTER APPLY (SELECT TOP 1 FHP.ID " &
                            " FROM dbo.FHP_SUPPLY_INFORMATION_NOTE FHP " &
                            "  LEFT JOIN dbo.FHP_FILE FF ON FHP.ID_FHP_FILE = FF.ID " &
                            " WHERE FF.ID_BEREITSMELDUNG = BEREITSMELDUNG.ID " &
                            " ORDER BY FHP.Status_Date desc) FHP_DATA "

            Case 101
                ' Each address join depends on FHP_DATA, so Case 100 is requested first. Each
                ' alias then filters FHP_ADDRESS on its own ID_T_FHP_ADRESS_TYP value, from 1 for
                ' FHP_KUNDE up to 12 for FHP_LIEFERUNG.
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_KUNDE ON FHP_DATA.ID = FHP_KUNDE.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_KUNDE.ID_T_FHP_ADRESS_TYP = 1 "
            Case 102
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_EINKAUFER ON FHP_DATA.ID = FHP_EINKAUFER.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_EINKAUFER.ID_T_FHP_ADRESS_TYP = 2 "
            Case 103
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERANT ON FHP_DATA.ID = FHP_LIEFERANT.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_LIEFERANT.ID_T_FHP_ADRESS_TYP = 3 "
            Case 104
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_SUBLIEFERANT ON FHP_DATA.ID = FHP_SUBLIEFERANT.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_SUBLIEFERANT.ID_T_FHP_ADRESS_TYP = 4 "
            Case 105
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_ERSTELLER ON FHP_DATA.ID = FHP_ERSTELLER.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_ERSTELLER.ID_T_FHP_ADRESS_TYP = 5 "
            Case 106
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_TRANSPORTER ON FHP_DATA.ID = FHP_TRANSPORTER.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_TRANSPORTER.ID_T_FHP_ADRESS_TYP = 6 "
            Case 107
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_FAHRER ON FHP_DATA.ID = FHP_FAHRER.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_FAHRER.ID_T_FHP_ADRESS_TYP = 7 "
            Case 108
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_ABHOLUNG ON FHP_DATA.ID = FHP_ABHOLUNG.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_ABHOLUNG.ID_T_FHP_ADRESS_TYP = 8 "
            Case 109
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_LOGISTIKKOORDINATOR ON FHP_DATA.ID = FHP_LOGISTIKKOORDINATOR.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_LOGISTIKKOORDINATOR.ID_T_FHP_ADRESS_TYP = 9 "
            Case 110
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_ANSPRECHPARTNER ON FHP_DATA.ID = FHP_ANSPRECHPARTNER.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_ANSPRECHPARTNER.ID_T_FHP_ADRESS_TYP = 10 "
            Case 111
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_FRACHTZAHLER ON FHP_DATA.ID = FHP_FRACHTZAHLER.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_FRACHTZAHLER.ID_T_FHP_ADRESS_TYP = 11 "
            Case 112
                pStrFrom = C_Gen.GetFrom(pTyp, 100, pStrFrom)
                lt_JoinStr = " LEFT JOIN dbo.FHP_ADDRESS FHP_LIEFERUNG ON FHP_DATA.ID = FHP_LIEFERUNG.ID_FHP_SUPPLY_INFORMATION_NOTE AND FHP_LIEFERUNG.ID_T_FHP_ADRESS_TYP = 12 "

        End Select

        ' When no text has been built yet, the base table starts it.
        If pStrFrom = "" Then
            pStrFrom = pBasicTableByRef
        End If

        If lt_Basic Then
            lt_String = " FROM " & pStrFrom & IIf(InStr(pStrFrom, lt_JoinStr) = 0, lt_JoinStr, "")
        Else
            ' InStr compares exact text, so the join is skipped only when the same string is
            ' already present. For IDs with no Case, lt_JoinStr stays empty and the text comes
            ' back unchanged. Example: after ID 7 has added the ADR_LIEFERANT join, ID 8 finds it
            ' and appends nothing.
            lt_String = pStrFrom & IIf(InStr(pStrFrom, lt_JoinStr) = 0, lt_JoinStr, "")
        End If

        Return lt_String
    End Function
End Class
