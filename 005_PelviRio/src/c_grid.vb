''' <summary>
''' Builds DataGridView columns bound by property name to a data source, one for text cells and one
''' for check-box cells, where a non-empty format string right-aligns the column and sets its
''' display format.
''' </summary>
Public Class c_grid
    Public Shared Function dgvCol(Data As String, Header As String, Format As String) As DataGridViewTextBoxColumn
        Dim col As New DataGridViewTextBoxColumn With {
            .DataPropertyName = Data,
            .HeaderText = Header
        }

        ' An empty Format leaves the default alignment and formatting in place; a numeric format
        ' such as "N2" shows 3.5 as 3.50, right-aligned.
        If Format <> "" Then
            col.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
            col.DefaultCellStyle.Format = Format
        End If

        Return col
    End Function
    Public Shared Function dgvChbCol(Data As String, Header As String, Format As String) As DataGridViewCheckBoxColumn
        Dim col As New DataGridViewCheckBoxColumn With {
            .DataPropertyName = Data,
            .HeaderText = Header,
            .CellTemplate = New DataGridViewCheckBoxCell()
        }

        If Format <> "" Then
            col.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
            col.DefaultCellStyle.Format = Format
        End If

        Return col
    End Function

End Class
