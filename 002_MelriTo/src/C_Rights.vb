Imports System.Data.SqlClient
Imports WfpDAL

''' <summary>
''' Rights of the signed-in user on tree nodes: table RECHTE_KNOTEN holds the nodes (by their tag)
''' a user may not see. Every node without such a row is visible.
''' </summary>
Public Class C_Rights

    Public Shared Function IsNodeVisible(Tag As Object) As Boolean
        If Tag Is Nothing OrElse Tag.ToString = "" Then Return True
        Dim dt As DataTable = C_Data.Table("SELECT SICHTBAR FROM RECHTE_KNOTEN WHERE ID_USERS = @ID_USERS AND KNOTEN = @KNOTEN",
                                           New SqlParameter() {C_Data.ParBindInt32("@ID_USERS", C_SharedData.ID_User), C_Data.ParBindNVarCh("@KNOTEN", 100, Tag.ToString)})
        For Each dr As DataRow In dt.Rows
            If Not IsDBNull(dr("SICHTBAR")) AndAlso Not CBool(dr("SICHTBAR")) Then Return False
        Next
        Return True
    End Function
End Class
