Imports System.IO
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports MelriTo

Public Class MelriToTests

    <Fact>
    Public Sub IniDefaultsAreWrittenOnceAndReadBack()
        ' A GUID file name in the temp folder gives each run its own ini file, and Finally deletes
        ' it even when an assertion fails.
        Dim strPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".ini")
        Try
            ' The key calls that take a value write it only when the file lacks the key, as the
            ' second round below shows; the calls without a value only read.
            C_XML.IniXmlConfigOpen(strPath)
            C_XML.IniXmlConfigKey("wfpLanguage", "DE", strPath)
            C_XML.IniXmlConfigRibbonKey("RibbonStyle", "Office2013", strPath)
            ' A second start with other defaults keeps what the file holds.
            C_XML.IniXmlConfigOpen(strPath)
            C_XML.IniXmlConfigKey("wfpLanguage", "GB", strPath)
            C_XML.IniXmlConfigRibbonKey("RibbonStyle", "Office2007", strPath)

            Assert.Equal("DE", C_XML.IniXmlConfigKey("wfpLanguage", strPath))
            Assert.Equal("Office2013", C_XML.IniXmlConfigRibbonKey("RibbonStyle", strPath))
            ' The two sections are apart, and a missing key reads as "".
            Assert.Equal("", C_XML.IniXmlConfigKey("RibbonStyle", strPath))
            Assert.Equal("", C_XML.IniXmlConfigRibbonKey("ShowExpButton", strPath))
        Finally
            File.Delete(strPath)
        End Try
    End Sub

    <Fact>
    Public Sub OptionsAreReadAndWritten()
        TestDb.Open()
        ' Twelve hex characters of a GUID keep the keys unique, and the DELETE at the end removes
        ' every row starting with them.
        Dim strKey As String = "LIB1_" & Guid.NewGuid.ToString("N").Substring(0, 12)
        ' A key never written reads as empty text and as 0.
        Assert.Equal("", C_Optionen.GetText(strKey & "_T"))
        Assert.Equal(0, C_Optionen.GetNumber(strKey & "_N"))

        C_Optionen.SetText(strKey & "_T", "C:\Export")
        ' The second SetText replaces the first value, as the later read shows.
        C_Optionen.SetText(strKey & "_T", "C:\Export\SEPA")
        ' SetNumber takes a Boolean here and stores True as 1 and False as 0, as the reads below
        ' show.
        C_Optionen.SetNumber(strKey & "_N", True)
        C_Optionen.SetDouble(strKey & "_D", 19.5)

        Assert.Equal("C:\Export\SEPA", C_Optionen.GetText(strKey & "_T"))
        Assert.Equal(1, C_Optionen.GetNumber(strKey & "_N"))
        Assert.Equal(19.5, C_Optionen.GetDouble(strKey & "_D"))
        C_Optionen.SetNumber(strKey & "_N", False)
        Assert.Equal(0, C_Optionen.GetNumber(strKey & "_N"))
        ' The LIKE pattern strKey% matches the _T, _N and _D rows written above.
        WfpDAL.C_Data.ExecuteSQL("DELETE FROM OPTIONEN WHERE PROPERTY_NAME LIKE '" & strKey & "%'")
    End Sub

    <Fact>
    Public Sub FormLayoutIsSavedAndRestoredPerUser()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Directory.CreateDirectory(strDir)
        ' Written as the program writes it.
        C_SharedData.IniFilePath = strDir & "\SEPA_Beitrag_NG.ini"
        Try
            ' Layouts are kept per user: SaveFormDX writes Layout, then the user id, then the form
            ' name plus .json next to the ini file, here Layout\7\FrmLayout.json.
            C_SharedData.ID_User = 7
            ' LayoutForm sets grid through its ByRef parameter, so each Using block below works
            ' with the grid of its own new form.
            Dim grid As GridControl = Nothing
            Using f As Form = LayoutForm(grid)
                f.Location = New Point(30, 40)
                f.Size = New Size(420, 310)
                ' Position, size, the splitter of sc and a column width are moved away from
                ' LayoutForm's values, so a restore can be told apart from the defaults.
                CType(f.Controls("sc"), SplitContainer).SplitterDistance = 70
                CType(grid.MainView, GridView).Columns(1).Width = 155
                ' The form is disposed after saving, so the values checked next can only come from
                ' the file.
                C_Position.SaveFormDX(f, {grid})
            End Using
            Assert.True(File.Exists(Path.Combine(strDir, "Layout", "7", "FrmLayout.json")))

            Using f As Form = LayoutForm(grid)
                C_Position.LoadFormDX(f, grid)
                Assert.Equal(New Point(30, 40), f.Location)
                Assert.Equal(New Size(420, 310), f.Size)
                Assert.Equal(70, CType(f.Controls("sc"), SplitContainer).SplitterDistance)
                Assert.Equal(155, CType(grid.MainView, GridView).Columns(1).Width)
            End Using

            ' Another user has no layout yet and keeps the designer's.
            C_SharedData.ID_User = 8
            ' User 8 has no layout file, so LoadFormDX leaves the 300 by 200 size that LayoutForm
            ' sets.
            Using f As Form = LayoutForm(grid)
                C_Position.LoadFormDX(f, grid)
                Assert.Equal(New Size(300, 200), f.Size)
            End Using
        Finally
            ' IniFilePath is shared, so it is cleared before the folder it points into is deleted.
            C_SharedData.IniFilePath = ""
            Directory.Delete(strDir, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same form on each call: named FrmLayout, which is the layout file's name, 300 by
    ''' 200, with a filling SplitContainer sc holding a GridControl in its first panel, bound to a
    ''' table with the columns NUMMER and BETRAG.
    ''' </summary>
    Private Shared Function LayoutForm(ByRef grid As GridControl) As Form
        Dim f As New Form With {.Name = "FrmLayout", .Size = New Size(300, 200)}
        Dim sc As New SplitContainer With {.Name = "sc", .Dock = DockStyle.Fill}
        grid = New GridControl With {.Name = "gcJournal", .Dock = DockStyle.Fill}
        Dim view As New GridView
        grid.MainView = view
        Dim dt As New DataTable
        dt.Columns.Add("NUMMER")
        dt.Columns.Add("BETRAG")
        grid.DataSource = dt
        sc.Panel1.Controls.Add(grid)
        f.Controls.Add(sc)
        Return f
    End Function

End Class
