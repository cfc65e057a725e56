' Localises a Windows Forms application from database tables, keyed on a shared language code. The
' language code and the thread culture are set first through Language or SetLanguage. Later calls
' read that code: MeldungText fetches message texts by code, caches them and fills in their
' placeholders. LoadColString fetches string lists by id in batches of ten. LoadFormStrings walks
' a form's controls, grid and tree list columns and ribbon, translating captions that end in "$"
' and attaching tooltips from a table chosen by the same language grouping.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports System.Data.SqlClient
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports WfpDAL

Partial Public Class C_Loc
  ''' <summary>
  ''' Read by every database query in this class; set by Language, SetLanguage, and only for the
  ''' duration of a call by the three-argument LoadColString.
  ''' </summary>
  Shared _Language As String
  Shared _StringTable As String
  ''' <summary>
  ''' Message cache whose key is the language code joined to the message code, so texts of different
  ''' languages never collide; nothing in this class removes entries.
  ''' </summary>
  Shared ReadOnly _colMeldung As New Collection
  ''' <summary>
  ''' A listed code is kept; any other value, including "MK" or an empty string, becomes "DE".
  ''' Setting this updates StringTable but leaves the thread culture untouched, unlike SetLanguage.
  ''' </summary>
  Public Shared Property Language As String
    Get
      Return _Language
    End Get
    Set(value As String)
      Select Case value
        Case "CZ", "PL", "IT", "NL", "BA", "RS", "HR", "SI", "BG", "FR", "GB"
          _Language = value
          StringTable = _Language
        Case Else
          _Language = "DE"
          StringTable = _Language
      End Select
    End Set
  End Property
  Public Shared Sub SetLanguage(LanguageSpecific As String)
    SetLanguage(LanguageSpecific, "")
  End Sub
  ''' <summary>
  ''' The code is stored unchecked. With an explicit culture any code is accepted. With an empty
  ''' culture an unmapped code restarts the whole call as "DE", giving de-DE. For example, "RS"
  ''' yields culture sr-Cyrl-RS and table STRINGS_I.
  ''' </summary>
  Public Shared Sub SetLanguage(LanguageSpecific As String, culture As String)
    _Language = LanguageSpecific
    If culture = "" Then
      Select Case LanguageSpecific
        Case "DE"
          culture = "de-DE"
        Case "GB"
          culture = "en-US"
        Case "FR"
          culture = "fr"
        Case "BG"
          culture = "bg-BG"
        Case "SI"
          culture = "sl-SI"
        Case "HR"
          culture = "hr-HR"
        Case "RS"
          culture = "sr-Cyrl-RS"
        Case "MK"
          culture = "mk-MK"
        Case "BA"
          culture = "bs-Latn-BA"
        Case "NL"
          culture = "nl-NL"
        Case "IT"
          culture = "it-IT"
        Case "PL"
          culture = "pl-PL"
        Case "CZ"
          culture = "cs-CZ"
        Case Else
          SetLanguage("DE")
          Return
      End Select
    End If
    StringTable = LanguageSpecific
    ' Both the formatting culture and the resource lookup culture follow the language; the
    ' CultureInfo constructor throws for an unknown culture name.
    System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(culture)
    System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(culture)
  End Sub
  ''' <summary>
  ''' The setter takes a language code, not a table name, and stores the table holding that language
  ''' group. For example, "IT" gives STRINGS_II, "MK" gives STRINGS_I, and "DE" or "GB" give
  ''' STRINGS.
  ''' </summary>
  Public Shared Property StringTable As String
    Get
      Return _StringTable
    End Get
    Set(value As String)
      Select Case value
        Case "NL", "IT", "PL", "CZ"
          _StringTable = "STRINGS_II"
        Case "BG", "SI", "HR", "RS", "BA", "MK"
          _StringTable = "STRINGS_I"
        Case Else
          _StringTable = "STRINGS"
      End Select
    End Set
  End Property
  ''' <summary>
  ''' Kod is a message code optionally followed by arguments in braces. For example,
  ''' "FE-GL-10{A}{B}" splits into "FE-GL-10", "A}" and "B}", and a stored text "File {0} in {1}"
  ''' becomes "File A in B".
  ''' </summary>
  Public Shared Function MeldungText(Kod As String) As String
    Dim strResult As String
    If Kod.ToString = "" Then Kod = "FE-GL-10"
    Dim part() As String = Split(Kod, "{")
    Try
      ' Collection.Item throws when the key is absent, so the Catch block is the cache-miss path
      ' that queries the database.
      strResult = CStr(_colMeldung.Item(_Language & part(0)))
    Catch ex As Exception
      Dim dt As DataTable
      dt = C_Data.Table("wfp_MELDUNGTEXT_SEL", New SqlParameter() {C_Data.ParBindNVarCh("LANGUAGE", 3, _Language), C_Data.ParBindNVarCh("NUMMER", 8, part(0))})
      If dt.Rows.Count = 0 Then
        strResult = part(0) & " is NOT DEFINED"
      Else
        strResult = dt.Rows(0)(0).ToString
      End If
      ' The "is NOT DEFINED" text is cached as well, so an unknown code is queried only once per
      ' language.
      _colMeldung.Add(strResult, _Language & part(0))
      dt = Nothing
    End Try
    ' Argument i replaces the placeholder "{i-1}"; Left drops the last character of each part,
    ' which is its closing brace.
    For iCountThrough As Integer = 1 To UBound(part)
      strResult = Replace(strResult, String.Format("{{{0}}}", iCountThrough - 1), Left(part(iCountThrough), Len(part(iCountThrough)) - 1))
    Next
    Return strResult
  End Function
  ''' <summary>
  ''' Id_Strings is a comma-separated id list. The result maps each id key to its text, and an id
  ''' the procedure does not return maps to "ID=n is NOT DEFINED".
  ''' </summary>
  Public Shared Function LoadColString(TypString As Integer, Id_Strings As String) As Collection
    LoadColString = Nothing
    Dim doppeltID = Id_Strings.Split(",").Count - Id_Strings.Split(",").Distinct().Count
    Dim iCount As Integer
    Dim intCount As Integer
    Dim colKeys As New Collection
    Dim ArrString() As String = Id_Strings.Split(",")
    Dim ArrNumber(0) As Integer

    'doppelte ID's aus der Selektion ausschließen
    For iCount = 0 To UBound(ArrString)
      ' Non-numeric entries and zeros are skipped. Because ArrNumber(0) starts as 0, the first
      ' valid id fills that slot instead of appending.
      If IsNumeric(ArrString(iCount)) Then
        If CDbl(ArrString(iCount)) <> 0 Then
          If ArrNumber(0) = 0 Then
            ArrNumber(0) = CInt(ArrString(iCount))
          End If
          For intCount = 0 To UBound(ArrNumber)
            If ArrNumber(intCount) = CDbl(ArrString(iCount)) Then
              Exit For
            End If
          Next

          ' intCount passes UBound only when the search loop finished without Exit For, meaning
          ' the id is new; this keeps each id once. For example, "5,7,5" gives {5,7}.
          If intCount > UBound(ArrNumber) Then
            ReDim Preserve ArrNumber(intCount)
            ArrNumber(intCount) = CInt(ArrString(iCount))
          End If
        End If
      End If
    Next

    ' Pads the array to a multiple of ten with zeros. For example, 3 ids give UBound 9, one batch;
    ' 10 ids give UBound 19, a second batch of only zeros; no ids give ten zeros.
    ReDim Preserve ArrNumber(10 * ((UBound(ArrNumber) + 1) \ 10) + 9)

    For iCount = 0 To UBound(ArrNumber) \ 10
      ' Each batch sends exactly ten ids, with zeros filling the unused places.
      Dim Id_lst As String = ArrNumber(10 * iCount + 0) & "," & ArrNumber(10 * iCount + 1) & "," & ArrNumber(10 * iCount + 2) & "," & ArrNumber(10 * iCount + 3) & "," & ArrNumber(10 * iCount + 4) & "," & ArrNumber(10 * iCount + 5) & "," & ArrNumber(10 * iCount + 6) & "," & ArrNumber(10 * iCount + 7) & "," & ArrNumber(10 * iCount + 8) & "," & ArrNumber(10 * iCount + 9)

      Dim dt As DataTable
      dt = C_Data.Table("wfp_LOAD_COL_STRING_SEL", New SqlParameter() {C_Data.ParBindNVarCh("LANGUAGE", 3, _Language), C_Data.ParBindInt32("TYP", TypString), C_Data.ParBindNVarCh("ID_STRINGS", 3000, Id_lst)})
      For intCountRow As Integer = 0 To dt.Rows.Count - 1
        For j As Integer = 0 To 9
          ' A returned id is zeroed in the batch, so only ids without a row stay non-zero for the
          ' check below.
          If Not dt.Rows(intCountRow)("ID") = ArrNumber(10 * iCount + j) Then Continue For
          ArrNumber(10 * iCount + j) = 0
        Next
        ' The value is the row's second column and the key is its first column's text;
        ' Collection.Add throws on a duplicate key across all batches.
        colKeys.Add(dt.Rows(intCountRow).Item(1).ToString, dt.Rows(intCountRow).Item(0).ToString)
      Next
      For iLoopCount As Integer = 0 To 9
        If Not ArrNumber(10 * iCount + iLoopCount) = 0 Then colKeys.Add(String.Format("ID={0} is NOT DEFINED", ArrNumber(10 * iCount + iLoopCount)), ArrNumber(10 * iCount + iLoopCount).ToString)
      Next
      dt = Nothing
    Next
    LoadColString = colKeys
  End Function
  ''' <summary>
  ''' The same in another language; "" or the current language loads in the current one.
  ''' </summary>
  Public Shared Function LoadColString(TypString As Integer, Id_Strings As String, pLanguage As String) As Collection
    ' Only _Language is swapped, not StringTable, which the stored procedure call does not use.
    If pLanguage = "" OrElse pLanguage = _Language Then Return LoadColString(TypString, Id_Strings)
    Dim strLanguage As String = _Language
    _Language = pLanguage
    Try
      Return LoadColString(TypString, Id_Strings)
    Finally
      ' Restores the caller's language even when the load throws.
      _Language = strLanguage
    End Try
  End Function
  ''' <summary>
  ''' Returns True when the walk reaches a control without a parent. It returns False as soon as the
  ''' control or any ancestor below the top has a type whose base type's base type is named
  ''' XtraUserControl. Property access is late bound.
  ''' </summary>
  Private Shared Function ParentTypCtrl(ByRef Ctrl As Object) As Boolean
    If Ctrl.Parent Is Nothing Then Return True
    If Ctrl.GetType.BaseType.BaseType.Name = "XtraUserControl" Then Return False
    Return ParentTypCtrl(Ctrl.Parent)
  End Function
  Public Shared Sub LoadFormStrings(ByRef fForm As Object)
    LoadFormStrings(fForm, "")
  End Sub
  ''' <summary>
  ''' Localises a form. Every caption ending in "$" (the form, its controls, grid and tree list
  ''' columns, ribbon pages, groups and items) is a German placeholder and gets the text of the
  ''' same string in the current language; without one it just loses the "$". The controls and
  ''' ribbon items named in the tooltip table for this form and module get their tooltips.
  ''' Controls inside the maker's user controls are left to those controls.
  ''' </summary>
  Public Shared Sub LoadFormStrings(ByRef fForm As Object, pModule As String)
    ' The tooltip rows for this form, module and language are loaded once and reused for every
    ' control and ribbon item.
    Dim dtToolTip As DataTable = C_Data.Table("SELECT CONTROL, HEADER, BODY, FOOTER FROM " & ToolTipTable() & " WHERE FORM = @FORM AND MODULE = @MODULE AND LANGUAGE = @LANGUAGE",
                                              New SqlParameter() {C_Data.ParBindNVarCh("@FORM", 100, fForm.Name), C_Data.ParBindNVarCh("@MODULE", 100, pModule), C_Data.ParBindNVarCh("@LANGUAGE", 3, _Language)})
    fForm.Text = FormString(fForm.Text)
    SetFormStrings(fForm.Controls, dtToolTip)
    ' Ribbon pages, groups and items are handled only on a RibbonForm that has a ribbon; group and
    ' page tooltips are not set.
    If TypeOf fForm Is DevExpress.XtraBars.Ribbon.RibbonForm AndAlso fForm.Ribbon IsNot Nothing Then
      For Each page As DevExpress.XtraBars.Ribbon.RibbonPage In fForm.Ribbon.Pages
        page.Text = FormString(page.Text)
        For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
          group.Text = FormString(group.Text)
        Next
      Next
      For Each item As BarItem In fForm.Ribbon.Items
        item.Caption = FormString(item.Caption)
        SetFormToolTip(item, item.Name, dtToolTip)
      Next
    End If
    ' Runs after the caption pass and uses no ParentTypCtrl check, so it also reaches controls
    ' inside user controls.
    SpecialSetStrings(fForm.Controls)
  End Sub

  Private Shared Sub SetFormStrings(ctrlCol As Control.ControlCollection, dtToolTip As DataTable)
    For Each ctrl As Control In ctrlCol
      ' A skipped control's children are skipped with it, since the recursion below is never
      ' reached.
      If Not ParentTypCtrl(ctrl) Then Continue For
      ctrl.Text = FormString(ctrl.Text)
      SetFormToolTip(ctrl, ctrl.Name, dtToolTip)
      ' Grid columns are translated only when the main view is a GridView; other view types keep
      ' their captions.
      If TypeOf ctrl Is DevExpress.XtraGrid.GridControl AndAlso TypeOf CType(ctrl, DevExpress.XtraGrid.GridControl).MainView Is GridView Then
        For Each col As GridColumn In CType(CType(ctrl, DevExpress.XtraGrid.GridControl).MainView, GridView).Columns
          col.Caption = FormString(col.Caption)
        Next
      ElseIf TypeOf ctrl Is DevExpress.XtraTreeList.TreeList Then
        For Each col As DevExpress.XtraTreeList.Columns.TreeListColumn In CType(ctrl, DevExpress.XtraTreeList.TreeList).Columns
          col.Caption = FormString(col.Caption)
        Next
      End If
      ' The recursion is depth-first, so nested panels and group boxes are processed before the
      ' next sibling.
      If ctrl.Controls.Count <> 0 Then SetFormStrings(ctrl.Controls, dtToolTip)
    Next
  End Sub

  ''' <summary>
  ''' "Bearbeiten$" gives the current language's text of the string whose German text is
  ''' "Bearbeiten"; a caption without "$" stays as it is.
  ''' </summary>
  Private Shared Function FormString(strCaption As String) As String
    If strCaption Is Nothing OrElse Not strCaption.EndsWith("$") Then Return strCaption
    Dim strText As String = strCaption.Substring(0, strCaption.Length - 1)
    ' S is the current language's table and D the German rows. Matching on ID and TYP finds the
    ' same string in the current language. With language "DE", STRINGS is joined to itself and
    ' returns the German text. One query runs per "$" caption, and the first row wins.
    Dim dt As DataTable = C_Data.Table("SELECT S.BEZEICHNUNG FROM " & StringTable & " S INNER JOIN STRINGS D ON D.ID = S.ID AND D.TYP = S.TYP WHERE D.LANGUAGE = 'DE' AND D.BEZEICHNUNG = @TEXT AND S.LANGUAGE = @LANGUAGE",
                                       New SqlParameter() {C_Data.ParBindNVarCh("@TEXT", 4000, strText), C_Data.ParBindNVarCh("@LANGUAGE", 3, _Language)})
    If dt.Rows.Count = 0 Then Return strText
    Return dt.Rows(0)(0).ToString
  End Function

  ''' <summary>
  ''' Sets the tooltip of a control or bar item that has a SuperTip and a row in the tooltip table.
  ''' </summary>
  Private Shared Sub SetFormToolTip(obj As Object, strName As String, dtToolTip As DataTable)
    ' The SuperTip property is checked by reflection first, because the assignment below is late
    ' bound and would fail on a type without it.
    If strName = "" OrElse obj.GetType.GetProperty("SuperTip") Is Nothing Then Return
    For Each dr As DataRow In dtToolTip.Rows
      If dr.Item("CONTROL").ToString = strName Then
        obj.SuperTip = SetToolTip(dr)
        Return
      End If
    Next
  End Sub

  Private Shared Sub SpecialSetStrings(ctrlCol As Control.ControlCollection)
    For Each ctrl In ctrlCol
      If ctrl.Controls.count <> 0 Then
        SpecialSetStrings(ctrl.Controls)
      End If
      ' The match is on the exact type name, so a class derived from BindingNavigator is not
      ' matched.
      Select Case ctrl.GetType.Name
        Case "BindingNavigator"
          ' These navigator tooltips are fixed German texts, whatever the current language.
          CType(ctrl, BindingNavigator).MoveFirstItem.ToolTipText = "Erster Eintrag"
          CType(ctrl, BindingNavigator).MoveLastItem.ToolTipText = "Letzter Eintrag"
          CType(ctrl, BindingNavigator).MoveNextItem.ToolTipText = "Nächster Eintrag"
          CType(ctrl, BindingNavigator).MovePreviousItem.ToolTipText = "Vorheriger Eintrag"
          CType(ctrl, BindingNavigator).PositionItem.ToolTipText = "Aktueller Eintrag"
          CType(ctrl, BindingNavigator).CountItem.ToolTipText = "Anzahl Eintrage"
        Case "ucHelp"
          CType(ctrl, WfpControlLibCore.ucHelp).Language = _Language
      End Select
    Next
  End Sub

  Private Shared Function SetToolTip(dr As DataRow) As SuperToolTip
    Return SetToolTip(dr.Item("HEADER").ToString, dr.Item("BODY").ToString, dr.Item("FOOTER").ToString)
  End Function
  Public Shared Function SetToolTip(strHeader As String, strBody As String, strFooter As String) As SuperToolTip
    Dim sti As New SuperToolTip
    Dim setup As New SuperToolTipSetupArgs
    ' An empty header returns a tooltip without any setup, so it shows nothing.
    If strHeader = "" Then Return sti

    setup.Title.Text = strHeader
    setup.Contents.Text = strBody
    setup.ShowFooterSeparator = True
    setup.Footer.Text = strFooter
    If Not strFooter = "" Then
      ' The footer image is added only with footer text, while the footer separator is always
      ' enabled.
      setup.Footer.Image = My.Resources.res_Tooltip.Weitere_Infos24x24
    End If
    sti.Setup(setup)
    sti.AllowHtmlText = DefaultBoolean.True
    Return sti
  End Function
  ''' <summary>
  ''' Uses the same language grouping as StringTable but returns the tooltip table, for example "BG"
  ''' gives CONTROLS_TOOLTIP_I.
  ''' </summary>
  Private Shared Function ToolTipTable() As String
    Select Case _Language
      Case "NL", "IT", "PL", "CZ"
        Return "CONTROLS_TOOLTIP_II"
      Case "BG", "SI", "HR", "RS", "BA", "MK"
        Return "CONTROLS_TOOLTIP_I"
      Case Else
        Return "CONTROLS_TOOLTIP"
    End Select
  End Function
  ''' <summary>
  ''' Opens the link through the shell "open" verb; any failure to start it is swallowed, so a bad
  ''' link does nothing.
  ''' </summary>
  Private Shared Sub defaultTooltipController_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs)
    Dim process As New Process()
    process.StartInfo.FileName = e.Link
    process.StartInfo.Verb = "open"
    process.StartInfo.WindowStyle = ProcessWindowStyle.Normal
    Try
      process.Start()
    Catch
    End Try
  End Sub
End Class
