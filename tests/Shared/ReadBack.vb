''' <summary>What the tests read back of what the program shows: a PDF's or a report's text, a window's controls.</summary>
Friend Module ReadBack
    ''' <summary>The text of a PDF file as pdftotext lays it out (form feeds between the pages).</summary>
    Friend Function PdfText(file As String) As String
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & file & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True,
                                                                                   .StandardOutputEncoding = Text.Encoding.UTF8}
        Using p = Process.Start(psi)
            Dim text = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>The text of the PDF the report exports.</summary>
    Friend Function PdfText(rep As DevExpress.XtraReports.UI.XtraReport) As String
        Dim pdf As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
        rep.ExportToPdf(pdf)
        Try
            Return PdfText(pdf)
        Finally
            IO.File.Delete(pdf)
        End Try
    End Function

    ''' <summary>Every control inside c, at any depth.</summary>
    Friend Iterator Function FindAll(c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each cc In FindAll(child)
                Yield cc
            Next
        Next
    End Function
End Module
