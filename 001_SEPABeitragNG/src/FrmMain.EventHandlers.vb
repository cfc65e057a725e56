Option Strict On
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports MelriTo
Imports CalbeTra
Imports WfpCommGlDx
Imports WfpDAL
Imports WfpLoc
Imports ObtaTro
Imports WfpOpenXMLCore

#If False Then ' the attribute stands on FrmMain.vb; a class takes it once
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
#End If
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Erforderlich für den Windows Form-Designer

    ' Designer events of the main window that nothing else handles; like FrmEinstellungen's, they do nothing.
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' The Handles clause ties this to RibbonControl's Click event, so it compiles only while
    ''' RibbonControl remains a WithEvents field of the form. Renaming that control means renaming
    ''' it here too.
    ''' </summary>
    Private Sub RibbonControl_Click(sender As Object, e As EventArgs) Handles RibbonControl.Click

    End Sub

    ''' <summary>
    ''' Any code added here runs on every click on the status bar.
    ''' </summary>
    Private Sub RibbonStatusBar_Click(sender As Object, e As EventArgs) Handles RibbonStatusBar.Click

    End Sub

    ''' <summary>
    ''' The journal grid view raises Click on each click in the view, so any work added here runs
    ''' that often.
    ''' </summary>
    Private Sub gvJournal_Click(sender As Object, e As EventArgs) Handles gvJournal.Click

    End Sub

    ''' <summary>
    ''' EditValueChanged is raised for each change of the editor's value, so code added here runs
    ''' once per change.
    ''' </summary>
    Private Sub txtMandant_EditValueChanged(sender As Object, e As EventArgs) Handles txtMandant.EditValueChanged

    End Sub

    ''' <summary>
    ''' This empty handler keeps the subscription to the purpose text's value changes in place.
    ''' </summary>
    Private Sub txtVerwendungszweck_EditValueChanged(sender As Object, e As EventArgs) Handles txtVerwendungszweck.EditValueChanged

    End Sub

End Class
