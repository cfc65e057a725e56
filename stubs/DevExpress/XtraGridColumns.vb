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

        Friend Function GetDisplayText(value As Object) As String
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
        Public Property ShowInCustomizationForm As Boolean = True
        Public Property AllowSort As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowGroup As DefaultBoolean = DefaultBoolean.Default
    End Class

    Public Class OptionsColumnFilter
        Public Property AllowFilter As Boolean = True
        Public Property AutoFilterCondition As AutoFilterCondition = AutoFilterCondition.Default
    End Class

    ''' <summary>One column of a grid view, bound by FieldName to a column of the data source.</summary>
    <DesignTimeVisible(False), ToolboxItem(False)>
    Public Class GridColumn
        Inherits Component

        Private _fieldName As String = ""
        Private _caption As String = ""
        ''' <summary>
        ''' A new column is shown by default in this stub, unlike DevExpress, where a column created
        ''' in code stays hidden with VisibleIndex -1 until Visible or VisibleIndex is set; when the
        ''' column is added to a view, AddInternal gives it the place after the columns already
        ''' shown.
        ''' </summary>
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
                _visibleIndex = If(value, Integer.MaxValue, -1)
                View?.Columns.Renumber()
                If value AndAlso View Is Nothing Then _visibleIndex = 0
                NotifyChanged(False)
            End Set
        End Property

        ''' <summary>Place among the shown columns; -1 hides the column.</summary>
        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visible = value >= 0
                If View IsNot Nothing AndAlso value >= 0 Then
                    ' Takes the place: the shown columns from there on move one up.
                    For Each c In View.Columns
                        If c IsNot Me AndAlso c.Visible AndAlso c._visibleIndex >= value Then c._visibleIndex += 1
                    Next
                End If
                _visibleIndex = value
                View?.Columns.Renumber()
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
        Public Property ShowButtonMode As ShowButtonModeEnum = ShowButtonModeEnum.Default
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property OptionsFilter As New OptionsColumnFilter
        Public ReadOnly Property SummaryItem As New GridColumnSummaryItem

        Public Function GetCaption() As String
            Return If(_caption <> "", _caption, _fieldName)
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

        Public Function IndexOf(column As GridColumn) As Integer
            Return _list.IndexOf(column)
        End Function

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

        ''' <summary>Numbers the shown columns 0, 1, 2 ... in their order.</summary>
        Friend Sub Renumber()
            Dim i = 0
            For Each c In _list.Where(Function(x) x.Visible).OrderBy(Function(x) x.VisibleIndex).ThenBy(Function(x) _list.IndexOf(x)).ToList()
                c.SetVisibleIndexSilently(i)
                i += 1
            Next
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
