Imports System.IO
Imports DevExpress.XtraEditors
Imports WfpControlLibCore

Public Class PathChooserTests

    ''' <summary>
    ''' Each control is followed by all of its descendants, depth first.
    ''' </summary>
    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>
    ''' Clicks the "..." button; the framework's dialog that opens is answered with a typed file name
    ''' and "Open". Returns the captions of the dialogs seen.
    ''' </summary>
    Private Shared Function ClickAndAnswer(pc As ucPathChooser, fileName As String) As List(Of String)
        ' The file dialog runs modally inside PerformClick, so a timer tick, handled in that modal
        ' loop, answers it.
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' The first modal form is taken as the dialog; without one nothing
                               ' has opened yet and the tick waits.
                               Dim dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                               If dlg Is Nothing Then Return
                               t.Stop()
                               seen.Add(dlg.Text)
                               ' The file name box is the combo box that shows the current value's
                               ' file name, alt.xml here, and gets the full new path typed in.
                               AllControls(dlg).OfType(Of ComboBox).First(Function(c) c.Text = Path.GetFileName(pc.Value)).Text = fileName
                               AllControls(dlg).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                           End Sub
        t.Start()
        Dim be = CType(pc.Editor, ButtonEdit)
        be.PerformClick(be.Properties.Buttons(0))
        ' In the disabled case no dialog opens, so after one pass of pending messages the timer is
        ' disposed and the list stays empty.
        Application.DoEvents()
        t.Dispose()
        Return seen
    End Function

    <Fact>
    Public Sub ButtonChoosesTheFileAsValueWhenEnabled()
        Dim dir = Path.GetTempPath()
        Using frm As New Form
            Dim pc As New ucPathChooser With {.ValueCaption = "XRechnung Export Pfad", .ValueFileDialogFilter = "XML|*.xml",
                                              .Value = Path.Combine(dir, "alt.xml")}
            ' Counts ValueEditChanged raises; one chosen file must raise it exactly once.
            Dim edited = 0
            AddHandler pc.ValueEditChanged, Sub() edited += 1
            frm.Controls.Add(pc)
            frm.Show()

            Assert.Equal({"XRechnung Export Pfad"}, ClickAndAnswer(pc, Path.Combine(dir, "XRech_2026.xml")))
            Assert.Equal(Path.Combine(dir, "XRech_2026.xml"), pc.Value)
            Assert.Equal(1, edited)

            pc.ValueEnabled = False   ' view mode of the settings dialog
            Assert.Empty(ClickAndAnswer(pc, Path.Combine(dir, "neu.xml")))
            ' With ValueEnabled off the click opens no dialog and the earlier value stays.
            Assert.Equal(Path.Combine(dir, "XRech_2026.xml"), pc.Value)
        End Using
    End Sub

End Class
