' Stands in for Microsoft SQL Server, which cannot run here: splits the T-SQL text that the program sends
' into statements (with IF ... BEGIN ... END) and rewrites each into PostgreSQL's dialect.
Imports System.Text

Public Enum TokKind
    Word
    QIdent
    Str
    Num
    Var
    Punct
End Enum

Public Class Tok
    Public Kind As TokKind
    Public Text As String
    Public SpaceBefore As Boolean
    Public LineStart As Boolean

    Public Sub New(kind As TokKind, text As String, Optional space As Boolean = True)
        Me.Kind = kind
        Me.Text = text
        Me.SpaceBefore = space
    End Sub

    Public ReadOnly Property U As String
        Get
            Return If(Kind = TokKind.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property

    Public Function Is_(ParamArray words As String()) As Boolean
        If Kind = TokKind.Punct Then Return words.Contains(Text)
        If Kind <> TokKind.Word Then Return False
        Return words.Contains(U)
    End Function

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

''' <summary>A statement: plain tokens, an IF with its branches, or a BEGIN ... END block.</summary>
Public Class Stmt
    Public Toks As New List(Of Tok)
    Public IsIf As Boolean
    Public Cond As New List(Of Tok)
    Public Body As New List(Of Stmt)
    Public ElseBody As List(Of Stmt)
End Class

Public Module TSqlText

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim res As New List(Of Tok)
        Dim i = 0
        Dim space = True
        Dim nl = True
        Dim n = sql.Length
        While i < n
            Dim c = sql(i)
            If Char.IsWhiteSpace(c) Then
                space = True
                If c = vbLf OrElse c = vbCr Then nl = True
                i += 1
                Continue While
            End If
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf AndAlso sql(i) <> vbCr
                    i += 1
                End While
                space = True
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2)
                space = True
                Continue While
            End If
            Dim t As Tok
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder("'")
                i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then
                            sb.Append("''") : i += 2 : Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(sql(i)) : i += 1
                End While
                i += 1
                sb.Append("'")
                t = New Tok(TokKind.Str, sb.ToString())
            ElseIf c = "$"c AndAlso i + 1 < n AndAlso sql(i + 1) = "$"c Then
                ' PostgreSQL's $$ ... $$ body (only in statements written for PostgreSQL) stays one literal
                Dim e = sql.IndexOf("$$", i + 2, StringComparison.Ordinal)
                If e < 0 Then e = n - 2
                t = New Tok(TokKind.Str, sql.Substring(i, e + 2 - i))
                i = e + 2
            ElseIf c = "["c Then
                ' The name ends at the first ], so the doubled ]] that SQL Server reads as one ]
                ' inside a bracketed name is not handled here.
                Dim e = sql.IndexOf("]"c, i + 1)
                If e < 0 Then e = n
                t = QuotedName(sql.Substring(i + 1, e - i - 1))
                i = e + 1
            ElseIf c = """"c Then
                Dim e = sql.IndexOf(""""c, i + 1)
                If e < 0 Then e = n
                t = QuotedName(sql.Substring(i + 1, e - i - 1))
                i = e + 1
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s = i
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c)
                    i += 1
                End While
                t = New Tok(TokKind.Word, sql.Substring(s, i - s))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s = i
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i))
                        i += 1
                    End While
                End If
                t = New Tok(TokKind.Num, sql.Substring(s, i - s))
            ElseIf c = "@"c Then
                Dim s = i
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c)
                    i += 1
                End While
                t = New Tok(TokKind.Var, sql.Substring(s, i - s))
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "::" OrElse two = "||" OrElse two = "+=" OrElse two = "-=" Then
                    t = New Tok(TokKind.Punct, two)
                    i += 2
                Else
                    t = New Tok(TokKind.Punct, c.ToString())
                    i += 1
                End If
            End If
            t.SpaceBefore = space
            t.LineStart = nl
            space = False
            nl = False
            res.Add(t)
        End While
        Return res
    End Function

    ''' <summary>[name] or "name": a plain word when it is one, else a quoted PostgreSQL identifier keeping its spelling.</summary>
    Private Function QuotedName(name As String) As Tok
        If name.Length > 0 AndAlso (Char.IsLetter(name(0)) OrElse name(0) = "_"c) AndAlso name.All(Function(ch) Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then
            Return New Tok(TokKind.Word, name)
        End If
        Return New Tok(TokKind.QIdent, """" & name.Replace("""", """""") & """")
    End Function

    Public Function Join(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder
        For Each t In toks
            If sb.Length > 0 AndAlso t.SpaceBefore Then sb.Append(" "c)
            sb.Append(t.Text)
        Next
        Return sb.ToString()
    End Function

    ' ---------------------------------------------------------------- statements

    Private ReadOnly Starters As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "EXEC", "EXECUTE",
                                             "ALTER", "CREATE", "DROP", "TRUNCATE", "PRINT", "RETURN", "BEGIN", "END", "ELSE", "WITH", "COMMIT", "ROLLBACK"}

    Public Function Parse(toks As List(Of Tok)) As List(Of Stmt)
        ' dbo. and db.dbo. prefixes go; T-SQL LIKE ignores case under the usual collation.
        Dim clean As New List(Of Tok)
        For i = 0 To toks.Count - 1
            Dim t = toks(i)
            If t.Kind = TokKind.Word AndAlso t.U = "DBO" AndAlso i + 1 < toks.Count AndAlso toks(i + 1).Text = "." Then
                ' With a db.dbo. prefix, the database name and its dot are dropped too, so the
                ' name resolves in the connected database, where SQL Server would look in the
                ' named one.
                If clean.Count > 0 AndAlso clean(clean.Count - 1).Text = "." AndAlso clean.Count > 1 Then
                    clean.RemoveAt(clean.Count - 1) : clean.RemoveAt(clean.Count - 1)
                End If
                If i + 2 < toks.Count Then toks(i + 2).SpaceBefore = t.SpaceBefore
                i += 1
                Continue For
            End If
            ' Every LIKE becomes ILIKE, so the match ignores case even where a case-sensitive
            ' column collation would make SQL Server respect it.
            If t.Kind = TokKind.Word AndAlso t.U = "LIKE" Then t.Text = "ILIKE"
            clean.Add(t)
        Next
        Dim pos = 0
        Return ParseList(clean, pos, False)
    End Function

    Private Function ParseList(toks As List(Of Tok), ByRef pos As Integer, inBlock As Boolean) As List(Of Stmt)
        Dim res As New List(Of Stmt)
        While pos < toks.Count
            Dim t = toks(pos)
            ' An END with no open BEGIN block is skipped without error, where SQL Server rejects
            ' it as a syntax error.
            If t.Text = ";" Then pos += 1 : Continue While
            If t.Is_("END") Then
                pos += 1
                If inBlock Then Return res
                Continue While
            End If
            Dim s = ParseOne(toks, pos)
            If s IsNot Nothing Then res.Add(s)
        End While
        Return res
    End Function

    Private Function IsBeginBlock(toks As List(Of Tok), pos As Integer) As Boolean
        If Not toks(pos).Is_("BEGIN") Then Return False
        Return Not (pos + 1 < toks.Count AndAlso toks(pos + 1).Is_("TRAN", "TRANSACTION", "TRY", "CATCH"))
    End Function

    Private Function ParseOne(toks As List(Of Tok), ByRef pos As Integer) As Stmt
        Dim t = toks(pos)
        If IsBeginBlock(toks, pos) Then
            pos += 1
            Dim blk As New Stmt
            blk.Body = ParseList(toks, pos, True)
            Return blk
        End If
        If t.Is_("IF") Then
            Dim st As New Stmt With {.IsIf = True}
            pos += 1
            Dim depth = 0
            While pos < toks.Count
                Dim c = toks(pos)
                If depth = 0 AndAlso (IsBeginBlock(toks, pos) OrElse (c.Kind = TokKind.Word AndAlso Starters.Contains(c.U) AndAlso Not c.Is_("END", "ELSE"))) Then Exit While
                If c.Text = "(" Then depth += 1
                If c.Text = ")" Then depth -= 1
                st.Cond.Add(c)
                pos += 1
            End While
            If pos < toks.Count Then
                Dim b = ParseOne(toks, pos)
                If b IsNot Nothing Then st.Body.Add(b)
            End If
            While pos < toks.Count AndAlso toks(pos).Text = ";"
                pos += 1
            End While
            If pos < toks.Count AndAlso toks(pos).Is_("ELSE") Then
                pos += 1
                st.ElseBody = New List(Of Stmt)
                If pos < toks.Count Then
                    Dim b = ParseOne(toks, pos)
                    If b IsNot Nothing Then st.ElseBody.Add(b)
                End If
            End If
            Return st
        End If
        ' A stray ELSE outside an IF is likewise dropped silently instead of failing as it would
        ' in SQL Server.
        If t.Is_("ELSE") Then pos += 1 : Return Nothing
        Dim s As New Stmt
        Dim d = 0, caseDepth = 0
        Dim first = t.U
        Dim seenSelect = False, seenSet = False
        While pos < toks.Count
            Dim c = toks(pos)
            If s.Toks.Count > 0 AndAlso d = 0 Then
                If c.Text = ";" Then Exit While
                If c.Kind = TokKind.Word AndAlso caseDepth = 0 AndAlso Starters.Contains(c.U) AndAlso SplitsHere(s.Toks, c, first, seenSelect, seenSet) Then Exit While
            End If
            If c.Text = "(" Then d += 1
            If c.Text = ")" Then d -= 1
            If d = 0 AndAlso c.Is_("CASE") Then caseDepth += 1
            If d = 0 AndAlso c.Is_("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            If d = 0 AndAlso c.Is_("SELECT", "VALUES") Then seenSelect = True
            If d = 0 AndAlso c.Is_("SET") Then seenSet = True
            s.Toks.Add(c)
            pos += 1
        End While
        Return s
    End Function

    Private Function SplitsHere(cur As List(Of Tok), c As Tok, first As String, seenSelect As Boolean, seenSet As Boolean) As Boolean
        Dim prev = cur(cur.Count - 1)
        Select Case c.U
            Case "SELECT"
                If prev.Is_("UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "FOR", "(") Then Return False
                If (first = "INSERT" OrElse first = "WITH") AndAlso Not seenSelect Then Return False
                Return True
            Case "SET"
                If prev.Is_("DELETE", "UPDATE") Then Return False
                If first = "UPDATE" AndAlso Not seenSet Then Return False
                If first = "ALTER" Then Return False
                Return True
            Case "INSERT", "UPDATE", "DELETE"
                If prev.Is_("ON", "THEN", "AFTER", "FOR", ",", "OF", "INSTEAD") Then Return False
                Return True
            Case "ALTER", "DROP"
                Return first <> "ALTER"
            Case "WITH", "END", "ELSE"
                Return c.U <> "WITH"
            Case "IF"
                Return Not prev.Is_("TABLE", "VIEW", "FUNCTION", "PROCEDURE", "INDEX", "SCHEMA", "TYPE", "COLUMN", "CONSTRAINT", "TRIGGER")
            Case Else
                Return True
        End Select
    End Function
End Module
