' Builds the column setup for a report over FBW_KOPF records. ComboTypArr registers numbered
' columns with captions from loaded string tables, GetColumn turns the same numbers into SQL
' column expressions and display formats, and GetFrom adds the LEFT JOIN each number needs. A
' number must match across all three methods.
Imports WfpLoc

Public Class C_Gen_PlanFBW
	Inherits C_Gen
	Public Sub New()

		MyBase.New
	End Sub
	Overloads Sub ComboTypArr(ByRef pArrComboByRef(,) As String, pNodeTag As String)
		' Loaded with the single key "3351" and passed to every Addlv call below.
		Dim FBW As StringsColumn = LoadGeneratorColString(pNodeTag, 1, "3351")("3351")
		Dim CtGENERATOR As Dictionary(Of String, StringsColumn) = LoadGeneratorColString(pNodeTag, 2,
																	  " 60, 61, 62, 63, 90," &
																	  "91,331,446,3333,3334,3335,3337,3336" &
																	  ",22,721,2762,2763")
		' Id 1 gets the literal caption "ID" instead of a loaded string.
		Addlv(pArrComboByRef, 1, New StringsColumn("ID"), FBW, False)

		Addlv(pArrComboByRef, 5, CtGENERATOR("62"), FBW, False)
		Addlv(pArrComboByRef, 7, CtGENERATOR("63"), FBW, False)
		Addlv(pArrComboByRef, 10, CtGENERATOR("331"), FBW, False)
		Addlv(pArrComboByRef, 11, CtGENERATOR("446"), FBW, False)
		Addlv(pArrComboByRef, 12, CtGENERATOR("3333"), FBW, False)
		Addlv(pArrComboByRef, 13, CtGENERATOR("3334"), FBW, False)
		Addlv(pArrComboByRef, 14, CtGENERATOR("3335"), FBW, False)
		Addlv(pArrComboByRef, 15, CtGENERATOR("3337"), FBW, False)
		Addlv(pArrComboByRef, 16, CtGENERATOR("3336"), FBW, False)

		' Id 17 receives two caption columns ("22" and "721"), while id 18 reuses "22" alone.
		Addlv(pArrComboByRef, 17, {CtGENERATOR("22"), CtGENERATOR("721")}, FBW, False)
		Addlv(pArrComboByRef, 18, CtGENERATOR("22"), FBW, False)

		Addlv(pArrComboByRef, 19, CtGENERATOR("2762"), FBW, False)
		Addlv(pArrComboByRef, 20, CtGENERATOR("2763"), FBW, False)


	End Sub
	Overloads Function GetColumn(pTyp As String, pId As Integer, pAgregate As Boolean, pInGroupBy As Boolean,
								 ByRef pstrFormatByRef As String,
								 ByRef pstrAgregateByRef As String) As String
		C_Loc.LoadColString(0, "1294,1295")
		Dim strColumnReturn As String = ""
		' Both outputs are reset first, so an id with no Case returns an empty column and empty
		' format.
		pstrAgregateByRef = ""
		pstrFormatByRef = ""

		Select Case pId

			Case 1
				strColumnReturn = "FBW_KOPF.ID"
				pstrFormatByRef = "0x"
			Case 5 : strColumnReturn = "FBW_KOPF.DATUM"
				pstrFormatByRef = "dd.MM.yyyy"
			Case 7 : strColumnReturn = "FBW_KOPF.DATUM_ANDERUNG"
				pstrFormatByRef = "dd.MM.yyyy"

			' T_FWJ resolves only because GetFrom adds its join for ids 10 and 11.
			Case 10 : strColumnReturn = "T_FWJ.KURZ"
			Case 11 : strColumnReturn = "T_FWJ.LANG"
			Case 12 : strColumnReturn = "FBW_KOPF.GUELTIG_VON"
				pstrFormatByRef = "dd.MM.yyyy"
			Case 13 : strColumnReturn = "FBW_KOPF.GUELTIG_BIS"
				pstrFormatByRef = "dd.MM.yyyy"
			Case 14 : strColumnReturn = "FBW_KOPF.DATUM_EINGELESEN_AM"
				pstrFormatByRef = "dd.MM.yyyy"
			Case 15 : strColumnReturn = "FBW_KOPF.BEMERKUNG_ZUM_FORSTEINRICHTER"
			Case 16 : strColumnReturn = "FBW_KOPF.BEMERKUNG"
			' ADR_WALDBESITZER and ADR_WBFBG are aliases of ADR that GetFrom defines for ids
			' 17–20.
			Case 17 : strColumnReturn = "ADR_WALDBESITZER.NUMMER"
			Case 18 : strColumnReturn = "ADR_WALDBESITZER.KURZBEZEICHNUNG"
			Case 19 : strColumnReturn = "ADR_WBFBG.NUMMER"
			Case 20 : strColumnReturn = "ADR_WBFBG.KURZBEZEICHNUNG"
		End Select
		Return strColumnReturn
	End Function
	Overloads Function GetFrom(pTyp As String,
								 pId As Integer, pStrFrom As String, ByRef pBasicTableByRef As String) As String

		Dim strReturn As String
		Dim strjoin As String = ""
		pBasicTableByRef = "FBW_KOPF"
		' Never assigned, so it stays False and the result has no leading " FROM ".
		Dim bWithFrom As Boolean
		Select Case pId
			Case 10, 11 : strjoin = " LEFT JOIN T_FWJ ON T_FWJ.ID = FBW_KOPF.ID_T_FWJ "
			Case 17, 18 : strjoin = " LEFT JOIN ADR ADR_WALDBESITZER ON ADR_WALDBESITZER.ID = FBW_KOPF.ID_ADR_WALDBESITZER "
			Case 19, 20 : strjoin = " LEFT JOIN ADR ADR_WBFBG ON ADR_WBFBG.ID = FBW_KOPF.ID_ADR_WBFBG "
		End Select


		' An empty FROM text starts from the base table.
		If pStrFrom = "" Then pStrFrom = pBasicTableByRef
		If bWithFrom Then
			strReturn = " FROM " & pStrFrom & IIf(InStr(pStrFrom, strjoin) = 0, strjoin, "")
		Else
			' The InStr check keeps a shared join from being added twice. For example, after id 10
			' appends the T_FWJ join, a call for id 11 finds it already there and appends nothing.
			strReturn = pStrFrom & If(InStr(pStrFrom, strjoin) = 0, strjoin, "")
		End If
		Return strReturn
	End Function


End Class
