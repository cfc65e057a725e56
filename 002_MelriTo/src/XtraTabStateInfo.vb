' Saved state of a tab control, adding the orientation of its tab headers to the inherited
' geometry.
Imports DevExpress.XtraTab

<Serializable>
Public Class XtraTabStateInfo
    Inherits ControlStateInfo
    ''' <summary>
    ''' Starts at TabOrientation.Default, so an instance whose setter is never called keeps that
    ''' value.
    ''' </summary>
    Private myHeaderOrientation As TabOrientation = TabOrientation.Default
    Public Property HeaderOrientation() As TabOrientation
        Get
            Return myHeaderOrientation
        End Get
        Set(ByVal value As TabOrientation)
            myHeaderOrientation = value
        End Set
    End Property
End Class
