' Stand-in for DevExpress XtraTreeList (not served by any registry): an unbound tree list on a TreeView, with
' nodes holding one value per column, check boxes, focus and hidden nodes.
Imports System.ComponentModel
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList

    Public Enum DrawFocusRectStyle
        None = 0
        RowFocus = 1
        CellFocus = 2
        RowFullFocus = 3
    End Enum

    Public Enum NodeCheckBoxStyle
        [Default] = 0
        None = 1
        Check = 2
        Radio = 3
    End Enum

    Public Enum DefaultNodeCheckBoxStyle
        [Default] = 0
        Check = 1
        Radio = 2
    End Enum

    Public Class NodeEventArgs
        Inherits EventArgs
        Public ReadOnly Property Node As TreeListNode
        Public Sub New(node As TreeListNode)
            Me.Node = node
        End Sub
    End Class

    Public Class FocusedNodeChangedEventArgs
        Inherits NodeEventArgs
        Public ReadOnly Property OldNode As TreeListNode
        Public Sub New(oldNode As TreeListNode, node As TreeListNode)
            MyBase.New(node)
            Me.OldNode = oldNode
        End Sub
    End Class

    Public Class TreeListOptionsBehavior
        Public Property AutoChangeParent As Boolean = True
        Public Property AutoNodeHeight As Boolean = True
        Public Property AutoSelectAllInEditor As Boolean = True
        Public Property CloseEditorOnLostFocus As Boolean = True
        Public Property ResizeNodes As Boolean = True
        Public Property SmartMouseHover As Boolean = True
    End Class

    Public Class TreeListOptionsMenu
        Public Property EnableColumnMenu As Boolean = True
        Public Property EnableFooterMenu As Boolean = True
    End Class

    Public Class TreeListOptionsPrint
        Public Property PrintHorzLines As Boolean = True
        Public Property PrintVertLines As Boolean = True
    End Class

    Public Class TreeListOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    ''' <summary>View options; the check-box settings decide whether nodes show check boxes.</summary>
    Public Class TreeListOptionsView
        Private ReadOnly _owner As TreeList
        Private _showCheckBoxes As Boolean
        Private _checkBoxStyle As DefaultNodeCheckBoxStyle = DefaultNodeCheckBoxStyle.Default
        Private _rootCheckBoxStyle As NodeCheckBoxStyle = NodeCheckBoxStyle.Default

        Friend Sub New(owner As TreeList)
            _owner = owner
        End Sub

        Public Property ShowCheckBoxes As Boolean
            Get
                Return _showCheckBoxes
            End Get
            Set(value As Boolean)
                _showCheckBoxes = value
                _owner.ApplyCheckBoxes()
            End Set
        End Property

        Public Property CheckBoxStyle As DefaultNodeCheckBoxStyle
            Get
                Return _checkBoxStyle
            End Get
            Set(value As DefaultNodeCheckBoxStyle)
                _checkBoxStyle = value
                _owner.ApplyCheckBoxes()
            End Set
        End Property

        Public Property RootCheckBoxStyle As NodeCheckBoxStyle
            Get
                Return _rootCheckBoxStyle
            End Get
            Set(value As NodeCheckBoxStyle)
                _rootCheckBoxStyle = value
                _owner.ApplyCheckBoxes()
            End Set
        End Property

        Friend ReadOnly Property ChecksShown As Boolean
            Get
                ' Radio styles give ordinary check boxes here, and the TreeView's CheckBoxes flag
                ' puts boxes on nodes of every level, whereas in DevExpress Radio draws radio
                ' buttons and RootCheckBoxStyle sets the style for root nodes only.
                Return _showCheckBoxes OrElse _checkBoxStyle <> DefaultNodeCheckBoxStyle.Default OrElse
                    _rootCheckBoxStyle = NodeCheckBoxStyle.Check OrElse _rootCheckBoxStyle = NodeCheckBoxStyle.Radio
            End Get
        End Property

        ''' <summary>
        ''' FocusRectStyle, ShowColumns and the line flags are stored but never read in this stub,
        ''' whereas in DevExpress ShowColumns shows or hides the column header panel and the line
        ''' flags turn grid lines on or off.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Public Property ShowColumns As Boolean = True
        Public Property ShowHorzLines As Boolean = True
        Public Property ShowVertLines As Boolean = True
    End Class

    ''' <summary>The tree list: nodes added with AppendNode are shown in a TreeView (text = the first shown column's value).</summary>
    Public Class TreeList
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' Each node becomes one TreeView line showing a single column's value: the visible column
        ''' with the lowest VisibleIndex, or value 0 when no column is visible. DevExpress TreeList
        ''' instead draws a cell for every visible column under column headers, using Caption and
        ''' Width, which this stub stores but never shows.
        ''' </summary>
        Private ReadOnly _tree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False, .BorderStyle = BorderStyle.None}
        Private _focused As TreeListNode
        Private _syncing As Boolean
        Private _nextId As Integer

        Public Event FocusedNodeChanged As EventHandler(Of FocusedNodeChangedEventArgs)
        Public Event AfterCheckNode As EventHandler(Of NodeEventArgs)

        Public Sub New()
            Nodes = New TreeListNodes(Me, Nothing)
            Columns = New TreeListColumnCollection(Me)
            OptionsView = New TreeListOptionsView(Me)
            Controls.Add(_tree)
            AddHandler _tree.AfterSelect, AddressOf OnAfterSelect
            AddHandler _tree.AfterCheck, AddressOf OnAfterCheck
            AddHandler _tree.Click, Sub(s, e) OnClick(e)
            AddHandler _tree.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler _tree.MouseDown, AddressOf OnTreeMouseDown
            AddHandler _tree.MouseUp, Sub(s, e) OnMouseUp(e)
            AddHandler _tree.KeyDown, Sub(s, e) OnKeyDown(e)
            Size = New Size(200, 200)
        End Sub

        Public ReadOnly Property Nodes As TreeListNodes
        Public ReadOnly Property Columns As TreeListColumnCollection
        Public ReadOnly Property OptionsView As TreeListOptionsView
        ''' <summary>
        ''' These option objects only hold their values and nothing in this stub reads them, so
        ''' unlike in DevExpress they change no behavior, menus, printing or selection appearance.
        ''' </summary>
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior
        Public ReadOnly Property OptionsMenu As New TreeListOptionsMenu
        Public ReadOnly Property OptionsPrint As New TreeListOptionsPrint
        Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection

        ' ---- building ----

        ''' <summary>Adds a node under parentNode (Nothing: a root node); nodeData holds one value per column.</summary>
        Public Function AppendNode(nodeData As Object, parentNode As TreeListNode) As TreeListNode
            Return AppendNode(nodeData, parentNode, Nothing)
        End Function

        Public Function AppendNode(nodeData As Object, parentNode As TreeListNode, tag As Object) As TreeListNode
            Dim values As Object()
            If TypeOf nodeData Is Object() Then
                values = DirectCast(DirectCast(nodeData, Object()).Clone(), Object())
            ElseIf nodeData Is Nothing Then
                values = New Object() {}
            Else
                values = New Object() {nodeData}
            End If
            _nextId += 1
            Dim node As New TreeListNode(Me, parentNode, values, _nextId - 1) With {.Tag = tag}
            Dim owner = If(parentNode Is Nothing, Nodes, parentNode.Nodes)
            owner.AddInternal(node)
            node.TreeNode = New TreeNode(node.GetDisplayText()) With {.Tag = node}
            ShowNode(node)
            If _focused Is Nothing Then FocusedNode = node
            Return node
        End Function

        Public Sub ClearNodes()
            _syncing = True
            Try
                _tree.Nodes.Clear()
            Finally
                _syncing = False
            End Try
            Nodes.ClearInternal()
            _nextId = 0
            If _focused IsNot Nothing Then
                Dim old = _focused
                _focused = Nothing
                RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(old, Nothing))
            End If
        End Sub

        Public Sub BeginUnboundLoad()
            _tree.BeginUpdate()
        End Sub

        Public Sub EndUnboundLoad()
            _tree.EndUpdate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ' ---- showing nodes (a hidden node is taken out of the TreeView) ----

        Friend Sub ShowNode(node As TreeListNode)
            Dim tn = node.TreeNode
            If tn Is Nothing OrElse tn.Parent IsNot Nothing OrElse tn.TreeView IsNot Nothing Then Return
            Dim parentNodes = If(node.ParentNode Is Nothing, _tree.Nodes, node.ParentNode.TreeNode.Nodes)
            Dim siblings = If(node.ParentNode Is Nothing, Nodes, node.ParentNode.Nodes)
            Dim index = 0
            For Each s In siblings
                If s Is node Then Exit For
                If s.Visible Then index += 1
            Next
            _syncing = True
            Try
                tn.Checked = node.Checked
                parentNodes.Insert(Math.Min(index, parentNodes.Count), tn)
            Finally
                _syncing = False
            End Try
        End Sub

        Friend Sub HideNode(node As TreeListNode)
            Dim tn = node.TreeNode
            If tn Is Nothing Then Return
            _syncing = True
            Try
                tn.Remove()
            Finally
                _syncing = False
            End Try
        End Sub

        Friend Sub ApplyCheckBoxes()
            _tree.CheckBoxes = OptionsView.ChecksShown
            _syncing = True
            Try
                For Each n In GetAllNodes()
                    If n.TreeNode IsNot Nothing Then n.TreeNode.Checked = n.Checked
                Next
            Finally
                _syncing = False
            End Try
        End Sub

        Friend Sub SetTreeNodeChecked(node As TreeListNode)
            If node.TreeNode Is Nothing OrElse node.TreeNode.Checked = node.Checked Then Return
            _syncing = True
            Try
                node.TreeNode.Checked = node.Checked
            Finally
                _syncing = False
            End Try
        End Sub

        ''' <summary>The value index of a column: its place in Columns (or the number itself).</summary>
        Friend Function ValueIndex(column As Object) As Integer
            If TypeOf column Is TreeListColumn Then Return Columns.IndexOf(DirectCast(column, TreeListColumn))
            If TypeOf column Is String Then
                Dim c = Columns.ColumnByFieldName(CStr(column))
                Return If(c Is Nothing, -1, Columns.IndexOf(c))
            End If
            If column Is Nothing Then Return -1
            Return CInt(column)
        End Function

        ''' <summary>Value index of the column whose text a node shows: the first shown column.</summary>
        Friend Function DisplayValueIndex() As Integer
            Dim shown = Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).FirstOrDefault()
            Return If(shown Is Nothing, 0, Columns.IndexOf(shown))
        End Function

        Friend Sub RefreshTexts()
            For Each n In GetAllNodes()
                If n.TreeNode IsNot Nothing Then n.TreeNode.Text = n.GetDisplayText()
            Next
        End Sub

        ' ---- focus and checks ----

        Public Property FocusedNode As TreeListNode
            Get
                Return _focused
            End Get
            Set(value As TreeListNode)
                If value Is _focused Then Return
                Dim old = _focused
                _focused = value
                If value IsNot Nothing AndAlso value.TreeNode IsNot Nothing AndAlso value.TreeNode.TreeView IsNot Nothing Then
                    _syncing = True
                    Try
                        _tree.SelectedNode = value.TreeNode
                    Finally
                        _syncing = False
                    End Try
                End If
                RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(old, value))
            End Set
        End Property

        ''' <summary>Focuses the node under the mouse first, so Click handlers see the new FocusedNode.</summary>
        Private Sub OnTreeMouseDown(sender As Object, e As MouseEventArgs)
            Dim tn = _tree.GetNodeAt(e.Location)
            Dim node = TryCast(tn?.Tag, TreeListNode)
            If node IsNot Nothing AndAlso e.Button = MouseButtons.Left Then FocusedNode = node
            OnMouseDown(e)
        End Sub

        Private Sub OnAfterSelect(sender As Object, e As TreeViewEventArgs)
            If _syncing Then Return
            Dim node = TryCast(e.Node?.Tag, TreeListNode)
            If node IsNot Nothing Then FocusedNode = node
        End Sub

        Private Sub OnAfterCheck(sender As Object, e As TreeViewEventArgs)
            If _syncing Then Return
            Dim node = TryCast(e.Node?.Tag, TreeListNode)
            If node Is Nothing Then Return
            node.SetCheckedSilently(e.Node.Checked)
            RaiseEvent AfterCheckNode(Me, New NodeEventArgs(node))
        End Sub

        ''' <summary>Every node in tree order, shown or hidden.</summary>
        Friend Function GetAllNodes() As List(Of TreeListNode)
            Dim result As New List(Of TreeListNode)
            Collect(Nodes, result, False)
            Return result
        End Function

        Public Function GetAllCheckedNodes() As List(Of TreeListNode)
            Dim result As New List(Of TreeListNode)
            Collect(Nodes, result, True)
            Return result
        End Function

        Private Shared Sub Collect(nodes As TreeListNodes, result As List(Of TreeListNode), checkedOnly As Boolean)
            For Each n In nodes
                If Not checkedOnly OrElse n.Checked Then result.Add(n)
                Collect(n.Nodes, result, checkedOnly)
            Next
        End Sub

        Public Sub CheckAll()
            For Each n In GetAllNodes()
                n.Checked = True
            Next
        End Sub

        ' ---- expanding ----

        Public Sub ExpandAll()
            _tree.ExpandAll()
        End Sub

        Public Sub CollapseAll()
            _tree.CollapseAll()
        End Sub

        ''' <summary>Expands every node whose level is at most the given one.</summary>
        Public Sub ExpandToLevel(level As Integer)
            For Each n In GetAllNodes()
                If n.Level <= level Then n.Expanded = True
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    ''' <summary>A node of the tree list: one value per column, Tag, check state, visibility.</summary>
    Public Class TreeListNode
        Private ReadOnly _values As Object()
        Private _checked As Boolean
        Private _visible As Boolean = True
        Private _hasChildren As Boolean
        Friend TreeNode As TreeNode

        Friend Sub New(owner As TreeList, parent As TreeListNode, values As Object(), id As Integer)
            TreeList = owner
            ParentNode = parent
            _values = values
            Me.Id = id
            Nodes = New TreeListNodes(owner, Me)
        End Sub

        Public ReadOnly Property TreeList As TreeList
        Public ReadOnly Property ParentNode As TreeListNode
        Public ReadOnly Property Nodes As TreeListNodes
        Public ReadOnly Property Id As Integer
        Public Property Tag As Object
        ''' <summary>
        ''' Both indexes are stored but never passed to the TreeNode, so no node image appears,
        ''' whereas DevExpress draws the node image from the tree's image list.
        ''' </summary>
        Public Property ImageIndex As Integer = -1
        Public Property SelectImageIndex As Integer = -1

        Public ReadOnly Property Level As Integer
            Get
                Return If(ParentNode Is Nothing, 0, ParentNode.Level + 1)
            End Get
        End Property

        Public Property HasChildren As Boolean
            Get
                Return _hasChildren OrElse Nodes.Count > 0
            End Get
            Set(value As Boolean)
                ' This only changes what the getter returns, and the TreeView shows no expand
                ' button for a node without children, whereas DevExpress draws one as soon as
                ' HasChildren is set.
                _hasChildren = value
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                _checked = value
                TreeList.SetTreeNodeChecked(Me)
            End Set
        End Property

        Friend Sub SetCheckedSilently(value As Boolean)
            _checked = value
        End Sub

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If value = _visible Then Return
                _visible = value
                If value Then TreeList.ShowNode(Me) Else TreeList.HideNode(Me)
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return TreeNode IsNot Nothing AndAlso TreeNode.IsExpanded
            End Get
            Set(value As Boolean)
                If TreeNode Is Nothing Then Return
                If value Then TreeNode.Expand() Else TreeNode.Collapse()
            End Set
        End Property

        ''' <summary>Value of a column given by its index, field name or TreeListColumn.</summary>
        Default Public Property Item(column As Object) As Object
            Get
                Return GetValue(column)
            End Get
            Set(value As Object)
                SetValue(column, value)
            End Set
        End Property

        Public Function GetValue(column As Object) As Object
            Dim i = TreeList.ValueIndex(column)
            If i < 0 OrElse i >= _values.Length Then Return Nothing
            Return _values(i)
        End Function

        Public Sub SetValue(column As Object, value As Object)
            Dim i = TreeList.ValueIndex(column)
            If i < 0 OrElse i >= _values.Length Then Return
            _values(i) = value
            If TreeNode IsNot Nothing Then TreeNode.Text = GetDisplayText()
        End Sub

        Friend Function GetDisplayText() As String
            Return Convert.ToString(GetValue(TreeList.DisplayValueIndex()))
        End Function

        Public Overrides Function ToString() As String
            Return GetDisplayText()
        End Function
    End Class

    Public Class TreeListNodes
        Implements IEnumerable(Of TreeListNode)

        Private ReadOnly _list As New List(Of TreeListNode)

        Friend Sub New(owner As TreeList, parent As TreeListNode)
            TreeList = owner
            ParentNode = parent
        End Sub

        Public ReadOnly Property TreeList As TreeList
        Public ReadOnly Property ParentNode As TreeListNode

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TreeListNode
            Get
                Return _list(index)
            End Get
        End Property

        Friend Sub AddInternal(node As TreeListNode)
            _list.Add(node)
        End Sub

        Friend Sub ClearInternal()
            _list.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TreeListNode) Implements IEnumerable(Of TreeListNode).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    Public Class TreeListOptionsColumn
        ''' <summary>
        ''' These flags are stored only, since the stub has no in-place editor, column moving or
        ''' sorting, so unlike in DevExpress they have no effect.
        ''' </summary>
        Public Property AllowEdit As Boolean = True
        Public Property AllowMove As Boolean = True
        Public Property AllowSort As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    ''' <summary>A column of the tree list; the node value with the same index belongs to it.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class TreeListColumn
        Inherits Component
        Private _visible As Boolean
        Private _visibleIndex As Integer = -1
        Friend Owner As TreeList

        Public Property FieldName As String = ""
        Public Property Caption As String = ""
        Public Property Name As String = ""
        Public Property Width As Integer = 50
        Public Property SummaryFooterStrFormat As String = ""
        Public ReadOnly Property OptionsColumn As New TreeListOptionsColumn

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value AndAlso _visibleIndex < 0 Then _visibleIndex = If(Owner Is Nothing, 0, Owner.Columns.Where(Function(c) c.Visible AndAlso c IsNot Me).Count())
                If Not value Then _visibleIndex = -1
                Owner?.RefreshTexts()
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = value
                _visible = value >= 0
                Owner?.RefreshTexts()
            End Set
        End Property
    End Class

    Public Class TreeListColumnCollection
        Implements IEnumerable(Of TreeListColumn)

        Private ReadOnly _list As New List(Of TreeListColumn)
        Private ReadOnly _owner As TreeList

        Friend Sub New(owner As TreeList)
            _owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TreeListColumn
            Get
                Return _list(index)
            End Get
        End Property

        Friend Function ColumnByFieldName(fieldName As String) As TreeListColumn
            Return _list.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function IndexOf(column As TreeListColumn) As Integer
            Return _list.IndexOf(column)
        End Function

        Public Sub Add(column As TreeListColumn)
            column.Owner = _owner
            _list.Add(column)
            _owner.RefreshTexts()
        End Sub

        Public Sub AddRange(columns As TreeListColumn())
            For Each c In columns
                Add(c)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of TreeListColumn) Implements IEnumerable(Of TreeListColumn).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
