' Adds to alLieferschein, for each address category that is marked for invoices and not
' disallowed, four generated columns for delivery-note details: address short name, unit price,
' contract number and unit. Each column carries a per-category LEFT JOIN of LIEFERSCHEIN_RECH_DATA
' on the detail row, plus its own lookup join. Each column's label is the category name followed
' by a localized text.
Imports WfpDAL.C_Data
Imports WfpLoc.C_Loc

Partial Public Class C_Gen

    Protected Shared Sub LoadAlLieferschein()

        ' Localized label suffixes, picked by key below: 728 for the address, 724 for the price,
        ' 729 for the contract and 723 for the unit.
        Dim msg As Collection = LoadColString(0, "728,724,723,729,726")

        ' ORDER BY LDNR fixes the row index i that feeds OriginalColumnId and OrigColId2. LANG
        ' falls back to KURZ when it is null.
        Dim adrKatTable As System.Data.DataTable = Table("SELECT ID,ISNULL(LANG,KURZ) AS LANG,TYP , ISNULL(IST_AUSGANGSRECHNUNG,0) IST_AUSGANGSRECHNUNG " &
                                                         " FROM T_KAT_ADRESS WHERE ISNULL(UNZULASSIG,0)=0 AND ISNULL(IST_RECHNUNG,0)=1 ORDER BY LDNR")
        For i As Integer = 0 To adrKatTable.Rows.Count - 1
            Dim IsAllowed As Boolean = True
            ' For outgoing-invoice categories the columns are still added, but they select NULL
            ' when AllowAusgangRechData returns False, so IDs and joins do not change.
            If adrKatTable.Rows(i)("IST_AUSGANGSRECHNUNG") = True Then
                IsAllowed = AllowAusgangRechData()
            End If
            ' Aliases embed the category TYP so several categories can join the same tables side
            ' by side in one query.
            Dim alias_LRD As String = "LRD_" & adrKatTable.Rows(i)("TYP")
            Dim alias_adr As String = "LRD_" & adrKatTable.Rows(i)("TYP") & "_ADR"
            Dim alias_VERTRAG As String = "LRD_" & adrKatTable.Rows(i)("TYP") & "_VERTRAG"
            Dim alias_ME As String = "LRD_" & adrKatTable.Rows(i)("TYP") & "_ME"
            Dim joinAdrKatToLS As String = $" LEFT JOIN LIEFERSCHEIN_RECH_DATA {alias_LRD} ON {alias_LRD}.ID_T_KAT_ADRESS = {adrKatTable.Rows(i)("ID")} AND {alias_LRD}.ID_LIEFERSCHEIN_DETAIL = LIEFERSCHEIN_DETAIL.ID"

            ' Example: category ID 5 at row index 2 gives ID alLieferschein_ColumnID +
            ' 5*alAdrKat_FieldCount, OriginalColumnId alAdrKat_FieldCount + 200 and OrigColId2
            ' alLieferschein_ColumnID + 2*alAdrKat_FieldCount. Only the first value follows the
            ' database ID; the other two shift when the LDNR order changes.
            alLieferschein.Add(New GeneratorColumn(alLieferschein_ColumnID + adrKatTable.Rows(i)("ID") * alAdrKat_FieldCount + 0,
                               If(IsAllowed, alias_adr + ".KURZBEZEICHNUNG", "NULL"), "",
                               $" LEFT JOIN ADR {alias_adr} ON {alias_adr}.ID = {alias_LRD}.ID_ADR", adrKatTable.Rows(i)("LANG") & "-" & msg.Item("728"),
                               joinAdrKatToLS) With {
                               .OriginalColumnId = alAdrKat_FieldCount + i * 100 + 0,
                               .OrigColId2 = alLieferschein_ColumnID + i * alAdrKat_FieldCount + 0})

            ' The price needs no lookup join of its own; it reads directly from the
            ' LIEFERSCHEIN_RECH_DATA alias and is formatted as 0.00.
            alLieferschein.Add(New GeneratorColumn(alLieferschein_ColumnID + adrKatTable.Rows(i)("ID") * alAdrKat_FieldCount + 1,
                               If(IsAllowed, alias_LRD & ".PREIS_EINH", "NULL"), "0.00", "", adrKatTable.Rows(i)("LANG") & "-" & msg.Item("724"),
                               joinAdrKatToLS) With {
                               .OriginalColumnId = alAdrKat_FieldCount + i * 100 + 1,
                               .OrigColId2 = alLieferschein_ColumnID + i * alAdrKat_FieldCount + 1})


            ' The contract lookup goes through ID_VERTRAG_KOPF of this category's data row, so it
            ' needs joinAdrKatToLS to be applied first.
            alLieferschein.Add(New GeneratorColumn(alLieferschein_ColumnID + adrKatTable.Rows(i)("ID") * alAdrKat_FieldCount + 2,
                               If(IsAllowed, alias_VERTRAG & ".NUMMER", "NULL"), "",
                               $" LEFT JOIN VERTRAG_KOPF {alias_VERTRAG} ON {alias_VERTRAG}.ID = {alias_LRD}.ID_VERTRAG_KOPF", adrKatTable.Rows(i)("LANG") & "-" & msg.Item("729"),
                               joinAdrKatToLS) With {
                               .OriginalColumnId = alAdrKat_FieldCount + i * 100 + 2,
                               .OrigColId2 = alLieferschein_ColumnID + i * alAdrKat_FieldCount + 2})

            ' The unit lookup likewise depends on the per-category data row, through ID_T_ME.
            alLieferschein.Add(New GeneratorColumn(alLieferschein_ColumnID + adrKatTable.Rows(i)("ID") * alAdrKat_FieldCount + 3,
                               If(IsAllowed, alias_ME & ".KURZ", "NULL"), "",
                               $" LEFT JOIN T_ME {alias_ME} ON {alias_ME}.ID = {alias_LRD}.ID_T_ME", adrKatTable.Rows(i)("LANG") & "-" & msg.Item("723"),
                               joinAdrKatToLS) With {
                               .OriginalColumnId = alAdrKat_FieldCount + i * 100 + 3,
                               .OrigColId2 = alLieferschein_ColumnID + i * alAdrKat_FieldCount + 3})
        Next

        ' Releases the category table once every column has been built.
        adrKatTable = Nothing


    End Sub

End Class
