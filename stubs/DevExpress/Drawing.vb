' Stand-in for DevExpress.Drawing (DevExpress, not served by any registry): the font, margin and paper types
' the report designers set. Written from the callers; only the members they use.
Namespace DevExpress.Drawing

    <Flags>
    Public Enum DXFontStyle
        Regular = 0
        Bold = 1
        Italic = 2
        Underline = 4
        Strikeout = 8
    End Enum

    Public Enum DXGraphicsUnit
        World = 0
        Display = 1
        Pixel = 2
        Point = 3
        Inch = 4
        Document = 5
        Millimeter = 6
    End Enum

    Public Class DXFontAdditionalProperty
        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object
    End Class

    ''' <summary>A report font: family, size in points and style. Accepts a System.Drawing.Font.</summary>
    Public Class DXFont
        Public Sub New(familyName As String, emSize As Single)
            Me.New(familyName, emSize, DXFontStyle.Regular, DXGraphicsUnit.Point)
        End Sub
        Public Sub New(familyName As String, emSize As Single, style As DXFontStyle)
            Me.New(familyName, emSize, style, DXGraphicsUnit.Point)
        End Sub
        Public Sub New(familyName As String, emSize As Single, style As DXFontStyle, unit As DXGraphicsUnit, ParamArray additionalProperties As DXFontAdditionalProperty())
            Name = familyName
            ' In this stub, a Pixel size is turned into points at 0.75 (12 px gives 9 pt), and any
            ' other unit keeps its number unchanged (5 mm gives 5 pt). Unit is then always set to
            ' Point, and additionalProperties is ignored. DevExpress instead keeps the unit it was
            ' given and stores the additional properties.
            Size = If(unit = DXGraphicsUnit.Pixel, emSize * 0.75F, emSize)
            Me.Style = style
            Me.Unit = DXGraphicsUnit.Point
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Size As Single
        Public ReadOnly Property Style As DXFontStyle
        Public ReadOnly Property Unit As DXGraphicsUnit
        Public ReadOnly Property Bold As Boolean
            Get
                Return (Style And DXFontStyle.Bold) <> 0
            End Get
        End Property
        Public ReadOnly Property Italic As Boolean
            Get
                Return (Style And DXFontStyle.Italic) <> 0
            End Get
        End Property
        Public ReadOnly Property Underline As Boolean
            Get
                Return (Style And DXFontStyle.Underline) <> 0
            End Get
        End Property

        Public Shared Widening Operator CType(font As System.Drawing.Font) As DXFont
            If font Is Nothing Then Return Nothing
            Return New DXFont(If(String.IsNullOrEmpty(font.OriginalFontName), font.Name, font.OriginalFontName), font.SizeInPoints, CType(CInt(font.Style), DXFontStyle))
        End Operator

        Public Shared Widening Operator CType(font As DXFont) As System.Drawing.Font
            If font Is Nothing Then Return Nothing
            Return New System.Drawing.Font(font.Name, font.Size, CType(CInt(font.Style), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point)
        End Operator

        ''' <summary>"Arial,9.75,Bold Italic" (the stand-in's layout notation).</summary>
        Public Overrides Function ToString() As String
            Dim s As String = Name & "," & Size.ToString(Globalization.CultureInfo.InvariantCulture)
            If Style <> DXFontStyle.Regular Then s &= "," & Style.ToString().Replace(",", "")
            Return s
        End Function

        Friend Shared Function Parse(text As String) As DXFont
            Dim parts As String() = text.Split(","c)
            Dim size As Single = 9.75F
            If parts.Length > 1 Then size = Single.Parse(parts(1).Trim(), Globalization.CultureInfo.InvariantCulture)
            Dim style As DXFontStyle = DXFontStyle.Regular
            If parts.Length > 2 Then
                For Each word As String In parts(2).Split(" "c, "|"c)
                    If word.Trim() <> "" Then style = style Or CType([Enum].Parse(GetType(DXFontStyle), word.Trim(), True), DXFontStyle)
                Next
            End If
            Return New DXFont(parts(0).Trim(), size, style)
        End Function
    End Class

    ''' <summary>Page margins in hundredths of an inch.</summary>
    Public Class DXMargins
        Public Sub New()
            Me.New(100, 100, 100, 100)
        End Sub
        Public Sub New(left As Single, right As Single, top As Single, bottom As Single)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub
        Public Property Left As Single
        Public Property Right As Single
        Public Property Top As Single
        Public Property Bottom As Single

        Public Overrides Function ToString() As String
            Return String.Join(",", {Left, Right, Top, Bottom}.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
        End Function
    End Class

End Namespace

Namespace DevExpress.Drawing.Printing
    Public Enum DXPaperKind
        Custom = 0
        Letter = 1
        A3 = 8
        A4 = 9
        A5 = 11
    End Enum
End Namespace
