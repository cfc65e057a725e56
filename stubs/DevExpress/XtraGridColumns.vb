' Stand-in for DevExpress XtraGrid (not served by any registry): grid columns, their options and footer summaries.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base

Namespace DevExpress.Data

    ''' <summary>Aggregate shown in a column footer. Sum is 0, None the last value.</summary>
    Public Enum SummaryItemType
        Sum = 0
        Min = 1
        Max = 2
        Count = 3
        Average = 4
        Custom = 5
        None = 6
    End Enum

End Namespace

Namespace DevExpress.XtraGrid

    ''' <summary>Footer summary of one column; computed over the rows of the column's view.</summary>
    Public Class GridColumnSummaryItem
        Private _type As DevExpress.Data.SummaryItemType = DevExpress.Data.SummaryItemType.None
        Private _format As String = ""
        Friend Column As Columns.GridColumn

        Public Property SummaryType As DevExpress.Data.SummaryItemType
            Get
                Return _type
            End Get
            Set(value As DevExpress.Data.SummaryItemType)
                _type = value
                Column?.NotifyChanged(False)
            End Set
        End Property

        Public Property DisplayFormat As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = If(value, "")
                Column?.NotifyChanged(False)
            End Set
        End Property

        Public Property FieldName As String = ""
        Public Property Tag As Object

        Public ReadOnly Property SummaryValue As Object
            Get
                If Column Is Nothing OrElse Column.View Is Nothing Then Return Nothing
                Return Column.View.ComputeSummary(Column, _type)
            End Get
        End Property

        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing Then Return ""
            Dim fmt = If(_format = "", "{0}", _format)
            If Not fmt.Contains("{") Then fmt = "{0:" & fmt & "}"
            Return String.Format(Globalization.CultureInfo.CurrentCulture, fmt, value)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Enum AutoFilterCondition
        [Default] = 0
        [Like] = 1
        Equals = 2
        Contains = 3
        BeginsWith = 4
        EndsWith = 5
        DoesNotContain = 6
        DoesNotEqual = 7
    End Enum

    Public Class OptionsColumn
        Private _allowEdit As Boolean = True
        Private _readOnly As Boolean
        Private _allowSize As Boolean = True
        Friend Column As GridColumn

        Public Property AllowEdit As Boolean
            Get
                Return _allowEdit
            End Get
            Set(value As Boolean)
                _allowEdit = value
                Column?.NotifyChanged(False)
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                Column?.NotifyChanged(False)
            End Set
        End Property

        Public Property AllowSize As Boolean
            Get
                Return _allowSize
            End Get
            Set(value As Boolean)
                _allowSize = value
                Column?.NotifyChanged(False)
            End Set
        End Property

        Public Property AllowMove As Boolean = True
        Public Property AllowShowHide As Boolean = True
        Public Property AllowFocus As Boolean = True
        Public Property AllowSort As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowGroup As DefaultBoolean = DefaultBoolean.Default
        Public Property ShowInCustomizationForm As Boolean = True
        Public Property ShowCaption As Boolean = True
        Public Property FixedWidth As Boolean
        Public Property TabStop As Boolean = True
    End Class

    Public Class OptionsColumnFilter
        Public Property AllowFilter As Boolean = True
        Public Property AllowAutoFilter As Boolean = True
        Public Property AutoFilterCondition As AutoFilterCondition = AutoFilterCondition.Default
    End Class

    ''' <summary>One column of a grid view, bound by FieldName to a column of the data source.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class GridColumn
        Inherits Component

        Private _fieldName As String = ""
        Private _caption As String = ""
        Private _visible As Boolean = True
        Private _visibleIndex As Integer = -1
        Private _width As Integer = 75
        Private _columnEdit As RepositoryItem
        Friend View As ColumnView

        Public Sub New()
            OptionsColumn.Column = Me
            SummaryItem.Column = Me
        End Sub

        Friend Sub NotifyChanged(structural As Boolean)
            View?.OnColumnChanged(Me, structural)
        End Sub

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(value As String)
                _fieldName = If(value, "")
                NotifyChanged(True)
            End Set
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                NotifyChanged(False)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If value = _visible Then Return
                _visible = value
                If Not value Then
                    _visibleIndex = -1
                ElseIf View IsNot Nothing Then
                    _visibleIndex = View.Columns.Where(Function(c) c.Visible AndAlso c IsNot Me).Count()
                Else
                    _visibleIndex = 0
                End If
                NotifyChanged(False)
            End Set
        End Property

        ''' <summary>Place among the shown columns; -1 hides the column.</summary>
        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = value
                _visible = value >= 0
                NotifyChanged(False)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                NotifyChanged(False)
            End Set
        End Property

        Public Property ColumnEdit As RepositoryItem
            Get
                Return _columnEdit
            End Get
            Set(value As RepositoryItem)
                _columnEdit = value
                NotifyChanged(True)
            End Set
        End Property

        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property ToolTip As String = ""
        Public Property MinWidth As Integer = 20
        Public Property ShowButtonMode As ShowButtonModeEnum = ShowButtonModeEnum.Default
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property OptionsFilter As New OptionsColumnFilter
        Public ReadOnly Property SummaryItem As New GridColumnSummaryItem
        Public ReadOnly Property AppearanceCell As New AppearanceObject
        Public ReadOnly Property AppearanceHeader As New AppearanceObject

        Public ReadOnly Property AbsoluteIndex As Integer
            Get
                Return If(View Is Nothing, -1, View.Columns.IndexOf(Me))
            End Get
        End Property

        Public ReadOnly Property ColumnType As Type
            Get
                Return If(View Is Nothing, GetType(Object), View.GetFieldType(_fieldName))
            End Get
        End Property

        Public Function GetCaption() As String
            Return If(_caption <> "", _caption, _fieldName)
        End Function

        Public Function GetTextCaption() As String
            Return GetCaption()
        End Function

        Public Sub BestFit()
            View?.BestFitColumn(Me)
        End Sub

        ''' <summary>Sets the width without telling the view (the view measured it itself).</summary>
        Friend Sub SetWidthSilently(w As Integer)
            _width = w
        End Sub

        Friend Sub SetVisibleIndexSilently(i As Integer)
            _visibleIndex = i
        End Sub

        Public Overrides Function ToString() As String
            Return GetCaption()
        End Function
    End Class

    ''' <summary>The columns of a view, in data-source order; Item(name) is Nothing for an unknown field.</summary>
    Public Class GridColumnCollection
        Implements IEnumerable(Of GridColumn)

        Private ReadOnly _list As New List(Of GridColumn)
        Private ReadOnly _view As ColumnView

        Friend Sub New(view As ColumnView)
            _view = view
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As GridColumn
            Get
                Return _list(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return ColumnByFieldName(fieldName)
            End Get
        End Property

        Public Function ColumnByFieldName(fieldName As String) As GridColumn
            Return _list.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function ColumnByName(name As String) As GridColumn
            Return _list.FirstOrDefault(Function(c) c.Name = name)
        End Function

        Public Function IndexOf(column As GridColumn) As Integer
            Return _list.IndexOf(column)
        End Function

        Public Function Contains(column As GridColumn) As Boolean
            Return _list.Contains(column)
        End Function

        Public Sub Add(column As GridColumn)
            AddInternal(column)
            _view.OnColumnsChanged()
        End Sub

        Public Sub AddRange(columns As GridColumn())
            For Each c In columns
                AddInternal(c)
            Next
            _view.OnColumnsChanged()
        End Sub

        Public Function AddField(fieldName As String) As GridColumn
            Dim c As New GridColumn With {.FieldName = fieldName, .Caption = fieldName}
            Add(c)
            Return c
        End Function

        Public Function AddVisible(fieldName As String, Optional caption As String = Nothing) As GridColumn
            Dim c = AddField(fieldName)
            If caption IsNot Nothing Then c.Caption = caption
            Return c
        End Function

        Public Sub Remove(column As GridColumn)
            If _list.Remove(column) Then
                column.View = Nothing
                _view.OnColumnsChanged()
            End If
        End Sub

        Public Sub Clear()
            ClearInternal()
            _view.OnColumnsChanged()
        End Sub

        Friend Sub AddInternal(column As GridColumn)
            If column.VisibleIndex < 0 AndAlso column.Visible Then column.SetVisibleIndexSilently(_list.Where(Function(c) c.Visible).Count())
            column.View = _view
            _list.Add(column)
        End Sub

        Friend Sub ClearInternal()
            For Each c In _list
                c.View = Nothing
            Next
            _list.Clear()
        End Sub

        ''' <summary>True when the columns are exactly the table's columns, in order.</summary>
        Friend Function MatchesTable(table As DataTable) As Boolean
            If table.Columns.Count <> _list.Count OrElse _list.Count = 0 Then Return False
            For i = 0 To _list.Count - 1
                If _list(i).FieldName <> table.Columns(i).ColumnName Then Return False
            Next
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator(Of GridColumn) Implements IEnumerable(Of GridColumn).GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
