Imports System.IO
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports Newtonsoft.Json

''' <summary>
''' Saves and restores the layout of a form per user: window state, position and size, the column
''' widths of the given grids and the form's tree lists, splitters and tab controls. The layout is a JSON file "&lt;form name&gt;.json" in the folder "Layout\&lt;user id&gt;"
''' beside the INI file.
''' </summary>
Public Class C_Position

    Public Shared Sub SaveFormDX(fForm As Form, ParamArray grids() As GridControl)
        Dim info As New FormStateInfo
        info.UniqueName = fForm.Name
        info.TypeName = fForm.GetType.FullName
        info.WindowState = fForm.WindowState
        ' A maximised or minimised form keeps the bounds it returns to.
        Dim bounds As Rectangle = If(fForm.WindowState = FormWindowState.Normal, fForm.Bounds, fForm.RestoreBounds)
        info.Location = bounds.Location
        info.Size = bounds.Size
        info.PrimaryScreenBounds = Screen.PrimaryScreen.Bounds

        For Each grid As GridControl In grids
            If grid Is Nothing Then Continue For
            Dim gridInfo As New GridViewStateInfo
            gridInfo.UniqueName = grid.Name
            gridInfo.TypeName = grid.GetType.FullName
            Dim view As GridView = TryCast(grid.MainView, GridView)
            If view IsNot Nothing Then
                For Each col As Columns.GridColumn In view.Columns
                    gridInfo.ColumnWidths.Add(col.Width)
                Next
            End If
            info.ChildControlInfos.Add(gridInfo)
        Next

        For Each ctrl As Control In AllControls(fForm)
            ' Unnamed controls (parts of other controls) cannot be found again.
            If ctrl.Name = "" Then Continue For
            If TypeOf ctrl Is TreeList Then
                Dim tl As TreeList = CType(ctrl, TreeList)
                Dim tlInfo As New TreeListStateInfo With {.UniqueName = tl.Name, .TypeName = tl.GetType.FullName}
                For Each col As Columns.TreeListColumn In tl.Columns
                    tlInfo.Columns.Add(New ColumnStateInfo(col.Name, col.VisibleIndex, col.Width))
                Next
                info.ChildControlInfos.Add(tlInfo)
            ElseIf TypeOf ctrl Is SplitContainer Then
                Dim sc As SplitContainer = CType(ctrl, SplitContainer)
                info.ChildControlInfos.Add(New SplitterContainerStateInfo With {.UniqueName = sc.Name, .TypeName = sc.GetType.FullName,
                    .IsSplitterFixed = sc.IsSplitterFixed, .Orientation = sc.Orientation, .Horizontal = (sc.Orientation = Orientation.Horizontal),
                    .Distance = sc.SplitterDistance, .SplitterParentSize = sc.Size})
            ElseIf TypeOf ctrl Is XtraTabControl Then
                Dim tc As XtraTabControl = CType(ctrl, XtraTabControl)
                info.ChildControlInfos.Add(New XtraTabStateInfo With {.UniqueName = tc.Name, .TypeName = tc.GetType.FullName, .HeaderOrientation = tc.HeaderOrientation})
            End If
        Next

        Dim strFile As String = LayoutFile(fForm)
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        File.WriteAllText(strFile, JsonConvert.SerializeObject(info, Formatting.Indented, JsonSettings()))
    End Sub

    ''' <summary>
    ''' Without a saved layout the form keeps its designer layout. Position and size are restored
    ''' only on the screen they were saved on.
    ''' </summary>
    Public Shared Sub LoadFormDX(fForm As Form, ParamArray grids() As GridControl)
        Dim strFile As String = LayoutFile(fForm)
        If Not File.Exists(strFile) Then Return
        Dim info As FormStateInfo = JsonConvert.DeserializeObject(Of FormStateInfo)(File.ReadAllText(strFile), JsonSettings())
        If info Is Nothing Then Return

        If info.PrimaryScreenBounds = Screen.PrimaryScreen.Bounds AndAlso Not info.Size.IsEmpty Then
            fForm.StartPosition = FormStartPosition.Manual
            fForm.Location = info.Location
            fForm.Size = info.Size
        End If
        If info.WindowState <> FormWindowState.Minimized Then fForm.WindowState = info.WindowState

        For Each grid As GridControl In grids
            If grid Is Nothing Then Continue For
            Dim gridInfo As GridViewStateInfo = info.ChildControlInfos.OfType(Of GridViewStateInfo).FirstOrDefault(Function(c) c.UniqueName = grid.Name)
            Dim view As GridView = TryCast(grid.MainView, GridView)
            If gridInfo Is Nothing OrElse view Is Nothing Then Continue For
            For i As Integer = 0 To Math.Min(gridInfo.ColumnWidths.Count, view.Columns.Count) - 1
                view.Columns(i).Width = gridInfo.ColumnWidths(i)
            Next
        Next

        Dim controls As List(Of Control) = AllControls(fForm)
        For Each ctrlInfo As ControlStateInfo In info.ChildControlInfos
            Dim ctrl As Control = controls.FirstOrDefault(Function(c) c.Name = ctrlInfo.UniqueName)
            If ctrl Is Nothing Then Continue For
            If TypeOf ctrlInfo Is TreeListStateInfo AndAlso TypeOf ctrl Is TreeList Then
                Dim tl As TreeList = CType(ctrl, TreeList)
                For Each colInfo As ColumnStateInfo In CType(ctrlInfo, TreeListStateInfo).Columns
                    Dim col As Columns.TreeListColumn = tl.Columns.Cast(Of Columns.TreeListColumn).FirstOrDefault(Function(c) c.Name = colInfo.ColName)
                    If col Is Nothing Then Continue For
                    col.Width = colInfo.ColWidth
                    col.VisibleIndex = colInfo.ColIndex
                Next
            ElseIf TypeOf ctrlInfo Is SplitterContainerStateInfo AndAlso TypeOf ctrl Is SplitContainer Then
                Dim scInfo As SplitterContainerStateInfo = CType(ctrlInfo, SplitterContainerStateInfo)
                Dim sc As SplitContainer = CType(ctrl, SplitContainer)
                sc.Orientation = scInfo.Orientation
                sc.IsSplitterFixed = scInfo.IsSplitterFixed
                Try
                    sc.SplitterDistance = scInfo.Distance
                Catch ex As Exception
                    ' A distance outside the panel sizes of this screen keeps the designer's.
                End Try
            ElseIf TypeOf ctrlInfo Is XtraTabStateInfo AndAlso TypeOf ctrl Is XtraTabControl Then
                CType(ctrl, XtraTabControl).HeaderOrientation = CType(ctrlInfo, XtraTabStateInfo).HeaderOrientation
            End If
        Next
    End Sub

    Private Shared Function LayoutFile(fForm As Form) As String
        ' The INI path is written with "\", which is no separator of paths everywhere.
        Dim strDir As String = If(C_SharedData.IniFilePath = "", Application.StartupPath, Path.GetDirectoryName(C_SharedData.IniFilePath.Replace("\"c, Path.DirectorySeparatorChar)))
        Return Path.Combine(strDir, "Layout", C_SharedData.ID_User.ToString, fForm.Name & ".json")
    End Function

    ''' <summary>
    ''' The child infos are saved with their type names, so each comes back as its own class.
    ''' </summary>
    Private Shared Function JsonSettings() As JsonSerializerSettings
        Dim settings As New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.Auto}
        settings.Converters.Add(New MemoryStreamJsonConverter)
        Return settings
    End Function

    Private Shared Function AllControls(parent As Control) As List(Of Control)
        Dim result As New List(Of Control)
        For Each ctrl As Control In parent.Controls
            result.Add(ctrl)
            result.AddRange(AllControls(ctrl))
        Next
        Return result
    End Function
End Class
