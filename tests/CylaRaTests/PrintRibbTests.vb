Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI
Imports CylaRa

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' F_R_PrintRibb as FrmMain.SEPAExport.vb (PrintCustomReportAddOn) and FrmMain.Documents.vb (CreateReport) use it.
''' </summary>
Public Class PrintRibbTests

    ''' <summary>
    ''' A single header band with one label gives a report that renders to exactly one preview page.
    ''' </summary>
    Private Shared Function Report() As XtraReport
        Dim rep As New XtraReport With {.DisplayName = "Beitrag_Vorlage.repx"}
        Dim header As New ReportHeaderBand With {.HeightF = 40}
        header.Controls.Add(New XRLabel With {.Text = "Beitragsrechnung 2026", .SizeF = New SizeF(400, 25)})
        rep.Bands.Add(header)
        Return rep
    End Function

    ''' <summary>Runs check on the shown window, then closes it, so ShowDialog returns.</summary>
    Private Shared Sub ShowAndClose(frm As Form, check As Action(Of Form))
        ' A WinForms timer ticks on the UI thread inside ShowDialog's modal loop, so check and
        ' Close can run while ShowDialog blocks.
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 ' Stopping first keeps a later tick from running check again on a
                                 ' closing form.
                                 tmr.Stop()
                                 Try
                                     check(frm)
                                 Finally
                                     ' Closing in Finally makes ShowDialog return even when check
                                     ' throws, so the test cannot hang.
                                     frm.Close()
                                 End Try
                             End Sub
        ' Starting on Shown makes the 300 ms count from when the window is actually displayed.
        AddHandler frm.Shown, Sub() tmr.Start()
        frm.ShowDialog()
        tmr.Dispose()
    End Sub

    <Fact>
    Public Sub ShowDialogShowsTheReportsPagesWithTheEditButton()
        Dim pages As Integer = 0
        Dim editCaption As String = Nothing
        ' IsCustomReport is set before PrintReport; for a custom report the edit button is
        ' expected.
        Dim frm As New F_R_PrintRibb With {.IsCustomReport = True}
        frm.PrintReport(Report())
        ShowAndClose(frm, Sub(f)
                              Dim all = FindAll(f).ToList()
                              ' Pages are counted as visible PictureBoxes holding an image, which
                              ' is 1 for the one-band report.
                              pages = all.OfType(Of PictureBox)().Count(Function(pb) pb.Visible AndAlso pb.Image IsNot Nothing)
                              ' editCaption stays Nothing unless a visible, enabled tool strip
                              ' item has exactly that text.
                              editCaption = all.OfType(Of ToolStrip)().SelectMany(Function(ts) ts.Items.Cast(Of ToolStripItem)()) _
                                               .Where(Function(i) i.Visible AndAlso i.Enabled AndAlso i.Text = "Report Editor") _
                                               .Select(Function(i) i.Text).FirstOrDefault()
                          End Sub)
        ' Results are kept in locals and asserted only after the form is closed and disposed.
        frm.Dispose()

        Assert.Equal(1, pages)
        Assert.Equal("Report Editor", editCaption)
    End Sub

    <Fact>
    Public Sub EditButtonRunsTheCallersHandlerAfterTheReflectionSwap()
        Dim frm As New F_R_PrintRibb With {.IsCustomReport = True}
        frm.PrintReport(Report())

        ' As FrmMain.Documents.vb:199-210.
        Dim bbiEdit = TryCast(frm.GetType().GetField("_bbiEdit", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), BarButtonItem)
        Assert.NotNull(bbiEdit)
        Dim mi As MethodInfo = frm.GetType().GetMethod("BbiEdit_ItemClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        Assert.NotNull(mi)
        ' The delegate has the event's handler type and is bound to frm and the private method.
        ' RemoveHandler matches it by target and method, which detaches the form's own handler.
        Dim deleg = [Delegate].CreateDelegate(bbiEdit.GetType().GetEvent("ItemClick").EventHandlerType, frm, mi)
        RemoveHandler bbiEdit.ItemClick, TryCast(deleg, ItemClickEventHandler)
        Dim clicks As Integer = 0
        ' The replacement handler only counts clicks.
        AddHandler bbiEdit.ItemClick, Sub(s, e) clicks += 1

        Dim designerOpened As Boolean = False
        ' If the form's own handler were still attached, a designer window opened by the click
        ' would be closed here. Its modal loop would keep this timer ticking.
        Dim tmr As New Timer With {.Interval = 500}
        AddHandler tmr.Tick, Sub()
                                 ' The print window's own handler would have opened the designer: close it.
                                 For Each f In Application.OpenForms.OfType(Of DevExpress.XtraReports.UserDesigner.XRDesignRibbonForm)().ToList()
                                     designerOpened = True
                                     f.Close()
                                 Next
                             End Sub
        tmr.Start()
        bbiEdit.PerformClick()
        tmr.Dispose()
        frm.Dispose()

        ' Exactly one count shows that only the test's handler ran.
        Assert.Equal(1, clicks)
        Assert.False(designerOpened)
    End Sub

End Class
