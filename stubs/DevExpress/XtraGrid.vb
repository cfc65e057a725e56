' Stand-in for DevExpress XtraGrid (not served by any registry): GridControl, a control hosting its views on
' DataGridViews (main rows, footer, detail rows), with Excel export through ClosedXML.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    Public Class ViewFocusEventArgs
        Inherits EventArgs
        Public ReadOnly Property View As BaseView
        Public ReadOnly Property PrevView As BaseView
        Public Sub New(view As BaseView, prevView As BaseView)
            Me.View = view
            Me.PrevView = prevView
        End Sub
    End Class

    ''' <summary>The views a grid control owns (main view and detail views).</summary>
    Public Class ViewRepositoryCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseView)
        Private ReadOnly _owner As GridControl
        Friend Sub New(owner As GridControl)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As BaseView)
            MyBase.InsertItem(index, item)
            If item IsNot Nothing AndAlso item.GridControl Is Nothing Then item.GridControl = _owner
        End Sub
        Public Sub AddRange(views As BaseView())
            For Each v In views
                If Not Contains(v) Then Add(v)
            Next
        End Sub
    End Class

    ''' <summary>A level of the master-detail tree: the view that shows the child rows of a relation.</summary>
    Public Class GridLevelNode
        Public Property RelationName As String = ""
        Public Property LevelTemplate As BaseView
        Public ReadOnly Property Nodes As New GridLevelNodeCollection
    End Class

    Public Class GridLevelTree
        Inherits GridLevelNode
    End Class

    Public Class GridLevelNodeCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridLevelNode)
        Public Overloads Function Add(relationName As String, template As BaseView) As GridLevelNode
            Dim n As New GridLevelNode With {.RelationName = relationName, .LevelTemplate = template}
            Add(n)
            Return n
        End Function
        Public Sub AddRange(nodes As GridLevelNode())
            For Each n In nodes
                Add(n)
            Next
        End Sub
    End Class


    Public Class GridNavigatorButton
        Public Property Visible As Boolean = True
    End Class

    Public Class GridNavigatorButtons
        Public ReadOnly Property Append As New GridNavigatorButton
        Public ReadOnly Property CancelEdit As New GridNavigatorButton
        Public ReadOnly Property Edit As New GridNavigatorButton
        Public ReadOnly Property EndEdit As New GridNavigatorButton
        Public ReadOnly Property Remove As New GridNavigatorButton
    End Class

    ''' <summary>The record navigator under the grid; its text shows "record x of n" with TextStringFormat.</summary>
    Public Class GridControlNavigator
        Public ReadOnly Property Buttons As New GridNavigatorButtons
        Public Property TextStringFormat As String = "{0} / {1}"
    End Class

    ''' <summary>The grid control. DataSource (DataTable or DataView) is bound to MainView at once.</summary>
    <ToolboxItem(True)>
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Public Const NewItemRowHandle As Integer = Integer.MinValue + 1
        Public Const AutoFilterRowHandle As Integer = Integer.MinValue + 2

        Friend ReadOnly MainGrid As DataGridView
        Friend ReadOnly DetailGrid As DataGridView
        Private ReadOnly _footer As Panel
        Private ReadOnly _navigatorLabel As Label
        Private ReadOnly _detailPanel As Panel
        Private ReadOnly _detailTitle As Label
        Private _mainView As BaseView
        Private _focusedView As BaseView
        Private _detailView As ColumnView
        Private _dataSource As Object
        Private _useNavigator As Boolean

        Public Event FocusedViewChanged As EventHandler(Of ViewFocusEventArgs)

        Public Sub New()
            ViewCollection = New ViewRepositoryCollection(Me)
            MainGrid = NewGrid()
            _footer = New Panel With {.Dock = DockStyle.Bottom, .Height = 22, .Visible = False, .BackColor = SystemColors.Control}
            _navigatorLabel = New Label With {.Dock = DockStyle.Bottom, .Height = 20, .Visible = False, .TextAlign = ContentAlignment.MiddleLeft}
            DetailGrid = NewGrid()
            _detailTitle = New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
            Dim closeDetail As New Button With {.Text = "X", .Dock = DockStyle.Right, .Width = 30}
            AddHandler closeDetail.Click, Sub() HideDetail()
            Dim titleBar As New Panel With {.Dock = DockStyle.Top, .Height = 24, .BackColor = SystemColors.ControlDark}
            titleBar.Controls.Add(_detailTitle)
            titleBar.Controls.Add(closeDetail)
            _detailPanel = New Panel With {.Dock = DockStyle.Bottom, .Height = 120, .Visible = False}
            _detailPanel.Controls.Add(DetailGrid)
            _detailPanel.Controls.Add(titleBar)
            Controls.Add(MainGrid)
            Controls.Add(_footer)
            Controls.Add(_navigatorLabel)
            Controls.Add(_detailPanel)
            AddHandler MainGrid.Enter, Sub() SetFocusedView(_mainView)
            AddHandler DetailGrid.Enter, Sub() SetFocusedView(_detailView)
            AddHandler MainGrid.Click, Sub(s, e) OnClick(e)
            AddHandler MainGrid.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler MainGrid.DataBindingComplete, Sub() UpdateNavigatorText()
            Size = New Size(400, 200)
        End Sub

        Private Shared Function NewGrid() As DataGridView
            Return New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False,
                .AllowUserToDeleteRows = False, .AllowUserToOrderColumns = False, .AllowUserToResizeRows = False,
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .RowHeadersWidth = 24,
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2, .BackgroundColor = SystemColors.Window}
        End Function

        Public ReadOnly Property ViewCollection As ViewRepositoryCollection
        Public ReadOnly Property LevelTree As New GridLevelTree
        Public ReadOnly Property EmbeddedNavigator As New GridControlNavigator
        Public Property MenuManager As Object
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel

        Public Property UseEmbeddedNavigator As Boolean
            Get
                Return _useNavigator
            End Get
            Set(value As Boolean)
                ' The embedded navigator here is only a text label under the rows showing the
                ' focused position and the row count; the Buttons of EmbeddedNavigator are never
                ' read, unlike DevExpress, which shows a navigator bar with record and edit
                ' buttons.
                _useNavigator = value
                _navigatorLabel.Visible = value
                UpdateNavigatorText()
            End Set
        End Property

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                If _mainView Is value Then Return
                Dim old = TryCast(_mainView, ColumnView)
                If old IsNot Nothing Then
                    old.Detach()
                    RemoveHandler old.FocusedRowChanged, AddressOf OnMainFocusChanged
                End If
                _mainView = value
                _focusedView = value
                If value Is Nothing Then Return
                value.GridControl = Me
                If Not ViewCollection.Contains(value) Then ViewCollection.Add(value)
                Dim cv = TryCast(value, ColumnView)
                If cv IsNot Nothing Then
                    AddHandler cv.FocusedRowChanged, AddressOf OnMainFocusChanged
                    cv.Attach(MainGrid, _footer)
                    cv.SetDataSource(ColumnView.ResolveSource(_dataSource))
                End If
            End Set
        End Property

        Public Property FocusedView As BaseView
            Get
                Return _focusedView
            End Get
            Set(value As BaseView)
                SetFocusedView(value)
            End Set
        End Property

        <AttributeProvider(GetType(IListSource))>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                Rebind()
            End Set
        End Property

        Private Sub Rebind()
            HideDetail()
            If _mainView Is Nothing Then MainView = New GridView()
            TryCast(_mainView, ColumnView)?.SetDataSource(ColumnView.ResolveSource(_dataSource))
            UpdateNavigatorText()
        End Sub

        ''' <summary>Binding is done when DataSource is set; this only makes sure a main view exists.</summary>
        Public Sub ForceInitialize()
            If _mainView Is Nothing Then MainView = New GridView()
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, unlike DevExpress, where BeginInit defers
        ''' the grid's initialization until EndInit; here setting DataSource or MainView binds the
        ''' rows at once, even between the two calls.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private Sub SetFocusedView(view As BaseView)
            If view Is _focusedView Then Return
            Dim prev = _focusedView
            _focusedView = view
            RaiseEvent FocusedViewChanged(Me, New ViewFocusEventArgs(view, prev))
        End Sub

        Private Sub OnMainFocusChanged(sender As Object, e As FocusedRowChangedEventArgs)
            UpdateNavigatorText()
        End Sub

        Private Sub UpdateNavigatorText()
            If Not _useNavigator Then Return
            Dim cv = TryCast(_mainView, ColumnView)
            Dim count = If(cv Is Nothing, 0, cv.RowCount)
            Dim pos = If(cv Is Nothing OrElse Not cv.IsDataRow(cv.FocusedRowHandle), 0, cv.FocusedRowHandle + 1)
            Try
                _navigatorLabel.Text = String.Format(EmbeddedNavigator.TextStringFormat, pos, count)
            Catch ex As FormatException
                _navigatorLabel.Text = pos & " / " & count
            End Try
        End Sub

        ' ---- master-detail ----

        ''' <summary>The view that shows child rows: the level tree's first template, else another view of the
        ''' collection, else a new grid view.</summary>
        Private Function PickDetailView() As ColumnView
            For Each n In LevelTree.Nodes
                Dim v = TryCast(n.LevelTemplate, ColumnView)
                If v IsNot Nothing AndAlso v IsNot _mainView Then Return v
            Next
            For Each v In ViewCollection
                If v IsNot _mainView AndAlso TypeOf v Is ColumnView Then Return DirectCast(v, ColumnView)
            Next
            Dim nv As New GridView(Me)
            ViewCollection.Add(nv)
            Return nv
        End Function

        ''' <summary>Shows the child rows of a master row in the detail area under the rows.</summary>
        Friend Sub ShowDetail(rowHandle As Integer, childList As Object)
            ' Child rows appear in one panel docked under the main rows, unlike DevExpress, which
            ' opens the detail view inside the expanded master row; only one detail list is shown
            ' at a time, and showing another replaces it in the same view.
            If _detailView Is Nothing Then _detailView = PickDetailView()
            _detailView.Attach(DetailGrid, Nothing)
            _detailView.SetDataSource(ColumnView.ResolveSource(childList))
            _detailTitle.Text = "  Details zu Zeile " & (rowHandle + 1)
            _detailPanel.Height = Math.Max(80, Height * 2 \ 5)
            _detailPanel.Visible = True
        End Sub

        Private Sub HideDetail()
            If Not _detailPanel.Visible Then Return
            _detailPanel.Visible = False
            _detailView?.SetDataSource(Nothing)
            If _focusedView IsNot _mainView Then SetFocusedView(_mainView)
        End Sub

        ' ---- export ----

        ''' <summary>Writes the main view's shown columns and rows into a new workbook (one sheet, captions in row 1).</summary>
        Public Sub ExportToXlsx(filePath As String)
            ' Unlike the DevExpress export engine, this writes only the visible columns' captions
            ' and the raw cell values through ClosedXML; column display formats, footer summaries,
            ' grouping and column widths are not carried into the sheet.
            Dim cv = TryCast(_mainView, ColumnView)
            Using wb As New ClosedXML.Excel.XLWorkbook()
                Dim ws = wb.Worksheets.Add("Sheet")
                If cv IsNot Nothing Then
                    cv.CloseEditor()
                    Dim cols = cv.VisibleColumns
                    For c = 0 To cols.Count - 1
                        ws.Cell(1, c + 1).Value = cols(c).GetCaption()
                        ws.Cell(1, c + 1).Style.Font.Bold = True
                    Next
                    For h = 0 To cv.RowCount - 1
                        For c = 0 To cols.Count - 1
                            SetCell(ws.Cell(h + 2, c + 1), cv.GetRowCellValue(h, cols(c).FieldName))
                        Next
                    Next
                End If
                wb.SaveAs(filePath)
            End Using
        End Sub

        Private Shared Sub SetCell(cell As ClosedXML.Excel.IXLCell, value As Object)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return
            Select Case Type.GetTypeCode(value.GetType())
                Case TypeCode.Boolean
                    cell.Value = CBool(value)
                Case TypeCode.DateTime
                    cell.Value = CDate(value)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    cell.Value = Convert.ToDouble(value)
                Case Else
                    cell.Value = Convert.ToString(value)
            End Select
        End Sub

    End Class

End Namespace
