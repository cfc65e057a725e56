''' <summary>
''' Holds the descriptive strings for one column: a caption, a second caption that GroupColumn sets,
''' a node tag and a type string. All four start as empty strings, and ToString returns the caption
''' so that list controls display it.
''' </summary>
Public Class StringsColumn

    ''' <summary>
    ''' Sets Caption through the one-argument constructor, then sets LVCaption with an object
    ''' initializer.
    ''' </summary>
    Public Shared Function GroupColumn(ByVal strCaption As String, ByVal strLVSuffix As String) As StringsColumn
        Dim s = New StringsColumn(strCaption) With {.LVCaption = strLVSuffix
                    }
        Return s
    End Function

    Public Sub New()
        _caption = ""
        _LV_caption = ""
        _nodeTag = ""
        _typ = ""
    End Sub
    Public Sub New(ByVal strCaption As String)
        ' Runs the parameterless constructor first, so the other three fields start as empty
        ' strings rather than Nothing.
        Me.New
        Caption = strCaption
    End Sub
    Private _nodeTag As String
    Private _caption As String
    Private _LV_caption As String
    Private _typ As String

    Public Property NodeTag As String
        Get
            Return _nodeTag
        End Get
        Set(value As String)
            _nodeTag = value
        End Set
    End Property
    Public Property Caption As String
        Get
            Return _caption
        End Get
        Set(value As String)
            _caption = value
        End Set
    End Property


    Public Property LVCaption As String
        Get
            Return _LV_caption
        End Get
        Set(value As String)
            _LV_caption = value
        End Set
    End Property

    Public Property StringType() As String
        Get
            Return _typ
        End Get
        Set(ByVal value As String)
            _typ = value
        End Set
    End Property
    Public ReadOnly Property IsUniversal As Boolean
        Get
            ' Lowercases before comparing, so "UNI" and "Organisation" both give True. Or
            ' evaluates both sides, and if StringType was set to Nothing, ToLower raises a
            ' NullReferenceException.
            Return StringType.ToLower = "uni" Or StringType.ToLower = "organisation"
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Caption
    End Function

End Class
