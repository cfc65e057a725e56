' Stand-in for DevExpress (not served by any registry): DevExpress.XtraEditors.Repository, the editor settings
' that bar edit items and grid columns share; CreateEditor makes the editor control they describe.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Settings of an editor. Editors made from it raise its EditValueChanged (sender = the editor).</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Public Event EditValueChanged As EventHandler
        ''' <summary>Raised when a setting an editor shows has changed.</summary>
        Friend Event PropertiesChanged As EventHandler

        Public Property Name As String = ""
        Public Property AutoHeight As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property NullText As String = ""
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property EditFormat As New FormatInfo

        ''' <summary>Makes the editor control these settings describe.</summary>
        Public Overridable Function CreateEditor() As BaseEdit
            Dim ed As New TextEdit
            ed.AttachProperties(Me)
            Return ed
        End Function

        ''' <summary>The text the editor shows for a value.</summary>
        Public Overridable Function GetDisplayText(editValue As Object) As String
            If editValue Is Nothing OrElse TypeOf editValue Is DBNull Then Return NullText
            Return DisplayFormat.GetDisplayText(editValue)
        End Function

        Friend Sub RaiseEditValueChanged(sender As Object, e As EventArgs)
            RaiseEvent EditValueChanged(sender, e)
        End Sub

        Protected Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            OnPropertiesChanged()
        End Sub
    End Class

    Public Class MaskProperties
        Public Property MaskType As Mask.MaskType = Mask.MaskType.None
        Public Property EditMask As String = ""
    End Class

    ''' <summary>Named mask settings ("mask", "MaskManagerType", ...).</summary>
    Public Class MaskSettings
        Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Sub [Set](name As String, value As Object)
            _values(name) = value
        End Sub
        Public Function [Get](name As String) As Object
            Dim v As Object = Nothing
            _values.TryGetValue(name, v)
            Return v
        End Function
        Public Property MaskExpression As String
            Get
                Return CStr(If([Get]("mask"), ""))
            End Get
            Set(value As String)
                [Set]("mask", value)
            End Set
        End Property
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public ReadOnly Property Mask As New MaskProperties
        Public ReadOnly Property MaskSettings As New MaskSettings
        Public Property UseAdvancedMode As DefaultBoolean = DefaultBoolean.Default
        Public Property MaxLength As Integer

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New TextEdit
            ed.AttachProperties(Me)
            Return ed
        End Function

        ''' <summary>The numeric format given by the mask ("n0", "P", ...), if it is a numeric one.</summary>
        Friend Function NumericFormat() As String
            If Mask.MaskType = XtraEditors.Mask.MaskType.Numeric Then Return Mask.EditMask
            If TypeOf MaskSettings.Get("MaskManagerType") Is Type AndAlso
               CType(MaskSettings.Get("MaskManagerType"), Type) Is GetType(Global.DevExpress.Data.Mask.NumericMaskManager) Then Return MaskSettings.MaskExpression
            Return Nothing
        End Function

        Public Overrides Function GetDisplayText(editValue As Object) As String
            Dim nf = NumericFormat()
            ' The numeric mask is used as the display format whenever DisplayFormat is empty,
            ' unlike DevExpress, which does this only when UseMaskAsDisplayFormat is set, and it
            ' is off by default.
            If nf IsNot Nothing AndAlso nf <> "" AndAlso TypeOf editValue Is IFormattable AndAlso DisplayFormat.FormatString = "" Then
                Return CType(editValue, IFormattable).ToString(nf, Nothing)
            End If
            Return MyBase.GetDisplayText(editValue)
        End Function
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit
        Private _style As TextEditStyles = TextEditStyles.Standard

        Public Event ButtonClick As ButtonPressedEventHandler

        Public ReadOnly Property Buttons As New EditorButtonCollection

        Public Sub New()
            Buttons.Add(New EditorButton)
        End Sub

        Public Property TextEditStyle As TextEditStyles
            Get
                Return _style
            End Get
            Set(value As TextEditStyles)
                _style = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New ButtonEdit
            ed.AttachProperties(Me)
            Return ed
        End Function

        Friend Sub RaiseButtonClick(sender As Object, e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemPopupBase
        Inherits RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemTimeEdit
        Inherits RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemPopupBase
        Public ReadOnly Property CalendarTimeProperties As New RepositoryItemTimeEdit
        Public Property VistaCalendarInitialViewStyle As VistaCalendarInitialViewStyle = VistaCalendarInitialViewStyle.MonthView
        Public Property VistaCalendarViewStyle As VistaCalendarViewStyle = VistaCalendarViewStyle.Default

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New DateEdit
            ed.AttachProperties(Me)
            Return ed
        End Function

        ''' <summary>The format a date is shown in: DisplayFormat, else the "mask" setting, else the short date.</summary>
        Friend Function DateFormat() As String
            If DisplayFormat.FormatString <> "" Then Return DisplayFormat.FormatString
            ' The mask is used for display whenever DisplayFormat is empty, unlike DevExpress,
            ' which shows a date by its mask only when UseMaskAsDisplayFormat is set.
            If Mask.EditMask <> "" Then Return Mask.EditMask
            If MaskSettings.MaskExpression <> "" Then Return MaskSettings.MaskExpression
            Return "d"
        End Function

        Public Overrides Function GetDisplayText(editValue As Object) As String
            If TypeOf editValue Is Date Then Return CDate(editValue).ToString(DateFormat())
            Return MyBase.GetDisplayText(editValue)
        End Function
    End Class

    ''' <summary>The items of a combo box (any objects; their ToString is shown).</summary>
    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)
        Friend Event Changed As EventHandler
        Public Sub AddRange(items As Object())
            For Each i In items
                Add(i)
            Next
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As Object)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemPopupBase
        Public ReadOnly Property Items As New ComboBoxItemCollection

        Public Sub New()
            AddHandler Items.Changed, Sub() OnPropertiesChanged()
        End Sub

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New ComboBoxEdit
            ed.AttachProperties(Me)
            Return ed
        End Function
    End Class

    Public Class CheckedListBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of CheckedListBoxItem)
        Public Sub AddRange(items As CheckedListBoxItem())
            For Each i In items
                Add(i)
            Next
        End Sub
    End Class

    ''' <summary>A combo of check boxes; the value is the checked values joined by SeparatorChar.</summary>
    Public Class RepositoryItemCheckedComboBoxEdit
        Inherits RepositoryItemPopupBase
        Public ReadOnly Property Items As New CheckedListBoxItemCollection
        Public Property AllowMultiSelect As Boolean
        Public Property SelectAllItemVisible As Boolean = True
        ''' <summary>Joins the checked values in EditValue.</summary>
        Friend ReadOnly SeparatorChar As Char = ","c

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New CheckedComboBoxEdit
            ed.AttachProperties(Me)
            Return ed
        End Function
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Private _caption As String = ""

        Public Property ValueChecked As Object = True
        Public Property ValueUnchecked As Object = False

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                OnPropertiesChanged()
            End Set
        End Property

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New CheckEdit
            ed.AttachProperties(Me)
            Return ed
        End Function

        Public Overrides Function GetDisplayText(editValue As Object) As String
            Return If(Equals(editValue, ValueChecked), "✔", "")
        End Function
    End Class

    ''' <summary>A drop-down list bound to a data source: shows DisplayMember, the value is ValueMember.</summary>
    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemPopupBase
        Private _dataSource As Object
        Private _displayMember As String = ""
        Private _valueMember As String = ""

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _displayMember
            End Get
            Set(value As String)
                _displayMember = If(value, "")
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _valueMember
            End Get
            Set(value As String)
                _valueMember = If(value, "")
                OnPropertiesChanged()
            End Set
        End Property

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New LookUpEdit
            ed.AttachProperties(Me)
            Return ed
        End Function

        ''' <summary>The rows of the data source as a DataView (DataTable, DataView or DataSet's first table).</summary>
        Friend Function GetView() As DataView
            ' Only a DataView, DataTable or DataSet is read here. Any other source, such as a list
            ' of objects, which DevExpress LookUpEdit also binds to, gives Nothing, so
            ' GetDisplayText falls back to the base text.
            If TypeOf _dataSource Is DataView Then Return CType(_dataSource, DataView)
            If TypeOf _dataSource Is DataTable Then Return CType(_dataSource, DataTable).DefaultView
            If TypeOf _dataSource Is DataSet AndAlso CType(_dataSource, DataSet).Tables.Count > 0 Then Return CType(_dataSource, DataSet).Tables(0).DefaultView
            Return Nothing
        End Function

        ''' <summary>The DisplayMember text of the row whose ValueMember equals the value.</summary>
        Public Overrides Function GetDisplayText(editValue As Object) As String
            Dim v = GetView()
            If v IsNot Nothing AndAlso editValue IsNot Nothing AndAlso Not TypeOf editValue Is DBNull AndAlso
               v.Table.Columns.Contains(_valueMember) AndAlso v.Table.Columns.Contains(_displayMember) Then
                For Each r As DataRowView In v
                    If Equals(r(_valueMember), editValue) OrElse r(_valueMember).ToString() = editValue.ToString() Then
                        Return r(_displayMember).ToString()
                    End If
                Next
            End If
            Return MyBase.GetDisplayText(editValue)
        End Function
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem
        Public Property ShowTitle As Boolean
        Public Property PercentView As Boolean = True
        Public Property ProgressViewStyle As ProgressViewStyle = ProgressViewStyle.Broken
        Public Property Minimum As Integer = 0
        Public Property Maximum As Integer = 100

        Public Overrides Function CreateEditor() As BaseEdit
            Dim ed As New ProgressBarControl
            ed.AttachProperties(Me)
            Return ed
        End Function

        Public Overrides Function GetDisplayText(editValue As Object) As String
            If Not ShowTitle Then Return ""
            If PercentView AndAlso IsNumeric(editValue) AndAlso Maximum > Minimum Then
                Return CInt((CDbl(editValue) - Minimum) * 100 / (Maximum - Minimum)) & "%"
            End If
            Return MyBase.GetDisplayText(editValue)
        End Function
    End Class

End Namespace
