' Stand-in for DevExpress (not served by any registry): DevExpress.XtraTab on the framework's TabControl.
Imports System.ComponentModel

Namespace DevExpress.XtraTab

    Public Enum TabOrientation
        [Default] = 0
        Horizontal = 1
        Vertical = 2
    End Enum

    Public Class XtraTabPage
        Inherits TabPage
    End Class

    ''' <summary>A tab control holding XtraTabPages; SelectedTabPage may be set before the page is added.</summary>
    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private _pending As XtraTabPage

        ''' <summary>
        ''' The value is only stored and never applied to the tabs in this stub, whereas in
        ''' DevExpress it sets the orientation of the tab headers.
        ''' </summary>
        Public Property HeaderOrientation As TabOrientation = TabOrientation.Default

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing AndAlso TabPages.Contains(value) Then
                    SelectedTab = value
                    _pending = Nothing
                Else
                    _pending = value
                End If
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If _pending IsNot Nothing AndAlso e.Control Is _pending Then SelectedTabPage = _pending
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _pending IsNot Nothing Then SelectedTabPage = _pending
        End Sub
    End Class

End Namespace
