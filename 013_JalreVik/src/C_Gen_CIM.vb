' Describes the selectable columns of a query builder over CIM_KOPF and its related tables.
' ComboTypArr registers each column id with its caption and caption group. GetColumn turns an id
' into a qualified SQL column expression plus a display format. GetFrom appends the JOIN that id
' needs to a growing FROM string. The methods are tied together only by the numeric ids, so a new
' column needs the same id in all three; ids 80, 90, 200 and 205 appear only in GetFrom, as join
' prerequisites for other ids.
Imports MelriTo
Imports MidetorComm
Imports MidetorCommDx
Imports WfpLoc
Public Class C_Gen_CIM
    Inherits C_Gen

    ''' <summary>
    ''' Fills pArrComboByRef through Addlv with one entry per column id, each carrying its caption
    ''' column(s) and the caption of the group it belongs to. The ids passed here must match the
    ''' cases in GetColumn and GetFrom, or the chosen entry produces an empty column or no join.
    ''' </summary>
    Public Sub ComboTypArr(ByRef pArrComboByRef As String(,), pNodeTag As String)
        Dim strGenAll As String = "3632,3633,3634,3635,2216,3713"
        ' Group captions are loaded with type 1 and keyed by id string; the indexer lookups below
        ' throw KeyNotFoundException if the returned dictionary lacks one of those keys.
        Dim dicStrCols As System.Collections.Generic.Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 1, strGenAll)
        Dim strDef = dicStrCols("3632")
        Dim strMaster = dicStrCols("3633")
        Dim strVers = dicStrCols("3634")
        Dim strEVU = dicStrCols("3635")
        Dim strAuftrag = dicStrCols("3713")
        ' Column captions are loaded with type 2; every key read from dicStrColsTab below must
        ' appear in this list or the lookup throws.
        Dim dicStrColsTab As System.Collections.Generic.Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2, "90,91,947,62,60,63,61,721,1070,1071,2768,602,2209,3592,2191,2216,3604,3605,3606,3607,3608,3609,3610,3611,3612,3613,3614,3615,3616,3617,3618,3619,3620,3621,3622,3623,3624,3625,3626,3627,3628,3629,3630,3631,3646,3647,3648,2194,432,3714,3715,3716,3717,3824")

        ' The ID column has a literal caption instead of a loaded one.
        Addlv(pArrComboByRef, 1, New StringsColumn("ID"), strDef, False)
        Addlv(pArrComboByRef, 2, dicStrColsTab("3605"), strDef, False)
        Addlv(pArrComboByRef, 3, dicStrColsTab("90"), strDef, False)
        Addlv(pArrComboByRef, 4, dicStrColsTab("947"), strDef, False)
        Addlv(pArrComboByRef, 5, dicStrColsTab("62"), strDef, False)
        Addlv(pArrComboByRef, 6, dicStrColsTab("60"), strDef, False)
        Addlv(pArrComboByRef, 7, dicStrColsTab("63"), strDef, False)
        Addlv(pArrComboByRef, 8, dicStrColsTab("61"), strDef, False)
        Addlv(pArrComboByRef, 9, dicStrColsTab("91"), strDef, False)
        Addlv(pArrComboByRef, 10, dicStrColsTab("3608"), strDef, False)
        Addlv(pArrComboByRef, 11, dicStrColsTab("3606"), strDef, False)
        Addlv(pArrComboByRef, 12, dicStrColsTab("2209"), strDef, False)
        ' Passing an array gives the entry a caption built from two columns, here the transport
        ' caption paired with the 1071 caption, matching the LANG column GetColumn returns for id
        ' 13.
        Addlv(pArrComboByRef, 13, New StringsColumn() {dicStrColsTab("2209"), dicStrColsTab("1071")}, strDef, False)
        Addlv(pArrComboByRef, 14, dicStrColsTab("3607"), strDef, False)
        Addlv(pArrComboByRef, 15, dicStrColsTab("2191"), strDef, False)
        Addlv(pArrComboByRef, 16, dicStrColsTab("2216"), strDef, False)
        Addlv(pArrComboByRef, 17, dicStrColsTab("3646"), strDef, False)
        Addlv(pArrComboByRef, 18, dicStrColsTab("3648"), strDef, False)
        Addlv(pArrComboByRef, 19, dicStrColsTab("3647"), strDef, False)
        Addlv(pArrComboByRef, 20, dicStrColsTab("2194"), strDef, False)
        Addlv(pArrComboByRef, 21, dicStrColsTab("432"), strDef, False)

        ' Ids 40 to 70 form the second group; id 55 is skipped, and GetColumn and GetFrom have no
        ' case for it either.
        Addlv(pArrComboByRef, 40, dicStrColsTab("3622"), strMaster, False)
        Addlv(pArrComboByRef, 41, dicStrColsTab("3623"), strMaster, False)
        Addlv(pArrComboByRef, 42, dicStrColsTab("3624"), strMaster, False)
        Addlv(pArrComboByRef, 43, dicStrColsTab("3625"), strMaster, False)
        Addlv(pArrComboByRef, 44, dicStrColsTab("3626"), strMaster, False)
        Addlv(pArrComboByRef, 45, dicStrColsTab("3612"), strMaster, False)
        Addlv(pArrComboByRef, 46, dicStrColsTab("3613"), strMaster, False)
        Addlv(pArrComboByRef, 47, dicStrColsTab("3614"), strMaster, False)
        Addlv(pArrComboByRef, 48, dicStrColsTab("3615"), strMaster, False)
        Addlv(pArrComboByRef, 49, dicStrColsTab("3616"), strMaster, False)
        Addlv(pArrComboByRef, 50, dicStrColsTab("3617"), strMaster, False)
        Addlv(pArrComboByRef, 51, dicStrColsTab("3618"), strMaster, False)
        Addlv(pArrComboByRef, 52, dicStrColsTab("3619"), strMaster, False)
        Addlv(pArrComboByRef, 53, dicStrColsTab("3620"), strMaster, False)
        Addlv(pArrComboByRef, 54, dicStrColsTab("3621"), strMaster, False)
        ' Ids 56 to 70 cover five relation tables with three fields each; the second caption
        ' cycles through 1070, 1071 and 2768 in step with the KURZ, LANG and BESCHREIBUNG columns
        ' GetColumn returns for the same ids.
        Addlv(pArrComboByRef, 56, New StringsColumn() {dicStrColsTab("3627"), dicStrColsTab("1070")}, strMaster, False)
        Addlv(pArrComboByRef, 57, New StringsColumn() {dicStrColsTab("3627"), dicStrColsTab("1071")}, strMaster, False)
        Addlv(pArrComboByRef, 58, New StringsColumn() {dicStrColsTab("3627"), dicStrColsTab("2768")}, strMaster, False)
        Addlv(pArrComboByRef, 59, New StringsColumn() {dicStrColsTab("3628"), dicStrColsTab("1070")}, strMaster, False)
        Addlv(pArrComboByRef, 60, New StringsColumn() {dicStrColsTab("3628"), dicStrColsTab("1071")}, strMaster, False)
        Addlv(pArrComboByRef, 61, New StringsColumn() {dicStrColsTab("3628"), dicStrColsTab("2768")}, strMaster, False)
        Addlv(pArrComboByRef, 62, New StringsColumn() {dicStrColsTab("3629"), dicStrColsTab("1070")}, strMaster, False)
        Addlv(pArrComboByRef, 63, New StringsColumn() {dicStrColsTab("3629"), dicStrColsTab("1071")}, strMaster, False)
        Addlv(pArrComboByRef, 64, New StringsColumn() {dicStrColsTab("3629"), dicStrColsTab("2768")}, strMaster, False)
        Addlv(pArrComboByRef, 65, New StringsColumn() {dicStrColsTab("3630"), dicStrColsTab("1070")}, strMaster, False)
        Addlv(pArrComboByRef, 66, New StringsColumn() {dicStrColsTab("3630"), dicStrColsTab("1071")}, strMaster, False)
        Addlv(pArrComboByRef, 67, New StringsColumn() {dicStrColsTab("3630"), dicStrColsTab("2768")}, strMaster, False)
        Addlv(pArrComboByRef, 68, New StringsColumn() {dicStrColsTab("3631"), dicStrColsTab("1070")}, strMaster, False)
        Addlv(pArrComboByRef, 69, New StringsColumn() {dicStrColsTab("3631"), dicStrColsTab("1071")}, strMaster, False)
        Addlv(pArrComboByRef, 70, New StringsColumn() {dicStrColsTab("3631"), dicStrColsTab("2768")}, strMaster, False)

        Addlv(pArrComboByRef, 81, dicStrColsTab("602"), strVers, False)
        Addlv(pArrComboByRef, 82, dicStrColsTab("3609"), strVers, False)
        Addlv(pArrComboByRef, 83, dicStrColsTab("3610"), strVers, False)

        ' Id 91 pairs the station caption with the 721 caption, while id 92 uses the station
        ' caption alone; GetColumn maps them to NUMMER and LANG.
        Addlv(pArrComboByRef, 91, New StringsColumn() {dicStrColsTab("3592"), dicStrColsTab("721")}, strEVU, False)
        Addlv(pArrComboByRef, 92, dicStrColsTab("3592"), strEVU, False)
        Addlv(pArrComboByRef, 93, dicStrColsTab("3611"), strEVU, False)

        ' Id 205 is left out of the list because it only sets up the station lookup that ids 204,
        ' 206 and 207 build on.
        Addlv(pArrComboByRef, 201, dicStrColsTab("3714"), strAuftrag, False)
        Addlv(pArrComboByRef, 202, dicStrColsTab("3715"), strAuftrag, False)
        Addlv(pArrComboByRef, 203, dicStrColsTab("3716"), strAuftrag, False)
        Addlv(pArrComboByRef, 204, dicStrColsTab("3717"), strAuftrag, False)
        Addlv(pArrComboByRef, 206, New StringsColumn() {dicStrColsTab("3824"), dicStrColsTab("721")}, strAuftrag, False)
        Addlv(pArrComboByRef, 207, dicStrColsTab("3824"), strAuftrag, False)

    End Sub
    ''' <summary>
    ''' Maps a column id to its table-qualified SQL expression and returns the display format
    ''' through pstrFormatByRef, for example id 5 gives CIM_KOPF.DATUM with dd.MM.yyyy.
    ''' </summary>
    Public Overloads Function GetColumn(pTyp As String,
                                 pId As Integer,
                                 pAgregate As Boolean,
                                 pInGroupBy As Boolean,
                                 ByRef pstrFormatByRef As String,
                                 ByRef pstrAgregateByRef As String) As String

        Dim dicStrCols As System.Collections.Generic.Dictionary(Of String, StringsColumn) = WfpLoc.C_Loc.LoadColString(0, "1294,1295")

        Dim strret As String = ""
        ' Both outputs are reset first, so an id with no format, or an id with no case at all
        ' (which returns an empty string), never carries over a value the caller's variables held
        ' before.
        pstrAgregateByRef = ""
        pstrFormatByRef = ""
        Select Case pId
            Case 1 : strret = "CIM_KOPF.ID" : pstrFormatByRef = "0x"
            Case 2 : strret = "CIM_KOPF.NUMMER"
            Case 3 : strret = "ACL.KURZ"
            Case 4 : strret = "ACL.LANG"
            Case 5 : strret = "CIM_KOPF.DATUM" : pstrFormatByRef = "dd.MM.yyyy"
            Case 6 : strret = "USERS.KURZ"
            Case 7 : strret = "CIM_KOPF.DATUM_ANDERUNG" : pstrFormatByRef = "dd.MM.yyyy"
            Case 8 : strret = "USERS_AND.KURZ"
            Case 9 : strret = "ACL_ORG.KURZ"
            Case 10 : strret = "CIM_KOPF.DATUM_AUSSTELLUNG" : pstrFormatByRef = "dd.MM.yyyy"
            Case 11 : strret = "CIM_KOPF.TRANSPORTMITTEL_NR"

            Case 12 : strret = "T_TRANSPORTMITTEL.KURZ"
            Case 13 : strret = "T_TRANSPORTMITTEL.LANG"

            Case 14 : strret = "CIM_KOPF.BEMERKUNG"
            Case 15 : strret = "BEREITSMELDUNG.NUMMER"
            Case 16 : strret = "ANNAHMESCHEIN.NUMMER"
            Case 17 : strret = "CIM_KOPF.GV_ID"
            Case 18 : strret = "CIM_KOPF.NHM_NR"
            Case 19 : strret = "CIM_KOPF.VERSAND_NR"
            Case 20 : strret = "VERTRAG_KOPF.NUMMER"
            ' HAB_NAME is not a stored column; it comes from the XML_HDS derived table that
            ' GetFrom builds for id 21.
            Case 21 : strret = "XML_HDS.HAB_NAME"


            Case 40 : strret = "CIM_KOPF_FREE.FREIDATUM1" : pstrFormatByRef = "dd.MM.yyyy"
            Case 41 : strret = "CIM_KOPF_FREE.FREIDATUM2" : pstrFormatByRef = "dd.MM.yyyy"
            Case 42 : strret = "CIM_KOPF_FREE.FREIDATUM3" : pstrFormatByRef = "dd.MM.yyyy"
            Case 43 : strret = "CIM_KOPF_FREE.FREIDATUM4" : pstrFormatByRef = "dd.MM.yyyy"
            Case 44 : strret = "CIM_KOPF_FREE.FREIDATUM5" : pstrFormatByRef = "dd.MM.yyyy"
            Case 45 : strret = "CIM_KOPF_FREE.FREITEXT1"
            Case 46 : strret = "CIM_KOPF_FREE.FREITEXT2"
            Case 47 : strret = "CIM_KOPF_FREE.FREITEXT3"
            Case 48 : strret = "CIM_KOPF_FREE.FREITEXT4"
            Case 49 : strret = "CIM_KOPF_FREE.FREITEXT5"
            Case 50 : strret = "CIM_KOPF_FREE.FREINUM1" : pstrFormatByRef = "0.00"
            Case 51 : strret = "CIM_KOPF_FREE.FREINUM2" : pstrFormatByRef = "0.00"
            Case 52 : strret = "CIM_KOPF_FREE.FREINUM3" : pstrFormatByRef = "0.00"
            Case 53 : strret = "CIM_KOPF_FREE.FREINUM4" : pstrFormatByRef = "0.00"
            Case 54 : strret = "CIM_KOPF_FREE.FREINUM5" : pstrFormatByRef = "0.00"

            ' CIM_T_RELTABLE1 to 5 are aliases of one T_RELTABLE table, joined once per relation
            ' slot by GetFrom.
            Case 56 : strret = "CIM_T_RELTABLE1.KURZ"
            Case 57 : strret = "CIM_T_RELTABLE1.LANG"
            Case 58 : strret = "CIM_T_RELTABLE1.BESCHREIBUNG"
            Case 59 : strret = "CIM_T_RELTABLE2.KURZ"
            Case 60 : strret = "CIM_T_RELTABLE2.LANG"
            Case 61 : strret = "CIM_T_RELTABLE2.BESCHREIBUNG"
            Case 62 : strret = "CIM_T_RELTABLE3.KURZ"
            Case 63 : strret = "CIM_T_RELTABLE3.LANG"
            Case 64 : strret = "CIM_T_RELTABLE3.BESCHREIBUNG"
            Case 65 : strret = "CIM_T_RELTABLE4.KURZ"
            Case 66 : strret = "CIM_T_RELTABLE4.LANG"
            Case 67 : strret = "CIM_T_RELTABLE4.BESCHREIBUNG"
            Case 68 : strret = "CIM_T_RELTABLE5.KURZ"
            Case 69 : strret = "CIM_T_RELTABLE5.LANG"
            Case 70 : strret = "CIM_T_RELTABLE5.BESCHREIBUNG"


            ' The VERTRAG_KOPF_EVU alias lets this contract join coexist with the plain
            ' VERTRAG_KOPF join of id 20 in one FROM string.
            Case 81 : strret = "VERTRAG_KOPF_EVU.NUMMER"
            Case 82 : strret = "CIM_EVU.PREIS_SUM" : pstrFormatByRef = "0.00"
            Case 83 : strret = "CIM_EVU.KM_SUM" : pstrFormatByRef = "0"

            Case 91 : strret = "T_BAHN_STATION.NUMMER"
            Case 92 : strret = "T_BAHN_STATION.LANG"
            Case 93 : strret = "CIM_EVU_DETAIL.KM" : pstrFormatByRef = "0"

            ' These FB_ tables and the station aliases below are reached through the join chain
            ' that GetFrom builds from CIM_KOPF.ID_FB_FRACHTBRIEFE.
            Case 201 : strret = "FB_frachtbriefe.original_filename"
            Case 202 : strret = "FB_empfangsbhf.bhfname"
            Case 203 : strret = "FB_versandbhf.bhfname"
            Case 204 : strret = "T_BAHN_STATION_VERSAND_NATIONEN.KURZ_NATIO"
            Case 206 : strret = "T_BAHN_STATION_VERSAND.NUMMER"
            Case 207 : strret = "T_BAHN_STATION_VERSAND.LANG"
        End Select

        Return strret

    End Function

    ''' <summary>
    ''' Returns pStrFrom extended by the JOIN that column pId needs and sets pBasicTableByRef to the
    ''' root table, so repeated calls for several columns accumulate one FROM string.
    ''' </summary>
    Public Overloads Function GetFrom(pTyp As String, pId As Integer, pStrFrom As String, ByRef pBasicTableByRef As String) As String
        Dim strret As String
        Dim strAdd As String = ""
        pBasicTableByRef = "CIM_KOPF"
        Dim bolGroupBy As Boolean
        Select Case pId
            Case 3, 4 : strAdd = " LEFT JOIN ACL  ON ACL.ID = CIM_KOPF.ID_ACL "
            Case 6 : strAdd = " LEFT JOIN USERS ON USERS.ID = CIM_KOPF.ID_USERS "
            ' USERS is joined a second time under the USERS_AND alias so the creating and the
            ' modifying user can both be selected.
            Case 8 : strAdd = " LEFT JOIN USERS USERS_AND ON USERS_AND.ID = CIM_KOPF.ID_USERS_ANDERUNG "
            Case 9 : strAdd = " LEFT JOIN ACL ACL_ORG  ON ACL_ORG.ID = CIM_KOPF.ID_ACL_ORG "
            Case 12, 13 : strAdd = " LEFT JOIN T_TRANSPORTMITTEL ON T_TRANSPORTMITTEL.ID = CIM_KOPF.ID_T_TRANSPORTMITTEL "
            Case 15 : strAdd = " LEFT JOIN BEREITSMELDUNG ON BEREITSMELDUNG.ID = CIM_KOPF.ID_BEREITSMELDUNG "
            Case 16 : strAdd = " LEFT JOIN ANNAHMESCHEIN ON ANNAHMESCHEIN.ID = CIM_KOPF.ID_ANNAHMESCHEIN "

            Case 20 : strAdd = " LEFT JOIN VERTRAG_KOPF ON VERTRAG_KOPF.ID = CIM_KOPF.ID_VERTRAG_KOPF "


            ' Builds a comma-separated list of distinct, trimmed HAB_KOPF names per CIM_KOPF row:
            ' FOR XML PATH('') joins them as '#!A#!B', Replace turns that into ', A, B', and STUFF
            ' drops the first two characters, giving 'A, B'.
            Case 21 : strAdd = "  LEFT JOIN    (   SELECT DISTINCT DETAIL_XML.ID,  ( SELECT  STUFF(Replace((SELECT DISTINCT '#!' + LTRIM(RTRIM(HAB_KOPF.NAME)) AS [text()] FROM CIM_KOPF LEFT JOIN HAB ON HAB.ID_CIM_KOPF = CIM_KOPF.ID LEFT JOIN HAB_KOPF ON HAB_KOPF.ID= HAB.ID_HAB_KOPF WHERE CIM_KOPF.ID = DETAIL_XML.ID FOR XML PATH('')),'#!',', '), 1, 2, '') ) HAB_NAME FROM CIM_KOPF DETAIL_XML LEFT JOIN HAB ON DETAIL_XML.ID = HAB.ID_CIM_KOPF ) XML_HDS ON XML_HDS.ID = CIM_KOPF.ID"

            Case 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50, 51, 52, 53, 54
                strAdd = " LEFT JOIN  CIM_KOPF_FREE ON CIM_KOPF_FREE.ID_CIM_KOPF = CIM_KOPF.ID "
            ' The ON condition refers to CIM_KOPF_FREE, which only the join for ids 40 to 54
            ' introduces, so pStrFrom is first passed through GetFrom with id 40 before this join
            ' is appended.
            Case 56, 57, 58 : pStrFrom = GetFrom(pTyp, 40, pStrFrom) : strAdd = " LEFT JOIN T_RELTABLE CIM_T_RELTABLE1 ON CIM_T_RELTABLE1.ID = CIM_KOPF_FREE.ID_T_RELTABLE1 "
            Case 59, 60, 61 : pStrFrom = GetFrom(pTyp, 40, pStrFrom) : strAdd = " LEFT JOIN T_RELTABLE CIM_T_RELTABLE2 ON CIM_T_RELTABLE2.ID = CIM_KOPF_FREE.ID_T_RELTABLE2 "
            Case 62, 63, 64 : pStrFrom = GetFrom(pTyp, 40, pStrFrom) : strAdd = " LEFT JOIN T_RELTABLE CIM_T_RELTABLE3 ON CIM_T_RELTABLE3.ID = CIM_KOPF_FREE.ID_T_RELTABLE3 "
            Case 65, 66, 67 : pStrFrom = GetFrom(pTyp, 40, pStrFrom) : strAdd = " LEFT JOIN T_RELTABLE CIM_T_RELTABLE4 ON CIM_T_RELTABLE4.ID = CIM_KOPF_FREE.ID_T_RELTABLE4 "
            Case 68, 69, 70 : pStrFrom = GetFrom(pTyp, 40, pStrFrom) : strAdd = " LEFT JOIN T_RELTABLE CIM_T_RELTABLE5 ON CIM_T_RELTABLE5.ID = CIM_KOPF_FREE.ID_T_RELTABLE5 "

            ' Id 80 has no column or caption of its own; it exists so ids 81, 90, 93 and 94 can
            ' request the CIM_EVU join as a prerequisite.
            Case 80, 82, 83 : strAdd = " LEFT JOIN CIM_EVU ON CIM_EVU.ID_CIM_KOPF = CIM_KOPF.ID "
            Case 81 : pStrFrom = GetFrom(pTyp, 80, pStrFrom) : strAdd = " LEFT JOIN VERTRAG_KOPF VERTRAG_KOPF_EVU On VERTRAG_KOPF_EVU.ID = CIM_EVU.ID_VERTRAG_KOPF "

            ' Ids 91 and 92 chain through here to id 80, so their station join ends up after both
            ' the CIM_EVU and CIM_EVU_DETAIL joins it depends on.
            Case 90, 93, 94 : pStrFrom = GetFrom(pTyp, 80, pStrFrom) : strAdd = " LEFT JOIN CIM_EVU_DETAIL ON CIM_EVU_DETAIL.ID_CIM_EVU = CIM_EVU.ID "
            Case 91, 92 : pStrFrom = GetFrom(pTyp, 90, pStrFrom) : strAdd = " LEFT JOIN T_BAHN_STATION On T_BAHN_STATION.ID = CIM_EVU_DETAIL.ID_T_BAHN_STATION "

            Case 200, 201 : strAdd = " LEFT JOIN FB_frachtbriefe On FB_frachtbriefe.ID = CIM_KOPF.ID_FB_FRACHTBRIEFE "
            Case 202 : pStrFrom = GetFrom(pTyp, 200, pStrFrom) : strAdd = " LEFT JOIN FB_empfangsbhf On FB_empfangsbhf.ID_FB_frachtbriefe = FB_frachtbriefe.ID "
            Case 203 : pStrFrom = GetFrom(pTyp, 200, pStrFrom) : strAdd = " LEFT JOIN FB_versandbhf On FB_versandbhf.ID_FB_frachtbriefe = FB_frachtbriefe.ID "
            ' Id 204 is the deepest chain: it goes through 206, then 205, then 203, then 200,
            ' because its ON condition needs the T_BAHN_STATION_VERSAND alias at the end of that
            ' chain.
            Case 204 : pStrFrom = GetFrom(pTyp, 206, pStrFrom) : strAdd = " LEFT JOIN T_NATIONEN T_BAHN_STATION_VERSAND_NATIONEN  On T_BAHN_STATION_VERSAND_NATIONEN.ID = T_BAHN_STATION_VERSAND.ID_T_NATIONEN"
            ' OUTER APPLY picks the stations whose NUMMER equals the dispatch station number of
            ' the waybill and that also occur in this CIM_KOPF's EVU details; when none match, the
            ' row is kept with a null ID, so the join for ids 206 and 207 finds no station.
            Case 205 : pStrFrom = GetFrom(pTyp, 203, pStrFrom) : strAdd = " outer apply (select TBS.ID from T_BAHN_STATION TBS left join CIM_EVU CE on CE.ID_CIM_KOPF = CIM_KOPF.ID left join CIM_EVU_DETAIL CED on CED.ID_CIM_EVU = CE.ID WHERE TBS.NUMMER = FB_versandbhf.bhfnr AND TBS.ID = CED.ID_T_BAHN_STATION) T_BAHN_VERSAND_ID"
            Case 206, 207 : pStrFrom = GetFrom(pTyp, 205, pStrFrom) : strAdd = " LEFT JOIN T_BAHN_STATION T_BAHN_STATION_VERSAND ON T_BAHN_STATION_VERSAND.ID = T_BAHN_VERSAND_ID.ID"

        End Select

        ' An empty start string begins from the root table, so the first join is appended directly
        ' after CIM_KOPF.
        If pStrFrom = "" Then pStrFrom = pBasicTableByRef

        If bolGroupBy Then
            strret = " FROM " & pStrFrom & IIf(InStr(pStrFrom, strAdd) = 0, strAdd, "")
        Else
            ' The join is appended only if its exact text is not yet in pStrFrom; ids 3 and 4 both
            ' yield the same ACL join, so requesting both adds it once, and shared prerequisites
            ' pulled in by several ids are not repeated.
            strret = pStrFrom + If(InStr(pStrFrom, strAdd) = 0, strAdd, "")
        End If

        Return strret

    End Function

End Class
