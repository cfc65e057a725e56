Imports System.IO
Imports LanreTo

Public Class DokFileTests

    ''' <summary>A document handler as the parts derive them: it keeps its files in PathDokInFilesystem.</summary>
    Private Class C_Dok_Beleg
        Inherits C_Dok_File

        ''' <summary>
        ''' The override does nothing because the test only stores files.
        ''' </summary>
        Public Overrides Sub ConvertFile(ByRef meform As Form)
        End Sub

        Public Function Store(name As String, data As Byte()) As Boolean
            ' AndAlso runs CheckPath first, which must make the folder exist before RestoreFile
            ' writes into it. A False there skips the write.
            Return CheckPath(PathDokInFilesystem) AndAlso RestoreFile(Path.Combine(PathDokInFilesystem, name), data)
        End Function
    End Class

    <Fact>
    Public Sub DocumentIsWrittenIntoItsNewFolder()
        TestDb.Open()
        ' A GUID-named folder keeps runs apart, and Finally removes it with its contents.
        Dim root = Path.Combine(Path.GetTempPath(), "lanreto-" & Guid.NewGuid.ToString("N"))
        Try
            ' The trailing backslash is dropped by the setter, as the next assertion shows.
            Dim dok As New C_Dok_Beleg With {.PathDokInFilesystem = Path.Combine(root, "Belege") & "\"}
            Assert.Equal(Path.Combine(root, "Belege"), dok.PathDokInFilesystem)
            ' Setting a path switches IsFileSystem on, while a fresh instance reports False.
            Assert.True(dok.IsFileSystem)
            Assert.Equal(4, dok.ColString.Count)

            Assert.True(dok.Store("R-2026-001.pdf", {1, 2, 3}))
            ' Storing the same name again overwrites the file: one file remains, holding the
            ' second bytes.
            Assert.True(dok.Store("R-2026-001.pdf", {4, 5}))

            Assert.Equal({"R-2026-001.pdf"}, Directory.GetFiles(Path.Combine(root, "Belege")).Select(AddressOf Path.GetFileName))
            Assert.Equal(New Byte() {4, 5}, File.ReadAllBytes(Path.Combine(root, "Belege", "R-2026-001.pdf")))
            Assert.False(New C_Dok_Beleg().IsFileSystem)
        Finally
            If Directory.Exists(root) Then Directory.Delete(root, True)
        End Try
    End Sub

End Class
