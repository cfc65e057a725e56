' Builds the selectable report columns for the HAB table that show certificate data, with one
' block of columns per row of T_ZERT_ART. Each block has an EK part, read from HAB_ZERT_EK, and a
' VK part, read from HAB_ZERT_VK. Each part carries its own OUTER APPLY join, so every certificate
' type gets separately aliased data. Two final columns list all EK and all VK certificates of a
' HAB row as one text each. Every column is appended to the shared alHabZert list, and nothing
' here clears it first.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports WfpControlFrm
Imports MelriTo
Imports LanreTo
Imports WfpLoc
Imports PelviRio
Imports WfpDAL
Partial Public Class C_Gen

#Region "Liste der Columns der Haben Tabelle als Collums für den Generator alHabZert"

	'--------------------------------------------------------------


	'--------------------------------------------------------------
#End Region ' Liste der Columns der Haben Tabelle als Collums für den Generator alHabZert


#Region "Collums aus der Tabelle Haben pro Zertifikat Art"
	'--------------------------------------------------------------
#End Region ' Collums aus der Tabelle Haben pro Zertifikat Art


#Region "fill the list"
	'--------------------------------------------------------------
	Protected Shared Sub LoadAlHabZert()
		' Localized caption texts are read by key, and these keys become the caption suffixes of
		' the columns below.
		Dim myLoc As Collection = C_Loc.LoadColString(0, "33,34,1877,196,197,165,1969,3852,3853")
		' The group captions are looked up by key. The "3854" and "3856" entries must exist, or
		' the dictionary lookups below throw.
		Dim myDic As Dictionary(Of String, StringsColumn) = LoadGeneratorColString("HAB", 1, "3854,3856")
		Dim myColGroupEK As StringsColumn = myDic("3854")
		Dim myColGroupV0k As StringsColumn = myDic("3856")
		' LANG falls back to KURZ so that every caption has a type name. UNZULASSIG is selected
		' but not read in this method.
		Dim t As DataTable = C_Data.Table("SELECT ID, ISNULL(LANG,KURZ) LANG, ISNULL(UNZULASSIG,0) UNZULASSIG  FROM T_ZERT_ART")
		' Each type ID gets its own block of IDs at a spacing of idadd. EK uses offsets 1 to 8 and
		' VK uses 21 to 28, so blocks stay apart while the spacing exceeds 28. For example, type
		' ID 3 gives alHabZert_ColumnID+151 to +158 for EK and +171 to +178 for VK.
		Dim idadd As Integer = 50'min 50
		For i As Integer = 0 To t.Rows.Count - 1 Step 1


			'Tabelle Alias 
				dim Tzek as String = "HZEK_" & t.Rows(i)("ID")
				' The aliases carry the type ID, for example HZEK_3 and HZEK_3_ZERT_ART, so the
				' joins of different types do not clash in one query.
				dim atz as String = Tzek & "_ZERT_ART"
			'Tabelle Alias 
				dim Tzvk as String = "HZVK_" & t.Rows(i)("ID")
				' These are the VK counterparts of the EK aliases, for example HZVK_3 and
				' HZVK_3_ZERT_ART.
				dim Vtz as String = Tzvk & "_ZERT_ART"
			'Join für Tabeelle Hab_Zert..
				dim joEk as string = $" OUTER APPLY (   SELECT  ISNULL(HAB_ZERT_EK.PROZENT,ADR_ZERT.PROZENT) PROZENT   ,ADR_ZERT.ID_ADR, ADR_ZERT.ID_T_ZERT_ART, ADR_ZERT.NUMMER, ADR_ZERT.DAT_VON, ADR_ZERT.DAT_BIS  ,CAST (CASE WHEN ISNULL(HAB_ZERT_EK.UNZULASSIG,0)  =1 OR  ISNULL(ADR_ZERT.UNZULASSIG,0)  =1 THEN 1 ELSE 0 END AS BIT) UNZULASSIG  ,ADR_ZERT.BEMERKUNG   FROM HAB_ZERT_EK    LEFT JOIN ADR_ZERT ON ADR_ZERT.ID = HAB_ZERT_EK.ID_ADR_ZERT   WHERE HAB_ZERT_EK.ID_HAB = HAB.ID AND ADR_ZERT.ID_T_ZERT_ART = {t.Rows(i)("ID")} ) {Tzek} "
			'Join für Tabeelle Hab_Zert..
				dim joVk as string = $" OUTER APPLY (   SELECT  ISNULL(HAB_ZERT_VK.PROZENT,ADR_ZERT.PROZENT) PROZENT   ,ADR_ZERT.ID_ADR, ADR_ZERT.ID_T_ZERT_ART, ADR_ZERT.NUMMER, ADR_ZERT.DAT_VON, ADR_ZERT.DAT_BIS  ,CAST (CASE WHEN ISNULL(HAB_ZERT_VK.UNZULASSIG,0)  =1 OR  ISNULL(ADR_ZERT.UNZULASSIG,0)  =1 THEN 1 ELSE 0 END AS BIT) UNZULASSIG  ,ADR_ZERT.BEMERKUNG   FROM HAB_ZERT_VK    LEFT JOIN ADR_ZERT ON ADR_ZERT.ID = HAB_ZERT_VK.ID_ADR_ZERT   WHERE HAB_ZERT_VK.ID_HAB = HAB.ID AND ADR_ZERT.ID_T_ZERT_ART = {t.Rows(i)("ID")} ) {Tzvk} "



			' Only this column adds a second join, to T_ZERT_ART, to show the type's KURZ. The
			' other columns use the apply alias directly.
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 1, $"{atz}.KURZ", "", $" LEFT JOIN T_ZERT_ART {atz} ON  {atz}.ID = {Tzek}.ID_T_ZERT_ART", t.Rows(i)("LANG") & "-" & myLoc("33") & " EK", joEk) With {.ColGroup = myColGroupEK})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 2, $"{Tzek}.NUMMER", "", "", t.Rows(i)("LANG") & "-" & myLoc("34") & " EK", joEk) With {.ColGroup = myColGroupEK})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 3, $"{Tzek}.PROZENT", "0.00", "", t.Rows(i)("LANG") & "-" & myLoc("1877") & " EK", joEk) With {.ColGroup = myColGroupEK})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 4, $"{Tzek}.DAT_VON", "dd.MM.yyyy", "", t.Rows(i)("LANG") & "-" & myLoc("196") & " EK", joEk) With {.ColGroup = myColGroupEK})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 5, $"{Tzek}.DAT_BIS", "dd.MM.yyyy", "", t.Rows(i)("LANG") & "-" & myLoc("197") & " EK", joEk) With {.ColGroup = myColGroupEK})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 6, $"{Tzek}.UNZULASSIG", "", "", t.Rows(i)("LANG") & "-" & myLoc("165") & " EK", joEk) With {.ColGroup = myColGroupEK})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 7, $"{Tzek}.BEMERKUNG", "", "", t.Rows(i)("LANG") & "-" & myLoc("1969") & " EK", joEk) With {.ColGroup = myColGroupEK})
			' The amount multiplies the HAB expression for column 67 by the percentage, and a
			' missing percentage counts as 0. For example, 200 with 25 percent gives 50. SUM makes
			' the grid add these amounts up in totals.
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 8, GetColumn("HAB", 67, False, False) & $"*ISNULL({Tzek}.PROZENT,0)/100", "0.00", "", t.Rows(i)("LANG") & "-" & myLoc("3852") & " EK", joEk) With {.ColAgregateTyp = "SUM", .ColGroup = myColGroupEK})

			' This VK block mirrors the EK block column for column, at offset +20 and in the VK
			' group.
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 21, $"{Vtz}.KURZ", "", $" LEFT JOIN T_ZERT_ART {Vtz} ON  {Vtz}.ID = {Tzvk}.ID_T_ZERT_ART", t.Rows(i)("LANG") & "-" & myLoc("33") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 22, $"{Tzvk}.NUMMER", "", "", t.Rows(i)("LANG") & "-" & myLoc("34") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 23, $"{Tzvk}.PROZENT", "0.00", "", t.Rows(i)("LANG") & "-" & myLoc("1877") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 24, $"{Tzvk}.DAT_VON", "dd.MM.yyyy", "", t.Rows(i)("LANG") & "-" & myLoc("196") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 25, $"{Tzvk}.DAT_BIS", "dd.MM.yyyy", "", t.Rows(i)("LANG") & "-" & myLoc("197") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 26, $"{Tzvk}.UNZULASSIG", "", "", t.Rows(i)("LANG") & "-" & myLoc("165") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 27, $"{Tzvk}.BEMERKUNG", "", "", t.Rows(i)("LANG") & "-" & myLoc("1969") & " VK", joVK) With {.ColGroup = myColGroupV0k})
			' This is the VK version of the percentage amount and works the same way, with the VK
			' percentage.
			alHabZert.Add(New GeneratorColumn(alHabZert_ColumnID + t.Rows(i)("ID") * idadd + 28, GetColumn("HAB", 67, False, False) & $"* ISNULL({Tzvk}.PROZENT,0)/100", "0.00", "", t.Rows(i)("LANG") & "-" & myLoc("3852") & " VK", joVK) With {.ColAgregateTyp = "SUM", .ColGroup = myColGroupV0k})

		Next
		' For each HAB row, FOR XML PATH('') joins entries such as "KURZ NUMMER (PROZENT%)" into
		' one string, and STUFF removes the leading ", ". ISNULL leaves out a missing number or
		' percentage instead of making the whole entry NULL. DISTINCT drops duplicate entries. The
		' ID is fixed and sits outside the per-type blocks.
		alHabZert.Add(New GeneratorColumn(98901, $"ZERT_EK_HAB_XML.ZERT_EK", "",
		" LEFT JOIN (SELECT HAB.ID, STUFF((SELECT distinct ', ' + LTRIM(RTRIM(T_ZERT_ART.KURZ + ISNULL(' ' + ADR_ZERT.NUMMER,'') + ISNULL(' (' + cast(ISNULL(HAB_ZERT_EK.PROZENT, ADR_ZERT.PROZENT) as nvarchar(25)) + '%)','')) )  FROM HAB_ZERT_EK  " & _
		 " INNER JOIN ADR_ZERT ON ADR_ZERT.ID = HAB_ZERT_EK.ID_ADR_ZERT " & _
		 " INNER JOIN T_ZERT_ART ON T_ZERT_ART.ID = ADR_ZERT.ID_T_ZERT_ART " & _
		 " WHERE HAB_ZERT_EK.ID_HAB = HAB.ID FOR XML PATH('')), 1, 2, '') ZERT_EK " & _
		 " FROM HAB ) ZERT_EK_HAB_XML ON ZERT_EK_HAB_XML.ID = HAB.ID " , myloc("3853") & " EK", "") With {.ColGroup = myColGroupEK})
		' This is the same list for VK certificates, read from HAB_ZERT_VK and placed in the VK
		' group.
		alHabZert.Add(New GeneratorColumn(98902, $"ZERT_VK_HAB_XML.ZERT_VK", "",
		" LEFT JOIN (SELECT HAB.ID, STUFF((SELECT distinct ', ' + LTRIM(RTRIM(T_ZERT_ART.KURZ + ISNULL(' ' + ADR_ZERT.NUMMER,'') + ISNULL(' (' + cast(ISNULL(HAB_ZERT_VK.PROZENT, ADR_ZERT.PROZENT) as nvarchar(25)) + '%)','')) )  FROM HAB_ZERT_VK  " & _
		 " INNER JOIN ADR_ZERT ON ADR_ZERT.ID = HAB_ZERT_VK.ID_ADR_ZERT " & _
		 " INNER JOIN T_ZERT_ART ON T_ZERT_ART.ID = ADR_ZERT.ID_T_ZERT_ART " & _
		 " WHERE HAB_ZERT_VK.ID_HAB = HAB.ID FOR XML PATH('')), 1, 2, '') ZERT_VK " & _
		 " FROM HAB ) ZERT_VK_HAB_XML ON ZERT_VK_HAB_XML.ID = HAB.ID " , myloc("3853") & " VK", "") With {.ColGroup = myColGroupV0k})


	End Sub
#End Region ' fill the list

End Class
