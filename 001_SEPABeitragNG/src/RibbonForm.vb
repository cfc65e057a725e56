' Fills a ribbon dropdown with the Beitrag_*.repx report templates found in the application
' startup directory when the form is first shown. Beitrag_Vorlage.repx is preferred as the default
' choice. The chosen template's path is held in the Tag of the dropdown and is copied to the
' preview and export buttons. RepTemplate_Changed serves both as the click handler for each entry
' and as the routine that selects a default during setup, when it is called with e set to Nothing.
' Export builds the report through ObtaTro.R_CustAddon and writes a PDF into a folder the user
' picks.
Imports System.IO
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraReports.UI

Public Class RibbonForm
    Private Sub RibbonForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        InitReportsList()
    End Sub

    ''' <summary>
    ''' The connection string and the user and ACL ids are copied into ObtaTro.C_RepSharedData
    ''' before the report object is built. An empty template name is passed through unchanged.
    ''' </summary>
    Private Function CreateReport(ByVal strReportTemplate As String) As XtraReport
        Dim ModuleID As Integer
        ModuleID = 20201125
        ObtaTro.C_RepSharedData.SetConnectionString = WfpDAL.C_Data.GetSqlConnectionString
        ObtaTro.C_RepSharedData.ID_USER = MelriTo.C_SharedData.ID_User
        ObtaTro.C_RepSharedData.ID_ACL = MelriTo.C_SharedData.ID_ACL

        Dim tempRep As New ObtaTro.R_CustAddon(strReportTemplate, 0, ModuleID, False)
        Return tempRep

    End Function

    Private Sub InitReportsList()

        Dim myPath As String = Application.StartupPath
        Dim strReportFN As String = System.IO.Path.Combine(Application.StartupPath, "Beitrag_Vorlage.repx")

        Dim drCurDirect As New DirectoryInfo(myPath)
        Dim fileList() As FileInfo = drCurDirect.GetFiles("Beitrag_*.repx")
        Dim foundDef As Boolean

        ' Clearing the list first prevents entries from being added twice if this routine runs
        ' again.
        bsiCoreRepTemplate.ItemLinks.Clear()

        ' If the default file is missing, strReportFN is blanked so the default-selection step
        ' below is skipped. If there are also no Beitrag_ files, a placeholder entry with an empty
        ' Tag is added.
        If strReportFN = "" OrElse Not File.Exists(strReportFN) Then
            strReportFN = ""
            If fileList.Count = 0 Then
                Dim dmyBbi As New DevExpress.XtraBars.BarButtonItem(rcControl.Manager, "Def report name")
                dmyBbi.Name = "bbiR_" & dmyBbi.Caption
                dmyBbi.Tag = ""

                AddHandler dmyBbi.ItemClick, AddressOf RepTemplate_Changed
                bsiCoreRepTemplate.AddItem(dmyBbi)
            End If
        Else
            'Default Report in Liste
            Dim dmyDefbi As New DevExpress.XtraBars.BarButtonItem(rcControl.Manager, System.IO.Path.GetFileNameWithoutExtension(strReportFN))
            ' The default entry is added before the others, so it becomes the first item link.
            dmyDefbi.Name = "bbiR_" & dmyDefbi.Caption
            dmyDefbi.Tag = strReportFN

            AddHandler dmyDefbi.ItemClick, AddressOf RepTemplate_Changed
            bsiCoreRepTemplate.AddItem(dmyDefbi)
        End If


        For Each fi In fileList
            ' The default file also matches the Beitrag_*.repx pattern, so it is skipped here to
            ' avoid a duplicate entry.
            If strReportFN <> fi.FullName Then
                Dim dmyBbi As DevExpress.XtraBars.BarItem = New DevExpress.XtraBars.BarButtonItem(rcControl.Manager, System.IO.Path.GetFileNameWithoutExtension(fi.FullName))
                dmyBbi.Name = "bbiR_" & dmyBbi.Caption
                dmyBbi.Tag = fi.FullName
                AddHandler dmyBbi.ItemClick, AddressOf RepTemplate_Changed
                bsiCoreRepTemplate.AddItem(dmyBbi)
            End If

        Next

        'Selct Default
        If strReportFN <> "" Then
            ' The default entry is found by comparing each entry's Tag with the full default path.
            For HH = 0 To bsiCoreRepTemplate.ItemLinks.Count - 1
                If bsiCoreRepTemplate.ItemLinks(HH).Item.Tag = strReportFN Then
                    RepTemplate_Changed(bsiCoreRepTemplate.ItemLinks(HH), Nothing)
                    foundDef = True
                    Exit For
                End If
            Next
        End If

        'wenn kein Default
        If Not foundDef And bsiCoreRepTemplate.ItemLinks.Count > 0 Then
            ' Fallback: if the default was not found, the first entry in the list is selected, so
            ' any available template ends up chosen.
            RepTemplate_Changed(bsiCoreRepTemplate.ItemLinks(0), Nothing)
        End If

        'nur als dropdown anzeigen, wenn es templates gibt
        If bsiCoreRepTemplate.ItemLinks.Count > 1 Then
            ' The dropdown is shown only when there are at least two choices; a single entry is
            ' still selected but stays hidden.
            bsiCoreRepTemplate.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
        Else
            bsiCoreRepTemplate.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        End If


    End Sub

    Private Sub RepTemplate_Changed(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' A null e means a direct call from InitReportsList, where sender is a BarItemLink whose
        ' Item is read late-bound; a click supplies the item through e instead.
        If e Is Nothing Then
            bsiCoreRepTemplate.Caption = sender.Item.Caption
            bsiCoreRepTemplate.Tag = sender.Item.Tag
            bsiCoreRepTemplate.Name = sender.Item.Name
        Else
            bsiCoreRepTemplate.Caption = e.Item.Caption
            bsiCoreRepTemplate.Tag = e.Item.Tag
            bsiCoreRepTemplate.Name = e.Item.Name
        End If

        ' The selected template path is copied to both buttons so their handlers read it from
        ' their own Tag.
        bbiPreview.Tag = bsiCoreRepTemplate.Tag
        bbiExport.Tag = bsiCoreRepTemplate.Tag


    End Sub

    Private Sub bbiPreview_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiPreview.ItemClick
        If bbiPreview.Tag <> "" Then
            Dim fiRepTemplate As New FileInfo(bbiPreview.Tag)
            If fiRepTemplate.Exists Then
                Dim strRepFN As String = bbiPreview.Tag

            End If
        End If
    End Sub

    Private Sub bbiExport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExport.ItemClick
        Dim strTemplateName As String = ""

        ' An empty Tag skips the file check and builds the report with an empty template name,
        ' while a non-empty path to a missing file exits without any message.
        If bbiExport.Tag <> "" Then
            Dim fiRepTemplate As New FileInfo(bbiExport.Tag)
            If fiRepTemplate.Exists Then
                strTemplateName = bbiExport.Tag
            Else
                Exit Sub
            End If
        End If

        Dim myRep = CreateReport(strTemplateName)
        If Not myRep Is Nothing Then
            Dim fld As New FolderBrowserDialog

            ' The PDF is written only if the user confirms a folder in the dialog.
            Dim myResult As DialogResult = fld.ShowDialog()

            If myResult = DialogResult.OK Then
                myRep.ExportToPdf(System.IO.Path.Combine(fld.SelectedPath, "MyRep.pdf"))

            End If
        End If


    End Sub
End Class
