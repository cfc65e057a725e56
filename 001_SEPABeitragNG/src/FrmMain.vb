' Designer-managed half of the main ribbon form. It releases the designer's component container on
' disposal and declares every ribbon, grid, editor and popup control as a WithEvents field. It
' also holds a few form-level state fields. Because the fields are WithEvents, any handler
' declared with a Handles clause on one of them is attached whenever that field is assigned, and
' detached from the old object when the field is reassigned.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports System.Data.SqlClient
Imports SEPA_Beitrag_NG.mdlGeneral
Imports WfpDAL
Imports WfpLoc
Imports MidetorOpenXMLCore
Imports MelriTo
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Accessibility.Internal
Imports WfpCommGlDx
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Svg
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Drawing
Imports System.Reflection.Metadata.Ecma335
Imports DevExpress.XtraReports.UserDesigner.ReportLoadSaveService
Imports DevExpress.XtraReports.Extensions
Imports DevExpress.Pdf.ContentGeneration.Drawing
Imports DevExpress.CodeParser
Imports System.IO.Path

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The disposing flag is False on the finalizer path, where other managed objects must not
        ' be touched, so the container is only released on an explicit Dispose. AndAlso skips the
        ' call when the designer created no container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths so the ribbon form can release its own window handle
        ' and resources; skipping it would leak them.
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The ribbon hosts the pages and page groups declared below; the bar button and toggle items
    ''' are shown inside its groups.
    ''' </summary>
    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents rpMainMenu As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgAktionen As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents rpExport As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgExport As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents bbiUberleiten As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBearbeiten As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSpeichern As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAbbrechen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents rpgSpecialAktionen As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgClose As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents bbiAuswahl As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' A toggle switch item keeps an on/off state, unlike the plain button items around it, so its
    ''' value can be read directly instead of tracked in a separate flag.
    ''' </summary>
    Friend WithEvents btsiUbergeleitet As DevExpress.XtraBars.BarToggleSwitchItem
    Friend WithEvents bbiClose As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrintPreview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    ''' <summary>
    ''' Each grid control pairs with the view declared after it; the view holds the columns, focus
    ''' and selection, while the control only hosts it.
    ''' </summary>
    Friend WithEvents gcJournal As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvJournal As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents gcBMD As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvBMD As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents grpControlStatus As DevExpress.XtraEditors.GroupControl
    ''' <summary>
    ''' A DateEdit returns a full date value even when only a month and year are shown, so any day
    ''' or time part comes along with it.
    ''' </summary>
    Friend WithEvents deMonthYear As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lcMonatszeitraum As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pmExport As DevExpress.XtraBars.PopupMenu
    Friend WithEvents PopupMenu1 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents bbiEinstellungen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btsiTest As DevExpress.XtraBars.BarToggleSwitchItem
    Friend WithEvents bbiErstellen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiLöschen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents grpMandantInfo As DevExpress.XtraEditors.GroupControl
    Friend WithEvents txtVerwendungszweck As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtGlaubID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtIBAN As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtBIC As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtBank As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtPLZOrt As DevExpress.XtraEditors.TextEdit
    ''' <summary>
    ''' Repository items define editor settings that can be shared; the BarEditItem fields that
    ''' follow display their editor through such an item.
    ''' </summary>
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents BarEditItem4 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents BarEditItem5 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RepositoryItemTextEdit4 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents BarEditItem6 As DevExpress.XtraBars.BarEditItem
    Friend WithEvents bbiSendMail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Mailversand As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents bbiOpenMail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Mail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents btnDesignReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExportXRech As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' Boolean fields start as False, so the form is editable until this flag is set.
    ''' </summary>
    Dim bolReadOnly As Boolean
    ''' <summary>
    ''' A Visual Basic Collection is indexed from 1, not 0, and can also be keyed by string.
    ''' </summary>
    Dim ColString As Collection
    ''' <summary>
    ''' Holds a reference to one grid view at a time, so code can act on whichever view it was last
    ''' set to without checking each grid.
    ''' </summary>
    Dim focusedGv As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' Starts False like every Boolean field here until code sets it.
    ''' </summary>
    Dim bolLoad As Boolean
#If False Then ' declared with their initial values in FrmMain.Constructor.vb
    ''' <summary>
    ''' Code under If False is never compiled, so these names do not exist on the class through this
    ''' block.
    ''' </summary>
    Dim colDetail As Collection
    Dim alDel As ArrayList
#End If
    Dim bolFBGZuordnungVorhanden As Boolean
#If False Then
    ''' <summary>
    ''' This block is excluded from compilation too; any reference to these three names would fail
    ''' to build.
    ''' </summary>
    Private currentSkin As DevExpress.Skins.Skin
    Private strPathLogFile As String
    Private strWhereALCFilter As String
#End If

End Class
