' Extends C_Gen with lookups of localized column captions and lookup-table lists.
' LoadGeneratorColString sends a comma-separated ID list to a stored procedure in batches and keys
' the returned caption rows by ID. The GetTabele functions ask LoadColString for captions by ID
' and pair each caption with an ordinal and one or two table names. TEST_updColID gathers the
' generator column lists, loading each one first if it is empty, and then runs a conversion inside
' a transaction that it always rolls back.
Imports DevExpress.XtraEditors
Imports PelviRio
Imports WfpDAL.C_Data
Imports LanreTo.C_AppSettings
Imports WfpLoc.C_Loc
Imports LanreTo.C_Loc

Partial Public Class C_Gen

    ''' <summary>
    ''' Gives a dictionary keyed by the string ID in result column 0, with caption, string type and
    ''' LV caption taken from columns 1 to 3, and every entry tagged with pNodeTag. If the same ID
    ''' comes back in two rows, even across batches, Dictionary.Add throws.
    ''' </summary>
    Protected Shared Function LoadGeneratorColString(ByVal pNodeTag As String, ByVal pTypString As Integer, ByVal pIdStrings As String) As Dictionary(Of String, StringsColumn)
        Select Case pNodeTag
            Case ""
        End Select


        Dim dic As Dictionary(Of String, StringsColumn)
        Dim idlist As List(Of String)
        Dim ls As List(Of String) = Split(pIdStrings, ",").ToList
        ' Grouping on the trimmed value removes duplicates, and blanks are dropped after trimming.
        ' For example, "5, 7,5,,9" gives 5, 7 and 9. An empty pIdStrings leaves no IDs, so no
        ' query runs and an empty dictionary is returned.
        idlist = (From n In ls.GroupBy(Function(v) Trim(v)) Where n.Key.ToString <> "" Select Trim(n.Key)).ToList
        dic = New Dictionary(Of String, StringsColumn)
        Dim ctn As Integer = idlist.Count
        Dim ls250 As New List(Of String)
        For t As Integer = 0 To ctn - 1
            ls250.Add(idlist(t))
            ' A batch is sent when it holds 50 IDs or when the last ID has been added. For
            ' example, 120 IDs give batches of 50, 50 and 20, and 3 IDs give one batch, sent at t
            ' = 2.
            If ls250.Count = 50 Or t = ctn - 1 Then
                ' The batch goes to the procedure as a single comma-joined NVARCHAR(3000)
                ' parameter, together with the current Language and pTypString.
                Dim idlist250 As String = Join(ls250.ToArray, ",")

                Dim sqlstring As String = "wfp_LOAD_COL_STRING_SEL"
                Dim dt As DataTable
                Dim par() As SqlClient.SqlParameter = {ParBindNVarCh("LANGUAGE", 3, Language),
ParBindInt32("TYP", pTypString),
ParBindNVarCh("ID_STRINGS", 3000, idlist250)}
                dt = Table(sqlstring, par)
                ' Rows from every batch are added to the same dictionary, so the result covers all
                ' batches.
                For t1 As Integer = 0 To dt.Rows.Count - 1
                    dic.Add(dt.Rows(t1)(0).ToString, New StringsColumn With {.NodeTag = pNodeTag, .Caption = dt.Rows(t1)(1).ToString, .StringType = dt.Rows(t1)(2).ToString, .LVCaption = dt.Rows(t1)(3).ToString})
                Next
                ' Starts a fresh batch so that IDs already sent are not sent again.
                ls250 = New List(Of String)
            End If
        Next

        Return dic
    End Function

    ''' <summary>
    ''' The setting is inverted, so this returns True unless AUSGANGSRECHNUNG_DEAKTIVE is set to
    ''' True.
    ''' </summary>
    Protected Shared Function AllowAusgangRechData() As Boolean
        Return Not GetAppSettings(Of Boolean)("AUSGANGSRECHNUNG_DEAKTIVE")
    End Function

    ''' <summary>
    ''' Builds 15 entries, numbered 1 to 15, each pairing a caption with an ELD table and its base
    ''' table. IDs 11 and 2920 are requested but not placed in the list.
    ''' </summary>
    Public Shared Function GetTabeleEldatSmart() As List(Of MyList)
        Dim pColID As Collection
        '2903: REGEL RINDENKENNZ
        '2904: Regel Eigentumsart
        '2905: Regeln Zertifizierung
        '2906: Regel Kalamitaet
        '2907: Regeln Ausformung
        '2908: REGEL ME H3
        '2909: REGEL ME H5
        '2910: Regel Holzsorte
        '2911: Regel Erfassungsart
        '2912: REGEL GKL
        '2913: REGEL+KAT_ADRESS
        '2914: REGEL+HOLZART
        '2915: REGEL+STKL
        '2916: REGEL ME_VOLUME
        '2917: Regel Zertifizierung
        '2920: REGEL+LANDSCHADEN

        pColID = LoadColString(0, "11,2903,2904,2905,2906,2907,2908,2909,2910,2911,2912,2913,2914,2915,2916,2917,2920")

        ' Each Collection lookup by string key needs that ID to be present, because the VB
        ' Collection throws on a missing key. Several ELD tables share a base table: T_RINDENKENNZ
        ' for 2903 and 2909, T_ME for 2908 and 2916, and T_ZERT_ART for 2905 and 2917.
        Return New List(Of MyList) From {
         New MyList(pColID.Item("2903"), 1, "T_RINDENKENNZ_ELD", "T_RINDENKENNZ"),
         New MyList(pColID.Item("2904"), 2, "T_EIGENTUMSART_ELD", "T_EIGENTUMSART"),
         New MyList(pColID.Item("2905"), 3, "T_ZERT_ART_ELD", "T_ZERT_ART"),
         New MyList(pColID.Item("2906"), 4, "T_KALAMITAET_ELD", "T_KALAMITAET"),
         New MyList(pColID.Item("2907"), 5, "T_LIEFERART_ELD", "T_LIEFERART"),
         New MyList(pColID.Item("2908"), 6, "T_ME_ELD", "T_ME"),
         New MyList(pColID.Item("2909"), 7, "T_RINDENKENNZ_DMM_ELD", "T_RINDENKENNZ"),
         New MyList(pColID.Item("2910"), 8, "T_HOLZSORTE_ELD", "T_HOLZSORTE"),
         New MyList(pColID.Item("2911"), 9, "T_ERFASSUNGSART_ELD", "T_ERFASSUNGSART"),
         New MyList(pColID.Item("2912"), 10, "T_GKL_ELD", "T_GKL"),
         New MyList(pColID.Item("2913"), 11, "T_KAT_ADRESS_ELD", "T_KAT_ADRESS"),
         New MyList(pColID.Item("2914"), 12, "T_HOLZART_ELD", "T_HOLZART"),
         New MyList(pColID.Item("2915"), 13, "T_STKL_ELD", "T_STKL"),
         New MyList(pColID.Item("2916"), 14, "T_ME_VOLUME_ELD", "T_ME"),
         New MyList(pColID.Item("2917"), 15, "T_ZERT_ART_HOLZ_ELD", "T_ZERT_ART")}
    End Function
    ''' <summary>
    ''' Builds 21 FBW entries from one caption request covering IDs 3550 to 3570.
    ''' </summary>
    Public Shared Function GetTabelePlanung_FBW() As List(Of MyList)
        Dim pColID As Collection
        'T_FBW_Schadensstufe          '3564
        'T_FBW_Leistungsartengruppe '3561
        'T_FBW_Ertragsklasse         '3556
        'T_FBW_Eignung_Harvesterbefahrung(XC) '3557
        'T_FBW_Bewirtschaftungsart '3552
        'T_FBW_Massenermittlungsart '3562
        'T_FBW_WUCHSGEBIET     3569
        'T_FBW_WUCHSG_NR     3569
        'T_FBW_WUCHSBEZIRK_NR     3568
        'T_FBW_WUCHSBEZIRK     3568
        'T_FBW_WUCHSTEILBEZIRK_NR     3570
        'T_FBW_WUCHSTEILBEZIRK     3570
        'T_FBW_LEISTUNGSART     3560
        'T_FBW_LEISTUNGSART_KURZ     3560
        'T_FBW_HIEBSART     3558
        'T_FBW_Hoehenstufe       '3559
        'T_FBW_DURCHMESSERSTUFEN     '3554
        pColID = LoadColString(0, "3550,3551,3552,3553,3554,3555,3556,3557,3558,3559,3560,3561,3562,3563,3564,3565,3566" _
                           & ",3567,3568,3569,3570")

        ' IDs 3550 to 3570 map in order to ordinals 1 to 21, and here each entry names only one
        ' table.
        Return New List(Of MyList) From {
         New MyList(pColID.Item("3550"), 1, "T_FBW_BESTANDESART"),
         New MyList(pColID.Item("3551"), 2, "T_FBW_BETRIEBSART"),
         New MyList(pColID.Item("3552"), 3, "T_FBW_BEWIRTSCHAFTUNGSART"),
         New MyList(pColID.Item("3553"), 4, "T_FBW_DRINGLICHKEIT"),
         New MyList(pColID.Item("3554"), 5, "T_FBW_DURCHMESSERSTUFEN"),
         New MyList(pColID.Item("3555"), 6, "T_FBW_ENTSTEHUNGSART"),
         New MyList(pColID.Item("3556"), 7, "T_FBW_ERTRAGKLASSE"),
         New MyList(pColID.Item("3557"), 8, "T_FBW_HARVESTERBEFAHRBARKEIT"),
         New MyList(pColID.Item("3558"), 9, "T_FBW_HIEBSART"),
         New MyList(pColID.Item("3559"), 10, "T_FBW_HOEHENSTUFE"),
         New MyList(pColID.Item("3560"), 11, "T_FBW_LEISTUNGSART"),
         New MyList(pColID.Item("3561"), 12, "T_FBW_LEISTUNGSARTENGRUPPE"),
         New MyList(pColID.Item("3562"), 13, "T_FBW_MASSENERMITTLUNG"),
         New MyList(pColID.Item("3563"), 14, "T_FBW_MISCHUNGSFORM"),
         New MyList(pColID.Item("3564"), 15, "T_FBW_SCHADENSSTUFE"),
         New MyList(pColID.Item("3565"), 16, "T_FBW_SCHAFTQUALITAET"),
         New MyList(pColID.Item("3566"), 17, "T_FBW_SCHICHT"),
         New MyList(pColID.Item("3567"), 18, "T_FBW_STATUS_PLAN"),
         New MyList(pColID.Item("3568"), 19, "T_FBW_WUCHSBEZIRK"),
         New MyList(pColID.Item("3569"), 20, "T_FBW_WUCHSGEBIET"),
         New MyList(pColID.Item("3570"), 21, "T_FBW_WUCHSTEILBEZIRK")}
    End Function
    ''' <summary>
    ''' Builds 25 FMP entries. Their ordinals follow the table list, not the order of IDs in the
    ''' request string.
    ''' </summary>
    Public Shared Function GetTabelePlanung_FMP() As List(Of MyList)
        Dim pColID As Collection
        pColID = LoadColString(0, "4078,3145,3147,3047,3049,3044,3445,3455,3448,3444,3454,3460,3456,3446,3447,3449,3042,3087,3084, 3724, 3725, 3726,3727,3728,3729")

        ' 4078 is first in the request but gets ordinal 25, so the position of an ID in the
        ' request string does not set its ordinal.
        Return New List(Of MyList) From {
            New MyList(pColID.Item("3145"), 1, "T_FMP_BEFALLSKATEGORIE"),
            New MyList(pColID.Item("3147"), 2, "T_FMP_BEHANDLUNGSMASSNAHME"),
            New MyList(pColID.Item("3047"), 3, "T_FMP_DRINGLICHKEIT"),
            New MyList(pColID.Item("3049"), 4, "T_FMP_MASSNAHMEN"),
            New MyList(pColID.Item("3044"), 5, "T_FMP_MERKMAL"),
            New MyList(pColID.Item("3445"), 6, "T_FMP_PFLANZARBEITSSTAND"),
            New MyList(pColID.Item("3455"), 7, "T_FMP_PFLANZGROESSE"),
            New MyList(pColID.Item("3448"), 8, "T_FMP_PFLANZPFLEGESTAND"),
            New MyList(pColID.Item("3444"), 9, "T_FMP_PFLANZSCHUTZ"),
            New MyList(pColID.Item("3454"), 10, "T_FMP_PFLANZSORTIMENT"),
            New MyList(pColID.Item("3460"), 11, "T_FMP_PFLANZTYP"),
            New MyList(pColID.Item("3456"), 12, "T_FMP_PFLANZVERBAND"),
            New MyList(pColID.Item("3446"), 13, "T_FMP_PFLANZVERBISS"),
            New MyList(pColID.Item("3447"), 14, "T_FMP_PFLANZVERFAHREN"),
            New MyList(pColID.Item("3449"), 15, "T_FMP_PFLANZZUSATZ"),
            New MyList(pColID.Item("3042"), 16, "T_FMP_SCHAEDLING"),
            New MyList(pColID.Item("3087"), 17, "T_FMP_VERFAHREN"),
            New MyList(pColID.Item("3084"), 18, "T_FMP_WERKZEUG"),
            New MyList(pColID.Item("3724"), 19, "T_FMP_SCHUTZOBJEKT"),
            New MyList(pColID.Item("3725"), 20, "T_FMP_GEFAEHRDUNG"),
            New MyList(pColID.Item("3726"), 21, "T_FMP_FREIE_MEHRFACHAUSWAHL"),
            New MyList(pColID.Item("3727"), 22, "T_FMP_PFLANZMARKIERUNG"),
            New MyList(pColID.Item("3728"), 23, "T_FMP_PFLANZMISCHFORM"),
            New MyList(pColID.Item("3729"), 24, "T_FMP_PFLANZHERKUNFT"),
            New MyList(pColID.Item("4078"), 25, "T_FMP_AA_DIENSTLEISTUNGSART")}
    End Function


    ''' <summary>
    ''' Returns bOK, which stays False on every path.
    ''' </summary>
    Private Shared Function TEST_updColID() As Boolean
        Dim bOK As Boolean = False
        Dim ls As List(Of GeneratorColumn)

        ls = New List(Of GeneratorColumn)
        ' Each list is loaded only when empty, so lists that are already filled are reused as they
        ' are.
        If alHabVertrag.Count = 0 Then LoadAlHab_VermVertrag()
        ls.AddRange(alHabVertrag)

        If alRech.Count = 0 Then LoadalRech(True, "")
        ls.AddRange(alRech)
        ' Unlike the other lists, the order list is reloaded with "HAB" on every call before it is
        ' added.
        LoadAlAuftrag("HAB")
        ls.AddRange(alAuftrag)
        If alHAB.Count = 0 Then LoadAlHab()
        ls.AddRange(alHAB)

        ' Delivery-note columns are kept in their own list and passed to the conversion apart from
        ' the others.
        Dim ls_Lieferschein As New List(Of GeneratorColumn)
        If alLieferschein.Count = 0 Then LoadAlLieferschein()
        ls_Lieferschein.AddRange(alLieferschein)

        Dim tbName As String
        Dim colName As String
        Dim sqlSEL As String

        tbName = "MODELS"
        colName = "MODEL_OLD"
        ' Selects the single MODELS row with ID 6149 and reads its MODEL_OLD column under the
        ' alias CONFIG.
        sqlSEL = "SELECT ID, MODEL_OLD CONFIG, RELATION FROM MODELS WHERE " _
                        & " ID = " & 6149

        ' Everything that DoConvertion_GenIDs_Table writes happens inside this transaction.
        BeginTransaction()
        Try

            DoConvertion_GenIDs_Table(1, ls, ls_Lieferschein, tbName, colName, sqlSEL)

            ' Rolls back even after a successful conversion, so none of its writes are kept.
            Rollback()
        Catch ex As Exception
            ' The exception is swallowed after the rollback, so the caller sees the same False
            ' either way.
            Rollback()
        End Try
        Return bOK
    End Function
End Class
