Imports WfpLoc.C_Loc
Imports WfpDAL.C_Data
Imports WfpGen.TypeReflection
Imports MelriTo
Imports PelviRio
Imports WfpCommGlDx
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports LanreTo
Imports MelriTo.C_EncryptDecrypt
Imports System.Data.OleDb

Partial Public Class C_Gen

    ''' <summary>
    ''' This adds the invoice columns to alRech for every address type that may carry invoices:
    ''' header fields, address details, free fields, goods lines and payment date. After that come
    ''' the signed revenue totals over all types. bolWaren adds the goods-line columns, and strAdr
    ''' limits the address detail block to the type whose TYP matches, or to all types when it is
    ''' empty.
    ''' </summary>
    Protected Shared Sub LoadalRech(bolWaren As Boolean, strAdr As String)
        ' The caption numbers read through col further down come from this list. A caption number
        ' added below belongs in this list as well.
        Dim col As Collection = LoadColString(1, "44,110,309,307,575,696,698,700,705,723,724,725,726,728,729,884,885,1835,1839,1836,1981,62,63,806,857,702,843,1000,1003,1004,1006,1007,1008,1009,1010,1011,1012,1013,1070,1082,869,1473,1474,111,113,114,118,120,122,710,711,712,1472,2756,2872,3461,848,849,850,851,852,853,845,846,847,2808,2809,2810,2768,1071,854,855,856,680,695,682,683,684,685,735,721,681,734,1556,1557,1550,1546,757,1821,758,328,2806,2807,1072,2492,2494,1525,1528,2682,2683,2684,759,760,686,687,688,689,690,691,692,1817,1818,1819,1820,1530,3536,1794,1342,1343,1344,1345,1346,1347,1348,1349,1350,1351,1352,1353,1354,1355,1356,1357,1358,1359,1360,1361,1362,1363,1364,1365,1366,1367,1368,1369,1370,1371,2798,2799,2800,2801,2802,3464,3535,4160")
        ' This is the default currency code, appended to the captions of the exchange-rate
        ' columns. If T_WAEHRUNG has no row with STANDART = 1, the placeholder "???" stays.
        Dim strWAE As String = "???"
        ' The query has no ORDER BY, so if more than one currency carries STANDART = 1, the code
        ' takes whichever row the database returns first. Only KURZ is read. ToString turns a NULL
        ' KURZ into an empty string, so in that case "???" is replaced by nothing. strWAE appears
        ' only in the captions of columns 500185, 500186 and 500187.
        With Table("SELECT KURZ FROM T_WAEHRUNG WHERE STANDART = 1")
            ' The row check avoids an index error when no default currency is set.
            If .Rows.Count > 0 Then strWAE = .Rows(0)(0).ToString
        End With

        ' dtAdrArt is read twice. The first loop builds the pivot and the per-type joins, and the
        ' second adds the per-type columns. Both loops walk the rows in the same order, so every
        ' RK{id} alias a column reads was created in the first loop. With no rows, only the base
        ' column 499999 and the fixed totals are added, and the pivot selects nothing but ID_HAB.
        Dim dtAdrArt As DataTable
        ' Only address types that are not flagged UNZULASSIG and are flagged IST_RECHNUNG become
        ' invoice columns. LANG_RECH falls back from BEZEICHNUNG_RECH to LANG to KURZ. LV_TYP is
        ' the first two characters of KURZ. ORDER BY LDNR fixes intRow, and OriginalColumnId and
        ' OrigColId2 depend on intRow.
        dtAdrArt = Table("SELECT ID,ISNULL(ISNULL(BEZEICHNUNG_RECH,LANG),KURZ) AS LANG_RECH , ISNULL(LANG,KURZ)  LANG_ADR , LEFT(KURZ,2) LV_TYP ,TYP,T_KAT_ADRESS.IST_AUSGANGSRECHNUNG,T_KAT_ADRESS.IST_WALDBESITZER FROM T_KAT_ADRESS WHERE ISNULL(UNZULASSIG,0)=0 AND ISNULL(IST_RECHNUNG,0)=1 ORDER BY LDNR")

        ' strJoins collects the pivot's select list. Each type appends a fragment that starts with
        ' a comma, so the whole text can follow RECH_HOLZ_HAB.ID_HAB directly. With types 3 and 5
        ' it lists RK3, ID_T_ME3, PREIS_EINH3 and MENGE3, then the same four names ending in 5.
        Dim strJoins As String = ""
        ' strMwst collects three LEFT JOINs per type. It goes after the pivot's closing alias RK
        ' because its ON clauses read the pivot's output columns, which do not exist before that
        ' point in the text.
        Dim strMwst As String = ""

        ' Pivots the invoice lines per HAB into one set of columns per address type: RK{id}
        ' (invoice head), ID_T_ME{id}, PREIS_EINH{id} and MENGE{id}. MAX over CASE only collapses
        ' the GROUP BY ID_HAB; each of the four columns is its own MAX. The alias suffix is the
        ' type ID, and every later reference to RK.MENGE{id}, RK.PREIS_EINH{id}, RK{id} or
        ' RECH_ME{id} depends on this exact naming.
        For intRow = 0 To dtAdrArt.Rows.Count - 1
            ' In MENGE{id}, the inner CASE picks the HAB quantity column by the first unit flag
            ' set on T_ME, tested in the order FM, RM, ATTO, SRM, MWH, TRANSP, LUTRO. A unit with
            ' RM = 1 reads HAB.MENGE_RM. A unit with no flag set falls to HAB.MENGE, and a line
            ' with no unit row gives NULL. The type ID is inserted by String.Format, so each type
            ' gets its own four column names.
            strJoins &= String.Format(",MAX(CASE WHEN RECH_KOPF.ID_T_KAT_ADRESS = {0} THEN RECH_HOLZ_HAB.ID_RECH_KOPF ELSE NULL END) AS RK{0}," &
                                      "MAX(CASE WHEN RECH_KOPF.ID_T_KAT_ADRESS = {0} THEN RECH_HOLZ.ID_T_ME          ELSE NULL END) AS ID_T_ME{0}," &
                                      "MAX(CASE WHEN RECH_KOPF.ID_T_KAT_ADRESS = {0} THEN RECH_HOLZ.PREIS_EINH       ELSE NULL END) AS PREIS_EINH{0}," &
                                      "MAX(CASE WHEN RECH_KOPF.ID_T_KAT_ADRESS = {0} THEN (CASE WHEN T_ME.ID IS NULL THEN NULL WHEN T_ME.FM   =1 THEN HAB.KUBATUR " &
                                                                                                                                "WHEN T_ME.RM   =1 THEN HAB.MENGE_RM " &
                                                                                                                                "WHEN T_ME.ATTO =1 THEN HAB.MENGE_ATTO " &
                                                                                                                                "WHEN T_ME.SRM  =1 THEN HAB.MENGE_SRM " &
                                                                                                                                "WHEN T_ME.MWH  =1 THEN HAB.MENGE_MWH " &
                                                                                                                                "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                                                                                                "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO ELSE HAB.MENGE END)          ELSE NULL END) AS MENGE{0}", dtAdrArt.Rows(intRow)("ID"))

            ' For each type this joins the invoice head as alias RK{id} through the pivoted head
            ' id, the invoice unit as RECH_ME{id}, and MWST{id}. MWST{id} is RECH_MWST summed per
            ' invoice in a subquery, so several VAT rows on one invoice add up to one value
            ' instead of multiplying the HAB rows. Every strRecID-based column below refers to the
            ' RK{id} alias created here.
            strMwst &= String.Format(" LEFT JOIN RECH_KOPF RK{0} ON RK{0}.ID = RK.RK{0} LEFT JOIN T_ME RECH_ME{0} ON RECH_ME{0}.ID = RK.ID_T_ME{0} LEFT JOIN (SELECT ID_RECH_KOPF,SUM(PREIS) AS PREIS FROM RECH_MWST GROUP BY ID_RECH_KOPF) MWST{0} ON MWST{0}.ID_RECH_KOPF = RK{0}.ID", dtAdrArt.Rows(intRow)("ID"))

        Next intRow

        ' The RK pivot is joined on RK.ID_HAB = HAB.ID, so the outer query needs HAB under that
        ' name. strMwst is appended after the pivot because its joins read RK.RK{id} and
        ' RK.ID_T_ME{id}.
        Dim strAusgangsRechData = " LEFT JOIN (SELECT RECH_HOLZ_HAB.ID_HAB" & strJoins & " FROM RECH_HOLZ_HAB LEFT JOIN RECH_HOLZ ON RECH_HOLZ.ID = RECH_HOLZ_HAB.ID_RECH_HOLZ LEFT JOIN RECH_KOPF ON RECH_KOPF.ID = RECH_HOLZ_HAB.ID_RECH_KOPF LEFT JOIN T_ME ON T_ME.ID = RECH_HOLZ.ID_T_ME LEFT JOIN HAB ON HAB.ID = RECH_HOLZ_HAB.ID_HAB GROUP BY RECH_HOLZ_HAB.ID_HAB) RK ON RK.ID_HAB = HAB.ID" & strMwst

        ' strBetrag is filled during the second loop and read only after it, by totals 500012 and
        ' 500013. Its terms follow the same LDNR order as the per-type columns.
        Dim strBetrag As String = ""

        ' intColId is never reassigned later, so every later use of it means the base column
        ' 499999 and its shared join text.
        Dim intColId As Integer = 499999
        ' Column 499999 carries the whole shared invoice join text in its join argument. Every
        ' header column below passes intColId in the parent position and adds little or no join of
        ' its own, relying on the RK and RK{id} aliases from this column.
        alRech.Add(New GeneratorColumn(intColId, "", "", strAusgangsRechData, "", 0, "",
                                       New StringsColumn("Basis")) With
                                           {.OriginalColumnId = 4999, .OrigColId2 = intColId})

        ' This is the second pass over dtAdrArt. intRow is the row position used for
        ' OriginalColumnId and OrigColId2, while the row's ID feeds the main column id and every
        ' alias. bolSetMEE, strRecID and both group columns are rebuilt for each type, so no value
        ' carries over from the previous type.
        For intRow = 0 To dtAdrArt.Rows.Count - 1

            ' Types that are not outgoing invoices always get real expressions. For
            ' outgoing-invoice types AllowAusgangRechData decides. When it returns False, each
            ' expression of that type becomes the literal NULL, while the column, its caption and
            ' its join are still added.
            Dim bolSetMEE As Boolean = True
            ' AllowAusgangRechData is called once for each outgoing-invoice type inside this loop
            ' and once more after the loop for the totals, so one run can call it several times.
            If dtAdrArt.Rows(intRow)("IST_AUSGANGSRECHNUNG") = True Then
                'Ausgangsrechnung
                bolSetMEE = AllowAusgangRechData()
            End If
            ' This is the per-type invoice-head alias from strMwst. Type ID 7 gives "RK7", and
            ' every table joined for that type is prefixed with it, as in RK7_ADR or
            ' RK7_T_ZAHLART. This keeps the aliases of several types apart in one query.
            Dim strRecID As String = "RK" & dtAdrArt.Rows(intRow)("ID")

            ' The two group names are built from the first two letters of the type's KURZ. Types
            ' whose KURZ starts with the same two letters produce the same string.
            Dim strTableName As String = "(READR" & dtAdrArt.Rows(intRow)("LV_TYP").ToString & ")"
            ' For a KURZ starting with "AB", the two names are "(READRAB)" and "(REWAB)".
            ' strTableNameRev feeds only trgRev, which only the goods-line columns use.
            Dim strTableNameRev As String = "(REW" & dtAdrArt.Rows(intRow)("LV_TYP").ToString & ")"

            ' trg groups the address detail columns and trgRev groups the goods-line columns of
            ' this type. Both captions combine a fixed label, LANG_RECH and the table name from
            ' above.
            Dim trg As StringsColumn = StringsColumn.GroupColumn(col("2872") & "-" & dtAdrArt.Rows(intRow)("LANG_RECH").ToString & " " & strTableName, strTableName)
            ' trgRev is built for every type even when bolWaren is False, and is then left unused.
            ' trg is used only inside the strAdr block, so it is also unused for types that block
            ' skips.
            Dim trgRev As StringsColumn = StringsColumn.GroupColumn(col("3461") & "-" & dtAdrArt.Rows(intRow)("LANG_RECH").ToString & " " & strTableNameRev, strTableNameRev)

            ' The column id is alRech_ColumnID + type ID * alAdrKat_FieldCount + offset. Offsets
            ' in this method run from 0 to 183, so alAdrKat_FieldCount has to stay above 183 or
            ' the id ranges of neighbouring type IDs overlap. With alAdrKat_FieldCount = F, type
            ' ID 3 at offset 9 gets alRech_ColumnID + 3F + 9. OriginalColumnId and OrigColId2 use
            ' intRow, the position in the LDNR order, not the type ID; OriginalColumnId steps by
            ' 300 per row, so intRow 2 at offset 9 gives 5000 + 600 + 9 = 5609. Reordering LDNR,
            ' or making a type unzulässig, shifts these two values for every later type while the
            ' main id stays the same.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 0,
                                                If(bolSetMEE, strRecID & ".NUMMER", "NULL"), "", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("696"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 0, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 0})

            ' Offset 1 adds its own join to T_RECHNUNGSART under the alias RK{id}_T_RECHNUNGSART,
            ' keyed on the head's ID_T_RECHNUNGSART. Its ON clause reads RK{id}, which is why the
            ' base column is its parent. If the HAB has no head of this type, the join finds
            ' nothing and the value is NULL.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 1,
                                                If(bolSetMEE, strRecID & "_T_RECHNUNGSART.LANG", "NULL"), "",
                                                " LEFT JOIN T_RECHNUNGSART " & strRecID & "_T_RECHNUNGSART ON " & strRecID & "_T_RECHNUNGSART.ID = " & strRecID & ".ID_T_RECHNUNGSART",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("700"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 1, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 1})

            ' Offset 2 is the head's DATUM_RECH, shown with dd.MM.yyyy. Offsets 3, 4 and 42 derive
            ' year, month and quarter from the same field, so all four are NULL together when the
            ' HAB has no head of this type.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 2,
                                                If(bolSetMEE, strRecID & ".DATUM_RECH", "NULL"), "dd.MM.yyyy", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("698"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 2, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 2})

            ' YEAR returns the year of DATUM_RECH as an integer and keeps NULL as NULL. No join is
            ' needed, because RK{id} comes from the base column.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 3,
                                                If(bolSetMEE, "YEAR(" & strRecID & ".DATUM_RECH)", "NULL"), "0x", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("884"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 3, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 3})

            ' MONTH returns a number from 1 to 12, shown with format "0", so a March invoice shows
            ' 3. A missing head gives NULL.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 4,
                                                If(bolSetMEE, "MONTH(" & strRecID & ".DATUM_RECH)", "NULL"), "0", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("885"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 4, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 4})

            ' intADR is kept in a variable because every address detail column names it as parent.
            ' Unlike the other header columns, this one passes an empty caption argument.
            Dim intADR As Integer = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 5
            ' intADR holds the join to the invoice address (ID_ADR_KU). For forest-owner types
            ' (IST_WALDBESITZER) it also joins ADR_WB. The forest-owner columns at offsets 133 to
            ' 136 read that alias, and they are added under the same IST_WALDBESITZER condition.
            alRech.Add(New GeneratorColumn(intADR,
                                                If(bolSetMEE, strRecID & "_ADR.KURZBEZEICHNUNG", "NULL"), "",
                                                " LEFT JOIN ADR " & strRecID & "_ADR ON " & strRecID & "_ADR.ID = " & strRecID & ".ID_ADR_KU" & If(dtAdrArt.Rows(intRow)("IST_WALDBESITZER") = True, " LEFT JOIN ADR_WB " & strRecID & "_ADR_WB ON " & strRecID & "_ADR_WB.ID_ADR = " & strRecID & "_ADR.ID", ""),
                                                "", intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 5, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 5})

            ' Offset 6 reads the contract NUMMER through RK{id}_VERTRAG_KOPF, joined on the head's
            ' ID_VERTRAG_KOPF. A head with no contract keeps its HAB row through the LEFT JOIN and
            ' shows NULL here.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 6,
                                                If(bolSetMEE, strRecID & "_VERTRAG_KOPF.NUMMER", "NULL"), "",
                                                " LEFT JOIN VERTRAG_KOPF " & strRecID & "_VERTRAG_KOPF ON " & strRecID & "_VERTRAG_KOPF.ID = " & strRecID & ".ID_VERTRAG_KOPF",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("729"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 6, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 6})

            ' RECH_ME{id} is already joined in strMwst through the base column, so this column
            ' adds no join.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 7,
                                                If(bolSetMEE, "RECH_ME" & dtAdrArt.Rows(intRow)("ID") & ".KURZ", "NULL"), "",
                                                "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("723"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 7, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 7})


            ' Offset 8 shows MENGE{id} from the pivot with three decimals and the SUM tag. The
            ' value is the HAB quantity for the invoice line's unit, and offset 7 names that unit,
            ' so different rows of one type may hold quantities in different units.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 8,
                                                If(bolSetMEE, "RK.MENGE" & dtAdrArt.Rows(intRow)("ID"), "NULL"), "0.000", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("575"), intColId, "SUM", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 8, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 8})

            ' The revenue of one type is quantity × unit price from the pivot. It is NULL if
            ' either value is NULL. For example, 12.5 × 80.00 = 1000.00.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 9,
                                                If(bolSetMEE, "RK.MENGE" & dtAdrArt.Rows(intRow)("ID") & "*RK.PREIS_EINH" & dtAdrArt.Rows(intRow)("ID"), "NULL"), "0.00", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("725"), intColId, "SUM", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 9, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 9})

            ' Offset 10 is PREIS_EINH{id} from the pivot. Its aggregation argument is empty,
            ' unlike the SUM tag on quantity and revenue.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 10,
                                                If(bolSetMEE, "RK.PREIS_EINH" & dtAdrArt.Rows(intRow)("ID"), "NULL"), "0.00", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("724"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 10, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 10})

            ' The per-cubic-metre revenue of one type sums both the revenue and HAB.KUBATUR before
            ' dividing, so the result is weighted by volume rather than averaging per-row prices.
            ' For example, 1000.00 over 12.5 m³ plus 600.00 over 7.5 m³ gives 1600 / 20 = 80.00. A
            ' total volume of 0 returns NULL instead of dividing by zero; an all-NULL volume also
            ' ends in NULL. The SUM calls make this an aggregate expression, tagged "AVGHEI".
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 11,
                                                If(bolSetMEE, "CASE WHEN SUM(HAB.KUBATUR) = 0 THEN NULL ELSE SUM(RK.MENGE" & dtAdrArt.Rows(intRow)("ID") & "*RK.PREIS_EINH" & dtAdrArt.Rows(intRow)("ID") & ")/SUM(HAB.KUBATUR) END", "NULL"), "0.00", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("1835"), intColId, "AVGHEI", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 11, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 11})

            ' strBetrag builds one signed revenue term per address type for the totals added after
            ' the loop. Outgoing-invoice types add their amount and all other types subtract it.
            ' The first term has no leading operator, or "-1*" when it is negative. For an
            ' outgoing type 3 followed by an incoming type 5 the text becomes
            ' "ISNULL(RK.MENGE3*RK.PREIS_EINH3,0)-ISNULL(RK.MENGE5*RK.PREIS_EINH5,0)". ISNULL
            ' turns a type that has no invoice line into 0 instead of making the whole sum NULL.
            ' The term is appended even when bolSetMEE is False, because the totals check
            ' AllowAusgangRechData on their own. When dtAdrArt has no rows, strBetrag stays empty.
            strBetrag &= If(strBetrag = "", If(dtAdrArt.Rows(intRow)("IST_AUSGANGSRECHNUNG"), "", "-1*"), If(dtAdrArt.Rows(intRow)("IST_AUSGANGSRECHNUNG"), "+", "-")) & "ISNULL(RK.MENGE" & dtAdrArt.Rows(intRow)("ID") & "*RK.PREIS_EINH" & dtAdrArt.Rows(intRow)("ID") & ",0)"

            ' Offset 14 reads BRUTTOPREIS straight from the invoice head. It repeats on every HAB
            ' row tied to that head and has no SUM tag. Offsets 12 and 13 are skipped here. Only
            ' the totals after the loop use them, and only in OriginalColumnId and OrigColId2.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 14,
                                                If(bolSetMEE, strRecID & ".BRUTTOPREIS", "NULL"), "0.00", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("1839"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 14, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 14})

            ' MWST{id} is already summed per invoice, so the value is the invoice's total VAT. It
            ' repeats on every HAB line of that invoice.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 15,
                                                If(bolSetMEE, "MWST" & dtAdrArt.Rows(intRow)("ID") & ".PREIS", "NULL"), "0.00", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("726") & "-" & col("725"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 15, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 15})

            ' The address detail block is added only when strAdr is empty or equals the type's
            ' TYP. An empty strAdr gives the detail columns of every type. All these columns are
            ' children of intADR and rely on the RK{id}_ADR join from offset 5.
            If strAdr = "" Or strAdr = dtAdrArt.Rows(intRow)("TYP").ToString Then

                ' TYP is compared through ToString, so a NULL TYP becomes an empty string, and
                ' such a type gets its detail block only when strAdr is empty. Offset 16 reads
                ' NUMMER from RK{id}_ADR. For type ID 7 its id is alRech_ColumnID + 7 ×
                ' alAdrKat_FieldCount + 16.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 16,
                                                If(bolSetMEE, strRecID & "_ADR.NUMMER", "NULL"), "", "",
                                                col("1000"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 16, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 16})

                ' Offset 17 reads the same RK{id}_ADR.KURZBEZEICHNUNG as offset 5, but in group
                ' trg, with caption 1003 and offset 5 as parent. The name can therefore appear in
                ' the address group as well as among the header columns.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 17,
                                                If(bolSetMEE, strRecID & "_ADR.KURZBEZEICHNUNG", "NULL"), "", "",
                                                col("1003"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 17, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 17})

                ' Offsets 16 to 24 read plain ADR fields through the alias from offset 5 and add
                ' no join of their own. If the head has no ID_ADR_KU, all of them are NULL.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 18,
                                                If(bolSetMEE, strRecID & "_ADR.FIRMA", "NULL"), "", "",
                                                col("1004"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 18, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 18})

                ' Offset 19 reads VORNAME from RK{id}_ADR. Like its neighbours, it has no format
                ' string and no aggregation tag.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 19,
                                                If(bolSetMEE, strRecID & "_ADR.VORNAME", "NULL"), "", "",
                                                col("1006"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 19, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 19})

                ' Offset 20 reads NAME from RK{id}_ADR. The caption comes from col only, without
                ' the LANG_RECH prefix the header columns use, because the group trg already names
                ' the type.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 20,
                                                If(bolSetMEE, strRecID & "_ADR.NAME", "NULL"), "", "",
                                                col("1007"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 20, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 20})

                ' Offset 21 reads STRASSE from the same address alias. Its value follows the
                ' invoice head's ID_ADR_KU, not any address stored on the HAB.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 21,
                                                If(bolSetMEE, strRecID & "_ADR.STRASSE", "NULL"), "", "",
                                                col("1008"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 21, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 21})

                ' Offset 22 reads PLZ as stored, with no format string, so leading zeros survive
                ' when the column is text.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 22,
                                                If(bolSetMEE, strRecID & "_ADR.PLZ", "NULL"), "", "",
                                                col("1009"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 22, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 22})

                ' Offset 23 reads ORT from RK{id}_ADR. The parent chain is this column, then
                ' offset 5, then base column 499999.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 23,
                                                If(bolSetMEE, strRecID & "_ADR.ORT", "NULL"), "", "",
                                                col("1010"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 23, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 23})

                ' Offset 24 reads ORTTEIL under caption 869, which is in the list loaded into col
                ' at the top.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 24,
                                                If(bolSetMEE, strRecID & "_ADR.ORTTEIL", "NULL"), "", "",
                                                col("869"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 24, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 24})

                ' Offset 25 is the first detail column with its own join: T_NATIONEN under
                ' RK{id}_T_NATIONEN, keyed on the address's ID_T_NATIONEN. That ON clause reads
                ' RK{id}_ADR, so it needs intADR as parent rather than the base column.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 25,
                                                If(bolSetMEE, strRecID & "_T_NATIONEN.LANG", "NULL"), "",
                                                " LEFT JOIN T_NATIONEN " & strRecID & "_T_NATIONEN ON " & strRecID & "_T_NATIONEN.ID = " & strRecID & "_ADR.ID_T_NATIONEN",
                                                col("1011"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 25, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 25})

                ' Offset 26 joins T_BUNDESLAND under a per-type alias and shows LANG. A missing
                ' ID_T_BUNDESLAND on the address gives NULL, not a lost row.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 26,
                                                If(bolSetMEE, strRecID & "_T_BUNDESLAND.LANG", "NULL"), "",
                                                " LEFT JOIN T_BUNDESLAND " & strRecID & "_T_BUNDESLAND ON " & strRecID & "_T_BUNDESLAND.ID = " & strRecID & "_ADR.ID_T_BUNDESLAND",
                                                col("1012"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 26, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 26})

                ' Offset 27 joins T_LANDKREIS the same way and shows LANG. The alias prefix RK{id}
                ' lets two types show their districts side by side.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 27,
                                                If(bolSetMEE, strRecID & "_T_LANDKREIS.LANG", "NULL"), "",
                                                " LEFT JOIN T_LANDKREIS " & strRecID & "_T_LANDKREIS ON " & strRecID & "_T_LANDKREIS.ID = " & strRecID & "_ADR.ID_T_LANDKREIS",
                                                col("1013"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 27, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 27})

                ' T_ZAHLART is joined twice from the address, for the outgoing and the incoming
                ' payment type. The two aliases (_AUSGANGSRECH and _EINGANGSRECH) keep the two
                ' lookups apart, and both differ from RK{id}_T_ZAHLART at offset 39, which reads
                ' the invoice head.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 28,
                                                If(bolSetMEE, strRecID & "_T_ZAHLART_AUSGANGSRECH.LANG", "NULL"), "",
                                                " LEFT JOIN T_ZAHLART " & strRecID & "_T_ZAHLART_AUSGANGSRECH ON " & strRecID & "_T_ZAHLART_AUSGANGSRECH.ID = " & strRecID & "_ADR.ID_T_ZAHLART_AUSGANGSRECH",
                                                col("1473"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 28, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 28})

                ' Offset 29 joins T_ZAHLART a second time, on ID_T_ZAHLART_EINGANGSRECH, under the
                ' alias RK{id}_T_ZAHLART_EINGANGSRECH. Its caption is 1474, against 1473 for the
                ' outgoing one.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 29,
                                                If(bolSetMEE, strRecID & "_T_ZAHLART_EINGANGSRECH.LANG", "NULL"), "",
                                                " LEFT JOIN T_ZAHLART " & strRecID & "_T_ZAHLART_EINGANGSRECH ON " & strRecID & "_T_ZAHLART_EINGANGSRECH.ID = " & strRecID & "_ADR.ID_T_ZAHLART_EINGANGSRECH",
                                                col("1474"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 29, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 29})

                ' Offset 30 shows NL_GUID_WEBFIRMA as stored, with no format string and no join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 30,
                                                If(bolSetMEE, strRecID & "_ADR.NL_GUID_WEBFIRMA", "NULL"), "", "",
                                                col("111"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 30, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 30})

                ' Offset 31 joins T_KONTO on the address's ID_KONTO_DEBITOR under the suffix
                ' _DEBITOR. Offset 32 joins the same table again under _KREDITOR, and the two
                ' suffixes keep the aliases apart.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 31,
                                                If(bolSetMEE, strRecID & "_T_KONTO_DEBITOR.NUMMER", "NULL"), "",
                                                " LEFT JOIN T_KONTO " & strRecID & "_T_KONTO_DEBITOR ON " & strRecID & "_T_KONTO_DEBITOR.ID = " & strRecID & "_ADR.ID_KONTO_DEBITOR",
                                                col("113"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 31, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 31})

                ' Offset 32 reads NUMMER from the T_KONTO row referenced by ID_KONTO_KREDITOR. An
                ' address without that reference shows NULL.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 32,
                                                If(bolSetMEE, strRecID & "_T_KONTO_KREDITOR.NUMMER", "NULL"), "",
                                                " LEFT JOIN T_KONTO " & strRecID & "_T_KONTO_KREDITOR ON " & strRecID & "_T_KONTO_KREDITOR.ID = " & strRecID & "_ADR.ID_KONTO_KREDITOR",
                                                col("114"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 32, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 32})

                ' Offset 33 shows SKONTOTAGE1 from the address without a format string. Offsets 34
                ' and 35 follow the same pattern for SKONTOTAGE2 and NETTOTAGE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 33,
                                                If(bolSetMEE, strRecID & "_ADR.SKONTOTAGE1", "NULL"), "", "",
                                                col("118"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 33, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 33})

                ' Offset 34 reads SKONTOTAGE2 from RK{id}_ADR, with caption 120.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 34,
                                                If(bolSetMEE, strRecID & "_ADR.SKONTOTAGE2", "NULL"), "", "",
                                                col("120"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 34, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 34})

                ' Offset 35 reads NETTOTAGE from RK{id}_ADR, with caption 122. These values come
                ' from the address, so they can differ from the terms used on the invoice itself.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 35,
                                                If(bolSetMEE, strRecID & "_ADR.NETTOTAGE", "NULL"), "", "",
                                                col("122"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 35, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 35})

                ' Offset 36 reads STEUERNUMMER from the address alias and needs no join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 36,
                                                If(bolSetMEE, strRecID & "_ADR.STEUERNUMMER", "NULL"), "", "",
                                                col("710"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 36, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 36})

                ' Offset 37 reads UID_NUMMER from the address alias and needs no join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 37,
                                                If(bolSetMEE, strRecID & "_ADR.UID_NUMMER", "NULL"), "", "",
                                                col("711"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 37, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 37})

                ' Offset 38 joins the address's T_MWST under RK{id}_T_MWST. The goods lines use
                ' RK{id}_WAREN_T_MWST at offset 100, so both lookups can sit in one query without
                ' an alias clash.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 38,
                                                If(bolSetMEE, strRecID & "_T_MWST.KURZ", "NULL"), "",
                                                " LEFT JOIN T_MWST " & strRecID & "_T_MWST ON " & strRecID & "_T_MWST.ID = " & strRecID & "_ADR.ID_T_MWST",
                                                col("712"), intADR, "", trg) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 38, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 38})

                ' This block uses the same flag that added the ADR_WB join at offset 5. Without
                ' that join the RK{id}_ADR_WB alias these columns reference would not exist.
                If dtAdrArt.Rows(intRow)("IST_WALDBESITZER") Then

                    ' Offset 133 joins T_EIGENTUMSART through RK{id}_ADR_WB.ID_T_EIGENTUMSART.
                    ' From here to offset 182, no OriginalColumnId or OrigColId2 is set, unlike
                    ' the columns at offsets 0 to 48.
                    alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 133,
                                                If(bolSetMEE, strRecID & "_T_EIGENTUMSART_WB.KURZ", "NULL"), "",
                                                " LEFT JOIN T_EIGENTUMSART " & strRecID & "_T_EIGENTUMSART_WB ON " & strRecID & "_T_EIGENTUMSART_WB.ID = " & strRecID & "_ADR_WB.ID_T_EIGENTUMSART",
                                                col("309"), intADR, "", trg))

                    ' Offset 134 joins T_MITGLIEDSART through the same RK{id}_ADR_WB alias and
                    ' shows KURZ. If the address has no ADR_WB row, the value is NULL.
                    alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 134,
                                                If(bolSetMEE, strRecID & "_T_MITGLIEDSART_WB.KURZ", "NULL"), "",
                                                " LEFT JOIN T_MITGLIEDSART " & strRecID & "_T_MITGLIEDSART_WB ON " & strRecID & "_T_MITGLIEDSART_WB.ID = " & strRecID & "_ADR_WB.ID_T_MITGLIEDSART",
                                                col("307"), intADR, "", trg))

                    ' ADR is joined a second time under the alias RK{id}_WBFBG so it does not
                    ' clash with RK{id}_ADR. Offset 136 takes this column's id as its parent and
                    ' needs no join of its own.
                    alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 135,
                                                If(bolSetMEE, strRecID & "_WBFBG.NUMMER", "NULL"), "",
                                                " LEFT JOIN ADR " & strRecID & "_WBFBG ON " & strRecID & "_WBFBG.ID = " & strRecID & "_ADR_WB.ID_ADR_WBFBG",
                                                col("44") & " " & col("721"), intADR, "", trg))

                    ' Offset 136 takes offset 135 as parent. The parent id is worked out inline
                    ' with the same formula instead of through a variable, so the chain is offset
                    ' 136, offset 135, intADR, then base column 499999. Its caption is col("44")
                    ' alone, while offset 135 adds col("721").
                    alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 136,
                                                If(bolSetMEE, strRecID & "_WBFBG.KURZBEZEICHNUNG", "NULL"), "", "",
                                                col("44"), alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 135, "", trg))

                End If

                ' The yes/no texts from colStringUni go into the SQL as literals, with each single
                ' quote doubled so the literal stays closed. For example, the text Don't becomes
                ' 'Don''t'.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 137,
                                                If(bolSetMEE, "(CASE WHEN " & strRecID & "_ADR.IST_KLEINMENGEN=1 THEN '" & Replace(CStr(colStringUni("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringUni("1295")), "'", "''") & "' END)", "NULL"), "", "",
                                                col("110"), intADR, "", trg))

                ' intADR_FREE is the column that carries the ADR_FREE join. Offsets 139 to 167
                ' name it as parent, and the reltable KURZ columns join from RK{id}_ADR_FREE.
                Dim intADR_FREE As Integer = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 138
                ' Offset 138 adds the ADR_FREE join, keyed on ADR_FREE.ID_ADR, not on the ADR_FREE
                ' ID. The line above computes the same id into intADR_FREE. Its own parent is
                ' intADR, because the ON clause reads RK{id}_ADR.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 138,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREIDATUM1", "NULL"), "dd.MM.yyyy",
                                                " LEFT JOIN ADR_FREE " & strRecID & "_ADR_FREE ON " & strRecID & "_ADR_FREE.ID_ADR = " & strRecID & "_ADR.ID",
                                                col("1342"), intADR, "", trg))


                ' Offset 139 reads FREIDATUM2 through the ADR_FREE alias from offset 138. An
                ' address with no ADR_FREE row gives NULL in every free field.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 139,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREIDATUM2", "NULL"), "dd.MM.yyyy", "",
                                                col("1343"), intADR_FREE, "", trg))

                ' Offset 140 reads FREIDATUM3, shown with dd.MM.yyyy like the other free dates.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 140,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREIDATUM3", "NULL"), "dd.MM.yyyy", "",
                                                col("1344"), intADR_FREE, "", trg))

                ' Offset 141 reads FREIDATUM4. Its parent is intADR_FREE, so it depends on both
                ' the ADR_FREE join and, further up, the ADR join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 141,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREIDATUM4", "NULL"), "dd.MM.yyyy", "",
                                                col("1345"), intADR_FREE, "", trg))

                ' Offset 142 reads FREIDATUM5, the last free date of the address.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 142,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREIDATUM5", "NULL"), "dd.MM.yyyy", "",
                                                col("1346"), intADR_FREE, "", trg))

                ' Offset 143 reads FREINUM1 with format "0", so fractional values are displayed
                ' rounded to whole numbers.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 143,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM1", "NULL"), "0", "",
                                                col("1347"), intADR_FREE, "", trg))

                ' Offset 144 reads FREINUM2, also with format "0".
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 144,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM2", "NULL"), "0", "",
                                                col("1348"), intADR_FREE, "", trg))

                ' Offset 145 reads FREINUM3 with format "0", from the same ADR_FREE alias.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 145,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM3", "NULL"), "0", "",
                                                col("1349"), intADR_FREE, "", trg))

                ' Offset 146 reads FREINUM4 with format "0".
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 146,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM4", "NULL"), "0", "",
                                                col("1350"), intADR_FREE, "", trg))

                ' Offset 147 reads FREINUM5, the last of the five free numbers shown without
                ' decimals.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 147,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM5", "NULL"), "0", "",
                                                col("1351"), intADR_FREE, "", trg))

                ' Offset 148 starts FREINUM6 to FREINUM10. These use format "0.0000" and show four
                ' decimals, where FREINUM1 to FREINUM5 use "0".
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 148,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM6", "NULL"), "0.0000", "",
                                                col("1352"), intADR_FREE, "", trg))

                ' Offset 149 reads FREINUM7 with four decimals.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 149,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM7", "NULL"), "0.0000", "",
                                                col("1353"), intADR_FREE, "", trg))

                ' Offset 150 reads FREINUM8 with four decimals.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 150,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM8", "NULL"), "0.0000", "",
                                                col("1354"), intADR_FREE, "", trg))

                ' Offset 151 reads FREINUM9 with four decimals.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 151,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM9", "NULL"), "0.0000", "",
                                                col("1355"), intADR_FREE, "", trg))

                ' Offset 152 reads FREINUM10 with four decimals. Captions 1347 to 1356 run in step
                ' with FREINUM1 to FREINUM10.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 152,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREINUM10", "NULL"), "0.0000", "",
                                                col("1356"), intADR_FREE, "", trg))

                ' Offset 153 reads FREITEXT1. FREITEXT1 to 5 sit at offsets 153 to 157 and
                ' FREITEXT6 to 10 at offsets 163 to 167, with the five FREIBIT columns between
                ' them.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 153,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT1", "NULL"), "", "",
                                                col("1357"), intADR_FREE, "", trg))

                ' Offset 154 reads FREITEXT2 from RK{id}_ADR_FREE, unformatted.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 154,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT2", "NULL"), "", "",
                                                col("1358"), intADR_FREE, "", trg))

                ' Offset 155 reads FREITEXT3 from RK{id}_ADR_FREE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 155,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT3", "NULL"), "", "",
                                                col("1359"), intADR_FREE, "", trg))

                ' Offset 156 reads FREITEXT4 from RK{id}_ADR_FREE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 156,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT4", "NULL"), "", "",
                                                col("1360"), intADR_FREE, "", trg))

                ' Offset 157 reads FREITEXT5 from RK{id}_ADR_FREE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 157,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT5", "NULL"), "", "",
                                                col("1361"), intADR_FREE, "", trg))


                ' Offset 158 maps FREIBIT1 to the texts of strings 1294 and 1295, with quotes
                ' doubled as at offset 137. A NULL FREIBIT, or a missing ADR_FREE row, fails "= 1"
                ' and so shows the text of string 1295, not NULL.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 158,
                                                If(bolSetMEE, "(CASE WHEN " & strRecID & "_ADR_FREE.FREIBIT1 = 1 THEN '" & Replace(CStr(colStringUni("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringUni("1295")), "'", "''") & "' END)", "NULL"), "", "",
                                                col("1362"), intADR_FREE, "", trg))

                ' Offset 159 maps FREIBIT2 the same way, so NULL also shows the text of string
                ' 1295.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 159,
                                                If(bolSetMEE, "(CASE WHEN " & strRecID & "_ADR_FREE.FREIBIT2 = 1 THEN '" & Replace(CStr(colStringUni("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringUni("1295")), "'", "''") & "' END)", "NULL"), "", "",
                                                col("1363"), intADR_FREE, "", trg))

                ' Offset 160 maps FREIBIT3. The CASE text is rebuilt each time, so colStringUni is
                ' read again for every column.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 160,
                                                If(bolSetMEE, "(CASE WHEN " & strRecID & "_ADR_FREE.FREIBIT3 = 1 THEN '" & Replace(CStr(colStringUni("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringUni("1295")), "'", "''") & "' END)", "NULL"), "", "",
                                                col("1364"), intADR_FREE, "", trg))

                ' Offset 161 maps FREIBIT4 to the same pair of texts.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 161,
                                                If(bolSetMEE, "(CASE WHEN " & strRecID & "_ADR_FREE.FREIBIT4 = 1 THEN '" & Replace(CStr(colStringUni("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringUni("1295")), "'", "''") & "' END)", "NULL"), "", "",
                                                col("1365"), intADR_FREE, "", trg))

                ' Offset 162 maps FREIBIT5, the last free flag of the address.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 162,
                                                If(bolSetMEE, "(CASE WHEN " & strRecID & "_ADR_FREE.FREIBIT5 = 1 THEN '" & Replace(CStr(colStringUni("1294")), "'", "''") & "' ELSE '" & Replace(CStr(colStringUni("1295")), "'", "''") & "' END)", "NULL"), "", "",
                                                col("1366"), intADR_FREE, "", trg))

                ' Offset 163 reads FREITEXT6, the first of the second run of free texts.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 163,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT6", "NULL"), "", "",
                                                col("1367"), intADR_FREE, "", trg))

                ' Offset 164 reads FREITEXT7 from RK{id}_ADR_FREE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 164,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT7", "NULL"), "", "",
                                                col("1368"), intADR_FREE, "", trg))

                ' Offset 165 reads FREITEXT8 from RK{id}_ADR_FREE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 165,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT8", "NULL"), "", "",
                                                col("1369"), intADR_FREE, "", trg))

                ' Offset 166 reads FREITEXT9 from RK{id}_ADR_FREE.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 166,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT9", "NULL"), "", "",
                                                col("1370"), intADR_FREE, "", trg))

                ' Offset 167 reads FREITEXT10. It is the last column that takes intADR_FREE
                ' directly as parent, apart from the reltable KURZ columns.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 167,
                                                If(bolSetMEE, strRecID & "_ADR_FREE.FREITEXT10", "NULL"), "", "",
                                                col("1371"), intADR_FREE, "", trg))

                ' For each of the five reltables the KURZ column carries the join and takes
                ' intADR_FREE as parent, because its ON clause reads RK{id}_ADR_FREE. intADR_REL
                ' is set to that KURZ id first, so the LANG and BESCHREIBUNG columns that follow
                ' point at the matching join.
                Dim intADR_REL As Integer = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 168
                ' Offset 168 joins T_RELTABLE on ADR_FREE.ID_T_RELTABLE1 as RK{id}_ADR_RELTABLE1.
                ' The chain for offset 169 is offset 168, offset 138, offset 5, then the base
                ' column.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 168,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE1.KURZ", "NULL"), "",
                                                " LEFT JOIN T_RELTABLE " & strRecID & "_ADR_RELTABLE1 ON " & strRecID & "_ADR_RELTABLE1.ID = " & strRecID & "_ADR_FREE.ID_T_RELTABLE1",
                                                col("2798") & " " & col("1070"), intADR_FREE, "", trg))

                ' Offset 169 shows LANG of the first reltable. It adds no join and relies on
                ' intADR_REL, which still holds offset 168 here.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 169,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE1.LANG", "NULL"), "", "",
                                                col("2798") & " " & col("1071"), intADR_REL, "", trg))

                ' Offset 170 shows BESCHREIBUNG of the first reltable, again through the join at
                ' offset 168.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 170,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE1.BESCHREIBUNG", "NULL"), "", "",
                                                col("2798") & " " & col("2768"), intADR_REL, "", trg))

                ' intADR_REL is set to the next reltable's KURZ column before it is added. The old
                ' value would tie the next LANG and BESCHREIBUNG columns to the previous
                ' reltable's join.
                intADR_REL = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 171
                ' Offset 171 joins the second reltable on ID_T_RELTABLE2. Its caption uses string
                ' 2799 where the first one used 2798.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 171,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE2.KURZ", "NULL"), "",
                                                " LEFT JOIN T_RELTABLE " & strRecID & "_ADR_RELTABLE2 ON " & strRecID & "_ADR_RELTABLE2.ID = " & strRecID & "_ADR_FREE.ID_T_RELTABLE2",
                                                col("2799") & " " & col("1070"), intADR_FREE, "", trg))

                ' Offset 172 reads LANG of RK{id}_ADR_RELTABLE2, with offset 171 as parent.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 172,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE2.LANG", "NULL"), "", "",
                                                col("2799") & " " & col("1071"), intADR_REL, "", trg))

                ' Offset 173 reads BESCHREIBUNG of the second reltable.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 173,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE2.BESCHREIBUNG", "NULL"), "", "",
                                                col("2799") & " " & col("2768"), intADR_REL, "", trg))

                ' intADR_REL now points at offset 174, the KURZ column of the third reltable.
                intADR_REL = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 174
                ' Offset 174 joins T_RELTABLE on ID_T_RELTABLE3 as RK{id}_ADR_RELTABLE3, with
                ' intADR_FREE as parent.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 174,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE3.KURZ", "NULL"), "",
                                                " LEFT JOIN T_RELTABLE " & strRecID & "_ADR_RELTABLE3 ON " & strRecID & "_ADR_RELTABLE3.ID = " & strRecID & "_ADR_FREE.ID_T_RELTABLE3",
                                                col("2800") & " " & col("1070"), intADR_FREE, "", trg))

                ' Offset 175 reads LANG of the third reltable.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 175,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE3.LANG", "NULL"), "", "",
                                                col("2800") & " " & col("1071"), intADR_REL, "", trg))

                ' Offset 176 reads BESCHREIBUNG of the third reltable.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 176,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE3.BESCHREIBUNG", "NULL"), "", "",
                                                col("2800") & " " & col("2768"), intADR_REL, "", trg))

                ' intADR_REL now points at offset 177 for the fourth reltable.
                intADR_REL = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 177
                ' Offset 177 joins T_RELTABLE on ID_T_RELTABLE4 as RK{id}_ADR_RELTABLE4.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 177,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE4.KURZ", "NULL"), "",
                                                " LEFT JOIN T_RELTABLE " & strRecID & "_ADR_RELTABLE4 ON " & strRecID & "_ADR_RELTABLE4.ID = " & strRecID & "_ADR_FREE.ID_T_RELTABLE4",
                                                col("2801") & " " & col("1070"), intADR_FREE, "", trg))

                ' Offset 178 reads LANG of the fourth reltable.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 178,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE4.LANG", "NULL"), "", "",
                                                col("2801") & " " & col("1071"), intADR_REL, "", trg))

                ' Offset 179 reads BESCHREIBUNG of the fourth reltable.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 179,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE4.BESCHREIBUNG", "NULL"), "", "",
                                                col("2801") & " " & col("2768"), intADR_REL, "", trg))

                ' intADR_REL now points at offset 180, the last reltable KURZ column.
                intADR_REL = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 180
                ' Offset 180 joins T_RELTABLE on ID_T_RELTABLE5 as RK{id}_ADR_RELTABLE5. Offset
                ' 182 is the highest offset inside the address block. Only offset 183, the payment
                ' date, lies above it.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 180,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE5.KURZ", "NULL"), "",
                                                " LEFT JOIN T_RELTABLE " & strRecID & "_ADR_RELTABLE5 ON " & strRecID & "_ADR_RELTABLE5.ID = " & strRecID & "_ADR_FREE.ID_T_RELTABLE5",
                                                col("2802") & " " & col("1070"), intADR_FREE, "", trg))

                ' Offset 181 reads LANG of the fifth reltable.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 181,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE5.LANG", "NULL"), "", "",
                                                col("2802") & " " & col("1071"), intADR_REL, "", trg))

                ' Offset 182 reads BESCHREIBUNG of the fifth reltable, still with offset 180 as
                ' parent.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 182,
                                                If(bolSetMEE, strRecID & "_ADR_RELTABLE5.BESCHREIBUNG", "NULL"), "", "",
                                                col("2802") & " " & col("2768"), intADR_REL, "", trg))

            End If

            ' This is the payment type stored on the invoice head (ID_T_ZAHLART), not the address
            ' defaults. It is added for every type, whatever strAdr is.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 39,
                                                If(bolSetMEE, strRecID & "_T_ZAHLART.KURZ", "NULL"), "",
                                                " LEFT JOIN T_ZAHLART " & strRecID & "_T_ZAHLART ON " & strRecID & "_T_ZAHLART.ID = " & strRecID & ".ID_T_ZAHLART",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("1472"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 39, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 39})

            ' Offset 40 reads FREMB_BELEG_NR from the head as stored. Like all header columns from
            ' here to offset 48, it sets OriginalColumnId and OrigColId2.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 40,
                                                If(bolSetMEE, strRecID & ".FREMB_BELEG_NR", "NULL"), "", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("705"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 40, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 40})

            ' Offset 41 joins T_GESCHAEFTSFALL under RK{id}_T_GESCHAEFTSFALL, keyed on the head's
            ' ID_T_GESCHAEFTSFALL, and shows KURZ.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 41,
                                                If(bolSetMEE, strRecID & "_T_GESCHAEFTSFALL.KURZ", "NULL"), "",
                                                " LEFT JOIN T_GESCHAEFTSFALL " & strRecID & "_T_GESCHAEFTSFALL ON " & strRecID & "_T_GESCHAEFTSFALL.ID = " & strRecID & ".ID_T_GESCHAEFTSFALL",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("1082"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 41, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 41})

            ' DATENAME with Quarter returns the quarter as the text '1' to '4'.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 42,
                                                If(bolSetMEE, "DATENAME(Quarter," & strRecID & ".DATUM_RECH)", "NULL"), "0", "",
                                                dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("2756"), intColId, "", grUni_RechnungKopf) With
                                                {.OriginalColumnId = 5000 + intRow * 300 + 42, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 42})

            ' Offset 43 reads the head's DATUM field, which is separate from DATUM_RECH at offset
            ' 2. The two can hold different dates.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 43,
                                               If(bolSetMEE, strRecID & ".DATUM", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("62"), intColId, "", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + intRow * 300 + 43, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 43})

            ' Offset 44 reads DATUM_ANDERUNG from the head, shown with dd.MM.yyyy.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 44,
                                               If(bolSetMEE, strRecID & ".DATUM_ANDERUNG", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("63"), intColId, "", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + intRow * 300 + 44, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 44})

            ' Offset 45 reads DATUM_GESPERRT from the head. It is NULL both for heads without that
            ' date and for HAB rows without a head of this type.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 45,
                                               If(bolSetMEE, strRecID & ".DATUM_GESPERRT", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("806"), intColId, "", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + intRow * 300 + 45, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 45})

            ' Offset 46 joins T_LIEFERART on the head's ID_T_LIEFERART under a per-type alias and
            ' shows KURZ.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 46,
                                               If(bolSetMEE, strRecID & "_T_LIEFERART.KURZ", "NULL"), "",
                                               " LEFT JOIN T_LIEFERART " & strRecID & "_T_LIEFERART ON " & strRecID & "_T_LIEFERART.ID = " & strRecID & ".ID_T_LIEFERART",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("857"), intColId, "", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + intRow * 300 + 46, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 46})

            ' Offset 47 reads DATUM_LIEFER from the head, shown with dd.MM.yyyy.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 47,
                                               If(bolSetMEE, strRecID & ".DATUM_LIEFER", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("702"), intColId, "", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + intRow * 300 + 47, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 47})

            ' Offset 48 reads the head's DATUM_LEISTBRING. Offset 103 reads a field of the same
            ' name from the goods line, so the two can differ.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 48,
                                               If(bolSetMEE, strRecID & ".DATUM_LEISTBRING", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("843"), intColId, "", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + intRow * 300 + 48, .OrigColId2 = alRech_ColumnID + intRow * alAdrKat_FieldCount + 48})

            ' intTx is the column that carries the RECH_KOPF_FREE join. The free-field columns at
            ' offsets 52 to 62 name it as parent.
            Dim intTx As Integer = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 51

            ' Offsets 49 and 50 are not used. Offset 51 joins RECH_KOPF_FREE on its ID_RECH_KOPF,
            ' with the base column as parent, and moves to group grUni_RechnungKopfFrei. From here
            ' on, no per-type column sets OriginalColumnId or OrigColId2.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 51,
                                               If(bolSetMEE, strRecID & "_FREE.FREITEXT1", "NULL"), "",
                                               " LEFT JOIN RECH_KOPF_FREE " & strRecID & "_FREE ON " & strRecID & "_FREE.ID_RECH_KOPF = " & strRecID & ".ID",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("848"), intColId, "", grUni_RechnungKopfFrei))

            ' Offset 52 reads FREITEXT2 of the head's free fields, through the RK{id}_FREE alias
            ' from offset 51.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 52,
                                               If(bolSetMEE, strRecID & "_FREE.FREITEXT2", "NULL"), "", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("849"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 53 reads FREITEXT3 through the same alias. A head with no RECH_KOPF_FREE row
            ' shows NULL in every free field.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 53,
                                               If(bolSetMEE, strRecID & "_FREE.FREITEXT3", "NULL"), "", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("850"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 54 reads FREINUM1 with two decimals. The address free numbers use "0" or
            ' "0.0000" instead.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 54,
                                               If(bolSetMEE, strRecID & "_FREE.FREINUM1", "NULL"), "0.00", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("851"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 55 reads FREINUM2 with two decimals.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 55,
                                               If(bolSetMEE, strRecID & "_FREE.FREINUM2", "NULL"), "0.00", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("852"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 56 reads FREINUM3 with two decimals.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 56,
                                               If(bolSetMEE, strRecID & "_FREE.FREINUM3", "NULL"), "0.00", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("853"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 57 reads FREIDATUM1 of the head, shown with dd.MM.yyyy.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 57,
                                               If(bolSetMEE, strRecID & "_FREE.FREIDATUM1", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("845"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 58 reads FREIDATUM2 of the head.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 58,
                                               If(bolSetMEE, strRecID & "_FREE.FREIDATUM2", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("846"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 59 reads FREIDATUM3 of the head.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 59,
                                               If(bolSetMEE, strRecID & "_FREE.FREIDATUM3", "NULL"), "dd.MM.yyyy", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("847"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 60 reads FREICHECK1 raw, with no mapping to text. This differs from the
            ' address FREIBIT columns, which go through a CASE.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 60,
                                               If(bolSetMEE, strRecID & "_FREE.FREICHECK1", "NULL"), "", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("2808"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 61 reads FREICHECK2 raw from RK{id}_FREE.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 61,
                                               If(bolSetMEE, strRecID & "_FREE.FREICHECK2", "NULL"), "", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("2809"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 62 reads FREICHECK3, the last column that depends only on the RECH_KOPF_FREE
            ' join.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 62,
                                               If(bolSetMEE, strRecID & "_FREE.FREICHECK3", "NULL"), "", "",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("2810"), intTx, "", grUni_RechnungKopfFrei))


            ' Each KURZ, LANG and BESCHREIBUNG column of the head reltables carries the full join
            ' itself, with the same alias, instead of pointing at a parent. Any one of them can be
            ' selected without the others.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 63,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE1.KURZ", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE1 ON " & strRecID & "_FREE_RELTABLE1.ID = " & strRecID & "_FREE.ID_T_RELTABLE1",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("854"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 64 repeats the exact join text of offset 63 and shows LANG. Both point at the
            ' alias RK{id}_FREE_RELTABLE1.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 64,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE1.LANG", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE1 ON " & strRecID & "_FREE_RELTABLE1.ID = " & strRecID & "_FREE.ID_T_RELTABLE1",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("854") & " " & col("1071"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 65 shows BESCHREIBUNG of the first head reltable, with the same join text as
            ' offsets 63 and 64.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 65,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE1.BESCHREIBUNG", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE1 ON " & strRecID & "_FREE_RELTABLE1.ID = " & strRecID & "_FREE.ID_T_RELTABLE1",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("854") & " " & col("2768"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 66 joins T_RELTABLE on RECH_KOPF_FREE.ID_T_RELTABLE2 and shows KURZ, with
            ' intTx as parent like the other head reltable columns.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 66,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE2.KURZ", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE2 ON " & strRecID & "_FREE_RELTABLE2.ID = " & strRecID & "_FREE.ID_T_RELTABLE2",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("855"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 67 shows LANG of the second head reltable, repeating offset 66's join.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 67,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE2.LANG", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE2 ON " & strRecID & "_FREE_RELTABLE2.ID = " & strRecID & "_FREE.ID_T_RELTABLE2",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("855") & " " & col("1071"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 68 shows BESCHREIBUNG of the second head reltable.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 68,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE2.BESCHREIBUNG", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE2 ON " & strRecID & "_FREE_RELTABLE2.ID = " & strRecID & "_FREE.ID_T_RELTABLE2",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("855") & " " & col("2768"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 69 joins the third head reltable on ID_T_RELTABLE3. The head has three
            ' reltables, where the address block has five.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 69,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE3.KURZ", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE3 ON " & strRecID & "_FREE_RELTABLE3.ID = " & strRecID & "_FREE.ID_T_RELTABLE3",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("856"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 70 shows LANG of the third head reltable.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 70,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE3.LANG", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE3 ON " & strRecID & "_FREE_RELTABLE3.ID = " & strRecID & "_FREE.ID_T_RELTABLE3",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("856") & " " & col("1071"), intTx, "", grUni_RechnungKopfFrei))

            ' Offset 71 shows BESCHREIBUNG of the third head reltable. Offsets 72 to 80 are not
            ' used.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 71,
                                               If(bolSetMEE, strRecID & "_FREE_RELTABLE3.BESCHREIBUNG", "NULL"), "",
                                               " LEFT JOIN T_RELTABLE " & strRecID & "_FREE_RELTABLE3 ON " & strRecID & "_FREE_RELTABLE3.ID = " & strRecID & "_FREE.ID_T_RELTABLE3",
                                               dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("856") & " " & col("2768"), intTx, "", grUni_RechnungKopfFrei))

            ' Goods-line columns are added only when bolWaren is set. RECH_WAREN is joined per
            ' invoice head, so a selected goods column yields one result row per goods line of
            ' that invoice.
            If bolWaren Then

                ' intWareColId is the id of offset 81, the column that adds the RECH_WAREN join.
                ' Every other goods column names it as parent.
                Dim intWareColId As Integer = alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 81
                ' For type ID 7, strTableNameWare is "RK7_WAREN", and the goods lookups become
                ' RK7_WAREN_T_ME, RK7_WAREN_T_MWST and so on.
                Dim strTableNameWare = strRecID & "_WAREN"

                ' Unit prices are rounded to 2 decimals and cast to numeric(14,2) once. The
                ' displayed price, the gross line value and the net line value then all work from
                ' the same rounded price; 12.346 becomes 12.35.
                Dim strPreisEinh = "CAST(ROUND(" & strTableNameWare & ".PREIS_EINH,2) as numeric(14,2))"

                ' Offset 81 joins RECH_WAREN on ID_RECH_KOPF = RK{id}.ID, so its parent is the
                ' base column. An invoice with no goods lines keeps its HAB row, and all goods
                ' columns show NULL.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 81,
                        If(bolSetMEE, strTableNameWare & ".NUMMER", "NULL"), "",
                        " LEFT JOIN RECH_WAREN " & strTableNameWare & " ON " & strTableNameWare & ".ID_RECH_KOPF = " & strRecID & ".ID",
                        col("680"), intColId, "", trgRev))

                ' Offset 82 reads KURZ of the goods line, with offset 81 as parent.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 82,
                                            If(bolSetMEE, strTableNameWare & ".KURZ", "NULL"), "", "",
                                            col("695"), intWareColId, "", trgRev))

                ' Offset 83 reads LANG of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 83,
                                            If(bolSetMEE, strTableNameWare & ".LANG", "NULL"), "", "",
                                            col("682"), intWareColId, "", trgRev))

                ' Offset 84 reads BEZEICHNUNG of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 84,
                                            If(bolSetMEE, strTableNameWare & ".BEZEICHNUNG", "NULL"), "", "",
                                            col("683"), intWareColId, "", trgRev))

                ' Offset 85 reads BEMERKUNG of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 85,
                                            If(bolSetMEE, strTableNameWare & ".BEMERKUNG", "NULL"), "", "",
                                            col("684"), intWareColId, "", trgRev))

                ' Offset 86 shows the rounded unit price from strPreisEinh with format "#,##0.00".
                ' It carries no SUM tag, while quantity and line values do.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 86,
                                            If(bolSetMEE, strPreisEinh, "NULL"), "#,##0.00", "",
                                            col("685"), intWareColId, "", trgRev))

                ' Offset 87 reads the goods-line MENGE with the SUM tag. It is the line's own
                ' quantity, not the HAB quantity from the pivot at offset 8.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 87,
                                            If(bolSetMEE, strTableNameWare & ".MENGE", "NULL"), "#,##0.00", "",
                                            col("575"), intWareColId, "SUM", trgRev))

                ' Offset 88 joins WARENKATALOG on ID_WARENKATALOG_NUR_INFO and shows NUMMER.
                ' Offset 89 repeats the same join and alias for LANG.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 88,
                                            If(bolSetMEE, strTableNameWare & "_WARENKATALOG.NUMMER", "NULL"), "",
                                            " LEFT JOIN WARENKATALOG " & strTableNameWare & "_WARENKATALOG ON " & strTableNameWare & "_WARENKATALOG.ID = " & strTableNameWare & ".ID_WARENKATALOG_NUR_INFO",
                                            col("735") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 89 shows LANG of the catalogue entry from the same join text as offset
                ' 88.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 89,
                                            If(bolSetMEE, strTableNameWare & "_WARENKATALOG.LANG", "NULL"), "",
                                            " LEFT JOIN WARENKATALOG " & strTableNameWare & "_WARENKATALOG ON " & strTableNameWare & "_WARENKATALOG.ID = " & strTableNameWare & ".ID_WARENKATALOG_NUR_INFO",
                                            col("735"), intWareColId, "", trgRev))

                ' Offset 90 joins T_WAREN_GR on the line's ID_T_WAREN_GR and shows NUMMER. Offset
                ' 91 repeats the join for LANG.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 90,
                                            If(bolSetMEE, strTableNameWare & "_T_WAREN_GR.NUMMER", "NULL"), "",
                                            " LEFT JOIN T_WAREN_GR " & strTableNameWare & "_T_WAREN_GR ON " & strTableNameWare & "_T_WAREN_GR.ID = " & strTableNameWare & ".ID_T_WAREN_GR",
                                            col("681") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 91 shows LANG of the goods group.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 91,
                                            If(bolSetMEE, strTableNameWare & "_T_WAREN_GR.LANG", "NULL"), "",
                                            " LEFT JOIN T_WAREN_GR " & strTableNameWare & "_T_WAREN_GR ON " & strTableNameWare & "_T_WAREN_GR.ID = " & strTableNameWare & ".ID_T_WAREN_GR",
                                            col("681"), intWareColId, "", trgRev))

                ' Offset 92 joins T_ME on the goods line's own unit. This is separate from
                ' RECH_ME{id}, which holds the unit of the pivoted invoice line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 92,
                                            If(bolSetMEE, strTableNameWare & "_T_ME.KURZ", "NULL"), "",
                                            " LEFT JOIN T_ME " & strTableNameWare & "_T_ME ON " & strTableNameWare & "_T_ME.ID = " & strTableNameWare & ".ID_T_ME",
                                            col("723"), intWareColId, "", trgRev))

                ' The net line value rounds twice: first price × quantity to cents, then again
                ' after the discount. RABATT is read as a percent, and NULL counts as 0. For
                ' example, 12.35 × 3 = 37.05, and with a decimal RABATT of 20 this gives 37.05 ×
                ' 0.8 = 29.64.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 93,
                                            If(bolSetMEE, "ROUND(ROUND(" & strPreisEinh & "*" & strTableNameWare & ".MENGE,2)*(1-ISNULL(" & strTableNameWare & ".RABATT,0)/100),2)", "NULL"), "#,##0.00", "",
                                            col("734"), intWareColId, "SUM", trgRev))

                ' Offset 94 joins AUFTRAG_KOPF on the line's ID_AUFTRAG_KOPF and shows NUMMER.
                ' Offset 95 repeats the join for NAME.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 94,
                                            If(bolSetMEE, strTableNameWare & "_AUFTRAG_KOPF.NUMMER", "NULL"), "",
                                            " LEFT JOIN AUFTRAG_KOPF " & strTableNameWare & "_AUFTRAG_KOPF ON " & strTableNameWare & "_AUFTRAG_KOPF.ID = " & strTableNameWare & ".ID_AUFTRAG_KOPF",
                                            col("1556"), intWareColId, "", trgRev))

                ' Offset 95 shows NAME of the order linked to the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 95,
                                            If(bolSetMEE, strTableNameWare & "_AUFTRAG_KOPF.NAME", "NULL"), "",
                                            " LEFT JOIN AUFTRAG_KOPF " & strTableNameWare & "_AUFTRAG_KOPF ON " & strTableNameWare & "_AUFTRAG_KOPF.ID = " & strTableNameWare & ".ID_AUFTRAG_KOPF",
                                            col("1557"), intWareColId, "", trgRev))

                ' Offset 96 joins T_KLR_PROJEKT on ID_T_KLR_PROJEKT and shows NUMMER.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 96,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_PROJEKT.NUMMER", "NULL"), "",
                                            " LEFT JOIN T_KLR_PROJEKT " & strTableNameWare & "_T_KLR_PROJEKT ON " & strTableNameWare & "_T_KLR_PROJEKT.ID = " & strTableNameWare & ".ID_T_KLR_PROJEKT",
                                            col("1550") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 97 shows LANG of the same project join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 97,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_PROJEKT.LANG", "NULL"), "",
                                            " LEFT JOIN T_KLR_PROJEKT " & strTableNameWare & "_T_KLR_PROJEKT ON " & strTableNameWare & "_T_KLR_PROJEKT.ID = " & strTableNameWare & ".ID_T_KLR_PROJEKT",
                                            col("1550"), intWareColId, "", trgRev))

                ' Offset 98 joins T_KLR_BETRIEBSNR and shows NUMMER.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 98,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_BETRIEBSNR.NUMMER", "NULL"), "",
                                            " LEFT JOIN T_KLR_BETRIEBSNR " & strTableNameWare & "_T_KLR_BETRIEBSNR ON " & strTableNameWare & "_T_KLR_BETRIEBSNR.ID = " & strTableNameWare & ".ID_T_KLR_BETRIEBSNR",
                                            col("1546") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 99 shows LANG of the same T_KLR_BETRIEBSNR join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 99,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_BETRIEBSNR.LANG", "NULL"), "",
                                            " LEFT JOIN T_KLR_BETRIEBSNR " & strTableNameWare & "_T_KLR_BETRIEBSNR ON " & strTableNameWare & "_T_KLR_BETRIEBSNR.ID = " & strTableNameWare & ".ID_T_KLR_BETRIEBSNR",
                                            col("1546"), intWareColId, "", trgRev))

                ' Offset 100 joins T_MWST on the goods line's ID_T_MWST under RK{id}_WAREN_T_MWST
                ' and shows KURZ.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 100,
                                            If(bolSetMEE, strTableNameWare & "_T_MWST.KURZ", "NULL"), "",
                                            " LEFT JOIN T_MWST " & strTableNameWare & "_T_MWST ON " & strTableNameWare & "_T_MWST.ID = " & strTableNameWare & ".ID_T_MWST",
                                            col("726"), intWareColId, "", trgRev))

                ' Offset 101 shows RABATT with one decimal, as stored. Offset 93 applies the same
                ' field as a percentage.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 101,
                                            If(bolSetMEE, strTableNameWare & ".RABATT", "NULL"), "0.0", "",
                                            col("757"), intWareColId, "", trgRev))

                ' The gross line value is price × quantity rounded to cents, without the discount.
                ' For example, 12.35 × 3 = 37.05.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 102,
                                            If(bolSetMEE, "ROUND(" & strPreisEinh & "*" & strTableNameWare & ".MENGE,2)", "NULL"), "#,##0.00", "",
                                            col("1821"), intWareColId, "SUM", trgRev))

                ' Offset 103 reads the goods line's own DATUM_LEISTBRING.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 103,
                                            If(bolSetMEE, strTableNameWare & ".DATUM_LEISTBRING", "NULL"), "dd.MM.yyyy", "",
                                            col("758"), intWareColId, "", trgRev))

                ' Offset 104 joins T_GEMARKUNG on the line's ID_T_GEMARKUNG and shows its
                ' GEMARKUNG column.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 104,
                                            If(bolSetMEE, strTableNameWare & "_T_GEMARKUNG.GEMARKUNG", "NULL"), "",
                                            " LEFT JOIN T_GEMARKUNG " & strTableNameWare & "_T_GEMARKUNG ON " & strTableNameWare & "_T_GEMARKUNG.ID = " & strTableNameWare & ".ID_T_GEMARKUNG",
                                            col("328"), intWareColId, "", trgRev))

                ' Offset 105 joins T_WALDORT and shows WO_KURZ. Offset 106 repeats the join for
                ' WO_LANG.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 105,
                                            If(bolSetMEE, strTableNameWare & "_T_WALDORT.WO_KURZ", "NULL"), "",
                                            " LEFT JOIN T_WALDORT " & strTableNameWare & "_T_WALDORT ON " & strTableNameWare & "_T_WALDORT.ID = " & strTableNameWare & ".ID_T_WALDORT",
                                            col("2806"), intWareColId, "", trgRev))

                ' Offset 106 shows WO_LANG from the same T_WALDORT join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 106,
                                            If(bolSetMEE, strTableNameWare & "_T_WALDORT.WO_LANG", "NULL"), "",
                                            " LEFT JOIN T_WALDORT " & strTableNameWare & "_T_WALDORT ON " & strTableNameWare & "_T_WALDORT.ID = " & strTableNameWare & ".ID_T_WALDORT",
                                            col("2807"), intWareColId, "", trgRev))

                ' Offset 107 joins ADR on the line's ID_ADR_LIEF under the suffix _ADR_LIEFERANT,
                ' so it does not clash with RK{id}_ADR or with _ADR_KUNDE at offset 131.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 107,
                                            If(bolSetMEE, strTableNameWare & "_ADR_LIEFERANT.NUMMER", "NULL"), "",
                                            " LEFT JOIN ADR " & strTableNameWare & "_ADR_LIEFERANT ON " & strTableNameWare & "_ADR_LIEFERANT.ID = " & strTableNameWare & ".ID_ADR_LIEF",
                                            col("1072") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 108 shows KURZBEZEICHNUNG from the same supplier join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 108,
                                            If(bolSetMEE, strTableNameWare & "_ADR_LIEFERANT.KURZBEZEICHNUNG", "NULL"), "",
                                            " LEFT JOIN ADR " & strTableNameWare & "_ADR_LIEFERANT ON " & strTableNameWare & "_ADR_LIEFERANT.ID = " & strTableNameWare & ".ID_ADR_LIEF",
                                            col("1072"), intWareColId, "", trgRev))

                ' Offset 109 joins T_KLR_KOSTENART and shows NUMMER under caption 2492.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 109,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_KOSTENART.NUMMER", "NULL"), "",
                                            " LEFT JOIN T_KLR_KOSTENART " & strTableNameWare & "_T_KLR_KOSTENART ON " & strTableNameWare & "_T_KLR_KOSTENART.ID = " & strTableNameWare & ".ID_T_KLR_KOSTENART",
                                            col("2492"), intWareColId, "", trgRev))

                ' Offset 110 shows LANG of the same T_KLR_KOSTENART join, under caption 2494.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 110,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_KOSTENART.LANG", "NULL"), "",
                                            " LEFT JOIN T_KLR_KOSTENART " & strTableNameWare & "_T_KLR_KOSTENART ON " & strTableNameWare & "_T_KLR_KOSTENART.ID = " & strTableNameWare & ".ID_T_KLR_KOSTENART",
                                            col("2494"), intWareColId, "", trgRev))

                ' Offset 111 joins T_KLR_ERLOSART and shows NUMMER.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 111,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_ERLOSART.NUMMER", "NULL"), "",
                                            " LEFT JOIN T_KLR_ERLOSART " & strTableNameWare & "_T_KLR_ERLOSART ON " & strTableNameWare & "_T_KLR_ERLOSART.ID = " & strTableNameWare & ".ID_T_KLR_ERLOSART",
                                            col("1525") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 112 shows LANG of the same T_KLR_ERLOSART join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 112,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_ERLOSART.LANG", "NULL"), "",
                                            " LEFT JOIN T_KLR_ERLOSART " & strTableNameWare & "_T_KLR_ERLOSART ON " & strTableNameWare & "_T_KLR_ERLOSART.ID = " & strTableNameWare & ".ID_T_KLR_ERLOSART",
                                            col("1525"), intWareColId, "", trgRev))


                ' Offset 113 joins T_KLR_KOSTENTRAEGER and shows NUMMER.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 113,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_KOSTENTRAEGER.NUMMER", "NULL"), "",
                                            " LEFT JOIN T_KLR_KOSTENTRAEGER " & strTableNameWare & "_T_KLR_KOSTENTRAEGER ON " & strTableNameWare & "_T_KLR_KOSTENTRAEGER.ID = " & strTableNameWare & ".ID_T_KLR_KOSTENTRAEGER",
                                            col("1528") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 114 shows LANG of the same T_KLR_KOSTENTRAEGER join.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 114,
                                            If(bolSetMEE, strTableNameWare & "_T_KLR_KOSTENTRAEGER.LANG", "NULL"), "",
                                            " LEFT JOIN T_KLR_KOSTENTRAEGER " & strTableNameWare & "_T_KLR_KOSTENTRAEGER ON " & strTableNameWare & "_T_KLR_KOSTENTRAEGER.ID = " & strTableNameWare & ".ID_T_KLR_KOSTENTRAEGER",
                                            col("1528"), intWareColId, "", trgRev))

                ' Offset 115 reads GEWICHT_BRUTTO with four decimals. The three weight columns
                ' have no SUM tag.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 115,
                                            If(bolSetMEE, strTableNameWare & ".GEWICHT_BRUTTO", "NULL"), "0.0000", "",
                                            col("2682"), intWareColId, "", trgRev))

                ' Offset 116 reads GEWICHT_TARA with four decimals.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 116,
                                            If(bolSetMEE, strTableNameWare & ".GEWICHT_TARA", "NULL"), "0.0000", "",
                                            col("2683"), intWareColId, "", trgRev))

                ' Offset 117 reads the stored GEWICHT_NETTO. It is not computed from the brutto
                ' and tara columns.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 117,
                                            If(bolSetMEE, strTableNameWare & ".GEWICHT_NETTO", "NULL"), "0.0000", "",
                                            col("2684"), intWareColId, "", trgRev))

                ' Offset 118 reads FREIDATUM1 of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 118,
                                            If(bolSetMEE, strTableNameWare & ".FREIDATUM1", "NULL"), "dd.MM.yyyy", "",
                                            col("759"), intWareColId, "", trgRev))

                ' Offset 119 reads FREIDATUM2 of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 119,
                                            If(bolSetMEE, strTableNameWare & ".FREIDATUM2", "NULL"), "dd.MM.yyyy", "",
                                            col("760"), intWareColId, "", trgRev))

                ' Offset 120 reads FREITEXT1 of the goods line. The free texts run to FREITEXT5 at
                ' offset 124.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 120,
                                            If(bolSetMEE, strTableNameWare & ".FREITEXT1", "NULL"), "", "",
                                            col("686"), intWareColId, "", trgRev))

                ' Offset 121 reads FREITEXT2 of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 121,
                                            If(bolSetMEE, strTableNameWare & ".FREITEXT2", "NULL"), "", "",
                                            col("687"), intWareColId, "", trgRev))

                ' Offset 122 reads FREITEXT3 of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 122,
                                            If(bolSetMEE, strTableNameWare & ".FREITEXT3", "NULL"), "", "",
                                            col("688"), intWareColId, "", trgRev))

                ' Offset 123 reads FREITEXT4 of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 123,
                                            If(bolSetMEE, strTableNameWare & ".FREITEXT4", "NULL"), "", "",
                                            col("689"), intWareColId, "", trgRev))

                ' Offset 124 reads FREITEXT5 of the goods line.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 124,
                                            If(bolSetMEE, strTableNameWare & ".FREITEXT5", "NULL"), "", "",
                                            col("690"), intWareColId, "", trgRev))

                ' Offset 125 reads FREINUM1 of the goods line with two decimals and no SUM tag.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 125,
                                            If(bolSetMEE, strTableNameWare & ".FREINUM1", "NULL"), "0.00", "",
                                            col("691"), intWareColId, "", trgRev))

                ' Offset 126 reads FREINUM2 of the goods line with two decimals.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 126,
                                            If(bolSetMEE, strTableNameWare & ".FREINUM2", "NULL"), "0.00", "",
                                            col("692"), intWareColId, "", trgRev))

                ' Offset 127 reads FREIBIT1 raw. Unlike the address FREIBIT columns, no CASE maps
                ' it to text.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 127,
                                            If(bolSetMEE, strTableNameWare & ".FREIBIT1", "NULL"), "", "",
                                            col("1817"), intWareColId, "", trgRev))

                ' Offset 128 reads FREIBIT2 raw.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 128,
                                            If(bolSetMEE, strTableNameWare & ".FREIBIT2", "NULL"), "", "",
                                            col("1818"), intWareColId, "", trgRev))

                ' Offset 129 reads FREIBIT3 raw.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 129,
                                            If(bolSetMEE, strTableNameWare & ".FREIBIT3", "NULL"), "", "",
                                            col("1819"), intWareColId, "", trgRev))

                ' Offset 130 reads FREIBIT4 raw.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 130,
                                            If(bolSetMEE, strTableNameWare & ".FREIBIT4", "NULL"), "", "",
                                            col("1820"), intWareColId, "", trgRev))


                ' Offset 131 joins ADR on the goods line's ID_ADR_KU under the suffix _ADR_KUNDE.
                ' This address can differ from the invoice address at offset 5, which reads the
                ' head's ID_ADR_KU.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 131,
                                            If(bolSetMEE, strTableNameWare & "_ADR_KUNDE.NUMMER", "NULL"), "",
                                            " LEFT JOIN ADR " & strTableNameWare & "_ADR_KUNDE ON " & strTableNameWare & "_ADR_KUNDE.ID = " & strTableNameWare & ".ID_ADR_KU",
                                            col("3536") & " " & col("721"), intWareColId, "", trgRev))

                ' Offset 132 shows KURZBEZEICHNUNG from the goods-line customer join. It is the
                ' last goods column.
                alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 132,
                                            If(bolSetMEE, strTableNameWare & "_ADR_KUNDE.KURZBEZEICHNUNG", "NULL"), "",
                                            " LEFT JOIN ADR " & strTableNameWare & "_ADR_KUNDE ON " & strTableNameWare & "_ADR_KUNDE.ID = " & strTableNameWare & ".ID_ADR_KU",
                                            col("3536"), intWareColId, "", trgRev))

            End If

            ' This is the first payment date per invoice. It counts only payments that have a date
            ' and a non-zero amount, so zero bookings do not set the date. An invoice without such
            ' a payment shows NULL.
            alRech.Add(New GeneratorColumn(alRech_ColumnID + dtAdrArt.Rows(intRow)("ID") * alAdrKat_FieldCount + 183,
                                            If(bolSetMEE, strRecID & "_DZ.DATUM_ZAHL", "NULL"), "dd.MM.yyyy",
                                            " LEFT JOIN (SELECT ID_RECH_KOPF,MIN(DATUM_ZAHL) DATUM_ZAHL FROM RECH_ZAHLUNG WHERE DATUM_ZAHL IS NOT NULL AND BETRAG <> 0 GROUP BY ID_RECH_KOPF) " & strRecID & "_DZ ON " & strRecID & "_DZ.ID_RECH_KOPF = " & strRecID & ".ID",
                                            dtAdrArt.Rows(intRow)("LANG_RECH") & "-" & col("4160"), intColId, "", grUni_RechnungKopf))

        Next

        ' AllowAusgangRechData is checked once for all totals, whatever mix of address types was
        ' loaded. When it returns False, the totals below evaluate to NULL while their joins are
        ' still emitted.
        Dim bolSetMEEAusgang As Boolean = AllowAusgangRechData()
        ' The totals use fixed ids 500012 and 500013 instead of the per-type formula. Their
        ' OriginalColumnId and OrigColId2 use intRow = dtAdrArt.Rows.Count, one position past the
        ' last type, with offsets 12 and 13. Those offsets are never used inside the loop. With 4
        ' types, OriginalColumnId is 5000 + 1200 + 12 = 6212.
        alRech.Add(New GeneratorColumn(500012,
                                               If(bolSetMEEAusgang, strBetrag, "NULL"), "0.00", "",
                                               col("1836"), intColId, "SUM", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + dtAdrArt.Rows.Count * 300 + 12, .OrigColId2 = alRech_ColumnID + dtAdrArt.Rows.Count * alAdrKat_FieldCount + 12})

        ' This is the signed total of all types divided by the summed HAB.KUBATUR. It is NULL when
        ' that sum is 0. For example, an outgoing 1000.00 minus an incoming 200.00 over 20 m³
        ' gives 40.00.
        alRech.Add(New GeneratorColumn(500013,
                                               If(bolSetMEEAusgang, "CASE WHEN SUM(HAB.KUBATUR) = 0 THEN NULL ELSE SUM(" & strBetrag & ")/SUM(HAB.KUBATUR) END", "NULL"), "0.00", "",
                                               col("1981"), intColId, "DELKUB", grUni_RechnungKopf) With
                                               {.OriginalColumnId = 5000 + dtAdrArt.Rows.Count * 300 + 13, .OrigColId2 = alRech_ColumnID + dtAdrArt.Rows.Count * alAdrKat_FieldCount + 13})


        ' Column 500183 builds ERLOS per HAB from HAB_RECH_DATA. The sign is +1 for outgoing types
        ' and -1 for all others. The quantity follows the line's unit, falling back to the HAB
        ' unit. PREIS_ABSCHLAG adds PREIS_EINH, PREIS_EINH_ABSCHLAG and PREIS_EINH_SKONTO,
        ' counting NULL as 0. For example, 8 m³ at 50 + 5 + 0 gives 440. An unflagged unit reads
        ' HAB.MENGE only when it equals HAB.ID_T_ME, and otherwise gives NULL. A HAB with no
        ' HAB_RECH_DATA row gets no ERLOS row. The else branch always yields NULL.
        alRech.Add(New GeneratorColumn(500183,
                                               If(bolSetMEEAusgang, "ERLOS.PREIS_ABSCHLAG", "CASE WHEN 1=1 THEN NULL ELSE ERLOS.PREIS_ABSCHLAG END"), "0.00",
                                               " LEFT JOIN (SELECT HAB.ID,SUM((CASE WHEN T_KAT_ADRESS.IST_AUSGANGSRECHNUNG=1 THEN 1 ELSE -1 END)*(CASE WHEN T_ME.FM=1 THEN HAB.KUBATUR " &
                                                                                                                                "WHEN T_ME.RM=1 THEN HAB.MENGE_RM " &
                                                                                                                                "WHEN T_ME.ATTO=1 THEN HAB.MENGE_ATTO " &
                                                                                                                                "WHEN T_ME.SRM=1 THEN HAB.MENGE_SRM " &
                                                                                                                                "WHEN T_ME.MWH=1 THEN HAB.MENGE_MWH " &
                                                                                                                                "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                                                                                                "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO " &
                                                                                                                                "WHEN T_ME.ID=HAB.ID_T_ME THEN HAB.MENGE " &
                                                                                                                                "ELSE NULL END)*HAB_RECH_DATA.PREIS_EINH) PREIS,SUM((CASE WHEN T_KAT_ADRESS.IST_AUSGANGSRECHNUNG=1 THEN 1 ELSE -1 END)*(CASE WHEN T_ME.FM=1 THEN HAB.KUBATUR " &
                                                                                                                                "WHEN T_ME.RM=1 THEN HAB.MENGE_RM " &
                                                                                                                                "WHEN T_ME.ATTO=1 THEN HAB.MENGE_ATTO " &
                                                                                                                                "WHEN T_ME.SRM=1 THEN HAB.MENGE_SRM " &
                                                                                                                                "WHEN T_ME.MWH=1 THEN HAB.MENGE_MWH " &
                                                                                                                                "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                                                                                                "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO " &
                                                                                                                                "WHEN T_ME.ID=HAB.ID_T_ME THEN HAB.MENGE " &
                                                                                                                                "ELSE NULL END)*(ISNULL(HAB_RECH_DATA.PREIS_EINH,0) + ISNULL(HAB_RECH_DATA.PREIS_EINH_ABSCHLAG,0) + ISNULL(HAB_RECH_DATA.PREIS_EINH_SKONTO,0))) PREIS_ABSCHLAG" &
                                                                                               " FROM HAB INNER JOIN HAB_RECH_DATA ON HAB_RECH_DATA.ID_HAB=HAB.ID" &
                                                                                                  " INNER JOIN T_KAT_ADRESS ON T_KAT_ADRESS.ID = HAB_RECH_DATA.ID_T_KAT_ADRESS" &
                                                                                                  " LEFT JOIN T_ME ON T_ME.ID = ISNULL(HAB_RECH_DATA.ID_T_ME,HAB.ID_T_ME)" &
                                                                                               " GROUP BY HAB.ID) ERLOS ON ERLOS.ID = HAB.ID", col("3464"), intColId, "SUM", grUni_RechnungKopf))

        ' This is the per-cubic-metre value for a single HAB. Its parent id is 500183, so it
        ' relies on the ERLOS join added there. It returns NULL when KUBATUR is NULL or 0, which
        ' avoids dividing by zero. For example, 440 over 8 m³ gives 55.00.
        alRech.Add(New GeneratorColumn(500184,
                                               If(bolSetMEEAusgang, "CASE WHEN ISNULL(HAB.KUBATUR,0) = 0 THEN NULL ELSE ERLOS.PREIS_ABSCHLAG/HAB.KUBATUR END", "CASE WHEN 1=1 THEN NULL ELSE ERLOS.PREIS_ABSCHLAG/HAB.KUBATUR END"), "0.00", "",
                                               col("3535"), 500183, "SUM", grUni_RechnungKopf))


        ' Column 500185 repeats the ERLOS calculation, but each line's amount is divided by
        ' HAB_RECH_DATA.KURS, and a KURS that is NULL or 0 counts as 1. For example, 440 with KURS
        ' 2 gives 220, and the same line with KURS 0 stays 440. The result is exposed as
        ' ERLOS_KURS, and the caption adds the default currency code strWAE. When bolSetMEEAusgang
        ' is False, the CASE yields NULL while its text still names ERLOS_KURS.
        alRech.Add(New GeneratorColumn(500185,
                                               If(bolSetMEEAusgang, "ERLOS_KURS.PREIS_ABSCHLAG", "CASE WHEN 1=1 THEN NULL ELSE ERLOS_KURS.PREIS_ABSCHLAG END"), "0.00",
                                               " LEFT JOIN (SELECT HAB.ID,SUM((CASE WHEN T_KAT_ADRESS.IST_AUSGANGSRECHNUNG=1 THEN 1 ELSE -1 END)*(CASE WHEN T_ME.FM=1 THEN HAB.KUBATUR " &
                                                                                                                                "WHEN T_ME.RM=1 THEN HAB.MENGE_RM " &
                                                                                                                                "WHEN T_ME.ATTO=1 THEN HAB.MENGE_ATTO " &
                                                                                                                                "WHEN T_ME.SRM=1 THEN HAB.MENGE_SRM " &
                                                                                                                                "WHEN T_ME.MWH=1 THEN HAB.MENGE_MWH " &
                                                                                                                                "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                                                                                                "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO " &
                                                                                                                                "WHEN T_ME.ID=HAB.ID_T_ME THEN HAB.MENGE " &
                                                                                                                                "ELSE NULL END)*HAB_RECH_DATA.PREIS_EINH/" &
                                                                                                                                "CASE WHEN ISNULL(HAB_RECH_DATA.KURS,0) = 0 THEN 1 ELSE HAB_RECH_DATA.KURS END) PREIS," &
                                                         "SUM((CASE WHEN T_KAT_ADRESS.IST_AUSGANGSRECHNUNG=1 THEN 1 ELSE -1 END)*" &
                                                         "(CASE WHEN T_ME.FM=1 THEN HAB.KUBATUR " &
                                                               "WHEN T_ME.RM=1 THEN HAB.MENGE_RM " &
                                                               "WHEN T_ME.ATTO=1 THEN HAB.MENGE_ATTO " &
                                                               "WHEN T_ME.SRM=1 THEN HAB.MENGE_SRM " &
                                                               "WHEN T_ME.MWH=1 THEN HAB.MENGE_MWH " &
                                                               "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                               "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO " &
                                                               "WHEN T_ME.ID=HAB.ID_T_ME THEN HAB.MENGE ELSE NULL END)*" &
                                                               "(ISNULL(HAB_RECH_DATA.PREIS_EINH,0) + ISNULL(HAB_RECH_DATA.PREIS_EINH_ABSCHLAG,0) + ISNULL(HAB_RECH_DATA.PREIS_EINH_SKONTO,0))/ " &
                                                         "CASE WHEN ISNULL(HAB_RECH_DATA.KURS,0) = 0 THEN 1 ELSE HAB_RECH_DATA.KURS END ) PREIS_ABSCHLAG" &
                                                                                               " FROM HAB INNER JOIN HAB_RECH_DATA ON HAB_RECH_DATA.ID_HAB=HAB.ID" &
                                                                                               " INNER JOIN T_KAT_ADRESS ON T_KAT_ADRESS.ID = HAB_RECH_DATA.ID_T_KAT_ADRESS" &
                                                                                               " LEFT JOIN T_ME ON T_ME.ID = ISNULL(HAB_RECH_DATA.ID_T_ME,HAB.ID_T_ME) GROUP BY HAB.ID) ERLOS_KURS ON ERLOS_KURS.ID = HAB.ID", col("3464") & " " & strWAE, intColId, "SUM", grUni_RechnungKopf))

        ' This is the per-cubic-metre value of the exchange-rate-adjusted revenue. Its parent is
        ' 500185 and it uses that column's ERLOS_KURS join. KUBATUR NULL or 0 gives NULL: 220 over
        ' 8 m³ gives 27.50.
        alRech.Add(New GeneratorColumn(500186,
                                               If(bolSetMEEAusgang, "CASE WHEN ISNULL(HAB.KUBATUR,0) = 0 THEN NULL ELSE ERLOS_KURS.PREIS_ABSCHLAG/HAB.KUBATUR END", "CASE WHEN 1=1 THEN NULL ELSE ERLOS_KURS.PREIS_ABSCHLAG/HAB.KUBATUR END"), "0.00", "",
                                               col("3535") & " " & strWAE, 500185, "SUM", grUni_RechnungKopf))


        ' Column 500187 has the same expression, join text, alias ERLOS_KURS, caption, parent and
        ' SUM tag as column 500185, under a different id.
        alRech.Add(New GeneratorColumn(500187,
                                               If(bolSetMEEAusgang, "ERLOS_KURS.PREIS_ABSCHLAG", "CASE WHEN 1=1 THEN NULL ELSE ERLOS_KURS.PREIS_ABSCHLAG END"), "0.00",
                                               " LEFT JOIN (SELECT HAB.ID,SUM((CASE WHEN T_KAT_ADRESS.IST_AUSGANGSRECHNUNG=1 THEN 1 ELSE -1 END)*(CASE WHEN T_ME.FM=1 THEN HAB.KUBATUR " &
                                                                                                                                "WHEN T_ME.RM=1 THEN HAB.MENGE_RM " &
                                                                                                                                "WHEN T_ME.ATTO=1 THEN HAB.MENGE_ATTO " &
                                                                                                                                "WHEN T_ME.SRM=1 THEN HAB.MENGE_SRM " &
                                                                                                                                "WHEN T_ME.MWH=1 THEN HAB.MENGE_MWH " &
                                                                                                                                "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                                                                                                "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO " &
                                                                                                                                "WHEN T_ME.ID=HAB.ID_T_ME THEN HAB.MENGE " &
                                                                                                                                "ELSE NULL END)*HAB_RECH_DATA.PREIS_EINH/" &
                                                                                                                                "CASE WHEN ISNULL(HAB_RECH_DATA.KURS,0) = 0 THEN 1 ELSE HAB_RECH_DATA.KURS END) PREIS," &
                                                         "SUM((CASE WHEN T_KAT_ADRESS.IST_AUSGANGSRECHNUNG=1 THEN 1 ELSE -1 END)*" &
                                                         "(CASE WHEN T_ME.FM=1 THEN HAB.KUBATUR " &
                                                               "WHEN T_ME.RM=1 THEN HAB.MENGE_RM " &
                                                               "WHEN T_ME.ATTO=1 THEN HAB.MENGE_ATTO " &
                                                               "WHEN T_ME.SRM=1 THEN HAB.MENGE_SRM " &
                                                               "WHEN T_ME.MWH=1 THEN HAB.MENGE_MWH " &
                                                               "WHEN T_ME.TRANSP=1 THEN HAB.MENGE_TRANSP " &
                                                               "WHEN T_ME.LUTRO=1 THEN HAB.MENGE_LUTRO " &
                                                               "WHEN T_ME.ID=HAB.ID_T_ME THEN HAB.MENGE ELSE NULL END)*" &
                                                               "(ISNULL(HAB_RECH_DATA.PREIS_EINH,0) + ISNULL(HAB_RECH_DATA.PREIS_EINH_ABSCHLAG,0) + ISNULL(HAB_RECH_DATA.PREIS_EINH_SKONTO,0))/ " &
                                                         "CASE WHEN ISNULL(HAB_RECH_DATA.KURS,0) = 0 THEN 1 ELSE HAB_RECH_DATA.KURS END ) PREIS_ABSCHLAG" &
                                                                                               " FROM HAB INNER JOIN HAB_RECH_DATA ON HAB_RECH_DATA.ID_HAB=HAB.ID" &
                                                                                               " INNER JOIN T_KAT_ADRESS ON T_KAT_ADRESS.ID = HAB_RECH_DATA.ID_T_KAT_ADRESS" &
                                                                                               " LEFT JOIN T_ME ON T_ME.ID = ISNULL(HAB_RECH_DATA.ID_T_ME,HAB.ID_T_ME) GROUP BY HAB.ID) ERLOS_KURS ON ERLOS_KURS.ID = HAB.ID", col("3464") & " " & strWAE, intColId, "SUM", grUni_RechnungKopf))


    End Sub

End Class
