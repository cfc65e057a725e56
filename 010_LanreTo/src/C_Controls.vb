' Applies per-field editability and required flags, read from the EINST_FELD_EING_PLICHT table, to
' the controls of a form and records what it applied. RefreshEingabePlicht picks a query by pType,
' sets ValueLock and ValueRequired on each named control it finds, and returns a list of {name,
' locked, required} arrays. IsLocked takes that list and looks up the locked flag by control name.
Imports WfpControlLibCore.ucText
Imports WfpControlLibCore.ucDate
Imports WfpControlLibCore.ucNumber
Imports WfpControlLibCore.ucHelp
Imports WfpControlLibCore.ucCheckbox
Imports WfpControlLibCore.ucRTF
Public Class C_Controls
    Public Function RefreshEingabePlicht(ByVal pControlsCol As Control.ControlCollection, ByVal pType As String) As ArrayList
        ' Passes an empty module, so the query gets no MODULE filter.
        Return RefreshEingabePlicht(pControlsCol, pType, "")
    End Function

    Public Function RefreshEingabePlicht(ByVal pControlsCol As Control.ControlCollection, ByVal pType As String, ByVal pModule As String) As ArrayList
        Dim clEingabe As New ArrayList
        Dim strSQL As String
        ' With the "ADR:" prefix the rest of pType goes verbatim inside IN (...), and grouping
        ' merges several tree entries per field: a flag is 1 if any matching row has it, e.g.
        ' EINGABE 1 for 'A' and 0 for 'B' gives 1.
        If Mid(pType, 1, 4) = "ADR:" Then
            strSQL = "SELECT FELD,CAST( MAX(CASE WHEN EINGABE=1 THEN 1 ELSE 0 END) as bit) EINGABE,CAST( MAX(CASE WHEN PLICHT=1 THEN 1 ELSE 0 END) as bit) PLICHT FROM EINST_FELD_EING_PLICHT WHERE TREEVIEW IN " & "(" + Mid(pType, 5) & ")" & " GROUP BY FELD"
        Else
            ' This case ignores pModule and reads only the 'HAB' rows without an
            ' ID_T_ERFASSUNGSART.
            If pType = "HAB_LOS_POLTER" Then
                strSQL = "SELECT FELD,EINGABE,PLICHT FROM EINST_FELD_EING_PLICHT WHERE TREEVIEW = 'HAB' AND ID_T_ERFASSUNGSART IS NULL"
            Else
                ' Quotes are doubled for the SQL literal, and the MODULE condition is added only
                ' when pModule is not empty.
                strSQL = "SELECT FELD, EINGABE, PLICHT FROM EINST_FELD_EING_PLICHT WHERE TREEVIEW = '" & Replace(pType, "'", "''") & "'" & IIf(pModule = "", "", " AND MODULE='" + Replace(pModule, "'", "''") + "' ")
            End If
        End If

        Dim dtEingabe As DataTable = WfpDAL.C_Data.Table(strSQL)
        For Each drEinst As DataRow In dtEingabe.Rows
            If drEinst("FELD").ToString <> "" Then
                ' Passing True makes the search cover nested containers too. Only the first
                ' control with that name is used, and rows whose control is not found are skipped
                ' and not returned.
                Dim ctrlFins() As Control = pControlsCol.Find(drEinst("FELD").ToString, True)
                If ctrlFins.Length Then
                    ' Matching is by the exact runtime type name, so a derived class with another
                    ' name is neither changed nor listed.
                    If ctrlFins(0).GetType.Name = "ucDate" Then
                        ' EINGABE true means editable, so the lock is its negation.
                        CType(ctrlFins(0), WfpControlLibCore.ucDate).ValueLock = Not drEinst("EINGABE")
                        CType(ctrlFins(0), WfpControlLibCore.ucDate).ValueRequired = drEinst("PLICHT")
                        clEingabe.Add(New Object() {ctrlFins(0).Name, CBool(Not drEinst("EINGABE")), CBool(drEinst("PLICHT"))})
                    ElseIf ctrlFins(0).GetType.Name = "ucHelp" Then
                        CType(ctrlFins(0), WfpControlLibCore.ucHelp).ValueLock = Not drEinst("EINGABE")
                        CType(ctrlFins(0), WfpControlLibCore.ucHelp).ValueRequired = drEinst("PLICHT")
                        clEingabe.Add(New Object() {ctrlFins(0).Name, CBool(Not drEinst("EINGABE")), CBool(drEinst("PLICHT"))})
                    ElseIf ctrlFins(0).GetType.Name = "ucNumber" Then
                        CType(ctrlFins(0), WfpControlLibCore.ucNumber).ValueLock = Not drEinst("EINGABE")
                        CType(ctrlFins(0), WfpControlLibCore.ucNumber).ValueRequired = drEinst("PLICHT")
                        clEingabe.Add(New Object() {ctrlFins(0).Name, CBool(Not drEinst("EINGABE")), CBool(drEinst("PLICHT"))})
                    ElseIf ctrlFins(0).GetType.Name = "ucText" Then
                        CType(ctrlFins(0), WfpControlLibCore.ucText).ValueLock = Not drEinst("EINGABE")
                        CType(ctrlFins(0), WfpControlLibCore.ucText).ValueRequired = drEinst("PLICHT")
                        clEingabe.Add(New Object() {ctrlFins(0).Name, CBool(Not drEinst("EINGABE")), CBool(drEinst("PLICHT"))})
                    ElseIf ctrlFins(0).GetType.Name = "ucRTF" Then
                        CType(ctrlFins(0), WfpControlLibCore.ucRTF).ValueLock = Not drEinst("EINGABE")
                        CType(ctrlFins(0), WfpControlLibCore.ucRTF).ValueRequired = drEinst("PLICHT")
                        clEingabe.Add(New Object() {ctrlFins(0).Name, CBool(Not drEinst("EINGABE")), CBool(drEinst("PLICHT"))})
                    ElseIf ctrlFins(0).GetType.Name = "ucCheckbox" Then
                        CType(ctrlFins(0), WfpControlLibCore.ucCheckbox).ValueLock = Not drEinst("EINGABE")
                        ' Checkboxes get no required flag, and their entry always reports required
                        ' as False.
                        clEingabe.Add(New Object() {ctrlFins(0).Name, CBool(Not drEinst("EINGABE")), False})
                    End If
                End If
            End If
        Next
        Return clEingabe
    End Function
    Public Function IsLocked(ByVal alEingabeFields As ArrayList, ByVal strControlName As String) As Boolean
        ' No list, an empty list or an unknown name all give False, so such fields count as not
        ' locked.
        If alEingabeFields Is Nothing OrElse alEingabeFields.Count = 0 Then Return False
        For f As Integer = 0 To alEingabeFields.Count - 1
            ' This is a linear scan, so if a name appears twice the first entry wins.
            If alEingabeFields(f)(0) = strControlName Then Return CType(alEingabeFields(f)(1), Boolean)
        Next
        Return False
    End Function

End Class
