Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI

''' <summary>
''' Druckvorschau eines Berichts mit Ribbon: die Seiten der Vorschau (Exportieren, Zoom, Schließen)
''' und die Gruppe "Editieren", deren Button bbiEdit die Vorlage im Report Editor öffnet.
''' </summary>
Public Class F_R_PrintRibb

    Private _report As XtraReport
    Private _printTool As ReportPrintTool
    Private _isCustomReport As Boolean

    Public Sub New()
        InitializeComponent()
        bbiEdit.Enabled = False
    End Sub

    ''' <summary>
    ''' Ein Bericht aus einer Custom-/AddOn-Vorlage: nur er kann im Report Editor bearbeitet werden.
    ''' </summary>
    Public Property IsCustomReport As Boolean
        Get
            Return _isCustomReport
        End Get
        Set(value As Boolean)
            _isCustomReport = value
            bbiEdit.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Übernimmt den Bericht in die Vorschau; angezeigt wird sie mit ShowDialog.
    ''' </summary>
    Public Sub PrintReport(report As XtraReport)
        _report = report
        If report.DisplayName <> "" Then Me.Text = "Druckvorschau - " & report.DisplayName

        If _printTool IsNot Nothing Then
            ' Die Gruppe wandert in die neue Vorschau, bevor die alte mit ihren Controls verworfen wird.
            _printTool.PreviewRibbonForm.Ribbon.Pages(0).Groups.Remove(rpgEdit)
            RemoveHandler _printTool.PreviewRibbonForm.FormClosed, AddressOf Preview_FormClosed
            pnlPreview.Controls.Remove(_printTool.PreviewRibbonForm)
            _printTool.Dispose()
        End If
        _printTool = New ReportPrintTool(report)
        Dim frmPreview As Form = _printTool.PreviewRibbonForm
        With _printTool.PreviewRibbonForm.Ribbon.Pages(0).Groups
            ' Vor der letzten Gruppe (Schließen), wie beim Aufruf über ReportPrintTool.
            .Insert(.Count - 1, rpgEdit)
        End With
        frmPreview.TopLevel = False
        frmPreview.FormBorderStyle = FormBorderStyle.None
        frmPreview.Dock = DockStyle.Fill
        AddHandler frmPreview.FormClosed, AddressOf Preview_FormClosed
        pnlPreview.Controls.Add(frmPreview)
        If Me.Visible Then frmPreview.Show()
    End Sub

    Private Sub F_R_PrintRibb_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _printTool IsNot Nothing Then _printTool.PreviewRibbonForm.Show()
    End Sub

    ' "Vorschau schließen" schließt das ganze Fenster.
    Private Sub Preview_FormClosed(sender As Object, e As FormClosedEventArgs)
        If Not Me.IsDisposed Then Me.Close()
    End Sub

    ''' <summary>
    ''' Öffnet den Bericht im Report Editor und zeigt danach die Vorschau des geänderten Berichts.
    ''' </summary>
    Private Sub BbiEdit_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiEdit.ItemClick
        If _report Is Nothing Then Exit Sub
        Using designer As New ReportDesignTool(_report)
            designer.ShowRibbonDesignerDialog()
        End Using
        PrintReport(_report)
    End Sub

End Class
