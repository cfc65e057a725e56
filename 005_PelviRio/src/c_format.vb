Imports System.Globalization
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml

''' <summary>
''' Shared helpers for formatting values, turning typed dates and times into SQL Server or Oracle
''' literals, rewriting UPDATE statements, checking e-mail lists and building file paths; IBANShow
''' is the one member that is not Shared.
''' </summary>
Public Class c_format

    ''' <summary>
    ''' Converts a value to text by format key, and DBNull gives "". The keys "0f", "0x", "0%",
    ''' "0.0%" and "0.00%" are tested first. Any other key containing "0" is a numeric pattern with
    ''' dashes removed, so "-0.00" applied to 3.14159 gives "3.14" in the current culture. Keys
    ''' without "0" are date patterns. If the value does not parse as Double or Date in the chosen
    ''' branch, the result is "".
    ''' </summary>
    Public Shared Function to_string(ByVal p_valueObject As Object, ByVal p_formatKey As String) As String
        to_string = ""
        If Not IsDBNull(p_valueObject) Then
            If p_formatKey = "" Then
                to_string = p_valueObject.ToString
            ElseIf p_formatKey = "0f" Then
                Dim l_value As Double
                If Double.TryParse(p_valueObject, l_value) Then
                    to_string = String.Format(l_value, "g")
                End If
            ElseIf p_formatKey = "0x" Then
                Dim l_value As Double
                If Double.TryParse(p_valueObject, l_value) Then
                    to_string = Format(l_value, "0")
                End If
            ElseIf p_formatKey = "0%" Then
                Dim l_value As Double
                If Double.TryParse(p_valueObject, l_value) Then
                    ' "p0" multiplies by 100 and adds the culture's percent sign, so 0.256 gives
                    ' "26%" or "26 %" depending on culture.
                    to_string = l_value.ToString("p0")
                End If
            ElseIf p_formatKey = "0.0%" Then
                Dim l_value As Double
                If Double.TryParse(p_valueObject, l_value) Then
                    to_string = l_value.ToString("p1")
                End If
            ElseIf p_formatKey = "0.00%" Then
                Dim l_value As Double
                If Double.TryParse(p_valueObject, l_value) Then
                    to_string = l_value.ToString("p2")
                End If
            ElseIf InStr(p_formatKey, "0") Then
                Dim l_value As Double
                If Double.TryParse(p_valueObject, l_value) Then
                    to_string = Format(l_value, p_formatKey.Replace("-", ""))
                End If
            Else
                ' Keys such as "dd.MM.yyyy" land here, and the value must parse as a date under
                ' the current culture.
                Dim l_datum As Date
                If Date.TryParse(p_valueObject, l_datum) Then
                    to_string = Format(l_datum, p_formatKey)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Parses text to Decimal after swapping "." or "," for the culture's decimal separator, which
    ''' is read as the second character of 0 formatted as "0.0". Empty text returns 0. With
    ''' _decimals &gt;= 0 the value is rounded by formatting and parsing again, and -1 skips
    ''' rounding. Example on a comma culture: "3.14159" with 2 decimals becomes "3,14159", formats
    ''' as "3,14" and comes back as 3.14.
    ''' </summary>
    Public Shared Function to_decimal(ByVal _strValue As String, ByVal _decimals As Integer) As Decimal
        to_decimal = 0
        If _strValue = "" Then
            to_decimal = 0
            Exit Function
        End If
        Dim _decimalVal As Decimal = 0
        Dim _decimalSeparator As String = Mid(Format(0, "0.0"), 2, 1)
        Select Case _decimalSeparator 'Decimalseparator nach Windows Einstellung
            Case ","
                ' The string is converted to Decimal implicitly under the current culture, so text
                ' that is not a number fails in this assignment.
                _decimalVal = Replace(_strValue, ".", ",")
            Case "."
                _decimalVal = Replace(_strValue, ",", ".")
        End Select

        If _decimals >= 0 Then
            ' StrDup repeats "0" _decimals times, so 2 gives the pattern "0.00".
            Dim _decpat As String = "0." & StrDup(_decimals, "0")
            ' The pattern contains "0", so to_string uses its numeric branch. The one-argument
            ' overload parses the result and passes -1, which ends the recursion.
            _decimalVal = to_decimal(to_string(_decimalVal, _decpat))
        End If

        to_decimal = _decimalVal
    End Function

    ''' <summary>
    ''' Parses without rounding by passing -1 as the decimal count.
    ''' </summary>
    Public Shared Function to_decimal(ByVal _strValue As String) As Decimal
        to_decimal = to_decimal(_strValue, -1)
    End Function

    ''' <summary>
    ''' find is used as a regular expression without escaping, so characters such as "." or "(" keep
    ''' their regex meaning. With matchWholeWord it is wrapped in \b boundaries, so replacing "cat"
    ''' in "cat catalog" changes only the first word.
    ''' </summary>
    Public Shared Function ReplaceString(ByVal input As String, ByVal find As String, ByVal replace As String, ByVal matchWholeWord As Boolean) As String
        Dim pattern As String
        If matchWholeWord Then
            pattern = String.Format("\b{0}\b", find)
        Else
            pattern = find
        End If
        ReplaceString = Regex.Replace(input, pattern, replace)
    End Function

    ''' <summary>
    ''' DBNull becomes Nothing, the default of T; any other value is converted to T implicitly, and
    ''' an incompatible type fails in that conversion.
    ''' </summary>
    Public Shared Function GetNullable(Of T)(dataobj As Object) As T
        If Convert.IsDBNull(dataobj) = True Then
            GetNullable = Nothing
        Else
            GetNullable = dataobj
        End If
    End Function

    ''' <summary>
    ''' Rewrites an UPDATE statement in place, normalising each value assigned after " SET ".
    ''' Characters are copied until an "=" starts a value. The value is collected until, at bracket
    ''' depth zero, the rest of the text is empty or starts with ",", "WHERE " or "FROM ". Example:
    ''' "UPDATE t SET a = '' WHERE id = 3" comes out as "UPDATE t SET a  = NULL  WHERE id = 3".
    ''' </summary>
    Public Shared Sub to_sqlUpdate(ByRef p_strSQL As String)
        Dim l_strOUT As String = ""
        Dim l_strCol As String = ""

        Dim l_intKlammer As Integer
        Dim l_colStart As Boolean
        Dim l_columns As Boolean = False
        For l_i = 1 To Len(p_strSQL)
            If Mid(p_strSQL, l_i, 5) = " SET " Then
                l_columns = True
            End If
            If l_columns Then
                If Mid(p_strSQL, l_i, 1) = "=" Then
                    ' The "=" itself becomes the first collected character, which is why the value
                    ' is later read from the second character on.
                    l_colStart = True
                    l_strCol = ""
                ElseIf Mid(p_strSQL, l_i, 1) = "(" Then
                    l_intKlammer += 1
                ElseIf Mid(p_strSQL, l_i, 1) = ")" Then
                    l_intKlammer -= 1
                End If
            End If
            If l_colStart Then
                l_strCol = l_strCol & Mid(p_strSQL, l_i, 1)

                ' The remainder is trimmed before the check, so "a = 1 , b = 2" ends the first
                ' value at "1". Requiring depth zero keeps a comma inside a call such as ISNULL(x,
                ' 0) from ending the value.
                If l_intKlammer = 0 And (
                    Mid(p_strSQL, l_i + 1).Trim = "" Or
                    Mid(Mid(p_strSQL, l_i + 1).Trim, 1, 1) = "," Or
                    Mid(Mid(p_strSQL, l_i + 1).Trim.ToUpper, 1, 6) = "WHERE " Or
                    Mid(Mid(p_strSQL, l_i + 1).Trim.ToUpper, 1, 5) = "FROM "
                    ) Then
                    Dim l_WertOK As String = Mid(l_strCol, 2).Trim

                    ' Empty and '' values become NULL, and bracketed expressions are left as
                    ' written.
                    If l_WertOK = "" Or l_WertOK = "''" Then
                        l_WertOK = "NULL"
                    ElseIf Left(l_WertOK, 1) = "(" Then
                    ElseIf Left(l_WertOK, 1) = "'" Then
                        ' Every quote is doubled and then one character is cut from each end, so
                        ' 'abc' stays 'abc' while any inner quote ends up doubled.
                        l_WertOK = Replace(l_WertOK, "'", "''")
                        l_WertOK = Mid(l_WertOK, 2, Len(l_WertOK) - 2)
                    Else
                        Dim l_isNumeric As Boolean = False
                        ' A value that is not numeric as written is retried with "." or ","
                        ' swapped for the culture separator. Only values that turn out numeric get
                        ' their commas changed to dots for SQL.
                        If IsNumeric(l_WertOK) Then
                            l_isNumeric = True
                        Else
                            If InStr(l_WertOK, ".") Then
                                l_isNumeric = IsNumeric(Replace(l_WertOK, ".", Mid(Format(0, "0.0"), 2, 1)))
                            End If
                            If InStr(l_WertOK, ",") Then
                                l_isNumeric = IsNumeric(Replace(l_WertOK, ",", Mid(Format(0, "0.0"), 2, 1)))
                            End If
                        End If

                        If l_isNumeric Then
                            l_WertOK = Replace(l_WertOK, ",", ".")
                        End If
                    End If

                    ' A space follows the value unless a comma comes next; that comma is then
                    ' copied through by the normal path.
                    l_strOUT = l_strOUT & " = " & l_WertOK & IIf(Mid(Mid(p_strSQL, l_i + 1).Trim, 1, 1) = ",", "", " ")

                    l_colStart = False
                    ' After WHERE or FROM, assignments are no longer rewritten, so comparisons in
                    ' the filter are copied unchanged.
                    If Mid(Mid(p_strSQL, l_i + 1).Trim.ToUpper, 1, 6) = "WHERE " Or Mid(Mid(p_strSQL, l_i + 1).Trim.ToUpper, 1, 5) = "FROM " Then l_columns = False
                End If
            Else
                l_strOUT = l_strOUT & Mid(p_strSQL, l_i, 1)
            End If
        Next
        If Right(l_strOUT.Trim, 1) = "=" Then l_strOUT = l_strOUT & " 0"  'Nullkcheck
        p_strSQL = l_strOUT
    End Sub

    ''' <summary>
    ''' Builds CONVERT(datetime, 'hh:mm:ss', 108) from "h:m[:s]" text. Empty text uses the current
    ''' time, and a missing or non-numeric second becomes 0. Non-numeric or out-of-range parts
    ''' return the text NULL. Example: "7:5" gives CONVERT(datetime, '07:05:00', 108).
    ''' </summary>
    Public Shared Function TransTime_toSQL(ByVal strTime As String) As String
        TransTime_toSQL = "NULL"

        Dim l_aTime() As String = Split(strTime, ":")
        ' ReDim Preserve pads the array to three parts, so "7:5" has an empty seconds slot instead
        ' of failing on the index; parts after the third are dropped.
        ReDim Preserve l_aTime(0 To 2)
        If strTime = "" Then
            l_aTime(0) = Date.Now.Hour
            l_aTime(1) = Date.Now.Minute
            l_aTime(2) = Date.Now.Second
        End If
        If Not IsNumeric(l_aTime(2)) Then
            l_aTime(2) = 0
        End If

        If IsNumeric(l_aTime(0)) And IsNumeric(l_aTime(1)) And IsNumeric(l_aTime(2)) Then
            If l_aTime(0) < 24 And l_aTime(1) < 60 And l_aTime(2) < 60 Then
                ' Right("00" & x, 2) pads to two digits, so "7" becomes "07".
                TransTime_toSQL = String.Format("CONVERT(datetime, '{0}:{1}:{2}', 108)", Right("00" & l_aTime(0), 2), Right("00" & l_aTime(1), 2), Right("00" & l_aTime(2), 2))
            End If
        End If
    End Function

    ''' <summary>
    ''' Turns "d.m.y" text into CONVERT(date, 'dd.mm.yyyy', 104), and empty text means today. The
    ''' day is only checked against 31, not against the month. The year is padded to four digits, so
    ''' 99 becomes "0099".
    ''' </summary>
    Public Shared Function TransDate_toSQL(ByVal strDate As String) As String
        TransDate_toSQL = "NULL"

        Dim l_aDate() As String = Split(strDate, ".")
        ReDim Preserve l_aDate(0 To 2)
        If strDate = "" Then
            l_aDate(0) = Today.Day
            l_aDate(1) = Today.Month
            l_aDate(2) = Today.Year
        End If

        If IsNumeric(l_aDate(0)) And IsNumeric(l_aDate(1)) And IsNumeric(l_aDate(2)) Then
            If l_aDate(0) <= 31 And l_aDate(1) <= 12 And l_aDate(2) <= DateTime.MaxValue.Year Then
                TransDate_toSQL = String.Format("CONVERT(date, '{0}.{1}.{2}', 104)", Right("00" & l_aDate(0), 2), Right("00" & l_aDate(1), 2), Right("0000" & l_aDate(2), 4))
            End If
        End If
    End Function

    ''' <summary>
    ''' The key has no "0", so to_string formats the DateTime through its date branch before the
    ''' string overload parses it.
    ''' </summary>
    Public Shared Function TransDateTime_toSQL(ByVal dDateTime As DateTime) As String
        Return TransDateTime_toSQL(to_string(dDateTime, "dd.MM.yyyy HH:mm:ss"))
    End Function
    ''' <summary>
    ''' Splits the text at the space into date and time, and pads each to three parts. A missing
    ''' date means today, a missing time means now, and seconds default to 0. If every part passes
    ''' the same checks as the separate converters, the result is a style 104 datetime; otherwise it
    ''' is NULL.
    ''' </summary>
    Public Shared Function TransDateTime_toSQL(ByVal strDateTime As String) As String
        TransDateTime_toSQL = "NULL"

        Dim l_astrDateTime() As String = Split(strDateTime, " ")
        ReDim Preserve l_astrDateTime(0 To 1)
        Dim l_aDate() As String = Split(l_astrDateTime(0), ".")
        ReDim Preserve l_aDate(0 To 2)
        Dim l_aTime() As String = Split(l_astrDateTime(1), ":")
        ReDim Preserve l_aTime(0 To 2)
        If l_astrDateTime(0) = "" Then
            l_aDate(0) = Today.Day
            l_aDate(1) = Today.Month
            l_aDate(2) = Today.Year
        End If
        If l_astrDateTime(1) = "" Then
            l_aTime(0) = Date.Now.Hour
            l_aTime(1) = Date.Now.Minute
            l_aTime(2) = Date.Now.Second
        End If
        If Not IsNumeric(l_aTime(2)) Then
            l_aTime(2) = 0
        End If

        If IsNumeric(l_aDate(0)) And IsNumeric(l_aDate(1)) And IsNumeric(l_aDate(2)) And IsNumeric(l_aTime(0)) And IsNumeric(l_aTime(1)) And IsNumeric(l_aTime(2)) Then
            If l_aDate(0) <= 31 And l_aDate(1) <= 12 And l_aDate(2) <= DateTime.MaxValue.Year And l_aTime(0) < 24 And l_aTime(1) < 60 And l_aTime(2) < 60 Then
                TransDateTime_toSQL = String.Format("CONVERT(datetime, '{0}.{1}.{2} {3}:{4}:{5}', 104)", Right("00" & l_aDate(0), 2), Right("00" & l_aDate(1), 2), Right("0000" & l_aDate(2), 4), Right("00" & l_aTime(0), 2), Right("00" & l_aTime(1), 2), Right("00" & l_aTime(2), 2))
            End If
        End If
    End Function

    ''' <summary>
    ''' Environment.NewLine and CR LF are replaced before lone CR and LF, so each pair becomes one
    ''' replacement instead of two.
    ''' </summary>
    Public Shared Function RemoveCarriageChar(ByVal strText As String, Optional replaceWith As String = " ") As String
        strText = Replace(strText, Environment.NewLine, replaceWith)
        strText = Replace(strText, vbCrLf, replaceWith)
        strText = Replace(strText, vbCr, replaceWith)
        strText = Replace(strText, vbLf, replaceWith)
        RemoveCarriageChar = strText
    End Function

    ''' <summary>
    ''' Builds an Oracle to_date literal from "d.m.y" text, and empty text means today. The year
    ''' must be 1 to 2500.
    ''' </summary>
    Public Shared Function TransDate_toORCL(ByVal strDate As String) As String
        TransDate_toORCL = "NULL"

        Dim l_aDate() As String = Split(strDate, ".")
        ReDim Preserve l_aDate(0 To 2)
        If strDate = "" Then
            l_aDate(0) = Today.Day
            l_aDate(1) = Today.Month
            l_aDate(2) = Today.Year
        End If
        ' Keeps the first four characters of the year part, so trailing text such as a time after
        ' "yyyy " is dropped.
        l_aDate(2) = Mid(l_aDate(2), 1, 4)

        If IsNumeric(l_aDate(0)) And IsNumeric(l_aDate(1)) And IsNumeric(l_aDate(2)) Then
            If l_aDate(0) <= 31 And l_aDate(1) <= 12 And l_aDate(2) > 0 And l_aDate(2) <= 2500 Then
                TransDate_toORCL = String.Format("to_date('{0}.{1}.{2}','DD.MM.YYYY')", Right("00" & l_aDate(0), 2), Right("00" & l_aDate(1), 2), Right("0000" & l_aDate(2), 4))
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes spaces and adds one after every fourth character, so 22 characters come back as five
    ''' groups of four and one of two. A length that is a multiple of four leaves a trailing space.
    ''' </summary>
    Function IBANShow(ByVal Value As String) As String
        Value = Value.Replace(" ", "")
        Dim ibanText As String = ""

        For l_i As Integer = 1 To Len(Value)
            ibanText = ibanText & Mid(Value, l_i, 1)
            If l_i Mod 4 = 0 Then
                ibanText = ibanText & " "
            End If
        Next

        Return ibanText
    End Function

    ''' <summary>
    ''' Returns the ";"-joined addresses that CheckEmail accepts, adding each distinct string only
    ''' once.
    ''' </summary>
    Public Shared Function ValidateEmails(ByVal strEmail As String) As String
        ValidateEmails = ""
        Dim mailList As New List(Of String)
        Dim mailAdresse As String = strEmail
        Dim retMailAdresse As String = CheckEmail(mailAdresse)
        If retMailAdresse <> "" Then
            Dim Parts() As String = Split(retMailAdresse, ";")
            For i As Integer = 0 To Parts.Count - 1
                If Not mailList.Contains(Parts(i)) Then
                    mailList.Add(Parts(i))
                End If
            Next
        End If

        For i As Integer = 0 To mailList.Count - 1
            ValidateEmails = ValidateEmails & IIf(ValidateEmails = "", "", ";") & mailList.Item(i)
        Next
    End Function

    ''' <summary>
    ''' Splits on ";", trims each entry and keeps those that MailAddress accepts. Rejected entries
    ''' are added to strError, separated by commas. Blank entries are ignored, and exact duplicate
    ''' strings are removed before the list is joined again with ";".
    ''' </summary>
    Public Shared Function CheckEmail(ByVal strEmail As String, Optional ByRef strError As String = "") As String
        CheckEmail = ""
        Dim mailList As New List(Of String)

        Dim _Email() As String = Split(strEmail, ";")
        For i As Integer = 0 To _Email.Count - 1
            Dim mailAdresse As String = Trim(_Email(i))
            If mailAdresse <> "" Then
                Try
                    Dim Email As New MailAddress(mailAdresse)
                    mailList.Add(mailAdresse)
                    CheckEmail = CheckEmail & IIf(CheckEmail = "", "", ";") & mailAdresse
                Catch ex As Exception
                    strError = strError & If(strError = "", "", ",") & mailAdresse
                End Try
            End If
        Next

        mailList = mailList.Distinct().ToList
        CheckEmail = ""
        For i As Integer = 0 To mailList.Count - 1
            CheckEmail = CheckEmail & IIf(CheckEmail = "", "", ";") & mailList.Item(i)
        Next
    End Function

    ''' <summary>
    ''' Expands four environment variables, but only in all-upper or all-lower spelling; a mixed
    ''' form such as %Temp% is left as it is.
    ''' </summary>
    Public Shared Function PathEnviroVariables(ByVal pStrPath As String) As String
        If pStrPath <> "" Then
            pStrPath = pStrPath.Replace("%LOCALAPPDATA%", Environ("LOCALAPPDATA"))
            pStrPath = pStrPath.Replace("%localappdata%", Environ("LOCALAPPDATA"))
            pStrPath = pStrPath.Replace("%APPDATA%", Environ("APPDATA"))
            pStrPath = pStrPath.Replace("%appdata%", Environ("APPDATA"))
            pStrPath = pStrPath.Replace("%USERPROFILE%", Environ("USERPROFILE"))
            pStrPath = pStrPath.Replace("%userprofile%", Environ("USERPROFILE"))
            pStrPath = pStrPath.Replace("%TEMP%", Environ("TEMP"))
            pStrPath = pStrPath.Replace("%temp%", Environ("TEMP"))
        End If
        PathEnviroVariables = pStrPath
    End Function
    'Entfernt fehlerhafte Zeichen aus einem Dateinamen
    Public Shared Function replaceIlegallCharFilename(ByVal pFilename As String, pReplaceBy As String) As String
        ' Splitting at every invalid file-name character and joining with pReplaceBy replaces each
        ' one, so on Windows "a:b?c" with "_" becomes "a_b_c".
        Dim l_newFilename As String = String.Join(pReplaceBy, pFilename.Split(System.IO.Path.GetInvalidFileNameChars()))
        replaceIlegallCharFilename = l_newFilename
    End Function
    'Erstellt einen eindeutigen Dateinamen
    Public Shared Function setUniqueFileName(strFilePath As String) As String
        Dim folderPath As String = Path.GetDirectoryName(strFilePath)
        Dim fileName As String = Path.GetFileNameWithoutExtension(strFilePath)
        Dim fileExtension As String = Path.GetExtension(strFilePath)

        Dim uniqueFilePath As String = strFilePath
        Dim counter As Integer = 0

        While File.Exists(uniqueFilePath)
            counter += 1
            uniqueFilePath = Path.Combine(folderPath, fileName & "_" & counter & fileExtension)
        End While

        setUniqueFileName = uniqueFilePath
    End Function

    Public Shared Function XMLRemoveInvalidChars(ByVal text As String) As String
        Dim validXmlChars As New List(Of Char)
        For i As Integer = 0 To text.Length - 1
            ' Characters XML allows are kept, and a high surrogate is kept only with the low
            ' surrogate after it. Lone surrogates and disallowed control characters are dropped.
            If XmlConvert.IsXmlChar(text(i)) Then
                validXmlChars.Add(text(i))
            ElseIf i + 1 < text.Length AndAlso XmlConvert.IsXmlSurrogatePair(text(i + 1), text(i)) Then
                validXmlChars.Add(text(i))
                validXmlChars.Add(text(i + 1))
                i += 1
            End If
        Next
        XMLRemoveInvalidChars = New String(validXmlChars.ToArray())
    End Function

    Public Shared Function XMLIsValidString(ByVal text As String) As Boolean
        Try
            ' VerifyXmlChars throws at the first disallowed character, and the catch turns that
            ' into False.
            XmlConvert.VerifyXmlChars(text)
            XMLIsValidString = True
        Catch
            ' Der Text enthält ungültige XML-Zeichen
            XMLIsValidString = False
        End Try
    End Function

    ''' <summary>
    ''' Expands the variables first, then adds a trailing backslash unless the result is empty.
    ''' </summary>
    Public Shared Function PathEnviroVariables(ByVal pPath As String, ByVal pAddSlash As Boolean) As String
        pPath = PathEnviroVariables(pPath)
        If pAddSlash Then
            If pPath <> "" Then
                If Right(pPath, 1) <> "\" Then
                    pPath = pPath & "\"
                End If
            End If
        End If
        PathEnviroVariables = pPath
    End Function

    Public Shared Function addSlash(ByVal pPath As String) As String
        If pPath <> "" Then
            If Right(pPath, 1) <> "\" Then
                pPath = pPath & "\"
            End If
        End If
        addSlash = pPath
    End Function
    ''' <summary>
    ''' The region comes from the current culture's name. If RegionInfo rejects that name, the euro
    ''' symbol or "EUR" is returned instead.
    ''' </summary>
    Public Shared Function getCurrency(ByVal bolSymbolOnly As Boolean) As String
        Try
            Dim ri As New RegionInfo(Thread.CurrentThread.CurrentCulture.Name)
            If bolSymbolOnly Then
                Return ri.CurrencySymbol
            Else
                Return ri.ISOCurrencySymbol
            End If
        Catch ex As Exception
            If bolSymbolOnly Then
                Return "€"
            Else
                Return "EUR"
            End If
        End Try
    End Function
    ''' <summary>
    ''' DayOfWeek counts Sunday as 0, so it is moved to 7 and Monday stays 1. Going back dayNumber -
    ''' 1 days reaches Monday; Sunday goes back 6. The time of day is kept.
    ''' </summary>
    Public Shared Function GetFirstDayOfWeek(ByVal datum As DateTime) As DateTime
        Dim dayNumber As Integer = datum.DayOfWeek
        If dayNumber < 1 Then dayNumber = dayNumber + 7
        Dim days As Integer = dayNumber - 1
        Return datum.AddDays(-days)
    End Function

    ''' <summary>
    ''' Monday plus six days is the Sunday of the same week, at the same time of day.
    ''' </summary>
    Public Shared Function GetLastDayOfWeek(ByVal datum As DateTime) As DateTime
        Return GetFirstDayOfWeek(datum).AddDays(6)
    End Function

End Class
