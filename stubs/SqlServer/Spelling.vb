' Stands in for Microsoft SQL Server, which cannot run here: PostgreSQL folds unquoted names to lower case,
' SQL Server keeps them as written. Result column names get back the spelling of the statement the client
' sent, else the spelling the catalog's db/*.sql files use.
Public Module Spelling
    Private _dir As String
    Private _stamp As String = ""
    Private _db As New Dictionary(Of String, String)
    Private ReadOnly _lock As New Object

    Public Sub SetDirectory(dir As String)
        _dir = dir
        Reload()
    End Sub

    ''' <summary>Reads the identifiers of db/*.sql again when a file changed.</summary>
    Public Sub Reload()
        If String.IsNullOrEmpty(_dir) OrElse Not IO.Directory.Exists(_dir) Then Return
        Dim files = IO.Directory.GetFiles(_dir, "*.sql").OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
        Dim stamp = String.Join("|", files.Select(Function(f) f & IO.File.GetLastWriteTimeUtc(f).Ticks))
        SyncLock _lock
            If stamp = _stamp Then Return
            Dim d As New Dictionary(Of String, String)
            For Each f In files
                For Each t In TSqlText.Tokenize(IO.File.ReadAllText(f).Replace("$$", " "))
                    If t.Kind <> TokKind.Word Then Continue For
                    Dim low = t.Text.ToLowerInvariant()
                    If low <> t.Text AndAlso Not d.ContainsKey(low) Then d(low) = t.Text
                Next
            Next
            _db = d
            _stamp = stamp
        End SyncLock
    End Sub

    Private ReadOnly _learned As New Dictionary(Of String, String)

    ''' <summary>CREATE/ALTER statements sent through the endpoint name columns too.</summary>
    Public Sub Learn(stmt As List(Of Tok))
        SyncLock _lock
            For Each t In stmt
                If t.Kind <> TokKind.Word Then Continue For
                Dim low = t.Text.ToLowerInvariant()
                If low <> t.Text Then _learned(low) = t.Text
            Next
        End SyncLock
    End Sub

    Public Function Spell(pgName As String, stmt As List(Of Tok)) As String
        If pgName = "?column?" Then Return ""
        If pgName <> pgName.ToLowerInvariant() Then Return pgName
        For Each t In stmt
            If t.Kind = TokKind.Word AndAlso t.Text.Length = pgName.Length AndAlso t.Text <> pgName AndAlso String.Equals(t.Text, pgName, StringComparison.OrdinalIgnoreCase) Then Return t.Text
        Next
        Dim s As String = Nothing
        SyncLock _lock
            If _db.TryGetValue(pgName, s) Then Return s
            If _learned.TryGetValue(pgName, s) Then Return s
        End SyncLock
        Return pgName
    End Function
End Module
