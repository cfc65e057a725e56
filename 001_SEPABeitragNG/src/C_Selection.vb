' Builds a SQL filter fragment that limits a table's ID_ACL column according to the access-list
' row looked up by its ID.
Imports System.Data.SqlClient
Imports System.Reflection.Emit
Imports DevExpress.DataAccess.Native.Excel
Imports DevExpress.Drawing.Printing
Imports SEPA_Beitrag_NG.CErrH
Imports SEPA_Beitrag_NG.CModApp
Imports SEPA_Beitrag_NG.CSEPA_Main
Imports MelriTo.CProgramState
Imports MelriTo.CProgramTools
Imports MelriTo.CSystem
Imports WfpDAL.CSqlClientDB
Imports WfpLoc.CResStr
Imports ObtaTro

Public Class C_Selection

    ''' <summary>
    ''' Returns an " AND …" clause to append to an existing WHERE; the result is empty when no ACL
    ''' row exists or all five level columns are null.
    ''' </summary>
    Public Shared Function ACL(ByVal table As String, ByVal ID_ACL As Integer) As String
        Dim myReturn$ = ""
        Dim dtACL = WfpDAL.C_Data.Table("SELECT ID_ACL_0,ID_ACL_1,ID_ACL_2,ID_ACL_3,ID_ACL_4 FROM ACL WHERE ID = " & ID_ACL)
        If dtACL.Rows.Count = 0 Then
            ' nichts
        Else
            ' Levels are checked from 0 to 4 and the first non-null one decides; a set level 0
            ' pins the exact ID, so table T with ID 7 gives " AND T.ID_ACL = 7".
            If IsDBNull(dtACL.Rows(0)("ID_ACL_0")) = False Then
                myReturn = " AND " & table & ".ID_ACL = " & ID_ACL
            ElseIf IsDBNull(dtACL.Rows(0)("ID_ACL_1")) = False Then
                ' From level 1 on, the filter widens to every ACL row sharing this level's value.
                myReturn = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_1 = " & dtACL.Rows(0)("ID_ACL_1") & ")"
            ElseIf IsDBNull(dtACL.Rows(0)("ID_ACL_2")) = False Then
                myReturn = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_2 = " & dtACL.Rows(0)("ID_ACL_2") & ")"
            ElseIf IsDBNull(dtACL.Rows(0)("ID_ACL_3")) = False Then
                myReturn = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_3 = " & dtACL.Rows(0)("ID_ACL_3") & ")"
            ElseIf IsDBNull(dtACL.Rows(0)("ID_ACL_4")) = False Then
                myReturn = " AND " & table & ".ID_ACL IN (SELECT ID FROM ACL WHERE ID_ACL_4 = " & dtACL.Rows(0)("ID_ACL_4") & ")"
            End If
        End If
        dtACL = Nothing
        Return myReturn
    End Function
End Class
