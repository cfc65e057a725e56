Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.Drawing

''' <summary>
''' Druckvorschau eines Grids: die sichtbaren Spalten und Zeilen, mit den Texten, die das Grid zeigt.
''' </summary>
Public Class C_PrintXtra

    ''' <summary>
    ''' Zeigt die Druckvorschau des Grids mit strTitel als Überschrift; pQuerformat = 1 druckt im
    ''' Querformat, jeder andere Wert im Hochformat.
    ''' </summary>
    Public Shared Sub DruckPreview(grid As GridControl, strTitel As String, pQuerformat As Integer)
        ' Any value of pQuerformat other than 1 gives False, so the report prints upright.
        Dim rep As XtraReport = GridReport(grid, strTitel, pQuerformat = 1)
        Dim prnt As New ReportPrintTool(rep)
        prnt.ShowRibbonPreviewDialog()
    End Sub

    ' Bericht mit einer Tabelle: Kopfzeile aus den Spaltenüberschriften, eine Zeile je Grid-Zeile.
    Private Shared Function GridReport(grid As GridControl, strTitel As String, bolQuer As Boolean) As XtraReport
        ' CType throws unless the grid's MainView is a GridView. Only visible columns are printed,
        ' in their shown order.
        Dim view As GridView = CType(grid.MainView, GridView)
        Dim cols As List(Of GridColumn) = view.VisibleColumns

        ' Every column is a string named C0, C1 and so on, so the report prints the formatted text
        ' the grid shows, not the raw values.
        Dim dt As New DataTable("Druck")
        For i = 0 To cols.Count - 1
            dt.Columns.Add("C" & i, GetType(String))
        Next
        For rowHandle = 0 To view.RowCount - 1
            Dim dr As DataRow = dt.NewRow
            For i = 0 To cols.Count - 1
                dr(i) = view.GetRowCellDisplayText(rowHandle, cols(i))
            Next
            dt.Rows.Add(dr)
        Next

        Dim rep As New XtraReport With {.Landscape = bolQuer, .DisplayName = strTitel, .DataSource = dt, .DataMember = dt.TableName}
        ' With Landscape set, the width is taken from PageHeight. For example, a page of 827 by
        ' 1169 with side margins of 100 each gives 627 upright and 969 in landscape.
        Dim breite As Single = If(bolQuer, rep.PageHeight, rep.PageWidth) - rep.Margins.Left - rep.Margins.Right

        ' The title fills 0 to 30 of the 60-high band, and the column header table fills 35 to 60.
        Dim header As New PageHeaderBand With {.HeightF = 60}
        header.Controls.Add(New XRLabel With {.Text = strTitel, .Font = New DXFont("Arial", 14, DXFontStyle.Bold),
                                              .LocationFloat = New DevExpress.Utils.PointFloat(0, 0), .SizeF = New SizeF(breite, 30)})
        Dim kopf As New XRTableRow
        Dim zeile As New XRTableRow
        For i = 0 To cols.Count - 1
            kopf.Cells.Add(New XRTableCell With {.Text = cols(i).GetCaption, .Font = New DXFont("Arial", 9, DXFontStyle.Bold)})
            ' The text "[Ci]" binds the cell to DataTable column Ci, so the names built above must
            ' match position for position.
            zeile.Cells.Add(New XRTableCell With {.Text = "[C" & i & "]"})
        Next
        Dim tabKopf As New XRTable With {.LocationFloat = New DevExpress.Utils.PointFloat(0, 35), .SizeF = New SizeF(breite, 25)}
        tabKopf.Rows.Add(kopf)
        header.Controls.Add(tabKopf)

        Dim detail As New DetailBand With {.HeightF = 20}
        Dim tabZeile As New XRTable With {.LocationFloat = New DevExpress.Utils.PointFloat(0, 0), .SizeF = New SizeF(breite, 20),
                                          .Font = New DXFont("Arial", 9)}
        tabZeile.Rows.Add(zeile)
        detail.Controls.Add(tabZeile)

        ' The detail band repeats once for each row of the table named by DataMember.
        rep.Bands.AddRange(New Band() {header, detail})
        Return rep
    End Function

End Class
