' Stand-in for DevExpress (not served by any registry): DevExpress.XtraBars bar items, links and menus,
' drawn as System.Windows.Forms ToolStrip items.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    Public Enum BarItemVisibility
        Always = 0
        Never = 1
        OnlyInCustomizing = 2
        OnlyInRuntime = 3
    End Enum

    Public Enum BarItemLinkAlignment
        [Default] = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum BarButtonStyle
        [Default] = 0
        Check = 1
        DropDown = 2
        CheckDropDown = 3
    End Enum

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class ItemClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub
    End Class

    Public Class BarItemImageOptions
        Public Property Image As Image
        Public Property LargeImage As Image
        Public Property SvgImage As Global.DevExpress.Utils.Svg.SvgImage
    End Class

    ''' <summary>Holds the bar items of a form; bar items made with a manager are added to its Items.</summary>
    Public Class BarManager
        Inherits Component
        Public ReadOnly Property Items As New BarItems
    End Class

    Public Class BarItems
        Inherits System.Collections.ObjectModel.Collection(Of BarItem)
        Public Sub AddRange(items As BarItem())
            For Each it In items
                If it IsNot Nothing AndAlso Not Contains(it) Then Add(it)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A command of a bar or ribbon. Each link to it (a ribbon group, a sub menu) shows it as a ToolStripItem;
    ''' clicking one raises ItemClick. Caption, Enabled and Visibility are mirrored on every shown link.
    ''' </summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class BarItem
        Inherits Component

        Private _caption As String = ""
        Private _enabled As Boolean = True
        Private _visibility As BarItemVisibility = BarItemVisibility.Always
        Private _superTip As SuperToolTip
        Friend ReadOnly Links As New List(Of BarItemLink)

        Public Event ItemClick As ItemClickEventHandler

        Public Sub New()
        End Sub

        Public Sub New(manager As BarManager, caption As String)
            Me.Caption = caption
            Me.Manager = manager
            If manager IsNot Nothing Then manager.Items.Add(Me)
        End Sub

        Public Property Manager As BarManager
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property Id As Integer
        Public Property Alignment As BarItemLinkAlignment = BarItemLinkAlignment.Default
        ''' <summary>
        ''' RibbonStyle, CausesValidation and the width properties are only stored and no view reads
        ''' them, whereas DevExpress uses them to lay out ribbon links and to validate the focused
        ''' control before a click.
        ''' </summary>
        Public Property RibbonStyle As Ribbon.RibbonItemStyles = Ribbon.RibbonItemStyles.All
        Public Property CausesValidation As Boolean
        Public Property LargeWidth As Integer
        Public Property SmallWithTextWidth As Integer
        Public Property SmallWithoutTextWidth As Integer
        Public ReadOnly Property ImageOptions As New BarItemImageOptions

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                UpdateViews()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                UpdateViews()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _visibility
            End Get
            Set(value As BarItemVisibility)
                _visibility = value
                UpdateViews()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                UpdateViews()
            End Set
        End Property

        Friend ReadOnly Property IsShown As Boolean
            Get
                Return _visibility = BarItemVisibility.Always OrElse _visibility = BarItemVisibility.OnlyInRuntime
            End Get
        End Property

        Public Sub PerformClick()
            OnClick(If(Links.Count > 0, Links(0), Nothing))
        End Sub

        Protected Friend Overridable Sub OnClick(link As BarItemLink)
            If Not Enabled Then Return
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, link))
        End Sub

        ''' <summary>Makes the ToolStripItem that shows this item for one link.</summary>
        Friend Overridable Function CreateView(link As BarItemLink) As ToolStripItem
            Dim b As ToolStripItem
            If link.InMenu Then
                b = New ToolStripMenuItem
            Else
                b = New ToolStripButton With {.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                                              .TextImageRelation = TextImageRelation.ImageBeforeText}
            End If
            AddHandler b.Click, Sub() OnClick(link)
            Return b
        End Function

        ''' <summary>Copies caption, state and image to a shown link.</summary>
        Friend Overridable Sub UpdateView(v As ToolStripItem)
            v.Text = _caption
            v.Name = Name
            v.Enabled = _enabled
            v.Visible = IsShown
            v.Alignment = If(Alignment = BarItemLinkAlignment.Right, ToolStripItemAlignment.Right, ToolStripItemAlignment.Left)
            ' Only raster images reach the view: ImageOptions.SvgImage is never drawn here, unlike
            ' DevExpress, which renders it on the link.
            Dim img = If(ImageOptions.Image, ImageOptions.LargeImage)
            If img IsNot Nothing Then v.Image = img
            v.ToolTipText = If(_superTip IsNot Nothing AndAlso Not _superTip.IsEmpty, _superTip.ToString(), "")
        End Sub

        Friend Sub UpdateViews()
            For Each l In Links
                If l.View IsNot Nothing Then UpdateView(l.View)
                l.Collection?.OnItemChanged()
            Next
        End Sub
    End Class

    ''' <summary>One place where a bar item is shown.</summary>
    Public Class BarItemLink
        Friend View As ToolStripItem
        Friend InMenu As Boolean
        Friend Collection As BarItemLinkCollection
        Public ReadOnly Property Item As BarItem

        Friend Sub New(item As BarItem)
            Me.Item = item
        End Sub

        ''' <summary>The ToolStripItem showing this link (made on first use).</summary>
        Friend Function GetView() As ToolStripItem
            If View Is Nothing Then
                View = Item.CreateView(Me)
                Item.UpdateView(View)
            End If
            Return View
        End Function

        Friend Sub Detach()
            Item.Links.Remove(Me)
            If View IsNot Nothing Then
                View.Owner?.Items.Remove(View)
                View.Dispose()
                View = Nothing
            End If
        End Sub
    End Class

    ''' <summary>The links of a ribbon group, sub menu or popup menu; Changed lets the owner redraw them.</summary>
    Public Class BarItemLinkCollection
        Implements IEnumerable(Of BarItemLink)

        Private ReadOnly _links As New List(Of BarItemLink)
        Friend Event Changed As EventHandler
        ''' <summary>Raised when a linked item's caption, state or visibility changed.</summary>
        Friend Event ItemChanged As EventHandler
        ''' <summary>True for drop-down menus: links are shown as menu items.</summary>
        Friend Property IsMenu As Boolean

        Public Function Add(item As BarItem) As BarItemLink
            Dim l As New BarItemLink(item) With {.InMenu = IsMenu, .Collection = Me}
            item.Links.Add(l)
            _links.Add(l)
            RaiseEvent Changed(Me, EventArgs.Empty)
            Return l
        End Function

        Public Sub Clear()
            For Each l In _links
                l.Detach()
            Next
            _links.Clear()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _links.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As BarItemLink
            Get
                Return _links(index)
            End Get
        End Property

        Friend Sub OnItemChanged()
            RaiseEvent ItemChanged(Me, EventArgs.Empty)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of BarItemLink) Implements IEnumerable(Of BarItemLink).GetEnumerator
            Return _links.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>Puts the views of all links into a ToolStripItemCollection (replacing what was there).</summary>
        Friend Sub FillItems(target As ToolStripItemCollection)
            target.Clear()
            For Each l In _links
                target.Add(l.GetView())
            Next
        End Sub
    End Class

    ''' <summary>The designer's way of listing the links of a sub menu.</summary>
    Public Class LinkPersistInfo
        Public ReadOnly Property Item As BarItem
        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub
    End Class

    Public Class LinksInfo
        Private ReadOnly _links As BarItemLinkCollection
        Friend Sub New(links As BarItemLinkCollection)
            _links = links
        End Sub
        Public Sub AddRange(infos As LinkPersistInfo())
            For Each i In infos
                _links.Add(i.Item)
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem

        Public Sub New()
        End Sub
        Public Sub New(manager As BarManager, caption As String)
            MyBase.New(manager, caption)
        End Sub

        ''' <summary>
        ''' These three are only stored, and the view stays a plain button whatever the style,
        ''' whereas in DevExpress a Check button stays pressed after a click and a DropDown button
        ''' opens its drop-down control.
        ''' </summary>
        Public Property ButtonStyle As BarButtonStyle = BarButtonStyle.Default
        Public Property ActAsDropDown As Boolean
        Public Property DropDownEnabled As Boolean = True
    End Class

    ''' <summary>An item that opens a list of other items (its ItemLinks) as a drop-down.</summary>
    Public MustInherit Class BarCustomContainerItem
        Inherits BarItem

        Public ReadOnly Property ItemLinks As New BarItemLinkCollection With {.IsMenu = True}
        Public ReadOnly Property LinksPersistInfo As LinksInfo

        Protected Sub New()
            LinksPersistInfo = New LinksInfo(ItemLinks)
            AddHandler ItemLinks.Changed, Sub() RefillDropDowns()
        End Sub

        Public Function AddItem(item As BarItem) As BarItemLink
            Return ItemLinks.Add(item)
        End Function

        Friend Overrides Function CreateView(link As BarItemLink) As ToolStripItem
            Dim d As ToolStripDropDownItem
            If link.InMenu Then
                d = New ToolStripMenuItem
            Else
                d = New ToolStripDropDownButton With {.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
                                                      .TextImageRelation = TextImageRelation.ImageBeforeText}
            End If
            ItemLinks.FillItems(d.DropDownItems)
            AddHandler d.DropDownOpening, Sub() ItemLinks.FillItems(d.DropDownItems)
            Return d
        End Function

        Private Sub RefillDropDowns()
            For Each l In Links
                Dim d = TryCast(l.View, ToolStripDropDownItem)
                If d IsNot Nothing Then ItemLinks.FillItems(d.DropDownItems)
            Next
        End Sub
    End Class

    Public Class BarSubItem
        Inherits BarCustomContainerItem
    End Class

    Public Class BarLinkContainerItem
        Inherits BarCustomContainerItem
    End Class

    ''' <summary>A caption shown as text.</summary>
    Public Class BarStaticItem
        Inherits BarItem
        Friend Overrides Function CreateView(link As BarItemLink) As ToolStripItem
            Dim l As New ToolStripLabel
            AddHandler l.Click, Sub() OnClick(link)
            Return l
        End Function
    End Class

    ''' <summary>A bold caption heading a group of items.</summary>
    Public Class BarHeaderItem
        Inherits BarItem
        Friend Overrides Function CreateView(link As BarItemLink) As ToolStripItem
            Return New ToolStripLabel With {.Font = New Font(System.Windows.Forms.Control.DefaultFont, FontStyle.Bold)}
        End Function
    End Class

    ''' <summary>A list of strings to choose from (none are set by the parts).</summary>
    Public Class BarListItem
        Inherits BarItem
    End Class

    ''' <summary>An on/off switch: a click toggles Checked and raises CheckedChanged.</summary>
    Public Class BarToggleSwitchItem
        Inherits BarItem
        Private _checked As Boolean

        Public Event CheckedChanged As ItemClickEventHandler

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If _checked = value Then Return
                _checked = value
                UpdateViews()
                RaiseEvent CheckedChanged(Me, New ItemClickEventArgs(Me, If(Links.Count > 0, Links(0), Nothing)))
            End Set
        End Property

        Protected Friend Overrides Sub OnClick(link As BarItemLink)
            If Not Enabled Then Return
            Checked = Not Checked
            MyBase.OnClick(link)
        End Sub

        Friend Overrides Sub UpdateView(v As ToolStripItem)
            MyBase.UpdateView(v)
            ' The switch state is drawn as text added after the caption (for a caption "Sound"
            ' that is on: "Sound  [ I ]"), plus the Checked mark of a button or menu item, instead
            ' of the switch graphic DevExpress paints.
            v.Text = Caption & If(_checked, "  [ I ]", "  [ O ]")
            If TypeOf v Is ToolStripButton Then CType(v, ToolStripButton).Checked = _checked
            If TypeOf v Is ToolStripMenuItem Then CType(v, ToolStripMenuItem).Checked = _checked
        End Sub
    End Class

    ''' <summary>
    ''' Shows the editor its repository item (Edit) makes, after its caption. EditValue is the editor's value.
    ''' </summary>
    Public Class BarEditItem
        Inherits BarItem
        Private _edit As RepositoryItem
        Private _editValue As Object
        Private ReadOnly _editors As New List(Of BaseEdit)
        Private _syncing As Boolean

        Public Event EditValueChanged As EventHandler

        Private _editWidth As Integer = 100

        Public Property IEBehavior As Boolean

        Public Property EditWidth As Integer
            Get
                Return _editWidth
            End Get
            Set(value As Integer)
                _editWidth = value
                UpdateViews()
            End Set
        End Property

        ''' <summary>The repository item whose editor is shown; links already shown get the new editor.</summary>
        Public Property Edit As RepositoryItem
            Get
                Return _edit
            End Get
            Set(value As RepositoryItem)
                _edit = value
                For Each l In Links.ToArray()
                    If l.View Is Nothing Then Continue For
                    Dim owner = l.View.Owner
                    Dim idx = If(owner IsNot Nothing, owner.Items.IndexOf(l.View), -1)
                    owner?.Items.Remove(l.View)
                    l.View.Dispose()
                    l.View = Nothing
                    If idx >= 0 Then owner.Items.Insert(idx, l.GetView())
                Next
            End Set
        End Property

        ''' <summary>The value of the hosted editor (kept here too, so it is there before the editor is shown).</summary>
        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                If Equals(_editValue, value) Then Return
                _editValue = value
                _syncing = True
                Try
                    For Each ed In _editors
                        ed.EditValue = value
                    Next
                Finally
                    _syncing = False
                End Try
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Function CreateView(link As BarItemLink) As ToolStripItem
            Dim panel As New Panel With {.Height = 22, .Margin = Padding.Empty, .Font = System.Windows.Forms.Control.DefaultFont}
            Dim cap As New System.Windows.Forms.Label With {.AutoSize = True, .Font = panel.Font}
            panel.Controls.Add(cap)
            Dim editor As BaseEdit = If(_edit IsNot Nothing, _edit.CreateEditor(), New TextEdit)
            editor.Font = panel.Font
            If _editValue IsNot Nothing Then editor.EditValue = _editValue
            AddHandler editor.EditValueChanged, Sub()
                                                    If _syncing Then Return
                                                    EditValue = editor.EditValue
                                                End Sub
            AddHandler editor.Click, Sub() OnClick(link)
            _editors.Add(editor)
            AddHandler editor.Disposed, Sub() _editors.Remove(editor)
            panel.Controls.Add(editor)
            AddHandler panel.Layout, Sub()
                                         cap.Location = New Point(2, (panel.Height - cap.Height) \ 2)
                                         editor.SetBounds(If(cap.Text = "", 0, cap.Right + 4), (panel.Height - editor.Height) \ 2, EditWidth, 20)
                                     End Sub
            Return New ToolStripControlHost(panel) With {.AutoSize = False, .Tag = cap, .Margin = New Padding(1)}
        End Function

        Friend Overrides Sub UpdateView(v As ToolStripItem)
            Dim cap = TryCast(v.Tag, System.Windows.Forms.Label)
            MyBase.UpdateView(v)
            v.Text = ""
            If cap IsNot Nothing Then
                cap.Text = Caption
                Dim w = If(Caption = "", 0, TextRenderer.MeasureText(Caption, cap.Font).Width + 6)
                v.Size = New Size(w + EditWidth + 2, 24)
            End If
        End Sub
    End Class

    ''' <summary>Base of the pop-ups (a context menu of item links).</summary>
    Public MustInherit Class PopupControl
        Inherits Component
        Implements ISupportInitialize

        Public Property Ribbon As Ribbon.RibbonControl
        Public Property Name As String = ""
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection With {.IsMenu = True}

        Protected Sub New()
        End Sub
        Protected Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        ''' <summary>Shows the links as a context menu at a screen point.</summary>
        Public Sub ShowPopup(screenPoint As Point)
            Dim m As New ContextMenuStrip
            ItemLinks.FillItems(m.Items)
            m.Show(screenPoint)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class PopupMenu
        Inherits PopupControl
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

End Namespace
