Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports MelriTo
Imports MidetorCommGl
Imports WfpCommGlDx
Imports WfpDAL
Imports LanreTo.C_DefDB.ENUMtableName
Imports LanreTo.C_GenSql
Imports LanreTo.C_GlobNGcomm.TableName
Imports C_DBTbInfoGen = LanreTo.C_DefDB.C_DBTbInfoGen


Partial Public Class C_Gen

	''' <summary>
	''' Builds SQL Server batch text for searches over three areas (ADR with ADR_JOURNAL,
	''' WARENKATALOG, and WPV_KOPF with its WPV_NACHWEIS and WPV_PLAN rows), normalises a column
	''' display format, and loads a staff overview table from a stored procedure. Each search
	''' builder follows the same order: a caller WHERE fills #TT_ID, an optional full-text term
	''' fills one or more further temp tables narrowed by #TT_ID, the main SELECT filters on those
	''' tables, and DROP statements matching what was created close the batch. The returned text has
	''' to run as one batch on one session, because local temp tables live only there. Full text is
	''' ignored unless C_SharedData.isFullTextInstalled is set.
	''' </summary>
	Public Shared Function GetFormat(pTyp As String, pId As Integer) As String

		Dim ColFormat As String = ""
		' The Select Case below reads ColFormat after this call, so it relies on GetColumn writing
		' the format into it; ColInfo is only looked at in the "0" branch.
		Dim ColInfo As String = GetColumn(pTyp, pId, False, False, ColFormat)

		' Empty and the decimal patterns "0.0" up to "0.0000000" pass through unchanged, "0x"
		' becomes "0", "0F" becomes empty, and any unlisted value is returned exactly as GetColumn
		' gave it.
		Select Case ColFormat
			Case ""
			Case "0"
				If Right(ColInfo, 3) = ".ID" Then
					ColFormat = "0"
				Else
					ColFormat = "0"
				End If
			Case "0.0"
			Case "0.00"
			Case "0.000"
			Case "0.0000"
			Case "0.00000"
			Case "0.000000"
			Case "0.0000000"
			Case "0x"
				ColFormat = "0"
			Case "0F"
				ColFormat = ""
		End Select

		Return ColFormat

	End Function


	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' ADRESSE :
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	Public Shared Function SQLAdr(pStrSelect As String, pStrFrom As String, pStrWhere As String,
																pFullText As String) As String

		Dim tmpStr As String
		Dim wStrGroupBy As String
		Dim StrRet As String

		wStrGroupBy = ""
		' Builds the GROUP BY list from the select items with aliases cut off. InStrRev gives the
		' 1-based position of " AS ", so Substring keeps the text up to and including the space:
		' "ADR.NAME AS N" gives "ADR.NAME ". A comma inside an expression would split it into two
		' items.
		For Each tmpStr In Split(pStrSelect, ",")
			tmpStr = Trim(tmpStr)
			If InStrRev(tmpStr, " AS ") > 0 Then tmpStr = tmpStr.Substring(0, InStrRev(tmpStr, " AS "))

			wStrGroupBy = wStrGroupBy & IIf(wStrGroupBy = "", "", " , ") & tmpStr

		Next

		' With full text unavailable the term is cleared, so every later branch acts as a search
		' without full text.
		If C_SharedData.isFullTextInstalled = False Then
			pFullText = ""
		End If
		' The term ends up inside a single-quoted literal; doubling quotes stops an apostrophe
		' from ending it. The '"term*"' form used below is a CONTAINS prefix search.
		pFullText = Replace(pFullText, "'", "''")

		StrRet = ""
		' GROUP BY ADR.ID keeps one row per address even when joins in pStrFrom produce several
		' rows per address.
		If pStrWhere <> "" Then
			StrRet = "Select ADR.ID INTO #TT_ID FROM " + IIf(pStrFrom = "", "ADR", pStrFrom) + " WHERE " + pStrWhere + _
							 "   GROUP BY ADR.ID "
		End If

		' Matches in ADR itself and in its journal rows are collected separately, both limited to
		' #TT_ID when a WHERE was given.
		If pFullText <> "" Then
			StrRet = StrRet & IIf(StrRet = "", "", ControlChars.NewLine) & _
				"Select ID INTO #TT_ID_ADR FROM ADR WHERE " & _
				IIf(pStrWhere = "", "", "ID In (Select ID FROM #TT_ID) And ") & _
				"CONTAINS(ADR.*,'""" & pFullText & "*""') " & ControlChars.NewLine & _
				"SELECT ID_ADR INTO #TT_ID_ADR_JOURNAL FROM ADR_JOURNAL WHERE " & _
				IIf(pStrWhere = "", "", "ID_ADR IN (SELECT ID FROM #TT_ID) AND ") & _
				"CONTAINS(ADR_JOURNAL.*,'""" & pFullText & "*""')"
		End If


		StrRet = StrRet & IIf(StrRet = "", "", ControlChars.NewLine) & _
							"SELECT " & IIf(pStrSelect = "", "ADR.ID", pStrSelect) & ControlChars.NewLine & _
							" FROM " & IIf(pStrFrom = "", "ADR", pStrFrom)


		' Three cases: no filter returns the plain SELECT; WHERE only filters by #TT_ID and groups
		' by the select items; otherwise the full-text tables are used.
		If pStrWhere = "" And pFullText = "" Then

		ElseIf pStrWhere <> "" And pFullText = "" Then
			StrRet &= ControlChars.NewLine & " WHERE ADR.ID IN (SELECT ID FROM #TT_ID) " &
								"GROUP BY " & wStrGroupBy
		Else
			' An address qualifies through its own text or its journal text; pStrWhere is applied
			' again directly here, with no GROUP BY.
			StrRet = StrRet & ControlChars.NewLine & _
								" WHERE " & _
								IIf(pStrWhere = "", "", "ADR.ID IN (SELECT ID FROM #TT_ID) AND ") & _
								"(ADR.ID IN (SELECT ID FROM #TT_ID_ADR) OR ADR.ID IN (SELECT ID_ADR FROM #TT_ID_ADR_JOURNAL)) " & _
								IIf(pStrWhere = "", "", " AND " & pStrWhere)

		End If

		' Each DROP is emitted under the same condition that created its table, so the batch never
		' drops a table it did not create.
		StrRet = StrRet & IIf(pStrWhere = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID") & _
									IIf(pFullText = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID_ADR") & _
									IIf(pFullText = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID_ADR_JOURNAL")

		Return StrRet

	End Function


	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' WARENKATALOG :
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««« 
	Public Shared Function sqlWarenKatalog(pStrSelect As String, pStrFrom As String, pStrWhere As String,
																				 pFullText As String) As String

		Dim StrRet As String = ""
		Dim tmpStr As String
		Dim wStrGroupBy As String = ""

		For Each tmpStr In Split(pStrSelect, ",")
			tmpStr = Trim(tmpStr)
			If InStrRev(tmpStr, " AS ") > 0 Then tmpStr = tmpStr.Substring(0, InStrRev(tmpStr, " AS "))

			wStrGroupBy = wStrGroupBy & IIf(wStrGroupBy = "", "", " , ") & tmpStr

		Next

		If C_SharedData.isFullTextInstalled = False Then
			pFullText = ""
		End If
		pFullText = Replace(pFullText, "'", "''")
		' Same layout as SQLAdr, but full text searches WARENKATALOG alone into one temp table.
		If pStrWhere <> "" Then
			StrRet = "SELECT WARENKATALOG.ID INTO #TT_ID FROM " + IIf(pStrFrom = "", "WARENKATALOG", pStrFrom) + " WHERE " + pStrWhere + " GROUP BY WARENKATALOG.ID "
		End If

		If pFullText <> "" Then
			StrRet = StrRet & IIf(StrRet = "", "", ControlChars.NewLine) &
							 "SELECT ID INTO #TT_ID_WARENKATALOG FROM WARENKATALOG WHERE " &
							 IIf(pStrWhere = "", "", "ID IN (SELECT ID FROM #TT_ID) AND ") &
							 "CONTAINS(WARENKATALOG.*,'""" & pFullText & "*""')"
		End If

		StrRet = StrRet & IIf(StrRet = "", "", ControlChars.NewLine) &
						 "SELECT " & IIf(pStrSelect = "", "WARENKATALOG.ID", pStrSelect) & ControlChars.NewLine &
						 " FROM " & IIf(pStrFrom = "", "WARENKATALOG", pStrFrom)

		If pStrWhere = "" And pFullText = "" Then

		ElseIf pStrWhere <> "" And pFullText = "" Then
			StrRet &= ControlChars.NewLine & " WHERE WARENKATALOG.ID IN (SELECT ID FROM #TT_ID) " &
								"GROUP BY " & wStrGroupBy
		Else
			StrRet = StrRet & ControlChars.NewLine &
							" WHERE " &
							IIf(pStrWhere = "", "", "WARENKATALOG.ID IN (SELECT ID FROM #TT_ID) AND ") &
							"WARENKATALOG.ID IN (SELECT ID FROM #TT_ID_WARENKATALOG)  " &
							IIf(pStrWhere = "", "", " AND " & pStrWhere)

		End If

		' Drops mirror the creation conditions above.
		StrRet = StrRet & IIf(pStrWhere = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID") &
									 IIf(pFullText = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID_WARENKATALOG")

		Return StrRet

	End Function

	''' <summary>
	''' Calls the stored procedure with the date range and the current C_SharedData.ID_ACL and
	''' returns its rows.
	''' </summary>
	Public Shared Function GetDT_ZeitErfas_MitarbeiterUbersicht(pDateFrom As Date, pDateTO As Date) As DataTable

		Dim DT_Data As New DataTable()
		Dim tmpSql As String = "cust_midetor_UebersichtMitarbeiter"

		Try
			DT_Data = C_Data.Table(tmpSql, New SqlParameter() {
												 C_Data.ParBindDate("dateVon", pDateFrom), C_Data.ParBindDate("dateBis", pDateTO),
												 C_Data.ParBindInt32("idACL", C_SharedData.ID_ACL)})
		Catch ex As Exception
			' On failure the error and procedure name are shown, and the empty DataTable created
			' above is returned, so callers get no rows instead of an exception.
			C_MssgBox.ucMssgBox("Fehler: " & ex.Message &
												ControlChars.NewLine & ControlChars.NewLine & "Command: " & tmpSql, ucMssgBoxTyp.Information, "", "")
		End Try
		Return DT_Data
	End Function

	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' Pflanzenschutz :
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	' «««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««««
	Public Shared Function SQLWPV(pStrSelect As String, pStrFrom As String, pStrWhere As String, pFullText As String) As String

		Dim SqlRet As String

		Dim tmpSql As String = ""

		If C_SharedData.isFullTextInstalled = False Then
			pFullText = ""
		End If
		pFullText = Replace(pFullText, "'", "''")
		If pStrWhere <> "" Then
			' Unlike the other builders this query has no GROUP BY, so #TT_ID may hold an id more
			' than once; the IN tests further down are unaffected by repeats.
			tmpSql = "SELECT WPV_KOPF.ID INTO #TT_ID FROM " + IIf(pStrFrom = "", "WPV_KOPF", pStrFrom) + " WHERE " + pStrWhere
		End If

		' Three temp tables: header matches, and header ids from WPV_NACHWEIS and WPV_PLAN rows,
		' each LEFT JOINed to T_MASSNAHME so that matching measure text is also collected.
		If pFullText <> "" Then
			tmpSql = tmpSql & IIf(tmpSql = "", "", ControlChars.NewLine) &
							 "SELECT WPV_KOPF.ID INTO #TT_ID_WPV_KOPF FROM WPV_KOPF WHERE " & IIf(pStrWhere = "", "", "WPV_KOPF.ID IN (SELECT #TT_ID.ID FROM #TT_ID) AND ") &
							 "CONTAINS(WPV_KOPF.*,'""" & pFullText & "*""') " & ControlChars.NewLine &
							 "SELECT WPV_NACHWEIS.ID_WPV_KOPF INTO #TT_ID_WPV_NACHWEIS FROM WPV_NACHWEIS LEFT JOIN T_MASSNAHME ON T_MASSNAHME.ID = WPV_NACHWEIS.ID_T_MASSNAHME WHERE " &
							 IIf(pStrWhere = "", "", "WPV_NACHWEIS.ID_WPV_KOPF IN (SELECT #TT_ID.ID FROM #TT_ID) AND ") &
							 "CONTAINS(WPV_NACHWEIS.*,'""" & pFullText & "*""') OR CONTAINS(T_MASSNAHME.*,'""" & pFullText & "*""')" & ControlChars.NewLine &
							 "SELECT WPV_PLAN.ID_WPV_KOPF INTO #TT_ID_WPV_PLAN FROM WPV_PLAN LEFT JOIN T_MASSNAHME ON T_MASSNAHME.ID = WPV_PLAN.ID_T_MASSNAHME WHERE " &
							 IIf(pStrWhere = "", "", "WPV_PLAN.ID_WPV_KOPF IN (SELECT #TT_ID.ID FROM #TT_ID) AND ") &
							 "CONTAINS(WPV_PLAN.*,'""" & pFullText & "*""') OR CONTAINS(T_MASSNAHME.*,'""" & pFullText & "*""')"
		End If

		tmpSql = tmpSql & IIf(tmpSql = "", "", ControlChars.NewLine) &
						 "SELECT " & IIf(pStrSelect = "", "WPV_KOPF.ID", pStrSelect) & ControlChars.NewLine &
						 " FROM " & IIf(pStrFrom = "", "WPV_KOPF", pStrFrom)

		If pStrWhere = "" And pFullText = "" Then

		ElseIf pStrWhere <> "" And pFullText = "" Then
			' No GROUP BY is added here, so a pStrFrom with joins can return a header more than
			' once.
			tmpSql &= ControlChars.NewLine & " WHERE WPV_KOPF.ID IN (SELECT #TT_ID.ID FROM #TT_ID)"
		Else
			tmpSql = tmpSql & ControlChars.NewLine &
							" WHERE " &
							IIf(pStrWhere = "", "", "WPV_KOPF.ID IN (SELECT ID FROM #TT_ID) AND ") &
							" (WPV_KOPF.ID IN (SELECT #TT_ID_WPV_KOPF.ID FROM #TT_ID_WPV_KOPF) OR " &
							"WPV_KOPF.ID IN (SELECT #TT_ID_WPV_NACHWEIS.ID_WPV_KOPF FROM #TT_ID_WPV_NACHWEIS) OR " &
							"WPV_KOPF.ID IN (SELECT #TT_ID_WPV_PLAN.ID_WPV_KOPF FROM #TT_ID_WPV_PLAN))"
		End If

		' Drops the one or three temp tables created above, under the same conditions.
		SqlRet = tmpSql & IIf(pStrWhere = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID") &
				IIf(pFullText = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID_WPV_KOPF") &
				IIf(pFullText = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID_WPV_NACHWEIS") &
				IIf(pFullText = "", "", ControlChars.NewLine & "DROP TABLE #TT_ID_WPV_PLAN")

		Return SqlRet

	End Function

End Class
