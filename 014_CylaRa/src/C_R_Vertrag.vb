' Converts the semicolon-separated selection strings stored on a contract's quantity tiers and
' prices into readable text, and looks up a contract header's language. GenTableSelectionTexts
' sanitizes the ID list and fills a ComboBox with the RECH_HDS types in the requested language. It
' then passes each VERTRAG_MENGEN and VERTRAG_PREIS row through one shared lambda, which appends a
' row to a single result table. getLanguage supplies a language code that callers can pass in.
Imports LanreTo
Imports WfpDAL.C_Data
Imports JalreVik
Imports DevExpress.DataAccess.Excel


Public Class C_R_Vertrag

    'Füllt die Texte für die Selektionen
    Public Function GenTableSelectionTexts(Vertrag_IDs As String, pLanguage As String) As DataTable

        Dim laufNr As Integer
        ' The cleaned list is spliced into SQL after a literal 0, so ",5,7" becomes "in (0,5,7)"
        ' and an empty or null input becomes "in (0)", which still parses.
        Dim idList As String = SanitizeIdList(Vertrag_IDs)

        'Sprache (Erforderlich für die Umwandlung der Sel in Text)
        Dim coTyp As System.Windows.Forms.ComboBox = New System.Windows.Forms.ComboBox
        ' C_Sel.KonvToText receives this filled ComboBox for every selection part, so it must be
        ' filled before the lambda runs.
        Call C_Gen.ComboTypFill("RECH_HDS", coTyp, pLanguage)

        'In dieser DataTable werden die selektiporiten Texte in einer DataTable aufgelistet
        Dim tableText As DataTable = New DataTable
        tableText.Columns.Add("ID", GetType(Integer))
        tableText.Columns.Add("TYP", GetType(String))
        tableText.Columns.Add("SELEKTION_NG", GetType(String))
        tableText.Columns.Add("SELEKTION_TEXT", GetType(String))

        Dim fillSelText = Sub(IdItem As Integer, strTyp As String, strSelection As String)
                              Dim strText As String = ""
                              Dim i As Integer
                              ' Rows with an empty selection add nothing to the result table.
                              If strSelection <> "" Then
                                  Dim splitStr() As String = Split(strSelection, ";")
                                  For i = 0 To UBound(splitStr)
                                      ' Each part ends with a newline, including the last, so
                                      ' "A;B" yields text(A) + NL + text(B) + NL.
                                      strText = strText + C_Sel.KonvToText(splitStr(i), coTyp) + Environment.NewLine
                                  Next
                                  ' die selektiven Texte auflisten
                                  Dim aktRow As DataRow = tableText.NewRow
                                  aktRow("ID") = IdItem
                                  aktRow("TYP") = strTyp
                                  aktRow("SELEKTION_NG") = strSelection
                                  aktRow("SELEKTION_TEXT") = strText
                                  tableText.Rows.Add(aktRow)
                              End If
                          End Sub

        'Mengenstaffeln
        Dim dt As DataTable = Table("SELECT ID, SELEKTION_NG FROM VERTRAG_MENGEN WHERE ID_VERTRAG in (0" + idList + ")")
        For laufNr = 0 To dt.Rows.Count - 1
            ' The ID is passed as a string into the lambda's Integer parameter and converted
            ' implicitly.
            fillSelText(dt.Rows(laufNr)("ID").ToString, "VERTRAG_MENGEN", dt.Rows(laufNr)("SELEKTION_NG").ToString)
        Next    'dt.Rows
        dt = Nothing

        'Preise
        dt = Table("SELECT ID, SELEKTION_NG FROM VERTRAG_PREIS WHERE ID_VERTRAG in (0" + idList + ")")
        For laufNr = 0 To dt.Rows.Count - 1
            fillSelText(dt.Rows(laufNr)("ID").ToString, "VERTRAG_PREIS", dt.Rows(laufNr)("SELEKTION_NG").ToString)
        Next    'dt.Rows
        dt = Nothing

        Return tableText

    End Function

    'Lässt in der ID-Liste nur Ziffern und Kommas zu
    Private Shared Function SanitizeIdList(ids As String) As String
        If ids Is Nothing Then Return ""
        ' Everything except digits and commas is removed; for example "1, 2;x" becomes "1,2".
        Return System.Text.RegularExpressions.Regex.Replace(ids, "[^0-9,]", "")
    End Function

    Function getLanguage(pIdVertragKopf As Integer) As String

        Dim cPreiseStr As String
        Dim dt As DataTable = Table("SELECT VERTRAG_KOPF.LANGUAGE FROM VERTRAG_KOPF LEFT JOIN ADR ON ADR.ID = VERTRAG_KOPF.ID_ADR_KU " +
                                    " WHERE VERTRAG_KOPF.ID=0" & pIdVertragKopf)
        If dt.Rows.Count > 0 AndAlso dt.Rows(0)("LANGUAGE").ToString <> "" Then
            '**************************************************************************
            cPreiseStr = dt.Rows(0)("LANGUAGE").ToString
            '**************************************************************************
        Else
            '**************************************************************************
            '* Neutrale Sprache
            dt = Nothing
            ' No matching header, or an empty LANGUAGE value, returns "" (the neutral language).
            cPreiseStr = ""
        End If
        Return cPreiseStr

    End Function


End Class
