' Stand-in for DevExpress XtraGrid (not served by any registry): grid views on a DataGridView. Row handle = index of
' the row in the bound DataView (no sorting or grouping, so the DataTable's row order), check-box multi-select,
' editing that writes to the DataTable, footer summaries, master-detail and the custom-draw events.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum ScrollVisibility
        Never = 0
        Always = 1
        Auto = 2
    End Enum

    Public Enum ShowButtonModeEnum
        [Default] = 0
        ShowAlways = 1
        ShowForFocusedRow = 2
        ShowForFocusedCell = 3
        ShowOnlyInEditor = 4
    End Enum

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer
        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle
            Me.FocusedRowHandle = focusedRowHandle
        End Sub
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
        Public Sub New(rowHandle As Integer, column As GridColumn, value As Object)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Value = value
        End Sub
    End Class

    Public Class CustomDrawEventArgs
        Inherits EventArgs
        Public ReadOnly Property Cache As GraphicsCache
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property Appearance As AppearanceObject
        Public Property Handled As Boolean
        Public ReadOnly Property Graphics As Graphics
            Get
                Return Cache.Graphics
            End Get
        End Property
        Public Sub New(cache As GraphicsCache, bounds As Rectangle, appearance As AppearanceObject)
            Me.Cache = cache
            Me.Bounds = bounds
            Me.Appearance = appearance
        End Sub
    End Class

    ''' <summary>Painting of one data cell; Cell is a GridCellInfo sharing Appearance with the arguments.</summary>
    Public Class RowCellCustomDrawEventArgs
        Inherits CustomDrawEventArgs
        Private ReadOnly _paint As DataGridViewCellPaintingEventArgs
        Private ReadOnly _shownText As String
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property CellValue As Object
        Public Property DisplayText As String
        Public ReadOnly Property Cell As Object
        Friend Sub New(cache As GraphicsCache, bounds As Rectangle, appearance As AppearanceObject, rowHandle As Integer,
                       column As GridColumn, cellValue As Object, displayText As String, cell As GridCellInfo,
                       paint As DataGridViewCellPaintingEventArgs)
            MyBase.New(cache, bounds, appearance)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.CellValue = cellValue
            Me.DisplayText = displayText
            _shownText = displayText
            Me.Cell = cell
            _paint = paint
        End Sub
        ''' <summary>Paints the cell the default way now, with the current appearance, and marks it handled.</summary>
        Public Sub DefaultDraw()
            If _paint Is Nothing Then Return
            ColumnView.ApplyAppearance(Appearance, _paint.CellStyle)
            If DisplayText = _shownText Then
                _paint.Paint(_paint.ClipBounds, DataGridViewPaintParts.All)
            Else
                ' A handler gave the cell another text: the cell without its content, then that text.
                _paint.Paint(_paint.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
                Dim selected = (_paint.State And DataGridViewElementStates.Selected) <> 0
                TextRenderer.DrawText(Graphics, DisplayText, _paint.CellStyle.Font, Rectangle.Inflate(Bounds, -2, 0),
                                      If(selected, _paint.CellStyle.SelectionForeColor, _paint.CellStyle.ForeColor),
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            End If
            Handled = True
        End Sub
    End Class

    ''' <summary>Hands the new cell value to a repository item's EditValueChanged handler (read as sender.EditValue).</summary>
    Friend Class CellEditorValue
        Public Property EditValue As Object
        Public Property Properties As RepositoryItem
        Public Sub New(value As Object, item As RepositoryItem)
            EditValue = value
            Properties = item
        End Sub
    End Class

    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String = ""
        Public Overridable Property GridControl As GridControl

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Overridable Function Focus() As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Gives Nothing for any view that does not override it, whereas in DevExpress GetViewInfo
        ''' returns the view's layout information object.
        ''' </summary>
        Public Overridable Function GetViewInfo() As BaseViewInfo
            Return Nothing
        End Function
    End Class

    ''' <summary>The data side of a grid view: columns, rows by handle, selection, editing, summaries.</summary>
    Public Class ColumnView
        Inherits BaseView

        Private _data As DataView
        Private _grid As DataGridView
        Private _footer As Panel
        Private _focused As Integer = XtraGrid.GridControl.InvalidRowHandle
        Private ReadOnly _selected As New HashSet(Of DataRow)
        Private _syncing As Boolean
        Private _selCol As DataGridViewCheckBoxColumn
        Private _detailCol As DataGridViewButtonColumn

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            OptionsBehavior.Owner = Me
            OptionsSelection.Owner = Me
            OptionsView.Owner = Me
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsView As New GridOptionsView
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
        Public ReadOnly Property OptionsFilter As New GridOptionsFilter
        Public ReadOnly Property OptionsFind As New GridOptionsFind
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu
        Public ReadOnly Property OptionsNavigation As New GridOptionsNavigation
        Public ReadOnly Property OptionsDetail As New GridOptionsDetail
        ''' <summary>
        ''' HorzScrollVisibility and FindFilterText are only stored here. In DevExpress,
        ''' FindFilterText filters the rows to those that match the find text, but here every row
        ''' stays visible.
        ''' </summary>
        Public Property HorzScrollVisibility As ScrollVisibility = ScrollVisibility.Auto
        Public Property FindFilterText As String = ""

        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event CellValueChanged As EventHandler(Of CellValueChangedEventArgs)
        Public Event ShowingEditor As CancelEventHandler
        Public Event CustomDrawCell As EventHandler(Of RowCellCustomDrawEventArgs)
        Public Event CustomDrawColumnHeader As EventHandler(Of ColumnHeaderCustomDrawEventArgs)
        Public Event RowClick As EventHandler(Of RowClickEventArgs)
        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MasterRowEmpty As EventHandler(Of MasterRowEmptyEventArgs)
        Public Event MasterRowGetChildList As EventHandler(Of MasterRowGetChildListEventArgs)

        ' ---- data and rows ----

        Public ReadOnly Property RowCount As Integer
            Get
                Return If(_data Is Nothing, 0, _data.Count)
            End Get
        End Property

        Public ReadOnly Property DataRowCount As Integer
            Get
                Return RowCount
            End Get
        End Property

        Public Function IsDataRow(rowHandle As Integer) As Boolean
            Return rowHandle >= 0 AndAlso rowHandle < RowCount
        End Function

        Public Function GetDataRow(rowHandle As Integer) As DataRow
            Return If(IsDataRow(rowHandle), _data(rowHandle).Row, Nothing)
        End Function

        Friend Function GetFieldType(fieldName As String) As Type
            If _data Is Nothing OrElse Not _data.Table.Columns.Contains(fieldName) Then Return GetType(Object)
            Return _data.Table.Columns(fieldName).DataType
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, fieldName As String) As Object
            Dim row = GetDataRow(rowHandle)
            If row Is Nothing OrElse fieldName Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return Nothing
            Return row(fieldName)
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, column As GridColumn) As Object
            If column Is Nothing Then Return Nothing
            Return GetRowCellValue(rowHandle, column.FieldName)
        End Function

        Public Function GetFocusedRowCellValue(fieldName As String) As Object
            Return GetRowCellValue(_focused, fieldName)
        End Function

        Public Function GetRowCellDisplayText(rowHandle As Integer, fieldName As String) As String
            Return FormatCell(Columns(fieldName), GetRowCellValue(rowHandle, fieldName))
        End Function

        Public Function GetRowCellDisplayText(rowHandle As Integer, column As GridColumn) As String
            If column Is Nothing Then Return ""
            Return GetRowCellDisplayText(rowHandle, column.FieldName)
        End Function

        ''' <summary>Writes into the bound row; a field the data source lacks is ignored.</summary>
        Public Sub SetRowCellValue(rowHandle As Integer, fieldName As String, value As Object)
            Dim row = GetDataRow(rowHandle)
            If row Is Nothing OrElse fieldName Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return
            row(fieldName) = If(value, DBNull.Value)
            RaiseEvent CellValueChanged(Me, New CellValueChangedEventArgs(rowHandle, Columns(fieldName), value))
            _footer?.Invalidate()
        End Sub

        Public Sub SetFocusedRowCellValue(fieldName As String, value As Object)
            SetRowCellValue(_focused, fieldName, value)
        End Sub

        ''' <summary>First row from startRowHandle on whose display text in the column equals text; else InvalidRowHandle.</summary>
        Public Function LocateByDisplayText(startRowHandle As Integer, column As GridColumn, text As String) As Integer
            If column Is Nothing Then Return XtraGrid.GridControl.InvalidRowHandle
            For h = Math.Max(0, startRowHandle) To RowCount - 1
                If GetRowCellDisplayText(h, column.FieldName) = text Then Return h
            Next
            Return XtraGrid.GridControl.InvalidRowHandle
        End Function

        ' ---- focus ----

        Public Property FocusedRowHandle As Integer
            Get
                Return _focused
            End Get
            Set(value As Integer)
                If IsDataRow(value) OrElse value = XtraGrid.GridControl.InvalidRowHandle Then ChangeFocus(value, True)
            End Set
        End Property

        Private Sub ChangeFocus(handle As Integer, syncGrid As Boolean)
            Dim prev = _focused
            _focused = handle
            If syncGrid Then SyncCurrentCell()
            If prev <> handle Then RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(prev, handle))
        End Sub

        Private Sub SyncCurrentCell()
            If _grid Is Nothing OrElse Not IsDataRow(_focused) OrElse _focused >= _grid.Rows.Count Then Return
            If _grid.CurrentCell IsNot Nothing AndAlso _grid.CurrentCell.RowIndex = _focused Then
                If Not _grid.MultiSelect AndAlso Not _grid.Rows(_focused).Selected Then _grid.Rows(_focused).Selected = True
                Return
            End If
            ' The first shown column in display order (Mono's GetFirstColumn may give a hidden one).
            Dim dc = _grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault()
            If dc Is Nothing Then Return
            _syncing = True
            Try
                _grid.CurrentCell = _grid(dc.Index, _focused)
            Catch ex As Exception
            Finally
                _syncing = False
            End Try
        End Sub

        Public Overrides Function Focus() As Boolean
            If _grid Is Nothing Then Return False
            Return _grid.Focus()
        End Function

        ' ---- selection ----

        Private ReadOnly Property CheckBoxSelect As Boolean
            Get
                Return OptionsSelection.MultiSelect AndAlso OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
            End Get
        End Property

        ''' <summary>Selected row handles in row order; without MultiSelect the focused row.</summary>
        Public Function GetSelectedRows() As Integer()
            If Not OptionsSelection.MultiSelect Then
                Return If(IsDataRow(_focused), New Integer() {_focused}, New Integer() {})
            End If
            Dim result As New List(Of Integer)
            For h = 0 To RowCount - 1
                If _selected.Contains(_data(h).Row) Then result.Add(h)
            Next
            Return result.ToArray()
        End Function

        Public ReadOnly Property SelectedRowsCount As Integer
            Get
                Return GetSelectedRows().Length
            End Get
        End Property

        Public Function IsRowSelected(rowHandle As Integer) As Boolean
            If Not OptionsSelection.MultiSelect Then Return IsDataRow(rowHandle) AndAlso rowHandle = _focused
            Return IsDataRow(rowHandle) AndAlso _selected.Contains(_data(rowHandle).Row)
        End Function

        Public Sub SelectRow(rowHandle As Integer)
            If Not IsDataRow(rowHandle) Then Return
            If Not OptionsSelection.MultiSelect Then
                FocusedRowHandle = rowHandle
                Return
            End If
            _selected.Add(_data(rowHandle).Row)
            ShowSelection(rowHandle)
        End Sub

        Public Sub UnselectRow(rowHandle As Integer)
            If Not IsDataRow(rowHandle) Then Return
            _selected.Remove(_data(rowHandle).Row)
            ShowSelection(rowHandle)
        End Sub

        Public Sub InvertRowSelection(rowHandle As Integer)
            If IsRowSelected(rowHandle) Then UnselectRow(rowHandle) Else SelectRow(rowHandle)
        End Sub

        Public Sub SelectAll()
            If Not OptionsSelection.MultiSelect Then Return
            For h = 0 To RowCount - 1
                _selected.Add(_data(h).Row)
            Next
            ShowSelection()
        End Sub

        Public Sub ClearSelection()
            _selected.Clear()
            ShowSelection()
        End Sub

        ''' <summary>Shows the selection in the check column (or as selected grid rows); all rows or one.</summary>
        Private Sub ShowSelection(Optional rowHandle As Integer = -1)
            If _grid Is Nothing OrElse _data Is Nothing Then Return
            _syncing = True
            Try
                Dim first = If(rowHandle >= 0, rowHandle, 0)
                Dim last = Math.Min(If(rowHandle >= 0, rowHandle, Integer.MaxValue - 1), Math.Min(_grid.Rows.Count, RowCount) - 1)
                For i = first To last
                    Dim r = _grid.Rows(i)
                    Dim sel = _selected.Contains(_data(i).Row)
                    If _selCol IsNot Nothing Then
                        If Not Equals(r.Cells(_selCol.Index).Value, sel) Then r.Cells(_selCol.Index).Value = sel
                    ElseIf OptionsSelection.MultiSelect AndAlso r.Selected <> sel Then
                        r.Selected = sel
                    End If
                Next
            Finally
                _syncing = False
            End Try
        End Sub

        ' ---- editing ----

        Private Function CanEdit(col As GridColumn) As Boolean
            Return OptionsBehavior.Editable AndAlso Not OptionsBehavior.ReadOnly AndAlso col.OptionsColumn.AllowEdit AndAlso Not col.OptionsColumn.ReadOnly
        End Function

        Public Sub CloseEditor()
            If _grid IsNot Nothing AndAlso _grid.IsCurrentCellInEditMode Then
                Try
                    _grid.EndEdit()
                Catch ex As Exception
                End Try
            End If
            CommitRows()
        End Sub

        ''' <summary>
        ''' Always returns True after closing the editor. In DevExpress, UpdateCurrentRow returns
        ''' False when the row fails validation and is not saved.
        ''' </summary>
        Public Function UpdateCurrentRow() As Boolean
            CloseEditor()
            Return True
        End Function

        ''' <summary>Ends the pending edit of every row, so the values are the DataTable's current ones.</summary>
        Private Sub CommitRows()
            If _data Is Nothing Then Return
            For h = 0 To RowCount - 1
                Dim drv = _data(h)
                If drv.IsEdit Then drv.EndEdit()
            Next
        End Sub

        ''' <summary>Appends an empty row to the data source and focuses it.</summary>
        Public Sub AddNewRow()
            If _data Is Nothing Then Return
            CloseEditor()
            Dim row = _data.Table.NewRow()
            _data.Table.Rows.Add(row)
            For h = RowCount - 1 To 0 Step -1
                If _data(h).Row Is row Then
                    ChangeFocus(h, True)
                    Exit For
                End If
            Next
        End Sub

        Public Sub DeleteRow(rowHandle As Integer)
            If Not IsDataRow(rowHandle) Then Return
            CloseEditor()
            _selected.Remove(_data(rowHandle).Row)
            _data(rowHandle).Delete()
            If Not IsDataRow(_focused) Then ChangeFocus(If(RowCount > 0, RowCount - 1, XtraGrid.GridControl.InvalidRowHandle), True)
        End Sub

        ' ---- layout ----

        Public Sub ClearGrouping()
            ' The stand-in never groups rows.
        End Sub

        ''' <summary>
        ''' This body is empty, whereas in DevExpress ClearSorting removes the sort order from every
        ''' column.
        ''' </summary>
        Public Sub ClearSorting()
            ' The stand-in never sorts rows (row handle = data row index).
        End Sub

        ''' <summary>
        ''' This body is empty, whereas in DevExpress ClearColumnsFilter removes every column's
        ''' filter condition.
        ''' </summary>
        Public Sub ClearColumnsFilter()
            ' The stand-in never filters rows.
        End Sub

        Public ReadOnly Property VisibleColumns As List(Of GridColumn)
            Get
                Return Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
            End Get
        End Property

        Public Sub BestFitColumns()
            For Each c In Columns
                If c.Visible Then BestFitColumn(c)
            Next
        End Sub

        Friend Sub BestFitColumn(col As GridColumn)
            Dim dc = FindGridColumn(col)
            If dc Is Nothing Then Return
            Dim w = TextRenderer.MeasureText(col.GetCaption(), _grid.ColumnHeadersDefaultCellStyle.Font).Width + 12
            For h = 0 To RowCount - 1
                w = Math.Max(w, TextRenderer.MeasureText(FormatCell(col, GetRowCellValue(h, col.FieldName)), _grid.Font).Width + 8)
            Next
            col.SetWidthSilently(w)
            ApplyColumn(col, dc)
        End Sub

        ' ---- summaries ----

        Friend Function ComputeSummary(col As GridColumn, type As DevExpress.Data.SummaryItemType) As Object
            Dim values As New List(Of Object)
            For h = 0 To RowCount - 1
                Dim v = GetRowCellValue(h, col.FieldName)
                If v IsNot Nothing AndAlso Not TypeOf v Is DBNull Then values.Add(v)
            Next
            Select Case type
                Case DevExpress.Data.SummaryItemType.Count
                    Return RowCount
                Case DevExpress.Data.SummaryItemType.Sum, DevExpress.Data.SummaryItemType.Average
                    Dim sum As Decimal = 0
                    Dim n = 0
                    For Each v In values
                        Dim d As Decimal
                        If TypeOf v Is IConvertible AndAlso Decimal.TryParse(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then
                            sum += d
                            n += 1
                        End If
                    Next
                    If type = DevExpress.Data.SummaryItemType.Sum Then Return sum
                    Return If(n = 0, CObj(Nothing), sum / n)
                Case DevExpress.Data.SummaryItemType.Min, DevExpress.Data.SummaryItemType.Max
                    Dim best As Object = Nothing
                    For Each v In values
                        If best Is Nothing Then
                            best = v
                        Else
                            Dim c = Comparer.Default.Compare(v, best)
                            If (type = DevExpress.Data.SummaryItemType.Min AndAlso c < 0) OrElse (type = DevExpress.Data.SummaryItemType.Max AndAlso c > 0) Then best = v
                        End If
                    Next
                    Return best
            End Select
            Return Nothing
        End Function

        Private Sub OnFooterPaint(sender As Object, e As PaintEventArgs)
            If _grid Is Nothing Then Return
            For Each dc As DataGridViewColumn In _grid.Columns
                Dim col = TryCast(dc.Tag, GridColumn)
                If col Is Nothing OrElse Not dc.Visible OrElse col.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.None Then Continue For
                Dim r = _grid.GetColumnDisplayRectangle(dc.Index, False)
                If r.Width <= 0 Then Continue For
                Dim text = col.SummaryItem.GetDisplayText(ComputeSummary(col, col.SummaryItem.SummaryType))
                ' Right-aligned under the column; a text wider than the column reaches further left.
                Dim w = Math.Max(r.Width, TextRenderer.MeasureText(text, _footer.Font).Width + 4)
                TextRenderer.DrawText(e.Graphics, text, _footer.Font, New Rectangle(r.Right + _grid.Left - w, 0, w, _footer.Height), _footer.ForeColor,
                                      TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
            Next
        End Sub

        ' ---- hit tests and view info ----

        ''' <summary>Offset of the hosting DataGridView inside the GridControl.</summary>
        Private Function GridOffset() As Point
            Dim p As New Point(0, 0)
            Dim c As Control = _grid
            While c IsNot Nothing AndAlso c IsNot GridControl
                p.Offset(c.Left, c.Top)
                c = c.Parent
            End While
            Return p
        End Function

        ''' <summary>What lies at a point given in GridControl client coordinates.</summary>
        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim info As New GridHitInfo With {.HitPoint = pt}
            If _grid Is Nothing Then Return info
            Dim o = GridOffset()
            Dim ht = _grid.HitTest(pt.X - o.X, pt.Y - o.Y)
            If ht.ColumnIndex >= 0 Then info.Column = TryCast(_grid.Columns(ht.ColumnIndex).Tag, GridColumn)
            If ht.RowIndex >= 0 Then info.RowHandle = ht.RowIndex
            Select Case ht.Type
                Case DataGridViewHitTestType.ColumnHeader
                    info.HitTest = GridHitTest.Column
                Case DataGridViewHitTestType.Cell
                    info.HitTest = GridHitTest.RowCell
                Case DataGridViewHitTestType.RowHeader
                    info.HitTest = GridHitTest.RowIndicator
                ' Only headers, cells and row indicators are recognised, so the footer, group
                ' panel and other areas all give None. DevExpress reports each of those areas
                ' separately, including GridHitTest.Footer.
                Case Else
                    info.HitTest = GridHitTest.None
            End Select
            Return info
        End Function

        Public Overrides Function GetViewInfo() As BaseViewInfo
            Return New GridViewInfo(Me)
        End Function

        Friend Function HeaderBounds(col As GridColumn) As Rectangle
            Dim dc = FindGridColumn(col)
            If dc Is Nothing OrElse Not dc.Visible Then Return Rectangle.Empty
            Dim r = _grid.GetCellDisplayRectangle(dc.Index, -1, False)
            Dim o = GridOffset()
            r.Offset(o)
            Return r
        End Function

        ' ---- binding to the DataGridView ----

        Friend Shared Function ResolveSource(source As Object) As DataView
            If TypeOf source Is DataView Then Return DirectCast(source, DataView)
            If TypeOf source Is DataTable Then Return DirectCast(source, DataTable).DefaultView
            Return Nothing
        End Function

        ''' <summary>Binds the view: one column per data column in column order (kept when the fields are the same).</summary>
        Friend Sub SetDataSource(data As DataView)
            If _data IsNot Nothing Then RemoveHandler _data.ListChanged, AddressOf OnListChanged
            _data = data
            _selected.Clear()
            If data Is Nothing Then
                Columns.ClearInternal()
            ElseIf Not Columns.MatchesTable(data.Table) Then
                Columns.ClearInternal()
                CreateColumns(data.Table)
            End If
            If data IsNot Nothing Then AddHandler data.ListChanged, AddressOf OnListChanged
            RebuildGrid()
            ChangeFocus(If(RowCount > 0, 0, XtraGrid.GridControl.InvalidRowHandle), True)
        End Sub

        Private Sub CreateColumns(table As DataTable)
            For Each dc As DataColumn In table.Columns
                Columns.AddInternal(New GridColumn With {.FieldName = dc.ColumnName, .Caption = dc.ColumnName, .Name = "col" & dc.ColumnName})
            Next
        End Sub

        Friend Sub Attach(grid As DataGridView, footer As Panel)
            If _grid Is grid Then Return
            Detach()
            _grid = grid
            _footer = footer
            AddHandler _grid.CurrentCellChanged, AddressOf OnCurrentCellChanged
            AddHandler _grid.CellMouseClick, AddressOf OnCellMouseClick
            AddHandler _grid.CellBeginEdit, AddressOf OnCellBeginEdit
            AddHandler _grid.CurrentCellDirtyStateChanged, AddressOf OnDirtyStateChanged
            AddHandler _grid.CellValueChanged, AddressOf OnCellValueChanged
            AddHandler _grid.CellFormatting, AddressOf OnCellFormatting
            AddHandler _grid.CellPainting, AddressOf OnCellPainting
            AddHandler _grid.DataError, AddressOf OnDataError
            AddHandler _grid.DataBindingComplete, AddressOf OnBindingComplete
            AddHandler _grid.SelectionChanged, AddressOf OnGridSelectionChanged
            AddHandler _grid.MouseDown, AddressOf OnGridMouseDown
            AddHandler _grid.Click, AddressOf OnGridClick
            AddHandler _grid.DoubleClick, AddressOf OnGridDoubleClick
            AddHandler _grid.Scroll, AddressOf OnGridLayout
            AddHandler _grid.ColumnWidthChanged, AddressOf OnGridLayout
            If _footer IsNot Nothing Then AddHandler _footer.Paint, AddressOf OnFooterPaint
            RebuildGrid()
        End Sub

        Friend Sub Detach()
            If _grid Is Nothing Then Return
            RemoveHandler _grid.CurrentCellChanged, AddressOf OnCurrentCellChanged
            RemoveHandler _grid.CellMouseClick, AddressOf OnCellMouseClick
            RemoveHandler _grid.CellBeginEdit, AddressOf OnCellBeginEdit
            RemoveHandler _grid.CurrentCellDirtyStateChanged, AddressOf OnDirtyStateChanged
            RemoveHandler _grid.CellValueChanged, AddressOf OnCellValueChanged
            RemoveHandler _grid.CellFormatting, AddressOf OnCellFormatting
            RemoveHandler _grid.CellPainting, AddressOf OnCellPainting
            RemoveHandler _grid.DataError, AddressOf OnDataError
            RemoveHandler _grid.DataBindingComplete, AddressOf OnBindingComplete
            RemoveHandler _grid.SelectionChanged, AddressOf OnGridSelectionChanged
            RemoveHandler _grid.MouseDown, AddressOf OnGridMouseDown
            RemoveHandler _grid.Click, AddressOf OnGridClick
            RemoveHandler _grid.DoubleClick, AddressOf OnGridDoubleClick
            RemoveHandler _grid.Scroll, AddressOf OnGridLayout
            RemoveHandler _grid.ColumnWidthChanged, AddressOf OnGridLayout
            If _footer IsNot Nothing Then
                RemoveHandler _footer.Paint, AddressOf OnFooterPaint
                _footer.Visible = False
            End If
            _syncing = True
            Try
                _grid.DataSource = Nothing
                _grid.Columns.Clear()
            Finally
                _syncing = False
            End Try
            _grid = Nothing
            _footer = Nothing
        End Sub

        Private ReadOnly Property HasDetail As Boolean
            Get
                Return MasterRowGetChildListEvent IsNot Nothing
            End Get
        End Property

        Private Sub RebuildGrid()
            If _grid Is Nothing Then Return
            _syncing = True
            Try
                _grid.DataSource = Nothing
                _grid.Columns.Clear()
                _selCol = Nothing
                _detailCol = Nothing
                If CheckBoxSelect Then
                    _selCol = New DataGridViewCheckBoxColumn With {.Name = "__Auswahl", .HeaderText = "", .Width = 26, .ReadOnly = True, .AutoSizeMode = DataGridViewAutoSizeColumnMode.None,
                        .SortMode = DataGridViewColumnSortMode.NotSortable, .Resizable = DataGridViewTriState.False}
                    _grid.Columns.Add(_selCol)
                End If
                If HasDetail Then
                    _detailCol = New DataGridViewButtonColumn With {.Name = "__Detail", .HeaderText = "", .Text = "+", .UseColumnTextForButtonValue = True,
                        .Width = 24, .AutoSizeMode = DataGridViewAutoSizeColumnMode.None, .SortMode = DataGridViewColumnSortMode.NotSortable, .Resizable = DataGridViewTriState.False}
                    _grid.Columns.Add(_detailCol)
                End If
                For Each col In Columns
                    _grid.Columns.Add(CreateGridColumn(col))
                Next
                ApplyViewOptions()
                _grid.DataSource = _data
            Finally
                _syncing = False
            End Try
            ShowSelection()
            SyncCurrentCell()
        End Sub

        Private Function FindGridColumn(col As GridColumn) As DataGridViewColumn
            If _grid Is Nothing OrElse col Is Nothing Then Return Nothing
            For Each dc As DataGridViewColumn In _grid.Columns
                If dc.Tag Is col Then Return dc
            Next
            Return Nothing
        End Function

        ''' <summary>The DataGridView column for a grid column: check box, combo box, button or text, from ColumnEdit and type.</summary>
        Private Function CreateGridColumn(col As GridColumn) As DataGridViewColumn
            Dim item = col.ColumnEdit
            Dim type = GetFieldType(col.FieldName)
            Dim dc As DataGridViewColumn
            If TypeOf item Is RepositoryItemCheckEdit OrElse (item Is Nothing AndAlso type Is GetType(Boolean)) Then
                Dim cc As New DataGridViewCheckBoxColumn
                If type IsNot GetType(Boolean) AndAlso type IsNot GetType(Object) AndAlso type IsNot GetType(String) Then
                    Try
                        cc.TrueValue = Convert.ChangeType(1, type)
                        cc.FalseValue = Convert.ChangeType(0, type)
                    Catch ex As Exception
                    End Try
                End If
                dc = cc
            ElseIf TypeOf item Is RepositoryItemButtonEdit AndAlso Not HasListPopup(col) Then
                dc = New DataGridViewButtonColumn With {.Text = ButtonText(item), .UseColumnTextForButtonValue = True}
            Else
                dc = New DataGridViewTextBoxColumn
            End If
            dc.DataPropertyName = col.FieldName
            dc.Name = "col_" & col.FieldName
            dc.Tag = col
            ' Clicking a header never sorts here. In DevExpress, a header click sorts by that
            ' column unless sorting is switched off.
            dc.SortMode = DataGridViewColumnSortMode.NotSortable
            ApplyColumn(col, dc)
            Return dc
        End Function

        Private Shared Function ButtonText(item As Object) As String
            Dim kind = ""
            Try
                kind = item.Buttons(0).Kind.ToString()
            Catch ex As Exception
            End Try
            Select Case kind
                Case "Delete", "Close"
                    Return "X"
                Case "Plus"
                    Return "+"
                Case "Minus"
                    Return "-"
                Case "Right"
                    Return ">"
                Case "Left"
                    Return "<"
                Case "Up"
                    Return "^"
                Case "Down", "Combo", "DropDown"
                    Return "v"
            End Select
            Return "..."
        End Function

        Private Sub ApplyColumn(col As GridColumn, dc As DataGridViewColumn)
            dc.HeaderText = col.GetCaption()
            dc.Visible = col.Visible
            If OptionsView.ColumnAutoWidth Then
                dc.FillWeight = Math.Max(col.Width, 5)
            ElseIf col.Width > 0 Then
                dc.Width = Math.Max(col.Width, 5)
            End If
            dc.ReadOnly = Not CanEdit(col) OrElse HasListPopup(col)
            dc.Resizable = If(col.OptionsColumn.AllowSize, DataGridViewTriState.True, DataGridViewTriState.False)
        End Sub

        Private Sub ApplyDisplayOrder()
            If _grid Is Nothing Then Return
            Dim fixedCols = If(_selCol Is Nothing, 0, 1) + If(_detailCol Is Nothing, 0, 1)
            Dim i = fixedCols
            For Each col In Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ThenBy(Function(c) Columns.IndexOf(c))
                Dim dc = FindGridColumn(col)
                If dc IsNot Nothing Then
                    dc.DisplayIndex = i
                    i += 1
                End If
            Next
        End Sub

        Friend Sub OnColumnChanged(col As GridColumn, structural As Boolean)
            Dim dc = FindGridColumn(col)
            If dc Is Nothing Then Return
            If structural Then
                Dim idx = dc.Index
                _syncing = True
                Try
                    _grid.Columns.RemoveAt(idx)
                    _grid.Columns.Insert(idx, CreateGridColumn(col))
                Finally
                    _syncing = False
                End Try
            Else
                ApplyColumn(col, dc)
            End If
            ApplyDisplayOrder()
            _footer?.Invalidate()
        End Sub

        Friend Sub OnOptionsChanged()
            ApplyViewOptions()
        End Sub

        Private Sub ApplyViewOptions()
            If _grid Is Nothing Then Return
            If (_selCol IsNot Nothing) <> CheckBoxSelect Then
                RebuildGrid()
                Return
            End If
            Dim sizeMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            If _grid.AutoSizeColumnsMode <> sizeMode Then _grid.AutoSizeColumnsMode = sizeMode
            _grid.MultiSelect = OptionsSelection.MultiSelect AndAlso Not CheckBoxSelect
            For Each dc As DataGridViewColumn In _grid.Columns
                Dim col = TryCast(dc.Tag, GridColumn)
                If col IsNot Nothing Then ApplyColumn(col, dc)
            Next
            ApplyDisplayOrder()
            If _footer IsNot Nothing Then
                _footer.Visible = OptionsView.ShowFooter
                _footer.Invalidate()
            End If
        End Sub

        Friend Shared Sub ApplyAppearance(app As AppearanceObject, style As DataGridViewCellStyle)
            If Not app.BackColor.IsEmpty Then style.BackColor = app.BackColor
            If Not app.ForeColor.IsEmpty Then style.ForeColor = app.ForeColor
            If app.Font IsNot Nothing Then style.Font = app.Font
        End Sub

        ''' <summary>The text a cell shows: by the column's DisplayFormat, else by its editor (format, mask, lookup text).</summary>
        Friend Shared Function FormatCell(col As GridColumn, value As Object) As String
            If col IsNot Nothing AndAlso col.DisplayFormat.FormatString <> "" Then Return col.DisplayFormat.GetDisplayText(value)
            If col IsNot Nothing AndAlso col.ColumnEdit IsNot Nothing AndAlso TypeOf col.ColumnEdit IsNot RepositoryItemCheckEdit Then
                Return col.ColumnEdit.GetDisplayText(value)
            End If
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Return Convert.ToString(value)
        End Function

        ' ---- DataGridView events ----

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            If RowCount = 0 Then
                If _focused <> XtraGrid.GridControl.InvalidRowHandle Then ChangeFocus(XtraGrid.GridControl.InvalidRowHandle, False)
            ElseIf Not IsDataRow(_focused) Then
                ChangeFocus(RowCount - 1, True)
            End If
            ' The grid takes the change after this handler; show the focused row again once it has.
            If e.ListChangedType <> ListChangedType.ItemChanged AndAlso _grid IsNot Nothing AndAlso _grid.IsHandleCreated Then
                _grid.BeginInvoke(New Action(AddressOf SyncCurrentCell))
            End If
            _footer?.Invalidate()
        End Sub

        Private Sub OnBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs)
            ShowSelection()
            SyncCurrentCell()
        End Sub

        Private Sub OnCurrentCellChanged(sender As Object, e As EventArgs)
            If _syncing OrElse _grid.CurrentCell Is Nothing Then Return
            Dim h = _grid.CurrentCell.RowIndex
            If IsDataRow(h) AndAlso h <> _focused Then ChangeFocus(h, False)
        End Sub

        Private Sub OnCellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.ColumnIndex < 0 OrElse e.Button <> MouseButtons.Left Then Return
            Dim dc = _grid.Columns(e.ColumnIndex)
            If dc Is _selCol Then
                If e.RowIndex >= 0 Then
                    InvertRowSelection(e.RowIndex)
                ElseIf SelectedRowsCount = RowCount Then
                    ClearSelection()
                Else
                    SelectAll()
                End If
                Return
            End If
            If e.RowIndex < 0 Then Return
            RaiseEvent RowClick(Me, New RowClickEventArgs(New MouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta), e.RowIndex))
            ' Button actions run after the grid has finished its own click handling: they may delete the row
            ' (Mono's DataGridView still reads the clicked cell after this event).
            Dim rowHandle = e.RowIndex
            If dc Is _detailCol Then
                _grid.BeginInvoke(New Action(Sub() ShowDetail(rowHandle)))
                Return
            End If
            Dim col = TryCast(dc.Tag, GridColumn)
            If col Is Nothing Then Return
            If TypeOf dc Is DataGridViewButtonColumn Then
                Dim be = TryCast(col.ColumnEdit, RepositoryItemButtonEdit)
                If be IsNot Nothing AndAlso CanEdit(col) AndAlso be.Buttons.Count > 0 Then
                    Dim editorValue As New CellEditorValue(GetRowCellValue(rowHandle, col.FieldName), be)
                    _grid.BeginInvoke(New Action(Sub() be.RaiseButtonClick(editorValue, New ButtonPressedEventArgs(be.Buttons(0)))))
                End If
            ElseIf HasListPopup(col) Then
                If CanEdit(col) Then ShowListPopup(rowHandle, col, dc)
            ElseIf TypeOf dc Is DataGridViewCheckBoxColumn Then
                If Not dc.ReadOnly Then _grid.BeginInvoke(New Action(AddressOf CommitCheckBox))
            ElseIf Not dc.ReadOnly AndAlso Not _grid.IsCurrentCellInEditMode Then
                _grid.BeginEdit(True)
            End If
        End Sub

        Private Sub ShowDetail(rowHandle As Integer)
            Dim ea As New MasterRowEmptyEventArgs(rowHandle, 0)
            RaiseEvent MasterRowEmpty(Me, ea)
            If ea.IsEmpty AndAlso Not OptionsDetail.AllowExpandEmptyDetails Then Return
            Dim ca As New MasterRowGetChildListEventArgs(rowHandle, 0)
            RaiseEvent MasterRowGetChildList(Me, ca)
            GridControl?.ShowDetail(rowHandle, ca.ChildList)
        End Sub

        Private Sub OnCellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs)
            Dim args As New CancelEventArgs
            RaiseEvent ShowingEditor(Me, args)
            If args.Cancel Then e.Cancel = True
        End Sub

        ''' <summary>A ticked check box is written at once (Mono raises no dirty-state event for it).</summary>
        Private Sub CommitCheckBox()
            If _grid IsNot Nothing AndAlso (_grid.IsCurrentCellDirty OrElse _grid.IsCurrentCellInEditMode) Then _grid.EndEdit()
        End Sub

        Private Sub OnDirtyStateChanged(sender As Object, e As EventArgs)
            If _grid.IsCurrentCellDirty AndAlso (TypeOf _grid.CurrentCell Is DataGridViewCheckBoxCell OrElse TypeOf _grid.CurrentCell Is DataGridViewComboBoxCell) Then
                _grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub

        Private Sub OnCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If _syncing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse Not IsDataRow(e.RowIndex) Then Return
            Dim col = TryCast(_grid.Columns(e.ColumnIndex).Tag, GridColumn)
            If col Is Nothing Then Return
            Dim drv = _data(e.RowIndex)
            If drv.IsEdit Then drv.EndEdit()
            EditorValueCommitted(e.RowIndex, col)
        End Sub

        ''' <summary>After an editor wrote a cell: the editor's EditValueChanged, then the view's CellValueChanged.</summary>
        Private Sub EditorValueCommitted(rowHandle As Integer, col As GridColumn)
            Dim value = GetRowCellValue(rowHandle, col.FieldName)
            col.ColumnEdit?.RaiseEditValueChanged(New CellEditorValue(value, col.ColumnEdit), EventArgs.Empty)
            RaiseEvent CellValueChanged(Me, New CellValueChangedEventArgs(rowHandle, col, value))
            _footer?.Invalidate()
        End Sub

        Private Shared Function HasListPopup(col As GridColumn) As Boolean
            Return TypeOf col.ColumnEdit Is RepositoryItemLookUpEdit OrElse TypeOf col.ColumnEdit Is RepositoryItemComboBox
        End Function

        ''' <summary>The drop-down list of a lookup or combo column under the cell; picking an entry writes its value.</summary>
        Private Sub ShowListPopup(rowHandle As Integer, col As GridColumn, dc As DataGridViewColumn)
            Dim menu As New ContextMenuStrip
            Dim lu = TryCast(col.ColumnEdit, RepositoryItemLookUpEdit)
            If lu IsNot Nothing Then
                Dim lv = lu.GetView()
                If lv Is Nothing Then Return
                Dim vm = If(lv.Table.Columns.Contains(lu.ValueMember), lu.ValueMember, lv.Table.Columns(0).ColumnName)
                Dim dm = If(lv.Table.Columns.Contains(lu.DisplayMember), lu.DisplayMember, vm)
                For Each r As DataRowView In lv
                    menu.Items.Add(New ToolStripMenuItem(Convert.ToString(r(dm))) With {.Tag = r(vm)})
                Next
            Else
                For Each o In DirectCast(col.ColumnEdit, RepositoryItemComboBox).Items
                    menu.Items.Add(New ToolStripMenuItem(Convert.ToString(o)) With {.Tag = o})
                Next
            End If
            AddHandler menu.ItemClicked, Sub(s, e)
                                             menu.Close()
                                             If Not IsDataRow(rowHandle) Then Return
                                             GetDataRow(rowHandle)(col.FieldName) = If(e.ClickedItem.Tag, DBNull.Value)
                                             EditorValueCommitted(rowHandle, col)
                                         End Sub
            Dim rc = _grid.GetCellDisplayRectangle(dc.Index, rowHandle, False)
            menu.Show(_grid, New Point(rc.Left, rc.Bottom))
        End Sub

        Private Sub OnCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.ColumnIndex < 0 OrElse e.RowIndex < 0 Then Return
            Dim dc = _grid.Columns(e.ColumnIndex)
            Dim col = TryCast(dc.Tag, GridColumn)
            If col Is Nothing Then Return
            If TypeOf dc IsNot DataGridViewTextBoxColumn Then Return
            If col.DisplayFormat.FormatString = "" AndAlso col.ColumnEdit Is Nothing Then Return
            e.Value = FormatCell(col, e.Value)
            e.FormattingApplied = True
        End Sub

        Private Sub OnCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.ColumnIndex < 0 Then Return
            Dim col = TryCast(_grid.Columns(e.ColumnIndex).Tag, GridColumn)
            If col Is Nothing Then Return
            If e.RowIndex = -1 Then
                If CustomDrawColumnHeaderEvent Is Nothing Then Return
                Dim cache As New GraphicsCache(e.Graphics)
                Dim info As New GridColumnInfoArgs(col) With {.Cache = cache, .Graphics = e.Graphics, .Bounds = e.CellBounds,
                    .Caption = col.GetCaption(), .CaptionRect = Rectangle.Inflate(e.CellBounds, -4, 0)}
                Dim args As New ColumnHeaderCustomDrawEventArgs(cache, col, info, New ObjectPainter())
                RaiseEvent CustomDrawColumnHeader(Me, args)
                e.Handled = args.Handled
            ElseIf e.RowIndex >= 0 AndAlso CustomDrawCellEvent IsNot Nothing AndAlso IsDataRow(e.RowIndex) Then
                Dim cache As New GraphicsCache(e.Graphics)
                Dim app As New AppearanceObject With {.BackColor = e.CellStyle.BackColor, .ForeColor = e.CellStyle.ForeColor, .Font = e.CellStyle.Font}
                Dim cell As New GridCellInfo With {.Appearance = app, .Bounds = e.CellBounds, .RowHandle = e.RowIndex, .Column = col,
                    .CellValue = GetRowCellValue(e.RowIndex, col.FieldName)}
                Dim args As New RowCellCustomDrawEventArgs(cache, e.CellBounds, app, e.RowIndex, col, cell.CellValue,
                                                           Convert.ToString(e.FormattedValue), cell, e)
                RaiseEvent CustomDrawCell(Me, args)
                If args.Handled Then
                    e.Handled = True
                Else
                    args.DefaultDraw()
                    e.Handled = True
                End If
            End If
        End Sub

        Private Sub OnDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub

        Private Sub OnGridSelectionChanged(sender As Object, e As EventArgs)
            If _syncing OrElse Not OptionsSelection.MultiSelect OrElse CheckBoxSelect OrElse _data Is Nothing Then Return
            _selected.Clear()
            For Each r As DataGridViewRow In _grid.SelectedRows
                If IsDataRow(r.Index) Then _selected.Add(_data(r.Index).Row)
            Next
        End Sub

        Private Function ToGridArgs(e As MouseEventArgs) As MouseEventArgs
            Dim o = GridOffset()
            Return New MouseEventArgs(e.Button, e.Clicks, e.X + o.X, e.Y + o.Y, e.Delta)
        End Function

        Private Sub OnGridMouseDown(sender As Object, e As MouseEventArgs)
            RaiseEvent MouseDown(Me, ToGridArgs(e))
        End Sub

        Private Sub OnGridClick(sender As Object, e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Private Sub OnGridDoubleClick(sender As Object, e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Private Sub OnGridLayout(sender As Object, e As EventArgs)
            _footer?.Invalidate()
        End Sub

    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base.ViewInfo

    Public Class BaseViewInfo
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Drawing

    ''' <summary>Header painting information of one grid column.</summary>
    Public Class GridColumnInfoArgs
        Inherits HeaderObjectInfoArgs
        Public ReadOnly Property Column As GridColumn
        Public Sub New(column As GridColumn)
            Me.Column = column
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Enum GridHitTest
        None = 0
        Column = 1
        RowCell = 2
        RowIndicator = 3
        Footer = 4
    End Enum

    Public Class GridHitInfo
        Public Property HitPoint As Point
        Public Property Column As GridColumn
        Public Property RowHandle As Integer = XtraGrid.GridControl.InvalidRowHandle
        Public Property HitTest As GridHitTest = GridHitTest.None
        Public ReadOnly Property InColumn As Boolean
            Get
                Return HitTest = GridHitTest.Column
            End Get
        End Property
        Public ReadOnly Property InRow As Boolean
            Get
                Return RowHandle <> XtraGrid.GridControl.InvalidRowHandle
            End Get
        End Property
    End Class

    Public Class GridCellInfo
        Public Property Appearance As AppearanceObject = New AppearanceObject
        Public Property Bounds As Rectangle
        Public Property RowHandle As Integer
        Public Property Column As GridColumn
        Public Property CellValue As Object
    End Class

    ''' <summary>Header rectangles of the columns, in GridControl client coordinates.</summary>
    Public Class GridColumnsInfo
        Private ReadOnly _view As Base.ColumnView
        Friend Sub New(view As Base.ColumnView)
            _view = view
        End Sub
        Default Public ReadOnly Property Item(column As GridColumn) As GridColumnInfoArgs
            Get
                If column Is Nothing Then Return Nothing
                Return New GridColumnInfoArgs(column) With {.Bounds = _view.HeaderBounds(column), .Caption = column.GetCaption()}
            End Get
        End Property
    End Class

    Public Class GridViewInfo
        Inherits Base.ViewInfo.BaseViewInfo
        Public ReadOnly Property View As Base.ColumnView
        Public ReadOnly Property ColumnsInfo As GridColumnsInfo
        Public Sub New(view As Base.ColumnView)
            Me.View = view
            ColumnsInfo = New GridColumnsInfo(view)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum GridMultiSelectMode
        RowSelect = 0
        CellSelect = 1
        CheckBoxRowSelect = 2
    End Enum

    Public Enum DrawFocusRectStyle
        None = 0
        RowFocus = 1
        CellFocus = 2
        RowFullFocus = 3
    End Enum

    <Flags>
    Public Enum ScrollStyleFlags
        None = 0
        LiveVertScroll = 1
        LiveHorzScroll = 2
    End Enum

    Public Enum GridInHeaderSearchMode
        [Default] = 0
        Disabled = 1
        TextFilter = 2
        TextSearch = 3
    End Enum

    ''' <summary>Options whose change the view shows at once.</summary>
    Public MustInherit Class GridViewOptionsBase
        Friend Owner As Base.ColumnView
        Protected Sub Changed()
            Owner?.OnOptionsChanged()
        End Sub
    End Class

    Public Class GridOptionsBehavior
        Inherits GridViewOptionsBase
        Private _editable As Boolean = True
        Private _readOnly As Boolean
        Public Property Editable As Boolean
            Get
                Return _editable
            End Get
            Set(value As Boolean)
                _editable = value
                Changed()
            End Set
        End Property
        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                Changed()
            End Set
        End Property
        ''' <summary>
        ''' AllowAddRows, AllowDeleteRows and AutoSelectAllInEditor are only stored. In DevExpress,
        ''' AutoSelectAllInEditor selects the whole cell text when an editor opens.
        ''' </summary>
        Public Property AllowAddRows As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowDeleteRows As DefaultBoolean = DefaultBoolean.Default
        Public Property AutoSelectAllInEditor As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Inherits GridViewOptionsBase
        Private _multiSelect As Boolean
        Private _mode As GridMultiSelectMode = GridMultiSelectMode.RowSelect
        Public Property MultiSelect As Boolean
            Get
                Return _multiSelect
            End Get
            Set(value As Boolean)
                _multiSelect = value
                Changed()
            End Set
        End Property
        Public Property MultiSelectMode As GridMultiSelectMode
            Get
                Return _mode
            End Get
            Set(value As GridMultiSelectMode)
                _mode = value
                Changed()
            End Set
        End Property
        ''' <summary>
        ''' Only stored. In DevExpress, setting this to False draws the focused cell with the row's
        ''' appearance.
        ''' </summary>
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    Public Class GridOptionsView
        Inherits GridViewOptionsBase
        Private _showFooter As Boolean
        Private _autoWidth As Boolean = True
        Public Property ShowFooter As Boolean
            Get
                Return _showFooter
            End Get
            Set(value As Boolean)
                _showFooter = value
                Changed()
            End Set
        End Property
        Public Property ColumnAutoWidth As Boolean
            Get
                Return _autoWidth
            End Get
            Set(value As Boolean)
                _autoWidth = value
                Changed()
            End Set
        End Property
        ''' <summary>
        ''' ShowGroupPanel, ShowPreview and AutoCalcPreviewLineCount are only stored. In DevExpress,
        ''' ShowGroupPanel (True by default) shows the panel for dragging headers into groups, and
        ''' ShowPreview adds a preview section under each row.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowPreview As Boolean
        Public Property AutoCalcPreviewLineCount As Boolean
    End Class

    ''' <summary>
    ''' None of these options are read. In DevExpress, AllowColumnMoving and AllowColumnResizing
    ''' decide whether the user may drag or resize headers, but here only each column's AllowSize
    ''' affects resizing.
    ''' </summary>
    Public Class GridOptionsCustomization
        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowColumnResizing As Boolean = True
        Public Property AllowFilter As Boolean = True
        Public Property AllowGroup As Boolean = True
        Public Property AllowQuickHideColumns As Boolean = True
    End Class

    ''' <summary>
    ''' Only stored, since no filtering happens here, unlike DevExpress, where these options shape
    ''' the column filter drop-downs and the filter editor.
    ''' </summary>
    Public Class GridOptionsFilter
        Public Property AllowAutoFilterConditionChange As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowColumnMRUFilterList As Boolean = True
        Public Property AllowFilterEditor As Boolean = True
        Public Property AllowFilterIncrementalSearch As Boolean = True
        Public Property AllowMRUFilterList As Boolean = True
        Public Property InHeaderSearchMode As GridInHeaderSearchMode = GridInHeaderSearchMode.Default
    End Class

    ''' <summary>
    ''' Only stored; no find panel is ever shown, unlike DevExpress, where AllowFindPanel lets the
    ''' user open a search panel above the rows.
    ''' </summary>
    Public Class GridOptionsFind
        Public Property AllowFindPanel As Boolean = True
        Public Property AllowMruItems As Boolean = True
        Public Property ShowFindButton As Boolean = True
        Public Property ShowSearchNavButtons As Boolean = True
    End Class

    Public Class GridOptionsMenu
        Public Property EnableGroupPanelMenu As Boolean = True
        Public Property EnableGroupRowMenu As Boolean
    End Class

    Public Class GridOptionsNavigation
        ''' <summary>
        ''' Only stored. In DevExpress, pressing Enter with this set moves focus to the next column.
        ''' </summary>
        Public Property EnterMoveNextColumn As Boolean
    End Class

    Public Class GridOptionsDetail
        Public Property AllowExpandEmptyDetails As Boolean
    End Class

    Public Class CustomMasterRowEventArgs
        Inherits EventArgs
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property RelationIndex As Integer
        Public Sub New(rowHandle As Integer, relationIndex As Integer)
            Me.RowHandle = rowHandle
            Me.RelationIndex = relationIndex
        End Sub
    End Class

    Public Class MasterRowEmptyEventArgs
        Inherits CustomMasterRowEventArgs
        Public Property IsEmpty As Boolean
        Public Sub New(rowHandle As Integer, relationIndex As Integer)
            MyBase.New(rowHandle, relationIndex)
        End Sub
    End Class

    Public Class MasterRowGetChildListEventArgs
        Inherits CustomMasterRowEventArgs
        Public Property ChildList As IList
        Public Sub New(rowHandle As Integer, relationIndex As Integer)
            MyBase.New(rowHandle, relationIndex)
        End Sub
    End Class

    Public Class RowClickEventArgs
        Inherits MouseEventArgs
        Public ReadOnly Property RowHandle As Integer
        ''' <summary>
        ''' Nothing reads Handled after RowClick is raised here. In DevExpress, setting it to True
        ''' stops the grid's default handling of the click.
        ''' </summary>
        Public Property Handled As Boolean
        Public Sub New(e As MouseEventArgs, rowHandle As Integer)
            MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            Me.RowHandle = rowHandle
        End Sub
    End Class

    ''' <summary>Painting of one column header: Painter draws Info (box and caption in CaptionRect).</summary>
    Public Class ColumnHeaderCustomDrawEventArgs
        Inherits Base.CustomDrawEventArgs
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Info As GridColumnInfoArgs
        Public ReadOnly Property Painter As ObjectPainter
        Public Sub New(cache As GraphicsCache, column As GridColumn, info As GridColumnInfoArgs, painter As ObjectPainter)
            MyBase.New(cache, info.Bounds, info.Appearance)
            Me.Column = column
            Me.Info = info
            Me.Painter = painter
        End Sub
        Public Sub DefaultDraw()
            Painter.DrawObject(Info)
            Handled = True
        End Sub
    End Class

    ''' <summary>The grid view: a column view shown as rows and columns.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class GridView
        Inherits Base.ColumnView
        ''' <summary>
        ''' FocusRectStyle and ScrollStyle are only stored. The focus rectangle and scrolling are
        ''' left to the DataGridView, unlike DevExpress, where these options choose how the focus is
        ''' outlined and whether scrolling is live.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Public Property ScrollStyle As ScrollStyleFlags = ScrollStyleFlags.LiveVertScroll Or ScrollStyleFlags.LiveHorzScroll
        Public Sub New()
        End Sub
        Public Sub New(grid As GridControl)
            Me.GridControl = grid
        End Sub
    End Class

End Namespace
