' Serializable base record for a control's saved state: an identifying name, a type name, its
' location and size, and the primary screen bounds stored with them. Form, grid, splitter, tree
' list, help and tab state records inherit from it and add their own fields.
Imports System.Drawing

<Serializable>
Public Class ControlStateInfo

    Private myUniqueName As String
    Public Property UniqueName() As String
        Get
            Return myUniqueName
        End Get
        Set(ByVal value As String)
            myUniqueName = value
        End Set
    End Property

    Private myTypeName As String
    Public Property TypeName() As String
        Get
            Return myTypeName
        End Get
        Set(ByVal value As String)
            myTypeName = value
        End Set
    End Property

    ''' <summary>
    ''' Point, Size and Rectangle are structures, so each getter returns a copy. Code such as
    ''' Location.X = 5 is rejected in VB; callers must assign a whole new value.
    ''' </summary>
    Private myLocation As Point
    Public Property Location() As Point
        Get
            Return myLocation
        End Get
        Set(ByVal value As Point)
            myLocation = value
        End Set
    End Property

    Private mySize As Size
    Public Property Size() As Size
        Get
            Return mySize
        End Get
        Set(ByVal value As Size)
            mySize = value
        End Set
    End Property

    Private myPrimaryScreenBounds As Rectangle
    Public Property PrimaryScreenBounds() As Rectangle
        Get
            Return myPrimaryScreenBounds
        End Get
        Set(ByVal value As Rectangle)
            myPrimaryScreenBounds = value
        End Set
    End Property
End Class
