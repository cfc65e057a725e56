' Stand-in for DevExpress (not served by any registry): DevExpress.XtraBars.Ribbon. The ribbon is a strip
' of tabs (one per page); each page shows its groups side by side, each group a row of captioned buttons.
Imports System.ComponentModel

Namespace DevExpress.XtraBars.Ribbon

    <Flags>
    Public Enum RibbonItemStyles
        [Default] = 0
        Large = 1
        SmallWithText = 2
        SmallWithoutText = 4
        All = 7
    End Enum

    Public Enum RibbonPageGroupState
        Auto = 0
        Expanded = 1
        Collapsed = 2
    End Enum

    Public Class FormIconOptions
        Public Property Icon As Icon
        Public Property Image As Image
        Public Property SvgImage As Global.DevExpress.Utils.Svg.SvgImage
    End Class

    ''' <summary>A form with a ribbon on top and a status bar below.</summary>
    Public Class RibbonForm
        Inherits System.Windows.Forms.Form

        Private _ribbon As RibbonControl
        Private _iconOptions As New FormIconOptions

        Public Property Ribbon As RibbonControl
            Get
                Return _ribbon
            End Get
            Set(value As RibbonControl)
                _ribbon = value
                If value IsNot Nothing AndAlso Not Controls.Contains(value) Then Controls.Add(value)
            End Set
        End Property

        Public Property StatusBar As RibbonStatusBar

        Public ReadOnly Property IconOptions As FormIconOptions
            Get
                Return _iconOptions
            End Get
        End Property

        Protected Overrides Sub OnLoad(e As EventArgs)
            ' Only IconOptions.Icon reaches the form, unlike DevExpress, which also uses Image and
            ' SvgImage as the form's icon.
            If _iconOptions.Icon IsNot Nothing Then Icon = _iconOptions.Icon
            MyBase.OnLoad(e)
        End Sub
    End Class

    Public Class RibbonBarManager
        Inherits BarManager
        Public ReadOnly Property Ribbon As RibbonControl
        Public Sub New(ribbon As RibbonControl)
            Me.Ribbon = ribbon
        End Sub
    End Class

    ''' <summary>The pages of a ribbon or the groups of a page: each change lays the owner out again.</summary>
    Public Class RibbonLayoutCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)
        Private ReadOnly _layout As Action
        Friend Sub New(layout As Action)
            _layout = layout
        End Sub
        Public Sub AddRange(items As T())
            For Each it In items
                Add(it)
            Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            _layout()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _layout()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _layout()
        End Sub
    End Class

    Public Class RibbonPageCollection
        Inherits RibbonLayoutCollection(Of RibbonPage)
        Friend Sub New(owner As RibbonControl)
            MyBase.New(AddressOf owner.LayoutPages)
        End Sub
    End Class

    Public Class RibbonPageGroupCollection
        Inherits RibbonLayoutCollection(Of RibbonPageGroup)
        Friend Sub New(owner As RibbonPage)
            MyBase.New(AddressOf owner.LayoutGroups)
        End Sub
    End Class

    Public Class RepositoryItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of XtraEditors.Repository.RepositoryItem)
        Public Sub AddRange(items As XtraEditors.Repository.RepositoryItem())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

    ''' <summary>The ribbon: a tab per page; the bar items it holds; the manager new items attach to.</summary>
    <DesignTimeVisible(True)>
    Public Class RibbonControl
        Inherits System.Windows.Forms.Control
        Implements ISupportInitialize, Global.DevExpress.Utils.Menu.IDXMenuManager

        Private ReadOnly _tabs As New TabControl With {.Dock = DockStyle.Fill}

        Public ReadOnly Property Pages As RibbonPageCollection
        Public ReadOnly Property Items As New BarItems
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection
        Public ReadOnly Property Manager As RibbonBarManager
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem With {.Name = "ExpandCollapseItem"}
        Public Property MaxItemId As Integer
        Public Property StatusBar As RibbonStatusBar

        Public Sub New()
            Pages = New RibbonPageCollection(Me)
            Manager = New RibbonBarManager(Me)
            Dock = DockStyle.Top
            Height = 120
            Controls.Add(_tabs)
            AddHandler _tabs.Click, Sub(s, e) OnClick(e)
        End Sub

        ''' <summary>Shows one tab per page, in the order of Pages.</summary>
        Friend Sub LayoutPages()
            Dim wanted = Pages.Select(Function(p) p.TabPage).ToList()
            For Each tp In _tabs.TabPages.Cast(Of TabPage).ToList()
                If Not wanted.Contains(tp) Then _tabs.TabPages.Remove(tp)
            Next
            For i = 0 To wanted.Count - 1
                Dim idx = _tabs.TabPages.IndexOf(wanted(i))
                If idx <> i Then
                    If idx >= 0 Then _tabs.TabPages.Remove(wanted(i))
                    _tabs.TabPages.Insert(i, wanted(i))
                End If
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            LayoutPages()
        End Sub
    End Class

    ''' <summary>A page of the ribbon: one tab showing its groups.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonPage
        Inherits Component

        Private _text As String = ""
        Friend ReadOnly TabPage As New TabPage
        Private ReadOnly _flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .AutoScroll = True}

        Public ReadOnly Property Groups As RibbonPageGroupCollection
        Public Property Name As String = ""

        Public Sub New()
            Groups = New RibbonPageGroupCollection(Me)
            TabPage.Controls.Add(_flow)
        End Sub

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                TabPage.Text = _text
            End Set
        End Property

        Friend Sub LayoutGroups()
            _flow.SuspendLayout()
            _flow.Controls.Clear()
            For Each g In Groups
                _flow.Controls.Add(g.Panel)
            Next
            _flow.ResumeLayout()
        End Sub

        Public Overrides Function ToString() As String
            Return _text
        End Function
    End Class

    ''' <summary>A captioned group of a page: its item links shown as a row of buttons.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RibbonPageGroup
        Inherits Component

        ''' <summary>Items per column: the ribbon shows small items three to a column.</summary>
        Private Const RowsPerColumn As Integer = 3
        Private Const RowHeight As Integer = 25
        Private _text As String = ""
        Friend ReadOnly Panel As New Panel With {.Margin = New Padding(2, 2, 4, 2), .BorderStyle = BorderStyle.FixedSingle}
        Private ReadOnly _strips As New List(Of ToolStrip)
        Private ReadOnly _caption As New System.Windows.Forms.Label With {.TextAlign = ContentAlignment.MiddleCenter, .AutoSize = False,
                                                                          .Height = 16, .ForeColor = SystemColors.GrayText}

        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
        Public Property Name As String = ""
        ''' <summary>
        ''' State is stored but never read, so a group never collapses here, unlike DevExpress,
        ''' where Collapsed shows the group as a single drop-down button.
        ''' </summary>
        Public Property State As RibbonPageGroupState = RibbonPageGroupState.Auto
        Public Property AllowTextClipping As Boolean = True
        Public Property CaptionButtonVisible As Global.DevExpress.Utils.DefaultBoolean = Global.DevExpress.Utils.DefaultBoolean.Default

        Public Sub New()
            Panel.Controls.Add(_caption)
            AddHandler ItemLinks.Changed, Sub() LayoutItems()
            AddHandler ItemLinks.ItemChanged, Sub() Arrange()
            Arrange()
        End Sub

        ''' <summary>Puts each link's view on a one-item ToolStrip of its own, then arranges them.</summary>
        Private Sub LayoutItems()
            Panel.SuspendLayout()
            For Each st In _strips
                st.Items.Clear()
                Panel.Controls.Remove(st)
                st.Dispose()
            Next
            _strips.Clear()
            For Each l In ItemLinks
                Dim v = l.GetView()
                If TypeOf v Is ToolStripButton OrElse TypeOf v Is ToolStripDropDownButton Then v.TextImageRelation = TextImageRelation.ImageBeforeText
                Dim st As New ToolStrip With {.Dock = DockStyle.None, .AutoSize = True, .GripStyle = ToolStripGripStyle.Hidden, .CanOverflow = False,
                                              .RenderMode = ToolStripRenderMode.System, .Font = System.Windows.Forms.Control.DefaultFont,
                                              .Padding = Padding.Empty, .Tag = l}
                st.Items.Add(v)
                _strips.Add(st)
                Panel.Controls.Add(st)
            Next
            Panel.ResumeLayout(False)
            Arrange()
        End Sub

        ''' <summary>Places the shown items in columns of three, the caption below; sizes the group to fit.</summary>
        Private Sub Arrange()
            ' Every shown item takes one row of a three-row column and its item style is not
            ' consulted, unlike DevExpress, where a large item spans the full height of the group.
            Dim x = 2, row = 0, colWidth = 0
            For Each st In _strips
                Dim shown = CType(st.Tag, BarItemLink).Item.IsShown
                st.Visible = shown
                If Not shown Then Continue For
                Dim w = st.GetPreferredSize(Size.Empty).Width
                st.SetBounds(x, 2 + row * RowHeight, w, RowHeight - 1)
                colWidth = Math.Max(colWidth, w)
                row += 1
                If row = RowsPerColumn Then
                    x += colWidth + 2
                    row = 0
                    colWidth = 0
                End If
            Next
            x += colWidth + 2
            Dim width = Math.Max(x, TextRenderer.MeasureText(_text, _caption.Font).Width + 12)
            _caption.SetBounds(0, 2 + RowsPerColumn * RowHeight, width, 16)
            Panel.Size = New Size(width + 2, 2 + RowsPerColumn * RowHeight + 18)
        End Sub

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                _caption.Text = _text
                Arrange()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Panel.Enabled
            End Get
            Set(value As Boolean)
                Panel.Enabled = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return _text
        End Function
    End Class

    ''' <summary>The (empty) status bar below a ribbon form.</summary>
    Public Class RibbonStatusBar
        Inherits System.Windows.Forms.Control

        Public Property Ribbon As RibbonControl

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 24
        End Sub
    End Class

    ''' <summary>A drop-down gallery; kept as a pop-up of item links.</summary>
    Public Class GalleryDropDown
        Inherits PopupControl
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

End Namespace
