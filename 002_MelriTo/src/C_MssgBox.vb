Imports WfpLoc

''' <summary>
''' The program's message box. The type carries MsgBoxStyle flags (ucMssgBoxTyp or vbYesNo,
''' vbInformation ...): buttons in the low bits, the icon in 16/32/48/64, the default button in
''' 256/512. The result is the button pressed.
''' </summary>
Public Class C_MssgBox

    ''' <summary>
    ''' An empty title shows the product name. "&lt;/br&gt;" in the text breaks the line.
    ''' </summary>
    Public Shared Function ucMssgBox(strText As String, Optional typ As ucMssgBoxTyp = ucMssgBoxTyp.OK, Optional strTitle As String = "", Optional strDetail As String = "") As DialogResult
        Dim style As Integer = CInt(typ)
        Dim buttons As MessageBoxButtons = CType(style And &H7, MessageBoxButtons)
        Dim icon As MessageBoxIcon
        Select Case style And &H70
            Case MsgBoxStyle.Critical : icon = MessageBoxIcon.Error
            Case MsgBoxStyle.Question : icon = MessageBoxIcon.Question
            Case MsgBoxStyle.Exclamation : icon = MessageBoxIcon.Warning
            Case MsgBoxStyle.Information : icon = MessageBoxIcon.Information
            Case Else : icon = MessageBoxIcon.None
        End Select
        Dim defaultButton As MessageBoxDefaultButton
        Select Case style And &H300
            Case MsgBoxStyle.DefaultButton2 : defaultButton = MessageBoxDefaultButton.Button2
            Case MsgBoxStyle.DefaultButton3 : defaultButton = MessageBoxDefaultButton.Button3
            Case Else : defaultButton = MessageBoxDefaultButton.Button1
        End Select
        If strTitle = "" Then strTitle = Application.ProductName
        Dim text As String = Replace(strText, "</br>", vbCrLf)
        ' The detail text, if any, follows the message after an empty line.
        If strDetail <> "" Then text &= vbCrLf & vbCrLf & strDetail
        Return DevExpress.XtraEditors.XtraMessageBox.Show(text, strTitle, buttons, icon, defaultButton)
    End Function

    ''' <summary>
    ''' Shows the text of a message code, e.g. "FE-GL-58{C:\Pfad}": the code's text in the current
    ''' language with the arguments in braces put in place of {0}, {1} ...
    ''' </summary>
    Public Shared Function Meldung(strCode As String, Optional typ As ucMssgBoxTyp = ucMssgBoxTyp.OK, Optional strTitle As String = "", Optional strDetail As String = "") As DialogResult
        Return ucMssgBox(C_Loc.MeldungText(strCode), typ, strTitle, strDetail)
    End Function
End Class
