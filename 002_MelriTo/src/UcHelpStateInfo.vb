' Extends the base record with one string stored as ValueModel.
Imports System.Windows.Forms

<Serializable>
Public Class UcHelpStateInfo
    Inherits ControlStateInfo
    Private myValueModel As String
    Public Property ValueModel() As String
        Get
            Return myValueModel
        End Get
        Set(ByVal value As String)
            myValueModel = value
        End Set
    End Property

End Class
