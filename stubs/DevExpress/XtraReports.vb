' Stand-in for DevExpress.XtraReports (DevExpress, not served by any registry): the report object model the
' designers and the code build (report, bands, controls, bindings, parameters) plus the small settings classes
' the code sets. The layout engine is in XtraReportsDocument.vb, the .repx format in XtraReportsLayout.vb, the
' PDF writer in XtraReportsPdf.vb, the preview and design windows in XtraReportsTools.vb.
' Written from the callers; only the members they use.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting

Namespace DevExpress.XtraReports
    Public Enum ScriptLanguage
        CSharp = 0
        VisualBasic = 1
        JScript = 2
    End Enum
End Namespace

Namespace DevExpress.XtraReports.Security
    Public Enum ExecutionMode
        Unrestricted = 0
        Deny = 1
    End Enum

    ''' <summary>Whether report scripts may run. The stand-in's layouts carry no scripts, so none ever runs.</summary>
    Public Class ScriptPermissionManager
        Public Sub New(mode As ExecutionMode)
            Me.Mode = mode
        End Sub
        Public ReadOnly Property Mode As ExecutionMode
        Public Shared Property GlobalInstance As ScriptPermissionManager = New ScriptPermissionManager(ExecutionMode.Unrestricted)
    End Class
End Namespace

Namespace DevExpress.XtraReports.Configuration
    Public Class StorageOptions
        ''' <summary>Folder a relative layout path given to LoadLayout/SaveLayout is taken from.</summary>
        Public Property RootDirectory As String = ""
    End Class

    Public Class Settings
        Public Shared ReadOnly Property [Default] As New Settings()
        Public ReadOnly Property StorageOptions As New StorageOptions()

        Friend Shared Function ResolvePath(path As String) As String
            Dim root As String = [Default].StorageOptions.RootDirectory
            If Not IO.Path.IsPathRooted(path) AndAlso Not String.IsNullOrEmpty(root) Then Return IO.Path.Combine(root, path)
            Return path
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraReports.Parameters
    Public Class Parameter
        Inherits Component

        Private _value As Object
        Private _hasValue As Boolean

        Public Property Name As String
        Public Property Description As String
        Public Property Type As Type = GetType(String)
        Public Property Visible As Boolean = True
        Public Property MultiValue As Boolean
        Public Property AllowNull As Boolean
        ''' <summary>The default value as text (invariant culture); Value returns it converted to Type until a value is set.</summary>
        Public Property ValueInfo As String

        Public Property Value As Object
            Get
                If _hasValue Then Return _value
                If ValueInfo Is Nothing Then Return Nothing
                Try
                    Return Convert.ChangeType(ValueInfo, If(Type, GetType(String)), Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception
                    Return ValueInfo
                End Try
            End Get
            Set(value As Object)
                _value = value
                _hasValue = True
            End Set
        End Property
    End Class

    Public Class ParameterCollection
        Inherits Collection(Of Parameter)
        Public Sub AddRange(parameters As Parameter())
            For Each p As Parameter In parameters
                Add(p)
            Next
        End Sub
        ''' <summary>The parameter of that name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(name As String) As Parameter
            Get
                Return Me.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class
End Namespace

Namespace DevExpress.XtraReports.UI

    Public Enum PageBreak
        None = 0
        BeforeBand = 1
        AfterBand = 2
        BeforeBandExceptFirstEntry = 3
        AfterBandExceptLastEntry = 4
    End Enum

    Public Enum LineDirection
        Horizontal = 0
        Vertical = 1
    End Enum

    Public Enum PageInfo
        None = 0
        Number = 1
        NumberOfTotal = 2
        DateTime = 3
    End Enum

    ''' <summary>Binds a property (in the stand-in: Text) to a column; dataMember is "column" or "table.column".</summary>
    Public Class XRBinding
        Public Sub New(propertyName As String, dataSource As Object, dataMember As String)
            Me.New(propertyName, dataSource, dataMember, "")
        End Sub
        Public Sub New(propertyName As String, dataSource As Object, dataMember As String, formatString As String)
            Me.PropertyName = propertyName
            Me.DataSource = dataSource
            Me.DataMember = dataMember
            Me.FormatString = formatString
        End Sub
        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property DataSource As Object
        Public ReadOnly Property DataMember As String
        Public Property FormatString As String
    End Class

    Public Class XRBindingCollection
        Inherits Collection(Of XRBinding)
        Public Sub AddRange(bindings As XRBinding())
            For Each b As XRBinding In bindings
                Add(b)
            Next
        End Sub
        Default Public Overloads ReadOnly Property Item(propertyName As String) As XRBinding
            Get
                Return Me.FirstOrDefault(Function(b) String.Equals(b.PropertyName, propertyName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' <summary>Which of a control's own appearance values win over a style; kept, the stand-in has no styles.</summary>
    Public Class StylePriority
        Public Property UseFont As Boolean = True
        Public Property UseBorders As Boolean = True
        Public Property UseBorderWidth As Boolean = True
        Public Property UseBorderColor As Boolean = True
        Public Property UseBorderDashStyle As Boolean = True
        Public Property UseTextAlignment As Boolean = True
        Public Property UsePadding As Boolean = True
        Public Property UseBackColor As Boolean = True
        Public Property UseForeColor As Boolean = True
    End Class

    ''' <summary>Child list of a control; sets each child's Parent.</summary>
    Public Class XRCollection(Of T As XRControl)
        Inherits Collection(Of T)
        Private ReadOnly _owner As XRControl
        Friend Sub New(owner As XRControl)
            _owner = owner
        End Sub
        Public Sub AddRange(items As T())
            For Each item As T In items
                Add(item)
            Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            item.Parent = _owner
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As T)
            item.Parent = _owner
            MyBase.SetItem(index, item)
        End Sub
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                Return Me.FirstOrDefault(Function(c) c.Name = name)
            End Get
        End Property
    End Class

    Public Class XRControlCollection
        Inherits XRCollection(Of XRControl)
        Friend Sub New(owner As XRControl)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class XRTableCellCollection
        Inherits XRCollection(Of XRTableCell)
        Friend Sub New(owner As XRControl)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class XRTableRowCollection
        Inherits XRCollection(Of XRTableRow)
        Friend Sub New(owner As XRControl)
            MyBase.New(owner)
        End Sub
    End Class

    Public Class BandCollection
        Inherits XRCollection(Of Band)
        Friend Sub New(owner As XRControl)
            MyBase.New(owner)
        End Sub
    End Class

    ''' <summary>
    ''' Base of bands and controls. Position and size in hundredths of an inch. Font, alignment, padding and
    ''' borders not set on a control come from its parent (band, report).
    ''' </summary>
    Public Class XRControl
        Inherits Component

        ' Own values; Nothing means "as the parent" (the layout file writes only own values).
        Friend _font As DXFont
        Friend _textAlignment As TextAlignment?
        Friend _padding As PaddingInfo?
        Friend _borders As BorderSide?
        Friend _borderWidth As Single?
        Friend _borderDashStyle As BorderDashStyle?
        Friend _borderColor As Color?
        Friend _foreColor As Color?

        Public Sub New()
            Controls = New XRControlCollection(Me)
        End Sub

        Public Property Name As String
        Public Overridable Property Text As String = ""
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property LeftF As Single
        Public Property TopF As Single
        Public Overridable Property WidthF As Single = 100
        Public Overridable Property HeightF As Single = 23
        Public Property BackColor As Color = Color.Empty
        Public Property CanGrow As Boolean = True
        Public Property CanShrink As Boolean
        Public Property WordWrap As Boolean = True
        Public ReadOnly Property StylePriority As New StylePriority()
        Public ReadOnly Property DataBindings As New XRBindingCollection()
        Public ReadOnly Property Controls As XRControlCollection
        Public Property Parent As XRControl
            Get
                Return _parent
            End Get
            Friend Set(value As XRControl)
                _parent = value
            End Set
        End Property
        Private _parent As XRControl

        ''' <summary>Raised for every printed instance once its data is in Text; Cancel leaves it out.</summary>
        Public Event BeforePrint As CancelEventHandler

        Friend Sub OnBeforePrint(e As CancelEventArgs)
            RaiseEvent BeforePrint(Me, e)
        End Sub

        Public Property LocationFloat As Utils.PointFloat
            Get
                Return New Utils.PointFloat(LeftF, TopF)
            End Get
            Set(value As Utils.PointFloat)
                LeftF = value.X
                TopF = value.Y
            End Set
        End Property

        Public Property SizeF As SizeF
            Get
                Return New SizeF(WidthF, HeightF)
            End Get
            Set(value As SizeF)
                WidthF = value.Width
                HeightF = value.Height
            End Set
        End Property

        Public ReadOnly Property Report As XtraReport
            Get
                Dim c As XRControl = Me
                While c IsNot Nothing AndAlso Not TypeOf c Is XtraReport
                    c = c.Parent
                End While
                Return CType(c, XtraReport)
            End Get
        End Property

        Public Property Font As DXFont
            Get
                If _font IsNot Nothing Then Return _font
                If Parent IsNot Nothing Then Return Parent.Font
                Return New DXFont("Arial", 9.75F)
            End Get
            Set(value As DXFont)
                _font = value
            End Set
        End Property

        Public Property TextAlignment As TextAlignment
            Get
                Return If(_textAlignment, If(Parent Is Nothing, TextAlignment.TopLeft, Parent.TextAlignment))
            End Get
            Set(value As TextAlignment)
                _textAlignment = value
            End Set
        End Property

        Public Property Padding As PaddingInfo
            Get
                Return If(_padding, If(Parent Is Nothing, New PaddingInfo(0, 0, 0, 0), Parent.Padding))
            End Get
            Set(value As PaddingInfo)
                _padding = value
            End Set
        End Property

        Public Property Borders As BorderSide
            Get
                Return If(_borders, If(Parent Is Nothing, BorderSide.None, Parent.Borders))
            End Get
            Set(value As BorderSide)
                _borders = value
            End Set
        End Property

        Public Property BorderWidth As Single
            Get
                Return If(_borderWidth, If(Parent Is Nothing, 1.0F, Parent.BorderWidth))
            End Get
            Set(value As Single)
                _borderWidth = value
            End Set
        End Property

        Public Property BorderDashStyle As BorderDashStyle
            Get
                Return If(_borderDashStyle, If(Parent Is Nothing, BorderDashStyle.Solid, Parent.BorderDashStyle))
            End Get
            Set(value As BorderDashStyle)
                _borderDashStyle = value
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return If(_borderColor, If(Parent Is Nothing, Color.Black, Parent.BorderColor))
            End Get
            Set(value As Color)
                _borderColor = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return If(_foreColor, If(Parent Is Nothing, Color.Black, Parent.ForeColor))
            End Get
            Set(value As Color)
                _foreColor = value
            End Set
        End Property
    End Class

    Public Class XRLabel
        Inherits XRControl
        Public Property Multiline As Boolean
        ''' <summary>Format for the bound value, e.g. "{0:dd.MM.yyyy}" (also used when Text is one [FIELD]).</summary>
        Public Property TextFormatString As String = ""
    End Class

    Public Class XRTableCell
        Inherits XRLabel
        Public Sub New()
            HeightF = 25
        End Sub
        ''' <summary>Share of the row's width (the cells' weights are set against each other).</summary>
        Public Property Weight As Double = 1
        ''' <summary>
        ''' A cell's WidthF reads and writes its Weight here, so it holds a share rather than a
        ''' width. In DevExpress, a cell's WidthF is its width in report units and Weight is a
        ''' separate property. Here the printed width comes from the table's WidthF: a cell of
        ''' weight 1, in a row with weights 1 and 3, in a table 400 wide, gets 400 * 1 / 4 = 100.
        ''' </summary>
        Public Overrides Property WidthF As Single
            Get
                Return CSng(Weight)
            End Get
            Set(value As Single)
                Weight = value
            End Set
        End Property
    End Class

    Public Class XRTableRow
        Inherits XRControl
        Public Sub New()
            Cells = New XRTableCellCollection(Me)
            HeightF = 25
        End Sub
        Public ReadOnly Property Cells As XRTableCellCollection
        ''' <summary>Share of the table's height when the table has one.</summary>
        Public Property Weight As Double = 1

        Public Sub DeleteCell(cell As XRTableCell)
            Cells.Remove(cell)
        End Sub
    End Class

    Public Class XRTable
        Inherits XRControl
        Implements ISupportInitialize
        Public Sub New()
            Rows = New XRTableRowCollection(Me)
        End Sub
        Public ReadOnly Property Rows As XRTableRowCollection
        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub. In DevExpress they suspend and then
        ''' resume the adjustment of the table's rows and cells; here rows and cells are only
        ''' measured when the report is laid out.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class XRLine
        Inherits XRControl
        Public Property LineWidth As Single = 1
        Public Property LineDirection As LineDirection = LineDirection.Horizontal
    End Class

    ''' <summary>Everything of its band below it goes onto a new page.</summary>
    Public Class XRPageBreak
        Inherits XRControl
    End Class

    Public Class XRPageInfo
        Inherits XRLabel
        ''' <summary>Number: {0} is the page number; NumberOfTotal: {0} page, {1} page count; DateTime: {0} now.</summary>
        Public Property PageInfo As PageInfo = PageInfo.NumberOfTotal
    End Class

    Public Class XRPictureBox
        Inherits XRControl
        Public Property ImageSource As XtraPrinting.Drawing.ImageSource
        Public Property ImageUrl As String = ""
        Public Property Sizing As ImageSizeMode = ImageSizeMode.Normal
    End Class

    ''' <summary>Rich text; printed as its plain text (paragraphs kept).</summary>
    Public Class XRRichText
        Inherits XRLabel
        Implements ISupportInitialize
        Private _rtf As String

        Public Property Rtf As String
            Get
                Return _rtf
            End Get
            Set(value As String)
                _rtf = value
            End Set
        End Property

        Public Property SerializableRtfString As String
            Get
                Return _rtf
            End Get
            Set(value As String)
                _rtf = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                If Not String.IsNullOrEmpty(_rtf) Then Return RtfText.ToPlainText(_rtf)
                Return MyBase.Text
            End Get
            Set(value As String)
                _rtf = Nothing
                MyBase.Text = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public MustInherit Class Band
        Inherits XRControl
        Public Sub New()
            HeightF = 100
        End Sub
        Public Property PageBreak As PageBreak = PageBreak.None
    End Class

    Public Class TopMarginBand
        Inherits Band
    End Class
    Public Class BottomMarginBand
        Inherits Band
    End Class
    Public Class PageHeaderBand
        Inherits Band
    End Class
    Public Class PageFooterBand
        Inherits Band
    End Class
    Public Class ReportHeaderBand
        Inherits Band
    End Class
    Public Class ReportFooterBand
        Inherits Band
    End Class
    Public Class DetailBand
        Inherits Band
    End Class
    ''' <summary>Printed before the first row of its data; with RepeatEveryPage again on every following page.</summary>
    Public Class GroupHeaderBand
        Inherits Band
        Public Property RepeatEveryPage As Boolean
    End Class

    ''' <summary>A band container with its own data: the report itself or a detail report.</summary>
    Public MustInherit Class XtraReportBase
        Inherits Band
        Private _dataSource As Object

        Public Sub New()
            Bands = New BandCollection(Me)
        End Sub
        Public ReadOnly Property Bands As BandCollection
        ''' <summary>DataTable, DataView, DataSet or SqlDataSource.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                Dim sds As DataAccess.Sql.SqlDataSource = TryCast(value, DataAccess.Sql.SqlDataSource)
                If sds IsNot Nothing AndAlso Report IsNot Nothing Then sds.ParameterOwner = Report
            End Set
        End Property
        ''' <summary>Table (or query) name; in a detail report also "master.relation".</summary>
        Public Property DataMember As String = ""
        Public Property DataAdapter As Object
    End Class

    Public Class DetailReportBand
        Inherits XtraReportBase
        Public Property Level As Integer
        Public Property Expanded As Boolean = True
    End Class

    ''' <summary>
    ''' A report: bands, data source, parameters and page setup. LoadLayout/SaveLayout read and write the
    ''' stand-in's .repx format; CreateDocument lays the bands out for the data rows; ExportToPdf writes the pages.
    ''' </summary>
    Partial Public Class XtraReport
        Inherits XtraReportBase
        Implements ISupportInitialize

        Private _paperKind As DevExpress.Drawing.Printing.DXPaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        Friend document As RepDocument

        Public Sub New()
            Font = New DXFont("Arial", 9.75F)
        End Sub

        Public Property DisplayName As String = ""
        Public ReadOnly Property Parameters As New Parameters.ParameterCollection()
        Public ReadOnly Property ComponentStorage As New List(Of IComponent)
        Public Property Margins As New DXMargins(100, 100, 100, 100)
        Public Property PageWidth As Integer = 827
        Public Property PageHeight As Integer = 1169
        Public Property Landscape As Boolean
        Public Property ScriptLanguage As ScriptLanguage = ScriptLanguage.CSharp
        Public Property Version As String = ""
        Public Property RequestParameters As Boolean = True

        ''' <summary>Setting the paper kind sets PageWidth/PageHeight (hundredths of an inch).</summary>
        Public Property PaperKind As DevExpress.Drawing.Printing.DXPaperKind
            Get
                Return _paperKind
            End Get
            Set(value As DevExpress.Drawing.Printing.DXPaperKind)
                _paperKind = value
                ' Only A4, A3, A5 and Letter change PageWidth and PageHeight here, and any other
                ' paper kind keeps the previous size. DevExpress sets the page size for every
                ' standard paper kind.
                Select Case value
                    Case DevExpress.Drawing.Printing.DXPaperKind.A4 : PageWidth = 827 : PageHeight = 1169
                    Case DevExpress.Drawing.Printing.DXPaperKind.A3 : PageWidth = 1169 : PageHeight = 1654
                    Case DevExpress.Drawing.Printing.DXPaperKind.A5 : PageWidth = 583 : PageHeight = 827
                    Case DevExpress.Drawing.Printing.DXPaperKind.Letter : PageWidth = 850 : PageHeight = 1100
                End Select
            End Set
        End Property

        ''' <summary>The layout file last loaded or saved (the design window saves back to it).</summary>
        Friend Property LayoutPath As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dim sds As DataAccess.Sql.SqlDataSource = TryCast(DataSource, DataAccess.Sql.SqlDataSource)
            If sds IsNot Nothing Then sds.ParameterOwner = Me
        End Sub

        ''' <summary>Fills the data source and lays the bands out into pages.</summary>
        Public Sub CreateDocument()
            Dim sources As New List(Of DataAccess.Sql.SqlDataSource)
            CollectSqlSources(Me, sources)
            For Each sds As DataAccess.Sql.SqlDataSource In sources
                sds.ParameterOwner = Me
                sds.Fill()
            Next
            document = New RepLayout(Me).Run()
        End Sub

        Private Shared Sub CollectSqlSources(container As XtraReportBase, sources As List(Of DataAccess.Sql.SqlDataSource))
            Dim sds As DataAccess.Sql.SqlDataSource = TryCast(container.DataSource, DataAccess.Sql.SqlDataSource)
            If sds IsNot Nothing AndAlso Not sources.Contains(sds) Then sources.Add(sds)
            For Each dr As DetailReportBand In container.Bands.OfType(Of DetailReportBand)()
                CollectSqlSources(dr, sources)
            Next
        End Sub

        ''' <summary>
        ''' buildPagesInBackground is ignored: pages are always built at once on the calling thread.
        ''' In DevExpress, true lets them be built in the background.
        ''' </summary>
        Public Sub CreateDocument(buildPagesInBackground As Boolean)
            CreateDocument()
        End Sub

        Friend Function GetDocument() As RepDocument
            If document Is Nothing Then CreateDocument()
            Return document
        End Function

        Public Sub ExportToPdf(path As String)
            ExportToPdf(path, Nothing)
        End Sub

        Public Sub ExportToPdf(path As String, options As PdfExportOptions)
            Using fs As New IO.FileStream(path, IO.FileMode.Create, IO.FileAccess.Write)
                ExportToPdf(fs, options)
            End Using
        End Sub

        Public Sub ExportToPdf(stream As IO.Stream)
            ExportToPdf(stream, Nothing)
        End Sub

        Public Sub ExportToPdf(stream As IO.Stream, options As PdfExportOptions)
            ' options is ignored, so PdfExportOptions passed by the caller have no effect on the
            ' file, unlike DevExpress, which applies them.
            RepPdfWriter.Write(GetDocument(), If(DisplayName <> "", DisplayName, Name), stream)
        End Sub
    End Class

End Namespace
