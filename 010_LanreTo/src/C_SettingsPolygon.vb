' Holds the fill brush and border pen for one polygon kind, identified by a tag, and moves them
' between form values, drawing objects and stored options. ApplyPolygonSettings builds them from a
' color and a transparency percent. SavePolygonSettings writes them under option keys built from
' the tag, and LoadPolygonSettings rebuilds them from those stored values.
Imports MelriTo

Public Class C_SettingsPolygon
    Private ReadOnly _strType As String = ""
    Public ReadOnly Property PolygonTag() As String
        Get
            Return _strType
        End Get
    End Property
    Public ReadOnly Property PolygonType() As String
        Get
            ' Only the tag "ACTIVE" gets its own label. Every other tag, including "", shows as
            ' "Polygon", which ToString also returns.
            Select Case _strType
                Case "ACTIVE"
                    Return "Active Polygon"
                Case Else
                    Return "Polygon"
            End Select
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return PolygonType.ToString
    End Function

    Private _WidthBorder As Integer
    Public Property WidthBorder() As Integer
        Get
            Return _WidthBorder
        End Get
        Set(ByVal Value As Integer)
            _WidthBorder = Value
        End Set
    End Property
    Private _TransparentBackground As Integer
    Public Property TransparentBackground() As Integer
        Get
            Return _TransparentBackground
        End Get
        Set(ByVal Value As Integer)
            _TransparentBackground = Value
        End Set
    End Property

    Private _ColorBorder As System.Drawing.Pen

    Public Property Border() As System.Drawing.Pen
        Get
            Return _ColorBorder
        End Get
        Set(ByVal Value As System.Drawing.Pen)
            _ColorBorder = Value
        End Set
    End Property

    Public ReadOnly Property BorderColor() As Color
        Get
            ' The alpha is dropped, so the returned color is always opaque.
            Dim col As System.Drawing.Color = _ColorBorder.Color
            Return Color.FromArgb(col.R, col.G, col.B)
        End Get
    End Property

    Private _ColorBackground As System.Drawing.Brush
    Public Property Background() As System.Drawing.Brush
        Get
            Return _ColorBackground
        End Get
        Set(ByVal Value As System.Drawing.Brush)
            _ColorBackground = Value
        End Set
    End Property
    Public ReadOnly Property BackgroundColor() As Color
        Get

            ' The cast needs a SolidBrush, which both Apply and Load create, and the alpha is
            ' dropped here too.
            Dim col As System.Drawing.Color = CType(_ColorBackground, System.Drawing.SolidBrush).Color
            Return Color.FromArgb(col.R, col.G, col.B)
        End Get
    End Property
    Public ReadOnly Property IndexTransparent() As Integer
        Get
            ' Converts alpha to a transparency percent: 255 gives 0, 0 gives 100, and 178 gives
            ' 100 - 69.8 = 30.2, returned as 30.
            Return 100 - (CType(_ColorBackground, System.Drawing.SolidBrush).Color.A / 255) * 100
        End Get
    End Property

    Public Sub New(ByVal type As String, ByVal _arrea As System.Drawing.Brush, ByVal _border As System.Drawing.Pen)
        _strType = type
        _ColorBackground = _arrea
        _ColorBorder = _border
    End Sub

    Public Sub ApplyPolygonSettings(ByVal bcgColor As Color, ByVal bcgTransparent As Integer, ByVal bColor As Color, ByVal bWidth As Integer)
        ' Inverse of IndexTransparent: 30 percent gives 255 - 76.5 = 178.5, which the Integer
        ' conversion rounds to even as 178.
        Dim alpha As Integer = 255 - ((bcgTransparent / 100) * 255)

        'Background Color with Transparency
        _ColorBackground = New SolidBrush(Color.FromArgb(alpha, bcgColor.R, bcgColor.G, bcgColor.B))
        'Border color & Width
        _ColorBorder = New Pen(bColor, bWidth)

    End Sub

    Public Sub SavePolygonSettings()
        Try
            Dim strBackground As String = BackgroundColor.R & "," & BackgroundColor.G & "," & BackgroundColor.B
            ' The raw alpha (0–255) is stored, not the percent, matching how LoadPolygonSettings
            ' uses intTransp.
            Dim intTransparent As Integer = CType(Background, System.Drawing.SolidBrush).Color.A
            ' Keys include the tag, e.g. "ACTIVE" gives GMAP_POLYGON_ACTIVE_BKG_COLOR. Errors are
            ' shown, not rethrown.
            Call C_Optionen.SetText("GMAP_POLYGON_" + _strType + "_BKG_COLOR", strBackground)
            Call C_Optionen.SetNumber("GMAP_POLYGON_" + _strType + "_BKG_TRANSP", intTransparent)


            Dim strBorder As String = BorderColor.R & "," & BorderColor.G & "," & BorderColor.B
            Dim intWidth As Integer = Border.Width
            Call C_Optionen.SetText("GMAP_POLYGON_" + _strType + "_BORDER_COLOR", strBorder)
            Call C_Optionen.SetNumber("GMAP_POLYGON_" + _strType + "_BORDER_WIDTH", intWidth)
        Catch ex As Exception
            Call C_MssgBox.ucMssgBox("Fehler Polygon:" & ex.Message, ucMssgBoxTyp.Err)
        End Try
    End Sub

    Public Sub LoadPolygonSettings(ByVal strBkgColor As String, ByVal intTransp As Integer, ByVal strBorderColor As String, ByVal intBorderWidth As Integer)

        ' With an empty background string, neither the brush nor the pen is replaced.
        If strBkgColor <> "" Then

            Dim clsplit() As String = Split(strBkgColor, ",")
            ' Padding or truncating to three elements keeps indexes 0 to 2 valid, so "10,20,30,40"
            ' loses the 40.
            ReDim Preserve clsplit(2)
            Dim clsBckg As Color = Color.FromArgb(intTransp, CInt(clsplit(0)), CInt(clsplit(1)), CInt(clsplit(2)))


            clsplit = Split(strBorderColor, ",")
            ReDim Preserve clsplit(2)
            Dim clsBorder As Color = Color.FromArgb(CInt(clsplit(0)), CInt(clsplit(1)), CInt(clsplit(2)))

            Background = New SolidBrush(clsBckg)
            Border = New Pen(clsBorder, intBorderWidth)
        End If

    End Sub
End Class
