' Stand-in for DevExpress (not served by any registry): DevExpress.Skins. A skin is its name; its colours are
' the system colours of the same meaning.
Namespace DevExpress.Skins

    Public NotInheritable Class SkinManager
        Private Sub New()
        End Sub
        ''' <summary>Skinned title bars: the stand-in keeps the system's window frames.</summary>
        Public Shared Sub EnableFormSkins()
        End Sub
        Public Shared Sub EnableMdiFormSkins()
        End Sub
    End Class

    ''' <summary>Names of the colours every skin defines.</summary>
    Public NotInheritable Class CommonColors
        Private Sub New()
        End Sub
        Public Const DisabledControl As String = "DisabledControl"
        Public Const DisabledText As String = "DisabledText"
        Public Const Control As String = "Control"
        Public Const ControlText As String = "ControlText"
        Public Const Window As String = "Window"
        Public Const WindowText As String = "WindowText"
        Public Const Info As String = "Info"
        Public Const InfoText As String = "InfoText"
        Public Const Highlight As String = "Highlight"
        Public Const HighlightText As String = "HighlightText"
        Public Const Critical As String = "Critical"
        Public Const Warning As String = "Warning"
        Public Const Question As String = "Question"
        Public Const Information As String = "Information"
        Public Const HotTrackedColor As String = "HotTrackedColor"
    End Class

    Public Class SkinColors
        Private ReadOnly _colors As New Dictionary(Of String, Color)(StringComparer.OrdinalIgnoreCase) From {
            {CommonColors.DisabledControl, SystemColors.Control},
            {CommonColors.DisabledText, SystemColors.GrayText},
            {CommonColors.Control, SystemColors.Control},
            {CommonColors.ControlText, SystemColors.ControlText},
            {CommonColors.Window, SystemColors.Window},
            {CommonColors.WindowText, SystemColors.WindowText},
            {CommonColors.Info, SystemColors.Info},
            {CommonColors.InfoText, SystemColors.InfoText},
            {CommonColors.Highlight, SystemColors.Highlight},
            {CommonColors.HighlightText, SystemColors.HighlightText},
            {CommonColors.Critical, Color.Firebrick},
            {CommonColors.Warning, Color.DarkOrange},
            {CommonColors.Question, Color.SteelBlue},
            {CommonColors.Information, Color.RoyalBlue},
            {CommonColors.HotTrackedColor, SystemColors.HotTrack}}

        ''' <summary>The colour of that name; Color.Empty for a name the skin does not define.</summary>
        Public Function GetColor(name As String) As Color
            Dim c As Color
            If name IsNot Nothing AndAlso _colors.TryGetValue(name, c) Then Return c
            Return Color.Empty
        End Function

    End Class

    Public Class Skin
        Public ReadOnly Property Name As String
        Public ReadOnly Property Colors As New SkinColors
        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public NotInheritable Class CommonSkins
        Private Sub New()
        End Sub
        Public Shared Function GetSkin(provider As LookAndFeel.UserLookAndFeel) As Skin
            ' Each call builds a new Skin whose colours are the same system colours whatever
            ' SkinName is, unlike DevExpress, which returns the skin registered under that name
            ' with that skin's own colours.
            Return New Skin(If(provider, LookAndFeel.UserLookAndFeel.Default).ActiveLookAndFeel.SkinName)
        End Function
    End Class

End Namespace
