Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports WfpCommGlDx

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' C_GridDX's items set as ColumnEdit of a grid, as FrmMain/FrmEinstellungen do after binding.
''' </summary>
Public Class GridDXTests

    ''' <summary>
    ''' Row 0 has every value set; row 1 has a NULL ID_T_MWST and the fractional percent 7.5, so
    ''' each test sees a filled and an empty or fractional case.
    ''' </summary>
    Private Shared Function Journal() As DataTable
        Dim dt As New DataTable("M")
        dt.Columns.Add("LANG", GetType(String))
        dt.Columns.Add("ID_T_MWST", GetType(Integer))
        dt.Columns.Add("PROZENT", GetType(Decimal))
        dt.Columns.Add("ERSTELLUNGSDATUM", GetType(Date))
        dt.Rows.Add("Grundbeitrag", 2, 19D, New Date(2026, 3, 5, 14, 7, 0))
        dt.Rows.Add("Flächenbeitrag", DBNull.Value, 7.5D, New Date(2026, 3, 6, 9, 0, 0))
        Return dt
    End Function

    ''' <summary>
    ''' The view is assigned before the data source, and its columns come from the table, so tests
    ''' address them by field name without showing a form.
    ''' </summary>
    Private Shared Function Grid(dt As DataTable) As GridControl
        Dim gc As New GridControl With {.Dock = DockStyle.Fill}
        gc.MainView = New GridView
        gc.DataSource = dt
        Return gc
    End Function

    <Fact>
    Public Sub LookUpEditShowsTheSecondColumnForTheStoredId()
        ' ID is the key the journal stores and STEUERCODE the text expected in the cell: row 0
        ' stores 2 and shows V19, row 1 stores NULL and shows nothing.
        Dim mwst As New DataTable
        mwst.Columns.Add("ID", GetType(Integer))
        mwst.Columns.Add("STEUERCODE", GetType(String))
        mwst.Columns.Add("PROZENT", GetType(Decimal))
        mwst.Rows.Add(1, "V7", 7D)
        mwst.Rows.Add(2, "V19", 19D)
        Using gc = Grid(Journal())
            Dim view = CType(gc.MainView, GridView)
            view.Columns("ID_T_MWST").ColumnEdit = C_GridDX.FormatLookUpEdit(mwst)
            Assert.Equal("V19", view.GetRowCellDisplayText(0, "ID_T_MWST"))
            Assert.Equal("", view.GetRowCellDisplayText(1, "ID_T_MWST"))
        End Using
    End Sub

    <Fact>
    Public Sub DateTimeAndNumberColumnsShowTheirFormats()
        ' Display texts follow the thread culture, so it is set to de-DE and restored in Finally;
        ' with ##0.00, 19 becomes 19,00 and 7.5 becomes 7,50.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Using gc = Grid(Journal())
                Dim view = CType(gc.MainView, GridView)
                view.Columns("ERSTELLUNGSDATUM").ColumnEdit = C_GridDX.FormatColDateTime
                view.Columns("PROZENT").ColumnEdit = C_GridDX.FormatColNum("##0.00")
                ' The expected text has no seconds, so the date-time format must stop at minutes.
                Assert.Equal("05.03.2026 14:07", view.GetRowCellDisplayText(0, "ERSTELLUNGSDATUM"))
                Assert.Equal("19,00", view.GetRowCellDisplayText(0, "PROZENT"))
                Assert.Equal("7,50", view.GetRowCellDisplayText(1, "PROZENT"))
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CheckBoxForAnIntegerColumnChecksOnOne()
        ' The checked display text need only be non-empty; an integer 0 must display as empty, so
        ' only 1 counts as checked.
        Dim chk = C_GridDX.FormatColChc(GetType(Integer))
        Assert.NotEqual("", chk.GetDisplayText(1))
        Assert.Equal("", chk.GetDisplayText(0))
        Assert.NotEqual("", C_GridDX.FormatColChc(GetType(Boolean)).GetDisplayText(True))
    End Sub

    <Fact>
    Public Sub DisabledColumnCannotBeEditedWhileOthersCan()
        ' The form is shown so the grid and its inner controls get handles and lay out before
        ' their state is read.
        Using frm As New Form With {.Size = New Size(600, 300)}, gc = Grid(Journal())
            frm.Controls.Add(gc)
            frm.Show()
            Dim view = CType(gc.MainView, GridView)
            C_GridDX.ColumnDisabled(view.Columns("LANG"))
            ' The disabled state is read from the DataGridView inside the grid control, whose
            ' columns are named col_ plus the field name; DoEvents lets pending updates apply
            ' first.
            Dim dgv As DataGridView = gc.Controls.OfType(Of DataGridView)().First()
            Application.DoEvents()
            Assert.True(dgv.Columns("col_LANG").ReadOnly)
            Assert.False(dgv.Columns("col_PROZENT").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorCellColoursTheEmptyCell()
        Using frm As New Form With {.Size = New Size(600, 300)}, gc = Grid(Journal())
            frm.Controls.Add(gc)
            Dim view = CType(gc.MainView, GridView)
            AddHandler view.CustomDrawCell, Sub(s, e)
                                                ' Row 1's DBNull gives "" from ToString, so only
                                                ' that ID_T_MWST cell is passed to ErrorCell.
                                                If e.Column.FieldName = "ID_T_MWST" AndAlso view.GetRowCellValue(e.RowHandle, "ID_T_MWST").ToString = "" Then
                                                    C_GridDX.ErrorCell(e, ErrorType.Critical, "Pflichtfeld")
                                                End If
                                            End Sub
            frm.Show()
            ' About 200 ms of message pumping lets the form paint before its pixels are captured.
            For i = 1 To 10
                Application.DoEvents()
                Thread.Sleep(20)
            Next
            Using bmp As New Bitmap(gc.Width, gc.Height)
                Using g As Graphics = Graphics.FromImage(bmp)
                    ' CopyFromScreen reads real screen pixels, so the form has to be visible and
                    ' not covered by another window.
                    g.CopyFromScreen(gc.PointToScreen(Point.Empty), Point.Empty, gc.Size)
                End Using
                Dim marked As Boolean = False
                ' Sampling every second pixel in both directions, a quarter of them, is enough to
                ' hit a filled cell background.
                For x = 0 To bmp.Width - 1 Step 2
                    For y = 0 To bmp.Height - 1 Step 2
                        ' An exact ARGB match with MistyRose, the background ErrorCell is expected
                        ' to paint, marks the cell as coloured.
                        If bmp.GetPixel(x, y).ToArgb = Color.MistyRose.ToArgb Then marked = True
                    Next
                Next
                Assert.True(marked)
            End Using
        End Using
    End Sub

End Class
