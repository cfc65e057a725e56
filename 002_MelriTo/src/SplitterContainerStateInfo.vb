' Serializable saved state of a split container. It adds these to the inherited geometry: whether
' the splitter is fixed, its orientation, a separate horizontal flag, the splitter distance and
' the parent size at save time. The class only stores these values and never checks them against
' each other.
Imports System.Drawing
Imports System.Drawing.Size
Imports System.Windows.Forms


<Serializable>
Public Class SplitterContainerStateInfo
    Inherits ControlStateInfo

    Private myIsSplitterFixed As Boolean
    Public Property IsSplitterFixed() As Boolean
        Get
            Return myIsSplitterFixed
        End Get
        Set(ByVal value As Boolean)
            myIsSplitterFixed = value
        End Set
    End Property

    ''' <summary>
    ''' Property and type share the name Orientation; inside this class the bare name resolves to
    ''' the property.
    ''' </summary>
    Private myOrientation As Orientation
    Public Property Orientation() As Orientation
        Get
            Return myOrientation
        End Get
        Set(ByVal value As Orientation)
            myOrientation = value
        End Set
    End Property

    ''' <summary>
    ''' Kept separately from Orientation; nothing here keeps the two in agreement.
    ''' </summary>
    Private isHorizontal As Boolean
    Public Property Horizontal() As Boolean
        Get
            Return isHorizontal
        End Get
        Set(ByVal value As Boolean)
            isHorizontal = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no check against SplitterParentSize or any range.
    ''' </summary>
    Private myDistance As Integer
    Public Property Distance() As Integer
        Get
            Return myDistance
        End Get
        Set(ByVal value As Integer)
            myDistance = value
        End Set
    End Property

    Private mySplitterParentSize As Size
    Public Property SplitterParentSize() As Size
        Get
            Return mySplitterParentSize
        End Get
        Set(ByVal value As Size)
            mySplitterParentSize = value
        End Set
    End Property
End Class
