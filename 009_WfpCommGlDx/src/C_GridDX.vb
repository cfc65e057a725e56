Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

''' <summary>
''' Editoren und Formate für Grid-Spalten: jede Format-Funktion gibt ein neues Repository-Item
''' zurück, das der Aufrufer der Spalte als ColumnEdit zuweist.
''' </summary>
Public Class C_GridDX

    Private Const FormatDateTime As String = "dd.MM.yyyy HH:mm"

    ''' <summary>
    ''' Checkbox für eine Spalte des angegebenen Datentyps. Bei Zahlentypen (z.B. Integer statt
    ''' bit) gelten 1 und 0 als angehakt und nicht angehakt.
    ''' </summary>
    Public Shared Function FormatColChc(pType As Type) As RepositoryItem
        Dim chk As New RepositoryItemCheckEdit
        If pType IsNot Nothing AndAlso pType IsNot GetType(Boolean) Then
            chk.ValueChecked = Convert.ChangeType(1, pType)
            chk.ValueUnchecked = Convert.ChangeType(0, pType)
        End If
        Return chk
    End Function

    ''' <summary>
    ''' Datum mit Uhrzeit, angezeigt und bearbeitet als "dd.MM.yyyy HH:mm".
    ''' </summary>
    Public Shared Function FormatColDateTime() As RepositoryItem
        Dim de As New RepositoryItemDateEdit
        de.DisplayFormat.FormatType = FormatType.DateTime
        de.DisplayFormat.FormatString = FormatDateTime
        de.EditFormat.FormatType = FormatType.DateTime
        de.EditFormat.FormatString = FormatDateTime
        de.Mask.EditMask = FormatDateTime
        Return de
    End Function

    ''' <summary>
    ''' Textfeld, das höchstens pMaxLength Zeichen annimmt (die Feldlänge der Tabelle).
    ''' </summary>
    Public Shared Function FormatColText(pMaxLength As Integer) As RepositoryItem
        Dim txt As New RepositoryItemTextEdit
        txt.MaxLength = pMaxLength
        Return txt
    End Function

    ''' <summary>
    ''' Zahl im angegebenen Format, z.B. "##0.00" für zwei Nachkommastellen.
    ''' </summary>
    Public Shared Function FormatColNum(pFormat As String) As RepositoryItem
        Dim txt As New RepositoryItemTextEdit
        txt.DisplayFormat.FormatType = FormatType.Numeric
        txt.DisplayFormat.FormatString = pFormat
        txt.EditFormat.FormatType = FormatType.Numeric
        txt.EditFormat.FormatString = pFormat
        txt.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        txt.Mask.EditMask = pFormat
        Return txt
    End Function

    ''' <summary>
    ''' Auswahlliste aus einer Tabelle: die erste Spalte ist der gespeicherte Wert (ID), die
    ''' zweite der angezeigte Text.
    ''' </summary>
    Public Shared Function FormatLookUpEdit(dt As DataTable) As RepositoryItemLookUpEdit
        Dim lue As New RepositoryItemLookUpEdit
        lue.DataSource = dt
        lue.ValueMember = dt.Columns(0).ColumnName
        lue.DisplayMember = dt.Columns(If(dt.Columns.Count > 1, 1, 0)).ColumnName
        lue.NullText = ""
        Return lue
    End Function

    ''' <summary>
    ''' Spalte nur zur Anzeige: nicht bearbeitbar, nicht fokussierbar, schreibgeschützt.
    ''' </summary>
    Public Shared Sub ColumnDisabled(col As GridColumn)
        col.OptionsColumn.AllowEdit = False
        col.OptionsColumn.AllowFocus = False
        col.OptionsColumn.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Markiert eine Zelle beim Zeichnen als fehlerhaft: Hintergrund nach Schwere des Fehlers,
    ''' eine leere Zelle zeigt die Meldung.
    ''' </summary>
    Public Shared Sub ErrorCell(e As RowCellCustomDrawEventArgs, errTyp As ErrorType, strMeldung As String)
        Select Case errTyp
            Case ErrorType.Critical
                e.Appearance.BackColor = Color.MistyRose
                e.Appearance.ForeColor = Color.DarkRed
            Case ErrorType.Warning
                e.Appearance.BackColor = Color.LightYellow
            Case ErrorType.Information
                e.Appearance.BackColor = Color.AliceBlue
        End Select
        If e.DisplayText = "" Then e.DisplayText = strMeldung
    End Sub

End Class
