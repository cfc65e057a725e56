' Turns a stored selection string into an SQL WHERE fragment or a readable text, using operator
' codes 1 to 10. The selection is a ";"-separated list of rows, each being "OR", a bracket row
' starting with "(" or ")", or "field|operator|value". ReCode splits each condition row into its
' parts. KonvToSQL asks C_Gen for the column, its FROM part and its format, and quotes or converts
' the value by field type. KonvToText resolves field ids through a ComboBox's items and writes the
' conditions joined by " UND " and " ODER ".
Imports System.Windows.Forms
Imports WfpDAL
Imports PelviRio

Public Class C_Sel

    ''' <summary>
    ''' Maps an operator code to its SQL operator; any code outside 1 to 10 gives "", so the
    ''' caller's condition then has no operator.
    ''' </summary>
    Public Shared ReadOnly Property OperatorCode(intKod As Int32) As String

        Get

            Select Case intKod
                Case 1
                    Return "="
                Case 2
                    Return ">"
                Case 3
                    Return "<"
                Case 4
                    Return ">="
                Case 5
                    Return "<="
                Case 6
                    Return "<>"
                Case 7
                    Return "LIKE"
                Case 8
                    Return "IN"
                Case 9
                    Return "IS NULL"
                Case 10
                    Return "IS NOT NULL"
                Case Else
                    Return ""
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Uses the same codes as OperatorCode for display: 1 to 8 return the same symbols, while 9 and
    ''' 10 return the words "ist leer" and "ist nicht leer" instead of the SQL null tests.
    ''' </summary>
    Public Shared ReadOnly Property OperatorText(intKod As Int32) As String

        Get

            Select Case intKod
                Case 1
                    Return "="
                Case 2
                    Return ">"
                Case 3
                    Return "<"
                Case 4
                    Return ">="
                Case 5
                    Return "<="
                Case 6
                    Return "<>"
                Case 7
                    Return "LIKE"
                Case 8
                    Return "IN"
                Case 9
                    Return "ist leer"
                Case 10
                    Return "ist nicht leer"
                Case Else
                    Return ""
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Builds the condition in strAnd row by row, adds each field's source to strFROM through
    ''' C_Gen.GetFrom, and finally merges strAnd into strWhere; both ByRef strings may arrive
    ''' already filled.
    ''' </summary>
    Public Shared Sub KonvToSQL(SelectionSQL As String, ComboTypFill As String, ByRef strFROM As String, ByRef strWhere As String)

        Dim TypGen As String = C_Gen.TypGen(ComboTypFill)
        Dim strRows As String() = Split(SelectionSQL, ";")
        Dim intField As Int32 = 0
        Dim intOperator As Int32 = 0
        Dim addValue As String = ""
        Dim strAnd As String = ""
        For Each SelRow As String In strRows
            ReCode(SelRow, intField, intOperator, addValue)
            If SelRow = "OR" Then
                strAnd = strAnd & " OR "
            ElseIf (Mid(SelRow, 1, 1) = ")") Or (Mid(SelRow, 1, 1) = "(") Then
                Dim strBrackets As String = BracketsOnly(SelRow)
                ' No " AND " goes in at the start, right after " OR ", or before a closing
                ' bracket, because none of these places follows a finished condition.
                If strAnd = "" Or Right(strAnd, 4) = " OR " Or Mid(SelRow, 1, 1) = ")" Then
                    strAnd = strAnd & strBrackets
                ElseIf Right(Trim(strAnd), 1) = "(" And SelRow = "(" Then
                    strAnd = strAnd & strBrackets
                Else
                    strAnd = strAnd & " AND " & strBrackets
                End If
            ElseIf intField <> 0 And intOperator <> 0 Then
                ' Operators 9 and 10 are null tests and take no value; ReCode already leaves
                ' addValue empty for them.
                If intOperator = 9 Or intOperator = 10 Then
                    addValue = ""
                Else

                    ' The field's format chooses how the value is written; see TypOfField.
                    Select Case TypOfField(TypGen, intField)
                        Case "date"
                            If addValue = "" Then
                            ElseIf OperatorCode(intOperator) = "IN" Then
                                Dim strDates As String() = Split(addValue, ",")
                                For intDate As Int32 = 0 To UBound(strDates)
                                    strDates(intDate) = String.Format("CONVERT(datetime, '{0}', 104)", Replace(Trim(strDates(intDate)), "'", "''"))
                                Next
                                addValue = "(" & Join(strDates, ",") & ")"
                            ElseIf IsNumeric(addValue) And (Not IsDate(addValue)) Then
                                addValue = "CONVERT(datetime, '" & Format(Today, "dd.MM.yyyy") & "', 104)" & IIf(InStr(addValue, "-") = 0, "+", "") & addValue
                            Else
                                addValue = String.Format("CONVERT(datetime, '{0}', 104)", Replace(addValue, "'", "''"))
                            End If
                        Case "numeric"
                            If addValue = "" Then
                            ElseIf OperatorCode(intOperator) = "IN" Then
                                Dim strNums As String() = Split(addValue, ",")
                                For intNum As Int32 = 0 To UBound(strNums)
                                    ' Entries in an IN list that are not numeric are quoted one at
                                    ' a time; numeric entries stay bare.
                                    If Not IsNumeric(strNums(intNum)) Then
                                        strNums(intNum) = "'" & Replace(strNums(intNum), "'", "''") & "'"
                                    End If
                                Next
                                addValue = "(" & Join(strNums, ",") & ")"
                            Else
                                ' A decimal comma becomes a dot, so "1,5" is written as 1.5;
                                ' anything still not numeric is quoted as a string instead.
                                addValue = Replace(addValue, ",", ".")
                                If Not IsNumeric(addValue) Then
                                    addValue = "'" & Replace(addValue, "'", "''") & "'"
                                End If
                            End If
                        Case Else
                            If OperatorCode(intOperator) = "IN" Then
                                Dim strVals As String() = Split(addValue, ",")
                                addValue = ""
                                ' Blank entries are dropped and the rest trimmed. For "a, b":
                                ' "a,b", then quoted "'a,b'", then each comma becomes "','",
                                ' giving "('a','b')".
                                For intVal = 0 To UBound(strVals)
                                    If Trim(strVals(intVal)) <> "" Then
                                        addValue = addValue & IIf(addValue = "", "", ",") & Trim(strVals(intVal))
                                    End If
                                Next
                                addValue = "(" & Replace("'" & Replace(addValue, "'", "''") & "'", ",", "','") & ")"
                            Else
                                Select Case addValue.ToLower
                                    ' A "true" or "false" value is written as 1 or 0 only when
                                    ' INFORMATION_SCHEMA lists the column as bit; otherwise it
                                    ' stays a quoted string. strColumn is split on "." into table
                                    ' name and column name, so it is expected as "table.column".
                                    Case True.ToString.ToLower, False.ToString.ToLower
                                        Dim strColumn As String = C_Gen.GetColumn(TypGen, intField, False, False)
                                        Dim tab As DataTable = WfpDAL.C_Data.Table("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS IC WHERE TABLE_NAME = '" & Split(strColumn, ".")(0) & "' and COLUMN_NAME = '" & Split(strColumn, ".")(1) & "'")
                                        If tab.Rows.Count <> 0 AndAlso tab.Rows(0).Item(0).ToString = "bit" Then
                                            Select Case addValue.ToLower
                                                Case True.ToString.ToLower
                                                    addValue = 1
                                                Case False.ToString.ToLower
                                                    addValue = 0
                                            End Select
                                        Else
                                            addValue = "'" & Replace(addValue, "'", "''") & "'"
                                        End If
                                        tab = Nothing
                                    Case Else
                                        addValue = "'" & Replace(addValue, "'", "''") & "'"
                                End Select
                            End If

                    End Select

                End If
                ' The FROM part is updated even when the column below turns out empty.
                strFROM = C_Gen.GetFrom(TypGen, intField, strFROM)
                ' An AND goes in unless strAnd is empty, ends with " OR ", or ends with an opening
                ' bracket.
                If strAnd <> "" AndAlso Right(strAnd, 4) <> " OR " AndAlso Right(strAnd, 1) <> "(" Then
                    strAnd = strAnd & " AND "
                End If
                If C_Gen.GetColumn(TypGen, intField, False, False, "") <> "" Then
                    strAnd = strAnd & C_Gen.GetColumn(TypGen, intField, False, False, "") & " " & OperatorCode(intOperator) & IIf(addValue = "", "", " " & addValue)
                End If
            End If
        Next
        If strAnd <> "" Then
            If strWhere = "" Then
                strWhere = strAnd
            Else
                ' An existing WHERE is kept and both parts are wrapped in brackets, so an OR
                ' inside either one cannot spread into the other.
                strWhere = String.Format("({0}) AND ({1})", strWhere, strAnd)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Bracket rows are not handled here, because ReCode leaves their field at 0, so the text shows
    ''' the conditions without grouping. Each ComboBox item is read late-bound through its id and
    ''' Name members.
    ''' </summary>
    Public Shared Function KonvToText(SelectionSQL As String, ByRef cmb As ComboBox) As String

        Dim strRows As String() = Split(SelectionSQL, ";")
        Dim intField As Int32 = 0
        Dim intOperator As Int32 = 0
        Dim addValue As String = ""
        Dim strText As String = ""
        For Each SelRow As String In strRows
            ReCode(SelRow, intField, intOperator, addValue)
            If SelRow = "OR" Then
                strText = strText & " ODER "
            ElseIf intField <> 0 And intOperator <> 0 Then
                ' "???" stands in the text when no ComboBox item has this field id.
                Dim strField As String = "???"
                For intCol As Int32 = 0 To cmb.Items.Count - 1
                    If CDbl(cmb.Items(intCol).id.ToString) = intField Then
                        strField = cmb.Items(intCol).Name.ToString
                        Exit For
                    End If
                Next
                strText = strText & IIf(strText = "" Or Right(strText, 4) = " ODER ", "", " UND ") & strField & " " & OperatorText(intOperator)
                If OperatorText(intOperator) = "IN" Then
                    ' IN values get a space after each comma, so "a,b" is shown as "(a, b)".
                    strText = strText & IIf(addValue = "", "", " (" & Replace(addValue, ",", ", ") & ")")
                Else
                    strText = strText & IIf(addValue = "", "", " " & addValue)
                End If
            End If
        Next

        Return strText

    End Function

    ''' <summary>
    ''' All three outputs are reset first, so "OR" rows, bracket rows and rows without "|" come back
    ''' with zeros and an empty value rather than the previous row's parts. For "3|2|5" the result
    ''' is field 3, operator 2 ("&gt;") and value "5".
    ''' </summary>
    Public Shared Sub ReCode(strRow As String, ByRef Id_Field As Integer, ByRef ID_Operator As Integer, ByRef addValue As String)

        Id_Field = 0
        ID_Operator = 0
        addValue = ""
        If strRow <> "OR" AndAlso Not (Mid(strRow, 1, 1) = "(" Or Mid(strRow, 1, 1) = ")") Then
            If InStr(strRow, "|") <> 0 Then
                Dim strVal As String() = Split(strRow, "|")
                ' CInt throws when the part before the first "|" is not numeric.
                Id_Field = CInt(strVal(0))
                If UBound(strVal) >= 1 AndAlso IsNumeric(strVal(1)) Then
                    ID_Operator = CInt(strVal(1))
                    Select Case ID_Operator
                        ' A value part is ignored for the null tests 9 and 10.
                        Case 9, 10
                        Case Else
                            If UBound(strVal) >= 2 Then
                                addValue = strVal(2)
                            End If
                    End Select
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps only "(" and ")" from the row, in order, so "((x" gives "((".
    ''' </summary>
    Private Shared Function BracketsOnly(strRow As String) As String

        Dim sbBrackets As New System.Text.StringBuilder()
        For Each chRow As Char In strRow
            If chRow = "("c OrElse chRow = ")"c Then
                sbBrackets.Append(chRow)
            End If
        Next
        Return sbBrackets.ToString()

    End Function

    ''' <summary>
    ''' Classifies the format string that strTypField holds after C_Gen.GetColumn. Any "0" in it, as
    ''' in "0.00", means numeric; "DD.MM.YYYY" in any letter case means date; everything else,
    ''' including an empty format, means text.
    ''' </summary>
    Public Shared Function TypOfField(TypGen As String, Id_Field As Integer) As String

        Dim strTypField As String = ""
        C_Gen.GetColumn(TypGen, Id_Field, False, False, strTypField)
        If InStr(strTypField, "0") <> 0 Then
            Return "numeric"
        ElseIf UCase(strTypField) = "DD.MM.YYYY" Then
            Return "date"
        Else
            Return "text"
        End If

    End Function

End Class
