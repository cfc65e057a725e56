' Stand-in for DevExpress (not served by any registry): DevExpress.Utils (appearance, tool tips, formats, enums).
Imports System.ComponentModel

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    ''' <summary>Display/edit format of an editor: FormatString with FormatType, applied by GetDisplayText.</summary>
    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None

        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            ' FormatType is never read, so a FormatString is applied to any IFormattable value
            ' even with FormatType.None, which in DevExpress means that no formatting is done.
            If FormatString <> "" AndAlso TypeOf value Is IFormattable Then
                If FormatString.Contains("{") Then Return String.Format(FormatString, value)
                Return CType(value, IFormattable).ToString(FormatString, Nothing)
            End If
            Return value.ToString()
        End Function
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment = HorzAlignment.Default
    End Class

    Public Class AppearanceOptions
        Public Property UseTextOptions As Boolean
    End Class

    ''' <summary>Colours, font and text options of a painted element.</summary>
    Public Class AppearanceObject
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Font As System.Drawing.Font = System.Windows.Forms.Control.DefaultFont
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class

    ' ---- Tool tips ----

    Public MustInherit Class BaseToolTipItem
        Inherits Component
    End Class

    Public Class ToolTipItem
        Inherits BaseToolTipItem
        Public Property Text As String = ""
        Public Property LeftIndent As Integer
        Public Property Image As Image
    End Class

    Public Class ToolTipTitleItem
        Inherits ToolTipItem
    End Class

    Public Class ToolTipSeparatorItem
        Inherits BaseToolTipItem
    End Class

    Public Class ToolTipItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseToolTipItem)
    End Class

    Public Class ToolTipTitleItemInfo
        Public Property Text As String = ""
        Public Property Image As Image
    End Class

    Public Class SuperToolTipSetupArgs
        Public ReadOnly Property Title As New ToolTipTitleItemInfo
        Public ReadOnly Property Contents As New ToolTipTitleItemInfo
        Public ReadOnly Property Footer As New ToolTipTitleItemInfo
        Public Property ShowFooterSeparator As Boolean
    End Class

    ''' <summary>A tool tip made of title, text and footer items; ToString gives the plain text shown.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New ToolTipItemCollection
        Public Property AllowHtmlText As DefaultBoolean = DefaultBoolean.Default

        Public Sub Setup(args As SuperToolTipSetupArgs)
            Items.Clear()
            If args.Title.Text <> "" Then Items.Add(New ToolTipTitleItem With {.Text = args.Title.Text, .Image = args.Title.Image})
            If args.Contents.Text <> "" Then Items.Add(New ToolTipItem With {.Text = args.Contents.Text, .Image = args.Contents.Image})
            If args.Footer.Text <> "" OrElse args.Footer.Image IsNot Nothing Then
                If args.ShowFooterSeparator Then Items.Add(New ToolTipSeparatorItem)
                Items.Add(New ToolTipTitleItem With {.Text = args.Footer.Text, .Image = args.Footer.Image})
            End If
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Items.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Only the text of ToolTipItem entries is joined; images and separators are dropped, and
        ''' AllowHtmlText is not used, so HTML tags stay in the text. DevExpress draws the items
        ''' themselves, with HTML formatting when it is allowed.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim lines As New List(Of String)
            For Each it In Items
                Dim ti = TryCast(it, ToolTipItem)
                If ti IsNot Nothing AndAlso ti.Text <> "" Then lines.Add(ti.Text)
            Next
            Return String.Join(Environment.NewLine, lines)
        End Function
    End Class

    Public Class HyperlinkClickEventArgs
        Inherits EventArgs
        Public Property Link As String = ""
    End Class

    ''' <summary>A point with Single coordinates (report layout).</summary>
    <Serializable>
    Public Structure PointFloat
        Public Property X As Single
        Public Property Y As Single
        Public Sub New(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

End Namespace

Namespace DevExpress.Utils.Svg

    ''' <summary>A vector image read from resources; only kept and handed on.</summary>
    <Serializable>
    Public Class SvgImage
        Public Property Data As Byte()
    End Class

End Namespace

Namespace DevExpress.Utils.Drawing

    Public Enum ObjectState
        Normal = 0
        Hot = 1
        Pressed = 2
        Disabled = 4
        Selected = 8
    End Enum

    ''' <summary>The graphics a custom-draw handler paints on.</summary>
    Public Class GraphicsCache
        Implements IDisposable
        Public ReadOnly Property Graphics As Graphics
        Public Sub New(g As Graphics)
            Graphics = g
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ObjectInfoArgs
        Public Property Cache As GraphicsCache
        Public Property Bounds As Rectangle
        Public Property State As ObjectState = ObjectState.Normal
        Public Property Graphics As Graphics
    End Class

    Public Class StyleObjectInfoArgs
        Inherits ObjectInfoArgs
        Public Property Appearance As AppearanceObject = New AppearanceObject
    End Class

    Public Class HeaderObjectInfoArgs
        Inherits StyleObjectInfoArgs
        Public Property Caption As String = ""
        Public Property CaptionRect As Rectangle
    End Class

    ''' <summary>Paints an info object: a raised box with its caption (header) or just the box.</summary>
    Public Class ObjectPainter
        Public Overridable Sub DrawObject(e As ObjectInfoArgs)
            Dim g = If(e.Graphics, e.Cache?.Graphics)
            If g Is Nothing Then Return
            If e.Bounds.Width > 0 AndAlso e.Bounds.Height > 0 Then
                ControlPaint.DrawButton(g, e.Bounds, If(e.State = ObjectState.Pressed, ButtonState.Pushed, ButtonState.Normal))
            End If
            Dim h = TryCast(e, HeaderObjectInfoArgs)
            If h IsNot Nothing AndAlso h.Caption <> "" Then
                TextRenderer.DrawText(g, h.Caption, h.Appearance.Font, h.CaptionRect, SystemColors.ControlText,
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            End If
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Menu

    ''' <summary>What editors take as MenuManager (the ribbon).</summary>
    Public Interface IDXMenuManager
    End Interface

End Namespace
