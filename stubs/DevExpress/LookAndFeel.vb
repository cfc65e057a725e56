' Stand-in for DevExpress (not served by any registry): DevExpress.LookAndFeel. The skin name is kept; the
' stand-in draws with the system colours whatever the skin.
Namespace DevExpress.LookAndFeel

    ''' <summary>Look and feel settings: Default is the application's; others follow it unless set themselves.</summary>
    Public Class UserLookAndFeel
        Private Shared ReadOnly _default As New UserLookAndFeel With {._skinName = "DevExpress Style"}
        Private _skinName As String

        Public Shared ReadOnly Property [Default] As UserLookAndFeel
            Get
                Return _default
            End Get
        End Property

        Public Property UseDefaultLookAndFeel As Boolean = True

        ''' <summary>The look and feel in effect: Default unless this one is used on its own.</summary>
        Public ReadOnly Property ActiveLookAndFeel As UserLookAndFeel
            Get
                If UseDefaultLookAndFeel AndAlso Me IsNot _default Then Return _default
                Return Me
            End Get
        End Property

        Public Property SkinName As String
            Get
                Return If(_skinName, _default._skinName)
            End Get
            Set(value As String)
                SetSkinStyle(value)
            End Set
        End Property

        Public Sub SetSkinStyle(skinName As String)
            _skinName = skinName
            If Me IsNot _default Then UseDefaultLookAndFeel = False
        End Sub
    End Class

End Namespace
