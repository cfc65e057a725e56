''' <summary>
''' Serializable record of one grid or tree column's saved layout: its name, display position, sort
''' position, sort direction and width. The three-argument constructor forwards to the five-argument
''' one, and each property reads or writes exactly one field.
''' </summary>
<Serializable>
Public Class ColumnStateInfo
    Private _Name As String
    Private _VisIndex As Integer

    Private _SortIndex As Integer

    Private _SortOrder As Integer

    Private _Width As Integer

    ''' <summary>
    ''' Leaves every field at its default (Nothing for the name, 0 for the numbers), so a serializer
    ''' can create the object first and fill it through the properties.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal Name As String, ByVal VisIndex As Integer, ByVal ColWidth As Integer)
        ' Supplies SortIndex -1 and SortOrder 0; for example New("A", 2, 120) stores VisIndex 2,
        ' SortIndex -1, SortOrder 0, Width 120.
        Me.New(Name, VisIndex, -1, 0, ColWidth)
    End Sub

    Public Sub New(ByVal Name As String, ByVal VisIndex As Integer, ByVal SortIndex As Integer, ByVal SortOrder As Integer, ByVal ColWidth As Integer)
        _Name = Name
        _VisIndex = VisIndex
        _SortIndex = SortIndex
        _SortOrder = SortOrder
        _Width = ColWidth
    End Sub

    Public Property ColName() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes _VisIndex, so the public name differs from the field it reads.
    ''' </summary>
    Public Property ColIndex() As Integer
        Get
            Return _VisIndex
        End Get
        Set(ByVal value As Integer)
            _VisIndex = value
        End Set
    End Property

    Public Property ColSortIndex() As Integer
        Get
            Return _SortIndex
        End Get
        Set(ByVal value As Integer)
            _SortIndex = value
        End Set
    End Property

    Public Property ColSortOrder() As Integer
        Get
            Return _SortOrder
        End Get
        Set(ByVal value As Integer)
            _SortOrder = value
        End Set
    End Property

    Public Property ColWidth() As Integer
        Get
            Return _Width
        End Get
        Set(ByVal value As Integer)
            _Width = value
        End Set
    End Property
End Class
