' Stand-in for DevExpress (not served by any registry): DevExpress.XtraEditors editors built on the
' System.Windows.Forms controls (TextBox, DateTimePicker, CheckBox, ComboBox, ProgressBar, GroupBox).
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default] = 0
        None = 1
        Horizontal = 2
        Vertical = 3
    End Enum

    Public Enum VistaCalendarInitialViewStyle
        MonthView = 0
        YearView = 1
        YearsGroupView = 2
        CenturyView = 3
    End Enum

    Public Enum VistaCalendarViewStyle
        [Default] = 0
        MonthView = 1
        YearView = 2
        YearsGroupView = 4
        CenturyView = 8
        All = 15
    End Enum

    ''' <summary>Base of the stand-in's controls.</summary>
    <ToolboxItem(False)>
    Public Class BaseControl
        Inherits System.Windows.Forms.Control

        ''' <summary>
        ''' The look-and-feel object is only stored here; nothing reads it, and the controls draw
        ''' with standard Windows Forms styling, unlike DevExpress, where it picks the skin or style
        ''' the control paints with.
        ''' </summary>
        Public Property LookAndFeel As New Global.DevExpress.LookAndFeel.UserLookAndFeel
    End Class

    ''' <summary>
    ''' An editor: EditValue is its value; the shown text comes from its repository item (Properties).
    ''' EditValueChanged is raised for changes by code and by the user, also on the repository item.
    ''' </summary>
    <ToolboxItem(False)>
    Public Class BaseEdit
        Inherits BaseControl

        Private _properties As RepositoryItem
        Private _editValue As Object
        Private _updating As Integer

        Public Event EditValueChanged As EventHandler

        Public Property MenuManager As Global.DevExpress.Utils.Menu.IDXMenuManager

        Public Sub New()
            SetStyle(ControlStyles.Selectable Or ControlStyles.ContainerControl, True)
        End Sub

        Public ReadOnly Property Properties As RepositoryItem
            Get
                Return _properties
            End Get
        End Property

        Friend Sub AttachProperties(ri As RepositoryItem)
            If _properties IsNot Nothing Then RemoveHandler _properties.PropertiesChanged, AddressOf PropertiesChangedHandler
            _properties = ri
            AddHandler ri.PropertiesChanged, AddressOf PropertiesChangedHandler
            OnPropertiesChanged()
        End Sub

        Private Sub PropertiesChangedHandler(sender As Object, e As EventArgs)
            OnPropertiesChanged()
        End Sub

        ''' <summary>Shows the settings (caption, items, style) after they changed.</summary>
        Protected Overridable Sub OnPropertiesChanged()
            UpdateDisplay()
        End Sub

        Public Overridable Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                SetEditValue(value, True)
            End Set
        End Property

        Protected ReadOnly Property Updating As Boolean
            Get
                Return _updating > 0
            End Get
        End Property

        ''' <summary>Takes a new value; showIt=False when the inner control already shows it (user input).</summary>
        Protected Sub SetEditValue(value As Object, showIt As Boolean)
            If Equals(_editValue, value) Then Return
            _editValue = value
            If showIt Then UpdateDisplay()
            OnEditValueChanged()
        End Sub

        Protected Overridable Sub OnEditValueChanged()
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            _properties?.RaiseEditValueChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Puts EditValue into the inner control.</summary>
        Protected Sub UpdateDisplay()
            _updating += 1
            Try
                ShowValue()
            Finally
                _updating -= 1
            End Try
        End Sub

        Protected Overridable Sub ShowValue()
        End Sub

        ''' <summary>The text shown for the current value.</summary>
        Public Overridable ReadOnly Property DisplayText As String
            Get
                If _properties Is Nothing Then Return If(_editValue?.ToString(), "")
                Return _properties.GetDisplayText(_editValue)
            End Get
        End Property

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return DisplayText
            End Get
            Set(value As String)
                EditValue = value
            End Set
        End Property

        Public Overridable Property [ReadOnly] As Boolean
            Get
                Return _properties IsNot Nothing AndAlso _properties.ReadOnly
            End Get
            Set(value As Boolean)
                If _properties IsNot Nothing Then _properties.ReadOnly = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Forwards the inner control's clicks and keys as this control's.</summary>
        Protected Sub Forward(inner As System.Windows.Forms.Control)
            AddHandler inner.Click, Sub(s, e) OnClick(e)
            AddHandler inner.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler inner.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler inner.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler inner.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler inner.MouseDown, Sub(s, e) OnMouseDown(e)
            AddHandler inner.Enter, Sub(s, e) OnEnter(e)
            AddHandler inner.Leave, Sub(s, e) OnLeave(e)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Controls.Count > 0 Then Controls(0).Focus()
        End Sub

        Protected Overrides ReadOnly Property DefaultSize As Size
            Get
                Return New Size(100, 20)
            End Get
        End Property
    End Class

    ''' <summary>A text box. With a numeric mask the value is a Decimal shown in the mask's format.</summary>
    Public Class TextEdit
        Inherits BaseEdit

        Protected Friend ReadOnly Box As New TextBox With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(Box)
            Forward(Box)
            AddHandler Box.TextChanged, AddressOf BoxTextChanged
            AddHandler Box.Leave, Sub() UpdateDisplay()
            AttachProperties(New RepositoryItemTextEdit)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemTextEdit)
            End Get
        End Property

        Private Sub BoxTextChanged(sender As Object, e As EventArgs)
            If Updating Then Return
            Dim nf = TryCast(MyBase.Properties, RepositoryItemTextEdit)?.NumericFormat()
            If nf IsNot Nothing Then
                Dim d As Decimal
                Dim t = Box.Text.Replace("%", "").Trim()
                If t = "" Then
                    SetEditValue(Nothing, False)
                ElseIf Decimal.TryParse(t, NumberStyles.Number, CultureInfo.CurrentCulture, d) Then
                    If nf.StartsWith("P", StringComparison.OrdinalIgnoreCase) Then d /= 100D
                    SetEditValue(d, False)
                End If
            Else
                SetEditValue(Box.Text, False)
            End If
            OnTextChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub ShowValue()
            Box.Text = DisplayText
        End Sub

        Protected Overrides Sub OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemTextEdit)
            If p IsNot Nothing Then
                Box.ReadOnly = p.ReadOnly
                Box.MaxLength = If(p.MaxLength > 0, p.MaxLength, 32767)
            End If
            MyBase.OnPropertiesChanged()
        End Sub

        Public Overrides Property Text As String
            Get
                Return Box.Text
            End Get
            Set(value As String)
                EditValue = value
            End Set
        End Property

    End Class

    ''' <summary>A text box with buttons (Properties.Buttons); clicking one raises ButtonClick.</summary>
    Public Class ButtonEdit
        Inherits TextEdit

        Private ReadOnly _buttonPanel As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .WrapContents = False,
                                                                  .Margin = Padding.Empty, .Padding = Padding.Empty}

        Public Event ButtonClick As ButtonPressedEventHandler

        Public Sub New()
            Controls.Add(_buttonPanel)
            AttachProperties(New RepositoryItemButtonEdit)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

        Protected Overrides Sub OnPropertiesChanged()
            MyBase.OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemButtonEdit)
            If p Is Nothing OrElse _buttonPanel Is Nothing Then Return
            _buttonPanel.Controls.Clear()
            For Each eb In p.Buttons
                If Not eb.Visible Then Continue For
                Dim btn As New Button With {.Text = eb.DisplayCaption, .Width = If(eb.Width > 0, eb.Width, 22), .Height = 20,
                                            .Margin = Padding.Empty, .Enabled = eb.Enabled, .FlatStyle = FlatStyle.System}
                Dim b = eb
                AddHandler btn.Click, Sub() PerformClick(b)
                _buttonPanel.Controls.Add(btn)
            Next
            Box.Visible = p.TextEditStyle <> TextEditStyles.HideTextEditor
            Box.ReadOnly = p.ReadOnly OrElse p.TextEditStyle = TextEditStyles.DisableTextEditor
        End Sub

        ''' <summary>Acts as if the given button was clicked.</summary>
        Public Sub PerformClick(button As EditorButton)
            Dim e As New ButtonPressedEventArgs(button)
            RaiseEvent ButtonClick(Me, e)
            Properties?.RaiseButtonClick(Me, e)
        End Sub
    End Class

    ''' <summary>
    ''' A date box: the date is typed (in the display format or any date the culture reads) or chosen from the
    ''' calendar the button drops down. EditValue is a Date or Nothing (empty); DateTime is MinValue when empty.
    ''' </summary>
    Public Class DateEdit
        Inherits BaseEdit

        Private ReadOnly _box As New TextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly _button As New Button With {.Dock = DockStyle.Right, .Width = 20, .Text = "v", .FlatStyle = FlatStyle.System, .TabStop = False}

        Public Sub New()
            Controls.Add(_box)
            Controls.Add(_button)
            Forward(_box)
            AddHandler _box.TextChanged, Sub()
                                             If Updating Then Return
                                             If _box.Text.Trim() = "" Then
                                                 SetEditValue(Nothing, False)
                                             Else
                                                 Dim d = ParseDate(_box.Text)
                                                 If d.HasValue Then SetEditValue(d.Value, False)
                                             End If
                                         End Sub
            AddHandler _box.Leave, Sub() UpdateDisplay()
            AddHandler _button.Click, Sub() ShowCalendar()
            AttachProperties(New RepositoryItemDateEdit)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemDateEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemDateEdit)
            End Get
        End Property

        Public Property DateTime As Date
            Get
                If TypeOf EditValue Is Date Then Return CDate(EditValue)
                Return Date.MinValue
            End Get
            Set(value As Date)
                EditValue = value
            End Set
        End Property

        ''' <summary>Takes a Date; a String is read as a date; anything else (DBNull, unreadable text) empties it.</summary>
        Public Overrides Property EditValue As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(value As Object)
                If TypeOf value Is String Then
                    Dim d = ParseDate(CStr(value))
                    value = If(d.HasValue, CObj(d.Value), Nothing)
                ElseIf Not TypeOf value Is Date Then
                    value = Nothing
                End If
                MyBase.EditValue = value
            End Set
        End Property

        Private Function ParseDate(text As String) As Date?
            Dim d As Date
            Dim fmt = Properties?.DateFormat()
            If fmt IsNot Nothing AndAlso fmt.Length > 1 AndAlso
               Date.TryParseExact(text.Trim(), fmt, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
            If Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then Return d
            Return Nothing
        End Function

        Public Overrides ReadOnly Property DisplayText As String
            Get
                If TypeOf EditValue Is Date Then Return CDate(EditValue).ToString(Properties.DateFormat())
                Return ""
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                Return DisplayText
            End Get
            Set(value As String)
                EditValue = value
            End Set
        End Property

        Protected Overrides Sub ShowValue()
            _box.Text = DisplayText
        End Sub

        Protected Overrides Sub OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemDateEdit)
            If p IsNot Nothing AndAlso _box IsNot Nothing Then
                _box.ReadOnly = p.ReadOnly
                _button.Enabled = Not p.ReadOnly
            End If
            MyBase.OnPropertiesChanged()
        End Sub

        ''' <summary>
        ''' The button drops down a plain Windows Forms MonthCalendar in a ToolStripDropDown,
        ''' instead of DevExpress's own calendar popup, so none of DevExpress's calendar view
        ''' options affect it.
        ''' </summary>
        Private Sub ShowCalendar()
            Dim cal As New MonthCalendar With {.MaxSelectionCount = 1}
            If TypeOf EditValue Is Date Then cal.SetDate(CDate(EditValue))
            Dim drop As New ToolStripDropDown With {.Padding = Padding.Empty}
            drop.Items.Add(New ToolStripControlHost(cal) With {.Padding = Padding.Empty, .Margin = Padding.Empty})
            AddHandler cal.DateSelected, Sub(s, e)
                                             EditValue = e.Start.Date
                                             drop.Close()
                                         End Sub
            drop.Show(Me, New Point(0, Height))
        End Sub
    End Class

    ''' <summary>A combo box over Properties.Items; EditValue is the chosen item (or the typed text).</summary>
    Public Class ComboBoxEdit
        Inherits BaseEdit

        Protected Friend ReadOnly Combo As New System.Windows.Forms.ComboBox With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(Combo)
            Forward(Combo)
            AddHandler Combo.SelectedIndexChanged, Sub()
                                                       If Updating Then Return
                                                       If Combo.SelectedIndex >= 0 Then SetEditValue(Combo.SelectedItem, False)
                                                   End Sub
            AddHandler Combo.TextChanged, Sub()
                                              If Updating OrElse Combo.DropDownStyle = ComboBoxStyle.DropDownList Then Return
                                              If Combo.SelectedIndex < 0 Then SetEditValue(Combo.Text, False)
                                          End Sub
            AttachProperties(New RepositoryItemComboBox)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return CType(MyBase.Properties, RepositoryItemComboBox)
            End Get
        End Property

        Protected Overrides Sub OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemComboBox)
            If p IsNot Nothing AndAlso Combo IsNot Nothing Then
                Combo.BeginUpdate()
                Combo.Items.Clear()
                For Each it In p.Items
                    Combo.Items.Add(it)
                Next
                Combo.EndUpdate()
                Combo.DropDownStyle = If(p.TextEditStyle = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                Combo.Enabled = Not p.ReadOnly
            End If
            MyBase.OnPropertiesChanged()
        End Sub

        Protected Overrides Sub ShowValue()
            Dim idx = If(EditValue Is Nothing, -1, Combo.Items.IndexOf(EditValue))
            If idx < 0 AndAlso EditValue IsNot Nothing Then
                For i = 0 To Combo.Items.Count - 1
                    If Combo.Items(i)?.ToString() = EditValue.ToString() Then idx = i : Exit For
                Next
            End If
            Combo.SelectedIndex = idx
            If idx < 0 AndAlso Combo.DropDownStyle <> ComboBoxStyle.DropDownList Then Combo.Text = If(EditValue?.ToString(), "")
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return Properties.Items.IndexOf(EditValue)
            End Get
            Set(value As Integer)
                EditValue = If(value >= 0 AndAlso value < Properties.Items.Count, Properties.Items(value), Nothing)
            End Set
        End Property
    End Class

    ''' <summary>A drop-down of check boxes; EditValue is the checked values joined by the separator (", ").</summary>
    Public Class CheckedComboBoxEdit
        Inherits BaseEdit

        Private ReadOnly _button As New Button With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .FlatStyle = FlatStyle.System}

        Public Sub New()
            Controls.Add(_button)
            Forward(_button)
            AddHandler _button.Click, Sub() ShowPopup()
            AttachProperties(New RepositoryItemCheckedComboBoxEdit)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemCheckedComboBoxEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemCheckedComboBoxEdit)
            End Get
        End Property

        Private Function Separator() As String
            Return Properties.SeparatorChar & " "
        End Function

        ''' <summary>Marks the items named in EditValue as checked.</summary>
        Private Sub ReadChecks()
            Dim vals = If(EditValue?.ToString(), "").Split(Properties.SeparatorChar).Select(Function(s) s.Trim()).ToList()
            For Each it In Properties.Items
                it.CheckState = If(vals.Contains(If(it.Value?.ToString(), "")), CheckState.Checked, CheckState.Unchecked)
            Next
        End Sub

        ''' <summary>
        ''' Each click on a menu item writes the new joined value into EditValue at once, unlike
        ''' DevExpress, whose popup is a checked list that by default applies the choice only when
        ''' confirmed with its OK button.
        ''' </summary>
        Public Sub ShowPopup()
            ReadChecks()
            Dim m As New ContextMenuStrip
            For Each it In Properties.Items
                Dim ci = it
                Dim mi As New ToolStripMenuItem(ci.ToString()) With {.CheckOnClick = True, .Checked = ci.CheckState = CheckState.Checked}
                AddHandler mi.CheckedChanged, Sub()
                                                  ci.CheckState = If(mi.Checked, CheckState.Checked, CheckState.Unchecked)
                                                  SetEditValue(String.Join(Separator(), Properties.Items.Where(Function(x) x.CheckState = CheckState.Checked).Select(Function(x) x.Value?.ToString())), True)
                                              End Sub
                m.Items.Add(mi)
            Next
            m.Show(Me, New Point(0, Height))
        End Sub

        Protected Overrides Sub ShowValue()
            _button.Text = If(EditValue?.ToString(), "") & " v"
        End Sub
    End Class

    ''' <summary>A drop-down list over a data source; EditValue is the ValueMember of the chosen row.</summary>
    Public Class LookUpEdit
        Inherits BaseEdit

        Private ReadOnly _combo As New System.Windows.Forms.ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}

        Public Sub New()
            Controls.Add(_combo)
            Forward(_combo)
            AddHandler _combo.SelectedIndexChanged, Sub()
                                                        If Updating OrElse _combo.SelectedIndex < 0 Then Return
                                                        SetEditValue(_combo.SelectedValue, False)
                                                    End Sub
            AttachProperties(New RepositoryItemLookUpEdit)
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemLookUpEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemLookUpEdit)
            End Get
        End Property

        Protected Overrides Sub OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemLookUpEdit)
            If p IsNot Nothing AndAlso _combo IsNot Nothing Then
                _updating_ds = True
                Try
                    _combo.DataSource = Nothing
                    Dim v = p.GetView()
                    If v IsNot Nothing Then
                        _combo.DisplayMember = p.DisplayMember
                        _combo.ValueMember = p.ValueMember
                        _combo.DataSource = v
                    End If
                Finally
                    _updating_ds = False
                End Try
            End If
            MyBase.OnPropertiesChanged()
        End Sub
        Private _updating_ds As Boolean

        Protected Overrides Sub ShowValue()
            If _combo.DataSource Is Nothing Then Return
            If EditValue Is Nothing OrElse TypeOf EditValue Is DBNull Then
                _combo.SelectedIndex = -1
            Else
                Try
                    _combo.SelectedValue = EditValue
                Catch
                    _combo.SelectedIndex = -1
                End Try
            End If
        End Sub
    End Class

    ''' <summary>A check box; Checked and EditValue (True/False) go together; CheckedChanged on every change.</summary>
    Public Class CheckEdit
        Inherits BaseEdit

        Private ReadOnly _box As New CheckBox With {.Dock = DockStyle.Fill}

        Public Event CheckedChanged As EventHandler

        Public Sub New()
            Controls.Add(_box)
            Forward(_box)
            AddHandler _box.CheckedChanged, Sub()
                                                If Updating Then Return
                                                SetEditValue(If(_box.Checked, Properties.ValueChecked, Properties.ValueUnchecked), False)
                                            End Sub
            AttachProperties(New RepositoryItemCheckEdit)
            MyBase.EditValue = False
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return CType(MyBase.Properties, RepositoryItemCheckEdit)
            End Get
        End Property

        Public Property Checked As Boolean
            Get
                Dim p = Properties
                Return Equals(EditValue, If(p?.ValueChecked, True)) OrElse (TypeOf EditValue Is Boolean AndAlso CBool(EditValue) AndAlso p?.ValueChecked Is Nothing)
            End Get
            Set(value As Boolean)
                EditValue = If(value, Properties.ValueChecked, Properties.ValueUnchecked)
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(value As Object)
                If TypeOf value Is DBNull OrElse value Is Nothing Then value = Properties.ValueUnchecked
                ' Values from the database (0/1, "True") become the checked/unchecked values.
                If Not Equals(value, Properties.ValueChecked) AndAlso Not Equals(value, Properties.ValueUnchecked) Then
                    Dim b As Boolean
                    If TypeOf value Is String AndAlso Boolean.TryParse(CStr(value), b) Then
                        value = If(b, Properties.ValueChecked, Properties.ValueUnchecked)
                    ElseIf IsNumeric(value) Then
                        value = If(CDbl(value) <> 0, Properties.ValueChecked, Properties.ValueUnchecked)
                    End If
                End If
                MyBase.EditValue = value
            End Set
        End Property

        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ShowValue()
            _box.Checked = Checked
        End Sub

        Protected Overrides Sub OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemCheckEdit)
            If p IsNot Nothing AndAlso _box IsNot Nothing Then
                _box.Text = p.Caption
                _box.AutoCheck = Not p.ReadOnly
            End If
            MyBase.OnPropertiesChanged()
        End Sub

        Public Overrides Property Text As String
            Get
                Return Properties.Caption
            End Get
            Set(value As String)
                Properties.Caption = value
            End Set
        End Property
    End Class

    ''' <summary>A progress bar; Position is the value between Properties.Minimum and Maximum.</summary>
    Public Class ProgressBarControl
        Inherits BaseEdit

        Private ReadOnly _bar As New ProgressBar With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(_bar)
            Forward(_bar)
            AttachProperties(New RepositoryItemProgressBar)
            MyBase.EditValue = 0
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemProgressBar
            Get
                Return CType(MyBase.Properties, RepositoryItemProgressBar)
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return If(IsNumeric(EditValue), CInt(EditValue), 0)
            End Get
            Set(value As Integer)
                EditValue = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return MyBase.EditValue
            End Get
            Set(value As Object)
                Dim p = Properties
                Dim n = If(IsNumeric(value), CInt(value), 0)
                If p IsNot Nothing Then n = Math.Max(p.Minimum, Math.Min(p.Maximum, n))
                MyBase.EditValue = n
            End Set
        End Property

        Protected Overrides Sub OnPropertiesChanged()
            Dim p = TryCast(MyBase.Properties, RepositoryItemProgressBar)
            If p IsNot Nothing AndAlso _bar IsNot Nothing Then
                _bar.Minimum = 0
                _bar.Maximum = Math.Max(p.Maximum, p.Minimum)
                _bar.Minimum = p.Minimum
            End If
            MyBase.OnPropertiesChanged()
        End Sub

        Protected Overrides Sub ShowValue()
            _bar.Value = Math.Max(_bar.Minimum, Math.Min(_bar.Maximum, Position))
        End Sub
    End Class

    ''' <summary>A text label; sizes itself to its text unless AutoSizeMode is None.</summary>
    Public Class LabelControl
        Inherits BaseControl

        Private _autoSizeMode As LabelAutoSizeMode = LabelAutoSizeMode.Default

        Public ReadOnly Property Appearance As New AppearanceObject

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.SupportsTransparentBackColor Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, False)
            BackColor = Color.Transparent
        End Sub

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                FitSize()
            End Set
        End Property

        Private Sub FitSize()
            If _autoSizeMode = LabelAutoSizeMode.None Then Return
            Dim sz = TextRenderer.MeasureText(If(Text = "", " ", Text), Font)
            Select Case _autoSizeMode
                Case LabelAutoSizeMode.Vertical
                    Height = TextRenderer.MeasureText(Text, Font, New Size(Width, Integer.MaxValue), TextFormatFlags.WordBreak).Height
                Case Else
                    Size = sz
            End Select
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitSize()
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            FitSize()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim flags = TextFormatFlags.NoPadding Or TextFormatFlags.WordBreak
            ' Only the horizontal alignment and ForeColor of Appearance are used when painting;
            ' other settings such as the appearance's Font or BackColor are ignored, unlike
            ' DevExpress, where LabelControl paints with them.
            If Appearance.Options.UseTextOptions Then
                Select Case Appearance.TextOptions.HAlignment
                    Case HorzAlignment.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                    Case HorzAlignment.Far : flags = flags Or TextFormatFlags.Right
                End Select
            End If
            Dim fore = If(Appearance.ForeColor.IsEmpty, ForeColor, Appearance.ForeColor)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, If(Enabled, fore, SystemColors.GrayText), flags)
        End Sub
    End Class

    ''' <summary>A group box whose caption can be hidden (ShowCaption).</summary>
    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Private _caption As String = ""
        Private _showCaption As Boolean = True

        ''' <summary>
        ''' The value is only stored; this group box draws no content image, unlike DevExpress,
        ''' whose GroupControl places its content image by this alignment.
        ''' </summary>
        Public Property ContentImageAlignment As ContentAlignment = ContentAlignment.MiddleCenter

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property ShowCaption As Boolean
            Get
                Return _showCaption
            End Get
            Set(value As Boolean)
                _showCaption = value
                MyBase.Text = If(value, _caption, "")
            End Set
        End Property

        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                MyBase.Text = If(_showCaption, _caption, "")
            End Set
        End Property
    End Class

    Public Class XtraUserControl
        Inherits UserControl
    End Class

    ''' <summary>A message box (the framework's).</summary>
    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Both overloads show the standard Windows Forms MessageBox, unlike DevExpress, whose
        ''' XtraMessageBox shows its own skinned dialog.
        ''' </summary>
        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon, defaultButton)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph = 0
        Close = 1
        Right = 2
        Left = 3
        Up = 4
        Down = 5
        Ellipsis = 6
        Combo = 7
        Plus = 9
        Delete = 14
    End Enum

    Public Enum TextEditStyles
        Standard = 0
        DisableTextEditor = 1
        HideTextEditor = 2
    End Enum

    Public Enum BorderStyles
        NoBorder = 0
        Simple = 1
        [Default] = 7
    End Enum

    Public Enum ProgressViewStyle
        Broken = 0
        Solid = 1
    End Enum

    ''' <summary>A button of a button editor; Kind picks its glyph.</summary>
    Public Class EditorButton
        Public Property Kind As ButtonPredefines = ButtonPredefines.Ellipsis
        Public Property Caption As String = ""
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Width As Integer = -1

        Public Sub New()
        End Sub
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        ''' <summary>The text a plain button shows for this kind.</summary>
        Friend ReadOnly Property DisplayCaption As String
            Get
                If Caption <> "" Then Return Caption
                Select Case Kind
                    Case ButtonPredefines.Close, ButtonPredefines.Delete : Return "x"
                    Case ButtonPredefines.Right : Return ">"
                    Case ButtonPredefines.Left : Return "<"
                    Case ButtonPredefines.Up : Return "^"
                    Case ButtonPredefines.Down, ButtonPredefines.Combo : Return "v"
                    Case ButtonPredefines.Plus : Return "+"
                    Case Else : Return "..."
                End Select
            End Get
        End Property
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)
        Public Sub AddRange(buttons As EditorButton())
            For Each b In buttons
                Add(b)
            Next
        End Sub
    End Class

    Public Delegate Sub ButtonPressedEventHandler(sender As Object, e As ButtonPressedEventArgs)

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button As EditorButton
        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub
    End Class

    ''' <summary>An item of a checked list: a value, its description and check state.</summary>
    Public Class CheckedListBoxItem
        Public Property Value As Object
        Public Property CheckState As CheckState = CheckState.Unchecked
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public Overrides Function ToString() As String
            Return If(Value?.ToString(), "")
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Mask

    Public Enum MaskType
        None = 0
        DateTime = 1
        Numeric = 3
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.Drawing

    ''' <summary>What an editor button painter draws: the button in its bounds and state.</summary>
    Public Class EditorButtonObjectInfoArgs
        Inherits Global.DevExpress.Utils.Drawing.StyleObjectInfoArgs
        Public ReadOnly Property Button As Controls.EditorButton
        Public Sub New(cache As Global.DevExpress.Utils.Drawing.GraphicsCache, button As Controls.EditorButton, appearance As AppearanceObject)
            Me.Cache = cache
            Me.Button = button
            If appearance IsNot Nothing Then Me.Appearance = appearance
        End Sub
    End Class

    ''' <summary>Draws an editor button: a raised box with the glyph of its Kind.</summary>
    Public Class EditorButtonPainter
        Inherits Global.DevExpress.Utils.Drawing.ObjectPainter
        ''' <summary>
        ''' The button's kind is drawn as a text character from DisplayCaption (for example "..." or
        ''' "v") centered in the bounds, unlike DevExpress, which draws a predefined glyph image for
        ''' the kind.
        ''' </summary>
        Public Overrides Sub DrawObject(e As Global.DevExpress.Utils.Drawing.ObjectInfoArgs)
            MyBase.DrawObject(e)
            Dim b = TryCast(e, EditorButtonObjectInfoArgs)
            Dim g = If(e.Graphics, e.Cache?.Graphics)
            If b Is Nothing OrElse b.Button Is Nothing OrElse g Is Nothing Then Return
            TextRenderer.DrawText(g, b.Button.DisplayCaption, b.Appearance.Font, e.Bounds, SystemColors.ControlText,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

    Public NotInheritable Class EditorButtonHelper
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Both arguments are ignored and a new plain painter comes back every time, unlike
        ''' DevExpress, which picks a painter that matches the border style and look and feel.
        ''' </summary>
        Public Shared Function GetPainter(style As Controls.BorderStyles, lookAndFeel As Global.DevExpress.LookAndFeel.UserLookAndFeel) As EditorButtonPainter
            Return New EditorButtonPainter
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider

    Public Enum ErrorType
        None = 0
        [Default] = 1
        Information = 2
        Warning = 3
        Critical = 4
    End Enum

End Namespace
