' Translates a navigation tag into the FROM and WHERE text of an SQL selection, together with the
' access-control conditions that narrow it. MainFromWhere picks a branch by tag and gets the FROM
' text from GetFrom. Some branches call GetFrom again with the earlier result so that it is
' extended. MainWhere is built from fixed conditions plus fragments returned by ACL or ACL_ORG.
' Both of those functions read the given row of table ACL, take the first of ID_ACL_0 to ID_ACL_4
' that is not NULL, and turn it into a condition on an owner column. Every non-empty fragment they
' return starts with " AND ", so callers either append it or cut those five characters off with
' Mid$ from position 6.
Imports JalreVik.C_Gen
Imports At = MelriTo.C_SharedData
Imports Data = WfpDAL.C_Data
Public Class C_Selection
    ''' <summary>
    ''' Fills MainFrom and MainWhere by reference, and MainWhere never carries a leading WHERE.
    ''' FREIOBJEKTE leaves both outputs empty, and so does a tag that matches no branch. Several
    ''' branches use the shared At.ID_ACL instead of the ID_ACL argument, so their filter depends on
    ''' the shared value rather than on what the caller passes.
    ''' </summary>
    Public Shared Sub MainFromWhere(ByVal NodeTag As String, ByRef MainFrom As String, ByRef MainWhere As String, ByVal ID_ACL As Integer)
        ' Both outputs are cleared first, so values passed in by the caller never reach the
        ' result.
        MainFrom = ""
        MainWhere = ""
        Dim sSQLWhere As String
        Select Case NodeTag
            Case "LEIST_FOERDER"
                MainFrom = GetFrom(TypGen(NodeTag))
                ' Mid$ from position 6 drops the leading " AND " (five characters). For example, "
                ' AND FOERDER_KOPF.ID_ACL_ORG = 7" becomes "FOERDER_KOPF.ID_ACL_ORG = 7". An empty
                ' fragment stays empty, and the selection is then not restricted.
                MainWhere = Mid$(ACL("FOERDER_KOPF", ID_ACL), 6)
            Case "REPORT_CUSTOM"
                ' Only a condition is set here: MainFrom stays empty and no access filter is
                ' added.
                MainWhere = "ISNULL(CUSTOM_RIBBON_ADDONS.IST_REPORT,0) =1"
            Case "LOSVORGABE"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("LOS_VORGABE", ID_ACL), 6)
            Case "FBW_BETRIEB"
                ' The still-empty MainFrom is passed as the base. The FMP, TA_BM and TA_DC
                ' branches pass an already built MainFrom in the same position to extend it.
                MainFrom = GetFrom(TypGen(NodeTag), 17, MainFrom)
                ' Calls ACL_ORG directly with the shared At.ID_ACL, so rows with a NULL owner are
                ' included and the ID_ACL argument has no effect.
                MainWhere = Mid$(ACL_ORG("ADR_WALDBESITZER", At.ID_ACL), 6)
            Case "FMP_HOLZEINSCHLAG", "FMP_PFLEGE", "FMP_PFLANZUNG", "FMP_KAEFER", "FMP_SONSTIGES" 'Forstmaßnahmenplanung
                MainFrom = GetFrom(TypGen(NodeTag))
                ' The first FROM result is handed to a second GetFrom call as its base, so the two
                ' calls must stay in this order.
                MainFrom = GetFrom(TypGen(NodeTag), 14, MainFrom)
                ' The ACL fragment is appended unchanged because it already begins with " AND ".
                MainWhere = " FMP_KOPF.DATUM_GELOESCHT IS NULL" & ACL("FMP_KOPF", At.ID_ACL)
                sSQLWhere = ""
                ' Mid from position 5 skips the four characters of "FMP_", so "FMP_PFLEGE" yields
                ' "PFLEGE".
                Select Case Mid(NodeTag, 5)
                    Case "HOLZEINSCHLAG"
                        sSQLWhere = "T_FMP_MASSNAHMEN.IST_HOLZEINSCHLAG =1"
                    Case "PFLANZUNG"
                        sSQLWhere = "T_FMP_MASSNAHMEN.IST_PFLANZUNG =1"
                    Case "PFLEGE"
                        sSQLWhere = "T_FMP_MASSNAHMEN.IST_PFLEGE =1"
                    Case "KAEFER"
                        sSQLWhere = "T_FMP_MASSNAHMEN.IST_KAEFER =1"
                    Case "SONSTIGES"
                        sSQLWhere = "T_FMP_MASSNAHMEN.IST_SONSTIGES =1"
                    Case Else
                        ' "1=0" matches no row, so an unlisted measure suffix returns an empty
                        ' list rather than every measure.
                        sSQLWhere = "1=0" 'geht nur, wenn nichts liefert
                End Select
                ' " AND " is inserted only when a condition exists. Here MainWhere already holds
                ' the deletion check, so the joint is always added.
                MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " " & sSQLWhere
            Case "BER_MEL", "BER_MEL_VORLAGE", "TA_BM"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("BEREITSMELDUNG", At.ID_ACL), 6)
                ' Template tags keep rows with IST_VORLAGE = 1. All other tags of this group,
                ' TA_BM included, keep non-templates, and ISNULL counts a NULL flag as 0.
                If NodeTag = "BER_MEL_VORLAGE" Then
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(BEREITSMELDUNG.IST_VORLAGE,0) =1"
                Else
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(BEREITSMELDUNG.IST_VORLAGE,0) =0"
                End If
                If NodeTag = "TA_BM" Then
                    MainFrom = GetFrom(TypGen(NodeTag), 20, MainFrom)
                    ' Keeps announcements that are open, released and still have quantity left.
                    ' The released freight quantity, or MENGE_GESAMT when that is NULL, minus
                    ' TRANSPORTAUFTRAG_MENGE.MENGE (0 when NULL) must exceed 0. For example, 30
                    ' released and 25 ordered keeps the row, while 30 and 30 drops it.
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " BEREITSMELDUNG.DATUM_ABGESCHLOSSEN IS  NULL AND BEREITSMELDUNG.DATUM_FREIGABE IS NOT NULL AND ISNULL(BEREITSMELDUNG.MENGE_FREIG_ABFRACHT,BEREITSMELDUNG.MENGE_GESAMT) - ISNULL(TRANSPORTAUFTRAG_MENGE.MENGE,0) > 0 "
                End If
            Case "TRANS_AUF", "TRANS_AUF_VORLAGE"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("TRANSPORTAUFTRAG", At.ID_ACL), 6)
                If NodeTag = "TRANS_AUF_VORLAGE" Then
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(TRANSPORTAUFTRAG.IST_VORLAGE,0) =1"
                Else
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(TRANSPORTAUFTRAG.IST_VORLAGE,0) =0"
                End If
            Case "ANLIEFERBESTAETIGUNG", "ANLIEFERBESTAETIGUNG_VORLAGE", "TA_DC"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("ANLIEFERBESTAETIGUNG", At.ID_ACL), 6)
                If NodeTag = "ANLIEFERBESTAETIGUNG_VORLAGE" Then
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(ANLIEFERBESTAETIGUNG.IST_VORLAGE,0) =1"
                Else
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(ANLIEFERBESTAETIGUNG.IST_VORLAGE,0) =0"
                End If
                If NodeTag = "TA_DC" Then
                    ' TA_DC extends the FROM, and the condition below refers to the alias TA.
                    MainFrom = GetFrom(TypGen(NodeTag), 56, MainFrom)
                    ' TA.ID IS NULL keeps released confirmations for which the TA part of the
                    ' extended FROM supplies no row.
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ANLIEFERBESTAETIGUNG.DATUM_FREIGABE IS NOT NULL AND TA.ID IS NULL "
                End If
            Case "LIEFERSCHEIN", "LIEFERSCHEIN_VORLAGE"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("LIEFERSCHEIN", At.ID_ACL), 6)
                If NodeTag = "LIEFERSCHEIN_VORLAGE" Then
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(LIEFERSCHEIN.IST_VORLAGE,0) =1"
                Else
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(LIEFERSCHEIN.IST_VORLAGE,0) =0"
                End If
            Case "ANNAHMESCHEIN", "ANNAHMESCHEIN_VORLAGE"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("ANNAHMESCHEIN", At.ID_ACL), 6)
                If NodeTag = "ANNAHMESCHEIN_VORLAGE" Then
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(ANNAHMESCHEIN.IST_VORLAGE,0) =1"
                Else
                    MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " ISNULL(ANNAHMESCHEIN.IST_VORLAGE,0) =0"
                End If
            Case "CIM"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL_ORG("CIM_KOPF", ID_ACL), 6)
            Case "VERSAND_MAIL_NO", "VERSAND_MAIL_YES" 'formularversand Templates
                MainFrom = GetFrom(TypGen(NodeTag))
                ' The fixed e-mail flag comes first, and the ACL fragment follows with its own "
                ' AND ".
                MainWhere = "MAILVERSAND.IST_EMAIL = 1 " & ACL("MAILVERSAND", At.ID_ACL)
                ' YES tags keep entries that have a success date, NO tags keep those without one.
                ' The print branch below repeats this pattern with IST_EMAIL = 0.
                MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " MAILVERSAND.DATUM_ERFOLGREICH_VERSANDT IS " & If(NodeTag = "VERSAND_MAIL_YES", " NOT NULL ", " NULL")
            Case "VERSAND_DRUCK_NO", "VERSAND_DRUCK_YES" 'formularversand Templates
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = "MAILVERSAND.IST_EMAIL = 0 " & ACL("MAILVERSAND", At.ID_ACL)
                MainWhere = MainWhere & If(MainWhere = "", "", " AND ") & " MAILVERSAND.DATUM_ERFOLGREICH_VERSANDT IS " & If(NodeTag = "VERSAND_DRUCK_YES", " NOT NULL ", " NULL")
            Case "KLEINKUNDEN"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("KLEINKUNDE", ID_ACL), 6)
            Case "KVIZ"
                ' An empty base is passed explicitly, so the FROM is built fresh from the
                ' generated type and the number.
                MainFrom = GetFrom(TypGen(NodeTag), 25, "")
                ' Here the ACL fragment for VERTRAG_KOPF is appended unchanged. That fragment
                ' treats an ID_ACL_ORG of NULL and of 0 alike.
                MainWhere = "ISNULL(T_KAT_ADRESS.IST_WALDBESITZER,0) = 0 AND VERTRAG_KOPF.DATUM_ABGESCHLOSSEN IS NULL" & ACL("VERTRAG_KOPF", ID_ACL)
            Case "TA_VERTRAG" 'Transportauftrag erstellen aus Rohholzdisposition
                MainFrom = GetFrom(TypGen(NodeTag), 25, "")
                MainWhere = "VERTRAG_KOPF.DATUM_ABGESCHLOSSEN IS  NULL AND VERTRAG_KOPF.DATUM_FREIGABE IS NOT NULL" & ACL("VERTRAG_KOPF", ID_ACL)
            Case "WALDPFLEGEVERTRAGE", "WPV_PLAN_AUSWERTUNG", "WPV_LNW_AUSWERTUNG"
                ' All three contract-related tags share one FROM and the WPV_KOPF access
                ' condition.
                MainFrom = GetFrom(TypGen(NodeTag), 5, "")
                MainWhere = Mid$(ACL("WPV_KOPF", ID_ACL), 6)
            Case "BM"
                MainFrom = GetFrom(TypGen(NodeTag), 3, "")
                MainWhere = Mid$(ACL("BM_KOPF", ID_ACL), 6)
            Case "ZEITERFASSUNG", "ZIZ"
                MainFrom = GetFrom(TypGen(NodeTag), 3, "")
                MainWhere = Mid$(ACL("ZEIT_ERFASSUNG", ID_ACL), 6)
            Case "BELEGE", "BIZ"
                MainFrom = GetFrom(TypGen(NodeTag), 5, "")
                MainWhere = Mid$(ACL("BELEGE_KOPF", ID_ACL), 6)
            ' No FROM and no condition are set for this tag, so both outputs stay empty.
            Case "FREIOBJEKTE"
            Case "AUFTRAGE"
                MainFrom = GetFrom(TypGen(NodeTag), 3, "")
                MainWhere = Mid$(ACL("AUFTRAG_KOPF", ID_ACL), 6)
            Case "OBJEKTTYPEN"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("GEO_TYP_OBJECT_TABLE", ID_ACL), 6)
            Case "VERTRAGE" 'WvFinanzierungsvertrag_00F.wpl, 'Forstkaufverträge
                ' Only the FROM is set, so no access condition restricts this tag.
                MainFrom = GetFrom(TypGen(NodeTag))
            Case "STEH", "SIZ", "ANDERUNG_STEH"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("STEH_PROTOKOLL_KOPF", ID_ACL), 6)
            Case "MITARBEIT_MONATRAP"
                MainFrom = GetFrom(TypGen(NodeTag), 24, "")
                MainWhere = Mid$(ACL_ORG("ADR", ID_ACL), 6)
                ' IIf inserts " AND " only after an existing access condition. Without one, the
                ' type filter stands alone after two spaces.
                MainWhere = MainWhere & IIf(MainWhere <> "", " AND ", "  ") & " T_KAT_ADRESS.TYP = 'ARBEI'"
            Case "MASCHINENBUCH"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("MASCHINENBUCH", At.ID_ACL), 6)
            Case "WARENKATALOG"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("WARENKATALOG", At.ID_ACL), 6)
            Case "KIZ"
                MainFrom = GetFrom(TypGen(NodeTag))
                MainWhere = Mid$(ACL("KLR", ID_ACL), 6)
            Case Else
                ' Address tags are "ADR" plus an optional underscore and suffix, or the tag AIZ.
                ' The text from position 5 selects the FROM and the type filter.
                If Left(NodeTag, 3) = "ADR" Or NodeTag = "AIZ" Then
                    ' "ADR", "ADR_", "ADR_ALL" and AIZ get the plain FROM and no type filter, only
                    ' the access condition added below.
                    If Mid(NodeTag, 5) = "" Or Mid(NodeTag, 5) = "ALL" Or NodeTag = "AIZ" Then
                        MainFrom = GetFrom(TypGen(NodeTag))
                    Else
                        ' Every other suffix gets the extended FROM, because the conditions below
                        ' name T_KAT_ADRESS.
                        MainFrom = GetFrom(TypGen(NodeTag), 24, "")
                        If NodeTag = "ADR_HELP" Then
                            MainWhere = MainWhere & IIf(MainWhere = "", "", " AND ") & "ADR.UNZULASSIG=0"
                        ElseIf Mid(NodeTag, NodeTag.Length - 4) = "_HELP" Then
                            ' The tests run in this order, so a tag that matches several of them
                            ' takes the first one that applies.
                            If NodeTag.Contains("ALL_OHNEANSPP") Then
                                MainWhere = "T_KAT_ADRESS.TYP <> 'ANSPP'"
                            ElseIf NodeTag = "ADR_FO1RD_HELP" Then
                                MainFrom = GetFrom(TypGen(NodeTag), 90, MainFrom)
                                MainWhere = "T_KAT_ADRESS.IST_WALDBESITZER = 1 AND ADR_WB.ID_ADR_WBFBG IS NOT NULL"
                            ElseIf NodeTag = "ADR_AUSFUHRENDE_HELP" Then '1906: Beim Aufruf dieses Helpers ist AUCH die nicht Ausführenden ausserhalb von Mecklenburg in der ADR
                                MainWhere = "T_KAT_ADRESS.IST_AUSFUHRENDE = 1"
                            ElseIf NodeTag.Contains("IS_WALDB") Then
                                MainWhere = "T_KAT_ADRESS.IST_WALDBESITZER = 1"
                            ElseIf NodeTag.Contains("IS_LIEFR") Then
                                MainWhere = "T_KAT_ADRESS.IST_LIEFERANT = 1"
                            ElseIf NodeTag.StartsWith("ADR_FHP_") Then
                                ' The number sits between "ADR_FHP_" (8 characters) and "_HELP"
                                ' (5), so it starts at position 9 with length Length - 13.
                                ' "ADR_FHP_9_HELP" has 14 characters and gives "9". The "0" prefix
                                ' turns that into "09", which converts to 9. An empty middle gives
                                ' "0", which converts to 0.
                                Dim ID_T_FHP_ADRESS_TYP As Integer = "0" & Mid(NodeTag, 9, NodeTag.Length - 13)
                                Dim OneOrMore As String = ""
                                ' Type 9 also admits every address flagged as logistics
                                ' coordinator. The OR sits inside the subquery's WHERE.
                                If ID_T_FHP_ADRESS_TYP = 9 Then OneOrMore = "  OR ISNULL(ADR.IST_LOGISTIKKOORDINATOR,0) = 1"
                                MainWhere = " ADR.ID IN (  SELECT ADR.ID" & _
                                    " FROM ADR " & _
                                    " LEFT JOIN ADR_KAT ON ADR_KAT.ID_ADR = ADR.ID" & _
                                    " LEFT JOIN T_KAT_ADRESS ON T_KAT_ADRESS.ID = ADR_KAT.ID_T_KAT_ADRESS" & _
                                    " LEFT JOIN TSP_T_KAT_ADRESS_FHP_ADRESS ON TSP_T_KAT_ADRESS_FHP_ADRESS.ID_T_KAT_ADRESS = T_KAT_ADRESS.ID" & _
                                    " WHERE TSP_T_KAT_ADRESS_FHP_ADRESS.ID_T_FHP_ADRESS_TYP =" & ID_T_FHP_ADRESS_TYP & OneOrMore & " ) "
                            Else
                                MainWhere = ""
                                ' The types lie between "ADR_" and "_HELP", separated by
                                ' underscores. "ADR_ARBEI_ANSPP_HELP" has 20 characters, so Mid
                                ' from 5 with length 11 gives "ARBEI_ANSPP". The result is
                                ' T_KAT_ADRESS.TYP IN ('ARBEI','ANSPP').
                                For Each KatAdrType As String In Split(Mid(NodeTag, 5, NodeTag.Length - 9), "_")
                                    MainWhere = MainWhere & IIf(MainWhere = "", "", ",") & "'" & KatAdrType & "'"
                                Next
                                MainWhere = "T_KAT_ADRESS.TYP IN (" & MainWhere & ")"
                            End If
                            ' Every _HELP variant that reaches this line also excludes addresses
                            ' flagged UNZULASSIG. ADR_HELP adds that test itself above.
                            MainWhere = MainWhere & " AND ADR.UNZULASSIG=0"
                        Else
                            ' Any other suffix is taken as a single address type, so "ADR_ARBEI"
                            ' gives T_KAT_ADRESS.TYP = 'ARBEI'.
                            MainWhere = "T_KAT_ADRESS.TYP = '" & Mid(NodeTag, 5) & "'"
                        End If
                    End If
                    ' When the option equals 1, the ADRX form of the access condition is used,
                    ' which also admits addresses owned by the other ACL level values of the row.
                    ' Otherwise the ADR form is used. An empty MainWhere takes the fragment
                    ' without its " AND ", and a filled one gets it appended.
                    If MelriTo.C_Optionen.GetNumber("ADRNR_SICHTBARKEIT_DREHEN") = 1 Then
                        If MainWhere = "" Then
                            MainWhere = Mid$(ACL("ADRX", ID_ACL), 6)
                        Else
                            MainWhere = MainWhere & ACL("ADRX", ID_ACL)
                        End If
                    Else
                        If MainWhere = "" Then
                            MainWhere = Mid$(ACL("ADR", ID_ACL), 6)
                        Else
                            MainWhere = MainWhere & ACL("ADR", ID_ACL)
                        End If
                    End If
                ElseIf NodeTag = "HIZ" OrElse NodeTag = "RECH_HDS" OrElse NodeTag = "HAB" OrElse NodeTag = "ANDERUNG_HDS" OrElse NodeTag = "ANGEBOT_HDS" OrElse NodeTag = "ABRECHNUNG" OrElse NodeTag = "AUFTRAG_HDS" OrElse NodeTag = "BM_HDS" OrElse NodeTag.StartsWith("HAB_KOMBI_") OrElse NodeTag = "LAGER_HDS" Then
                    ' This group builds its access filter inline, because ACL only shows a message
                    ' and returns an empty string for HAB_KOPF.
                    MainFrom = GetFrom(TypGen(NodeTag), 3, "")

                    Dim tmpTab As DataTable = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                    If tmpTab.Rows.Count <> 0 Then
                        ' Level 0 compares HAB_KOPF.ID_ACL with the given id, while the other
                        ' levels compare ACL.ID_ACL_n with the row's value. If there is no ACL
                        ' row, or all five columns are NULL, MainWhere stays empty.
                        If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                            MainWhere = "HAB_KOPF.ID_ACL = " & ID_ACL
                        ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                            MainWhere = "ACL.ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1")
                        ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                            MainWhere = "ACL.ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2")
                        ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                            MainWhere = "ACL.ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3")
                        ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                            MainWhere = "ACL.ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4")
                        End If
                    End If
                    tmpTab = Nothing
                    ' AUFTRAG_HDS extends the FROM and keeps only rows whose HAB.ID_AUFTRAG_KOPF
                    ' is NULL, added after any access condition.
                    If NodeTag = "AUFTRAG_HDS" Then
                        MainFrom = GetFrom(TypGen(NodeTag), 39, MainFrom)
                        MainWhere = MainWhere & IIf(MainWhere = "", "", " AND ") & "HAB.ID_AUFTRAG_KOPF IS NULL"
                    End If
                ElseIf Left(NodeTag, 6) = "RECHFA" Or NodeTag = "VIZ" Then
                    ' "RECHFA_" is 7 characters, so the type begins at position 8. "RECHFA",
                    ' "RECHFA_" and VIZ get the plain FROM with only the RECH_KOPF access
                    ' condition.
                    If Mid(NodeTag, 8) = "" Or NodeTag = "VIZ" Then
                        MainFrom = GetFrom(TypGen(NodeTag))
                        MainWhere = Mid$(ACL("RECH_KOPF", ID_ACL), 6)
                    Else
                        MainFrom = GetFrom(TypGen(NodeTag), 26, "")
                        ' "RECHFA_ARBEI" gives T_KAT_ADRESS.TYP = 'ARBEI', followed by the access
                        ' fragment with its own " AND ".
                        MainWhere = "T_KAT_ADRESS.TYP = '" & Mid(NodeTag, 8) & "'" & ACL("RECH_KOPF", ID_ACL)
                    End If
                ElseIf Left(NodeTag, 9) = "ANGEBOTFA" Then
                    ' "ANGEBOTFA_" is 10 characters, hence the type starts at position 11. The
                    ' same two forms as for RECHFA follow.
                    If Mid(NodeTag, 11) = "" Then
                        MainFrom = GetFrom(TypGen(NodeTag))
                        MainWhere = Mid$(ACL("ANGEBOT_KOPF", ID_ACL), 6)
                    Else
                        MainFrom = GetFrom(TypGen(NodeTag), 26, "")
                        MainWhere = "T_KAT_ADRESS.TYP = '" & Mid(NodeTag, 11) & "'" & ACL("ANGEBOT_KOPF", ID_ACL)
                    End If
                ElseIf Left(NodeTag, 12) = "HOLZVERTRAGE" Then 'Rohholz-Holzeinkaufsverträge
                    MainFrom = GetFrom(TypGen(NodeTag), 25, "")
                    ' "HOLZVERTRAGE_" is 13 characters, so the type starts at 14. No branch
                    ' handles a missing type, so the bare tag compares TYP with an empty string.
                    MainWhere = "T_KAT_ADRESS.TYP = '" & Mid(NodeTag, 14) & "'" & ACL("VERTRAG_KOPF", ID_ACL)
                ElseIf Left(NodeTag, 12) = "LAGER_GRUPPE" Then 'Lagergruppen Liste
                    MainFrom = GetFrom(TypGen(NodeTag), 1, "")
                    ' The group id follows "LAGER_GRUPPE" directly and is inserted without quotes,
                    ' so "LAGER_GRUPPE5" gives T_LAGER.ID_T_LAGERGRUPPE = 5. No access condition
                    ' is added here.
                    MainWhere = "T_LAGER.ID_T_LAGERGRUPPE = " & Mid(NodeTag, 13)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds an owner condition on the column ID_ACL_ORG of the named table, always letting rows
    ''' with a NULL owner through. It returns an empty string when the ACL row is missing or all
    ''' five level columns are NULL.
    ''' </summary>
    Public Shared Function ACL_ORG(ByVal table As String, ByVal ID_ACL As Integer) As String
        ACL_ORG = ""
        Dim tmpTab As DataTable = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
        If tmpTab.Rows.Count <> 0 Then
            ' The levels are tested from 0 upwards. Level 0 matches the given id exactly, while
            ' level n matches every ACL entry that shares the row's ID_ACL_n value.
            If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                ' For example, with table CIM_KOPF and id 7 at level 0, the result is " AND (
                ' CIM_KOPF.ID_ACL_ORG IS NULL OR CIM_KOPF.ID_ACL_ORG = 7)".
                ACL_ORG = " AND ( {0}.ID_ACL_ORG IS NULL OR {0}.ID_ACL_ORG = " & ID_ACL & ")"
            ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                ACL_ORG = " AND ( {0}.ID_ACL_ORG IS NULL OR  {0}.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & "))"
            ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                ACL_ORG = " AND ( {0}.ID_ACL_ORG IS NULL OR {0}.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & "))"
            ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                ACL_ORG = " AND ( {0}.ID_ACL_ORG IS NULL OR {0}.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & "))"
            ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                ACL_ORG = " AND ( {0}.ID_ACL_ORG IS NULL OR {0}.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & "))"
            End If
        End If
        tmpTab = Nothing
        ' {0} is only replaced by the table name when a condition was built.
        If ACL_ORG <> "" Then ACL_ORG = String.Format(ACL_ORG, table)
    End Function

    ''' <summary>
    ''' Returns the access condition for a table name, picking the owner column and the NULL
    ''' handling per table. Every non-empty result starts with " AND ". Cases that read the ACL row
    ''' use its first non-NULL level. When no level applies they return an empty string, except for
    ''' T_RELTABLE.
    ''' </summary>
    Public Shared Function ACL(ByVal table As String, ByVal ID_ACL As Integer) As String
        Dim tmpTab As DataTable
        ACL = ""
        Select Case table
            Case "LOS_VORGABE"
                ACL = ACL_ORG(table, ID_ACL)
                ' Takes the ACL_ORG condition, strips its " AND " and wraps it again with an extra
                ' NULL test on LOS_VORGABE.ID_ACL_ORG.
                If ACL <> "" Then ACL = " AND (" & Mid$(ACL, 6) & " OR LOS_VORGABE.ID_ACL_ORG IS NULL)"
            Case "VERTRAG_KOPF"
                ' Only levels 1 to 4 are checked here. A row with just ID_ACL_0 set therefore
                ' yields an empty string, and an ID_ACL_ORG of 0 counts as unowned just like NULL.
                tmpTab = Data.Table("SELECT ID_ACL_0, ID_ACL_1, ID_ACL_2, ID_ACL_3, ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                If tmpTab.Rows.Count <> 0 Then
                    If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                        ACL = " AND (ISNULL(VERTRAG_KOPF.ID_ACL_ORG,0) = 0 OR VERTRAG_KOPF.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & "))"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                        ACL = " AND (ISNULL(VERTRAG_KOPF.ID_ACL_ORG,0) = 0 OR VERTRAG_KOPF.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & "))"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                        ACL = " AND (ISNULL(VERTRAG_KOPF.ID_ACL_ORG,0) = 0 OR VERTRAG_KOPF.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & "))"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                        ACL = " AND (ISNULL(VERTRAG_KOPF.ID_ACL_ORG,0) = 0 OR VERTRAG_KOPF.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & "))"
                    End If
                End If
                tmpTab = Nothing
            Case "ADR", "ADRX"
                ' ADR and ADRX share this block and differ only by the extra IN list that ADRX
                ' appends.
                tmpTab = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                If tmpTab.Rows.Count <> 0 Then
                    If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                        ' ADRX also admits owners equal to the row's higher level values. For
                        ' example, when the first non-NULL level is 2, it adds " OR ADR.ID_ACL_ORG
                        ' IN (" followed by the ID_ACL_3 and ID_ACL_4 values.
                        ACL = " AND (ADR.ID_ACL_ORG IS NULL OR ADR.ID_ACL_ORG = " & ID_ACL & IIf(table = "ADRX", " OR ADR.ID_ACL_ORG IN (" & tmpTab.Rows(0)("ID_ACL_1") & "," & tmpTab.Rows(0)("ID_ACL_2") & "," & tmpTab.Rows(0)("ID_ACL_3") & "," & tmpTab.Rows(0)("ID_ACL_4") & ")", "") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                        ACL = " AND (ADR.ID_ACL_ORG IS NULL OR ADR.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & ")" & IIf(table = "ADRX", " OR ADR.ID_ACL_ORG IN (" & tmpTab.Rows(0)("ID_ACL_2") & "," & tmpTab.Rows(0)("ID_ACL_3") & "," & tmpTab.Rows(0)("ID_ACL_4") & ")", "") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                        ACL = " AND (ADR.ID_ACL_ORG IS NULL OR ADR.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & ")" & IIf(table = "ADRX", " OR ADR.ID_ACL_ORG IN (" & tmpTab.Rows(0)("ID_ACL_3") & "," & tmpTab.Rows(0)("ID_ACL_4") & ")", "") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                        ACL = " AND (ADR.ID_ACL_ORG IS NULL OR ADR.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & ")" & IIf(table = "ADRX", " OR ADR.ID_ACL_ORG IN (" & tmpTab.Rows(0)("ID_ACL_4") & ")", "") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                        ACL = " AND (ADR.ID_ACL_ORG IS NULL OR ADR.ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & "))"
                    End If
                End If
                tmpTab = Nothing
            Case "T_GEMARKUNG", "T_WALDORT", "MASCHINENBUCH", "WARENKATALOG", "FMP_KOPF", "ANLIEFERBESTAETIGUNG", "BEREITSMELDUNG", "TRANSPORTAUFTRAG", "LIEFERSCHEIN", "ANNAHMESCHEIN", "STEH_PROTOKOLL_KOPF", "CIM_KOPF",
                 "T_GR_ADRESS", "T_GR_ADRESS_UNTERBEREICH", "T_GR_ADRESS_BEREICH"
                ' These tables use the NULL-tolerant ID_ACL_ORG condition of ACL_ORG.
                ACL = ACL_ORG(table, ID_ACL)
            Case "T_KLR_LOHNARTEN", "T_KLR_KOSTENTRAEGER", "T_KLR_PROJEKT" 'bLoehne
                tmpTab = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                If tmpTab.Rows.Count <> 0 Then
                    If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                        ' These tables filter on their column ID_ACL instead of ID_ACL_ORG, still
                        ' allowing NULL. The {0} placeholder is filled in further down.
                        ACL = " AND ({0}.ID_ACL IS NULL OR {0}.ID_ACL = " & ID_ACL & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                        ACL = " AND ({0}.ID_ACL IS NULL OR {0}.ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & "))"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                        ACL = " AND ({0}.ID_ACL IS NULL OR {0}.ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & "))"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                        ACL = " AND ({0}.ID_ACL IS NULL OR {0}.ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & "))"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                        ACL = " AND ({0}.ID_ACL IS NULL OR {0}.ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & "))"
                    End If
                End If
                tmpTab = Nothing
                If ACL <> "" Then ACL = String.Format(ACL, table)
            Case "ACL"
                tmpTab = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                If tmpTab.Rows.Count <> 0 Then
                    If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                        ' For the ACL table itself, the condition applies to its own ID: level 0
                        ' keeps only the given id, and higher levels keep every ACL entry with the
                        ' same level value.
                        ACL = " AND " & table & ".ID = " & ID_ACL
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                        ACL = " AND " & table & ".ID IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                        ACL = " AND " & table & ".ID IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                        ACL = " AND " & table & ".ID IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                        ACL = " AND " & table & ".ID IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & ")"
                    End If
                End If
                tmpTab = Nothing
                If ACL <> "" Then ACL = String.Format(ACL, table)
            Case "FOERDER_KOPF", "AUFTRAG_KOPF" 'Quelle muss wegen Forst Auftrager heraus bei Holz direktverkauf
                tmpTab = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                If tmpTab.Rows.Count <> 0 Then
                    If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                        ' FOERDER_KOPF and AUFTRAG_KOPF compare ID_ACL_ORG without a NULL test, so
                        ' for FOERDER_KOPF any row with a NULL owner fails the comparison.
                        ACL = " AND " & table & ".ID_ACL_ORG = " & ID_ACL
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                        ACL = " AND " & table & ".ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                        ACL = " AND " & table & ".ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                        ACL = " AND " & table & ".ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                        ACL = " AND " & table & ".ID_ACL_ORG IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & ")"
                    End If
                End If
                tmpTab = Nothing
                If ACL <> "" Then
                    Select Case table
                        Case "AUFTRAG_KOPF"
                            ' AUFTRAG_KOPF gets its condition rewrapped so that rows with a NULL
                            ' owner are admitted as well.
                            ACL = " AND (" & Mid$(ACL, 6) & " OR " & table & ".ID_ACL_ORG IS NULL)"
                    End Select
                End If
            Case "HAB_KOPF" 'Quelle geht nicht wegen IN Abfrage
                ' HAB_KOPF only shows a message box and returns an empty string. MainFromWhere
                ' builds that filter inline instead.
                MsgBox("error hab_kopf")
            Case Else
                tmpTab = Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
                If tmpTab.Rows.Count <> 0 Then
                    If Not IsDBNull(tmpTab.Rows(0)("ID_ACL_0")) Then
                        ' The default form compares the table's column ID_ACL with no NULL
                        ' allowance, for example " AND KLR.ID_ACL = 7" for table KLR and id 7 at
                        ' level 0.
                        ACL = " AND " & table & ".ID_ACL = " & ID_ACL
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_1")) Then
                        ACL = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & tmpTab.Rows(0)("ID_ACL_1") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_2")) Then
                        ACL = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & tmpTab.Rows(0)("ID_ACL_2") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_3")) Then
                        ACL = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & tmpTab.Rows(0)("ID_ACL_3") & ")"
                    ElseIf Not IsDBNull(tmpTab.Rows(0)("ID_ACL_4")) Then
                        ACL = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & tmpTab.Rows(0)("ID_ACL_4") & ")"
                    End If
                End If
                tmpTab = Nothing
                ' T_RELTABLE always gets a condition. Without a level it admits only rows with a
                ' NULL ID_ACL, and otherwise it admits NULL rows or the matched ids.
                If table = "T_RELTABLE" Then
                    If ACL = "" Then
                        ACL = " AND T_RELTABLE.ID_ACL IS NULL"
                    Else
                        ACL = " AND (T_RELTABLE.ID_ACL IS NULL OR " & Mid$(ACL, 6) & ")"
                    End If
                End If
        End Select
    End Function
End Class
