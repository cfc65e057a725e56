' Stands in for Microsoft SQL Server, which cannot run here: rewrites one T-SQL statement (as tokens) into
' PostgreSQL's dialect. Only the constructs the program sends: TOP, CONVERT/CAST types, OUTER/CROSS APPLY,
' UPDATE/DELETE ... FROM with the target in the join, ALTER TABLE ... ADD, @variables. ISNULL, GETDATE,
' `+` on strings and bit/int comparisons are functions and operators of 000_standin.sql.
Public Module TSqlRewrite

    Public Function VarName(t As Tok) As String
        Dim sb As New Text.StringBuilder("p_")
        For Each ch In t.Text.Substring(1).ToLowerInvariant()
            sb.Append(If(Char.IsLetterOrDigit(ch), ch, "_"c))
        Next
        Return sb.ToString()
    End Function

    Private Function W(text As String, Optional space As Boolean = True) As Tok
        Return New Tok(TokKind.Word, text, space)
    End Function

    Private Function P(text As String, Optional space As Boolean = False) As Tok
        Return New Tok(TokKind.Punct, text, space)
    End Function

    Public Function Match(toks As List(Of Tok), openIdx As Integer) As Integer
        Dim d = 0
        For i = openIdx To toks.Count - 1
            If toks(i).Text = "(" Then d += 1
            If toks(i).Text = ")" Then
                d -= 1
                If d = 0 Then Return i
            End If
        Next
        Return toks.Count - 1
    End Function

    ''' <summary>Indexes of depth-0 tokens equal to one of the words, from start to stop (exclusive).</summary>
    Private Function FindTop(toks As List(Of Tok), start As Integer, stopAt As Integer, ParamArray words As String()) As Integer
        Dim d = 0
        For i = start To Math.Min(stopAt, toks.Count) - 1
            If toks(i).Text = "(" Then d += 1
            If toks(i).Text = ")" Then d -= 1
            If d = 0 AndAlso toks(i).Is_(words) Then Return i
        Next
        Return -1
    End Function

    Private Function SplitTop(toks As List(Of Tok), sep As String) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim d = 0
        For Each t In toks
            If t.Text = "(" Then d += 1
            If t.Text = ")" Then d -= 1
            If d = 0 AndAlso t.Text = sep Then
                res.Add(New List(Of Tok))
            Else
                res(res.Count - 1).Add(t)
            End If
        Next
        Return res
    End Function

    ' ---------------------------------------------------------------- types

    ''' <summary>Reads a T-SQL type at pos (name and optional (args)); returns PostgreSQL's type as text.</summary>
    Public Function ReadType(toks As List(Of Tok), ByRef pos As Integer) As String
        Dim name = toks(pos).Text.ToLowerInvariant()
        pos += 1
        If name = "double" AndAlso pos < toks.Count AndAlso toks(pos).Is_("PRECISION") Then pos += 1 : name = "double precision"
        Dim args = ""
        If pos < toks.Count AndAlso toks(pos).Text = "(" Then
            Dim e = Match(toks, pos)
            args = String.Concat(toks.Skip(pos + 1).Take(e - pos - 1).Select(Function(x) x.Text))
            pos = e + 1
        End If
        Return MapType(name, args)
    End Function

    Public Function MapType(name As String, args As String) As String
        Dim a = If(args = "", "", "(" & args & ")")
        Select Case name
            Case "bit" : Return "boolean"
            ' char and nchar become varchar, so values are not padded with blanks to the declared
            ' length as they are in SQL Server's fixed-length types.
            Case "nvarchar", "varchar", "nchar", "char", "sysname", "character"
                If args.ToLowerInvariant() = "max" Then Return "text"
                Return "varchar" & a
            Case "ntext", "text" : Return "text"
            ' smalldatetime and datetime lose SQL Server's rounding, which is to the minute for
            ' smalldatetime and to steps of 1/300 second for datetime.
            Case "datetime", "smalldatetime", "datetime2" : Return "timestamp"
            Case "datetimeoffset" : Return "timestamptz"
            Case "varbinary", "binary", "image" : Return "bytea"
            ' tinyint maps to smallint, which also takes negative values and values above 255 that
            ' SQL Server's tinyint (0 to 255) rejects.
            Case "tinyint" : Return "smallint"
            ' Any precision argument is dropped, so float(1) to float(24) become double precision
            ' instead of SQL Server's 4-byte real.
            Case "float" : Return "double precision"
            Case "money", "smallmoney" : Return "numeric(19,4)"
            Case "uniqueidentifier" : Return "uuid"
            Case "time" : Return "time"
            Case Else : Return name & a
        End Select
    End Function

    ' ---------------------------------------------------------------- whole statement

    Public Function Rewrite(src As List(Of Tok)) As List(Of Tok)
        Dim toks = src.Select(Function(t) New Tok(t.Kind, If(t.Kind = TokKind.Var, "@" & VarName(t), t.Text), t.SpaceBefore)).ToList()
        toks = RewriteConvertCast(toks)
        toks = RewriteApply(toks)
        toks = RewriteTop(toks)
        If toks.Count > 0 Then
            Select Case toks(0).U
                Case "UPDATE" : toks = RewriteUpdate(toks)
                Case "DELETE" : toks = RewriteDelete(toks)
                Case "ALTER" : toks = RewriteAlter(toks)
            End Select
        End If
        Return toks
    End Function

    Private Function RewriteConvertCast(toks As List(Of Tok)) As List(Of Tok)
        Dim res As New List(Of Tok)
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            ' TRY_CONVERT is turned into the same CAST as CONVERT, so a value that does not
            ' convert fails the statement, while SQL Server's TRY_CONVERT gives NULL.
            If t.Is_("CONVERT", "TRY_CONVERT") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Text = "(" Then
                Dim e = Match(toks, i + 1)
                Dim args = SplitTop(toks.GetRange(i + 2, e - i - 2), ",")
                Dim tp = 0
                Dim pgType = ReadType(args(0), tp)
                Dim expr = "(" & Join(RewriteConvertCast(args(1))) & ")"
                Dim style = If(args.Count > 2, Join(args(2)).Trim(), "")
                Dim isText = pgType.StartsWith("varchar") OrElse pgType = "text"
                Dim sql As String
                ' Style 4 also gets a four-digit year here, where SQL Server's style 4 is
                ' dd.mm.yy. Any style other than 4, 104, 8 and 108 on a text target is dropped,
                ' leaving PostgreSQL's own text form of the value.
                If isText AndAlso (style = "104" OrElse style = "4") Then
                    sql = "to_char(CAST(" & expr & " AS timestamp), 'DD.MM.YYYY')"
                ElseIf isText AndAlso (style = "108" OrElse style = "8") Then
                    sql = "to_char(CAST(" & expr & " AS timestamp), 'HH24:MI:SS')"
                ElseIf Not isText AndAlso (style = "108" OrElse style = "8") Then
                    sql = "CAST(CAST('1900-01-01 ' || CAST(" & expr & " AS text) AS timestamp) AS " & pgType & ")"
                ElseIf Not isText AndAlso style <> "" Then
                    sql = "CAST(CAST(" & expr & " AS text) AS " & pgType & ")"
                Else
                    sql = "CAST(" & expr & " AS " & pgType & ")"
                End If
                res.Add(New Tok(TokKind.Punct, sql, t.SpaceBefore))
                i = e + 1
                Continue While
            End If
            ' TRY_CAST likewise becomes a plain CAST, so it raises on a bad value instead of
            ' giving NULL as in SQL Server.
            If t.Is_("CAST", "TRY_CAST") AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Text = "(" Then
                Dim e = Match(toks, i + 1)
                Dim inner = toks.GetRange(i + 2, e - i - 2)
                Dim asIdx = -1, d = 0
                For k = 0 To inner.Count - 1
                    If inner(k).Text = "(" Then d += 1
                    If inner(k).Text = ")" Then d -= 1
                    If d = 0 AndAlso inner(k).Is_("AS") Then asIdx = k
                Next
                If asIdx > 0 Then
                    Dim tp = asIdx + 1
                    Dim pgType = ReadType(inner, tp)
                    res.Add(New Tok(TokKind.Punct, "CAST((" & Join(RewriteConvertCast(inner.GetRange(0, asIdx))) & ") AS " & pgType & ")", t.SpaceBefore))
                    i = e + 1
                    Continue While
                End If
            End If
            res.Add(t)
            i += 1
        End While
        Return res
    End Function

    Private Function RewriteApply(toks As List(Of Tok)) As List(Of Tok)
        Dim res As New List(Of Tok)
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.Is_("OUTER", "CROSS") AndAlso i + 2 < toks.Count AndAlso toks(i + 1).Is_("APPLY") AndAlso toks(i + 2).Text = "(" Then
                Dim outer = t.Is_("OUTER")
                res.Add(W(If(outer, "LEFT JOIN LATERAL", "CROSS JOIN LATERAL"), t.SpaceBefore))
                Dim e = Match(toks, i + 2)
                res.AddRange(RewriteApply(toks.GetRange(i + 2, e - i - 1)))
                i = e + 1
                If i < toks.Count AndAlso toks(i).Is_("AS") Then res.Add(toks(i)) : i += 1
                If i < toks.Count AndAlso (toks(i).Kind = TokKind.Word OrElse toks(i).Kind = TokKind.QIdent) Then res.Add(toks(i)) : i += 1
                If outer Then res.Add(W("ON true"))
                Continue While
            End If
            res.Add(t)
            i += 1
        End While
        Return res
    End Function

    Private Function RewriteTop(toks As List(Of Tok)) As List(Of Tok)
        Dim res As New List(Of Tok)
        Dim scopes As New Stack(Of KeyValuePair(Of Integer, String))
        Dim d = 0
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            If t.Text = ")" Then
                While scopes.Count > 0 AndAlso scopes.Peek().Key >= d
                    res.Add(W("LIMIT " & scopes.Pop().Value))
                End While
                d -= 1
            End If
            If t.Text = "(" Then d += 1
            res.Add(t)
            i += 1
            If t.Is_("SELECT") Then
                If i < toks.Count AndAlso toks(i).Is_("DISTINCT", "ALL") Then res.Add(toks(i)) : i += 1
                If i < toks.Count AndAlso toks(i).Is_("TOP") Then
                    Dim n As String
                    If toks(i + 1).Text = "(" Then
                        Dim e = Match(toks, i + 1)
                        n = Join(toks.GetRange(i + 1, e - i))
                        i = e + 1
                    Else
                        n = toks(i + 1).Text
                        i += 2
                    End If
                    Dim percent = False
                    ' PERCENT drops the limit so every row comes back, and WITH TIES is skipped so
                    ' no tied rows are added. SQL Server returns that percentage of the rows, and
                    ' WITH TIES there adds the rows that equal the last one in the ORDER BY.
                    If i < toks.Count AndAlso toks(i).Is_("PERCENT") Then percent = True : i += 1
                    If i + 1 < toks.Count AndAlso toks(i).Is_("WITH") AndAlso toks(i + 1).Is_("TIES") Then i += 2
                    If Not percent Then scopes.Push(New KeyValuePair(Of Integer, String)(d, n))
                End If
            End If
        End While
        While scopes.Count > 0
            res.Add(W("LIMIT " & scopes.Pop().Value))
        End While
        Return res
    End Function

    ''' <summary>Table references of a FROM clause: (table name, name used in the statement).</summary>
    Private Function FromRefs(from As List(Of Tok)) As List(Of KeyValuePair(Of String, String))
        Dim res As New List(Of KeyValuePair(Of String, String))
        Dim d = 0
        Dim stopWords = {"ON", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "WHERE", "WITH", "LATERAL", "GROUP", "ORDER", "USING"}
        For i = 0 To from.Count - 1
            Dim t = from(i)
            If t.Text = "(" Then d += 1
            If t.Text = ")" Then d -= 1
            If d <> 0 Then Continue For
            If i = 0 OrElse from(i - 1).Is_("JOIN", ",", "FROM") Then
                If t.Kind = TokKind.Word OrElse t.Kind = TokKind.QIdent Then
                    Dim name = t.Text
                    Dim k = i + 1
                    While k + 1 < from.Count AndAlso from(k).Text = "."
                        name = from(k + 1).Text
                        k += 2
                    End While
                    Dim aliasName = name
                    If k < from.Count AndAlso from(k).Is_("AS") Then k += 1
                    If k < from.Count AndAlso (from(k).Kind = TokKind.Word OrElse from(k).Kind = TokKind.QIdent) AndAlso Not stopWords.Contains(from(k).U) Then aliasName = from(k).Text
                    res.Add(New KeyValuePair(Of String, String)(name, aliasName))
                End If
            End If
        Next
        Return res
    End Function

    Private Function SameName(a As String, b As String) As Boolean
        Return String.Equals(a.Trim(""""c), b.Trim(""""c), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function StripSetQualifiers(setList As List(Of Tok)) As List(Of Tok)
        Dim res As New List(Of Tok)
        Dim items = SplitTop(setList, ",")
        For n = 0 To items.Count - 1
            Dim it = items(n)
            If n > 0 Then res.Add(P(","))
            If it.Count > 3 AndAlso it(1).Text = "." AndAlso it(3).Text = "=" Then
                it(2).SpaceBefore = it(0).SpaceBefore
                it.RemoveRange(0, 2)
            End If
            res.AddRange(it)
        Next
        Return res
    End Function

    ''' <summary>UPDATE t SET ... FROM t JOIN ... WHERE c  →  UPDATE t AS __t SET ... FROM t JOIN ... WHERE __t.ctid = t.ctid AND (c)</summary>
    Private Function RewriteUpdate(toks As List(Of Tok)) As List(Of Tok)
        Dim setIdx = FindTop(toks, 1, toks.Count, "SET")
        If setIdx < 2 Then Return toks
        Dim target = Join(toks.GetRange(1, setIdx - 1))
        Dim fromIdx = FindTop(toks, setIdx, toks.Count, "FROM")
        Dim res As New List(Of Tok)
        If fromIdx < 0 Then
            res.AddRange(toks.GetRange(0, setIdx + 1))
            res.AddRange(StripSetQualifiers(toks.GetRange(setIdx + 1, toks.Count - setIdx - 1)))
            Return res
        End If
        Dim whereIdx = FindTop(toks, fromIdx, toks.Count, "WHERE")
        Dim fromEnd = If(whereIdx < 0, toks.Count, whereIdx)
        Dim from = toks.GetRange(fromIdx + 1, fromEnd - fromIdx - 1)
        Dim hit = FromRefs(from).FirstOrDefault(Function(r) SameName(r.Value, target) OrElse SameName(r.Key, target))
        res.Add(toks(0))
        If hit.Key Is Nothing Then
            res.AddRange(toks.GetRange(1, setIdx))
            res.AddRange(StripSetQualifiers(toks.GetRange(setIdx + 1, fromIdx - setIdx - 1)))
            res.AddRange(toks.GetRange(fromIdx, toks.Count - fromIdx))
            Return res
        End If
        res.Add(W(hit.Key & " AS __t SET"))
        res.AddRange(StripSetQualifiers(toks.GetRange(setIdx + 1, fromIdx - setIdx - 1)))
        res.Add(W("FROM"))
        res.AddRange(from)
        AddCtidWhere(res, toks, whereIdx, hit.Value)
        Return res
    End Function

    ''' <summary>DELETE t FROM t JOIN ... WHERE c  →  DELETE FROM t AS __t USING t JOIN ... WHERE __t.ctid = t.ctid AND (c)</summary>
    Private Function RewriteDelete(toks As List(Of Tok)) As List(Of Tok)
        Dim i = 1
        If i < toks.Count AndAlso toks(i).Is_("FROM") Then i += 1
        If i >= toks.Count Then Return toks
        Dim tStart = i
        i += 1
        While i + 1 < toks.Count AndAlso toks(i).Text = "."
            i += 2
        End While
        Dim target = Join(toks.GetRange(tStart, i - tStart))
        Dim res As New List(Of Tok) From {toks(0), W("FROM")}
        Dim fromIdx = FindTop(toks, i, toks.Count, "FROM")
        If fromIdx <> i Then
            res.AddRange(toks.GetRange(tStart, toks.Count - tStart))
            Return res
        End If
        Dim whereIdx = FindTop(toks, fromIdx, toks.Count, "WHERE")
        Dim fromEnd = If(whereIdx < 0, toks.Count, whereIdx)
        Dim from = toks.GetRange(fromIdx + 1, fromEnd - fromIdx - 1)
        Dim hit = FromRefs(from).FirstOrDefault(Function(r) SameName(r.Value, target) OrElse SameName(r.Key, target))
        If hit.Key Is Nothing Then hit = New KeyValuePair(Of String, String)(target, target)
        res.Add(W(hit.Key & " AS __t USING"))
        res.AddRange(from)
        AddCtidWhere(res, toks, whereIdx, hit.Value)
        Return res
    End Function

    ''' <summary>Joins the target (__t) to its row in the FROM list: WHERE __t.ctid = ref.ctid AND (the statement's own condition).</summary>
    Private Sub AddCtidWhere(res As List(Of Tok), toks As List(Of Tok), whereIdx As Integer, ref As String)
        res.Add(W("WHERE __t.ctid = " & ref & ".ctid"))
        If whereIdx >= 0 Then
            res.Add(W("AND ("))
            res.AddRange(toks.GetRange(whereIdx + 1, toks.Count - whereIdx - 1))
            res.Add(P(")"))
        End If
    End Sub

    ''' <summary>ALTER TABLE t ADD a type ..., b type ...  →  ALTER TABLE t ADD a pgtype ..., ADD b pgtype ...</summary>
    Private Function RewriteAlter(toks As List(Of Tok)) As List(Of Tok)
        If toks.Count < 4 OrElse Not toks(1).Is_("TABLE") Then Return toks
        Dim addIdx = FindTop(toks, 2, toks.Count, "ADD")
        If addIdx < 0 Then Return toks
        Dim res As New List(Of Tok)(toks.GetRange(0, addIdx))
        Dim items = SplitTop(toks.GetRange(addIdx + 1, toks.Count - addIdx - 1), ",")
        For n = 0 To items.Count - 1
            Dim it = items(n)
            If n > 0 Then res.Add(P(","))
            res.Add(W("ADD"))
            If it.Count < 2 OrElse it(0).Is_("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then
                res.AddRange(it)
                Continue For
            End If
            res.Add(it(0))
            Dim k = 1
            res.Add(W(ReadType(it, k)))
            While k < it.Count
                If it(k).Is_("IDENTITY") Then
                    res.Add(W("GENERATED BY DEFAULT AS IDENTITY"))
                    k += 1
                    If k < it.Count AndAlso it(k).Text = "(" Then k = Match(it, k) + 1
                Else
                    res.Add(it(k))
                    k += 1
                End If
            End While
        Next
        Return res
    End Function
End Module
