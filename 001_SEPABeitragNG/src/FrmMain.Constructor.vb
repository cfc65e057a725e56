' Constructor of the main form. It loads localized strings and builds an access-control SQL
' fragment. It then refreshes the tree view, sets the month picker to today and loads the BMD
' grid. If that grid has rows, it loads the Mandant of the first selected row. Finally it loads
' the journal grid, shows the form and fills the payment reference text from the stored setting.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient
Imports DevExpress.Drawing.Extensions
Imports DevExpress.XtraBars
Imports MelriTo.C_DatabaseAccess
Imports MelriTo.C_Transfer
Imports WfpDAL.C_DatalayerTools
Imports CalbeTra.C_CommandLine
Imports MelriTo
Imports WfpCommGlDx.C_DxTools
Imports MelriTo.C_Ribbon
Imports WfpLoc
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports MelriTo.C_Registry
Imports MelriTo.C_SharedData

Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports WfpCommGlDx.C_JournalGrid
Imports WfpCommGlDx.C_ListContsDX
Imports WfpCommGlDx.C_AccessControl
Imports CalbeTra.C_RunTime

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Dim colDetail As New Collection
    Dim alDel As New ArrayList

    Dim currentSkin As Skin = CommonSkins.GetSkin(UserLookAndFeel.Default)

    Dim strPathLogFile As String = ""

    ''' <summary>
    ''' SQL fragment that starts with " AND ", so it can be appended to an existing WHERE clause.
    ''' </summary>
    Dim strWhereALCFilter As String = ""

    Public Sub New(_bolReadonly As Boolean)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ColString = C_Loc.LoadColString(0, "25,311,205,938,1472,1477,1478,1479,1480,1481,1482,1483,1484,1485,1486,1487,1488,1489,1492,1493,1494,1495,1496,1497,1799", "")
        ' Add any initialization after the InitializeComponent() call.
        C_Loc.LoadFormStrings(Me)

        ' With ID_ACL 0 the fragment is always true. Otherwise an address passes if its ID_ACL_ORG
        ' is among the ACL rows that have the current ID_ACL in any of id_ACL_0 to id_ACL_4. A
        ' null ID_ACL_ORG is treated as the current ID_ACL.
        If (C_SharedData.ID_ACL = 0) Then
            strWhereALCFilter = " AND 1 = 1 "
        Else
            strWhereALCFilter = " AND ISNULL(ADR.ID_ACL_ORG," & C_SharedData.ID_ACL & ") in (select ISNULL(ID,0) as ID from ACL where ISNULL(id_ACL_0,0) = " & C_SharedData.ID_ACL & " or ISNULL(id_ACL_1,0) = " & C_SharedData.ID_ACL & "  or ISNULL(id_ACL_2,0) = " & C_SharedData.ID_ACL & "  or ISNULL(id_ACL_3,0) = " & C_SharedData.ID_ACL & "  or ISNULL(id_ACL_4,0) = " & C_SharedData.ID_ACL & ") "
        End If
        refreshTV()

        deMonthYear.EditValue = Date.Now
        C_Position.LoadFormDX(Me, gcJournal)

        gvJournal.OptionsView.ShowFooter = True
        gvJournal.OptionsBehavior.Editable = True

        RefreshGridBMD(0)
        ' Buttons are enabled whenever the BMD grid has rows, but only a positive ID from the
        ' first selected row loads a Mandant.
        If gvBMD.RowCount > 0 Then
            Dim intID As Integer = CInt(gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID"))
            If intID > 0 Then
                refreshMandant(intID)
            End If
            EnableButtons(True)
        Else
            MsgBox("Es wurde keine FBG gefunden.")
        End If

        RefreshGrid(0)

        Me.Show()
        tlRechJournal.Refresh()

        ' The default payment reference text comes from SEPA_MGBEITRAG_VERWENDUNGSZWECK, where
        ' Speichern stores it: the ACL's settings row, else the options entry.
        txtVerwendungszweck.EditValue = GetSetting("SEPA_MGBEITRAG_VERWENDUNGSZWECK", "Text")

    End Sub


End Class
