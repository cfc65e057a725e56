' Shows and edits the mail subject and rich-text mail body stored for the current ID_ACL in
' cust_sepa_mgbeitrag. Run loads the stored row, shows the form modally, and returns whether a
' save was attempted. The form opens read-only; the edit button unlocks the fields, and the save
' button writes them back and locks them again.
Imports WfpDAL
Imports MelriTo
Imports DevExpress.XtraBars

Public Class FormMailEditor
    Private bolChange As Boolean = False
    Public Function Run() As Boolean
        Run = False

        C_ConnStr.CheckConnection()

        LoadData()

        C_Position.LoadFormDX(Me)
        Me.ShowDialog()

        Run = bolChange

    End Function

    Private Sub LoadData()

        Dim sql As String =
            "  SELECT 
                    SEPA_MAIL_INHALT,
                    SEPA_MAIL_BETREFF FROM cust_sepa_mgbeitrag where id_acl = " & C_SharedData.ID_ACL

        ' With no matching row both fields stay empty; with several rows the last one read wins.
        Dim rows As DataRowCollection = C_Data.Table(sql).Rows

        For Each row As DataRow In rows
            rtMailInhalt.RtfText = row("SEPA_MAIL_INHALT").ToString()
            textBetreff.Text = row("SEPA_MAIL_BETREFF").ToString()
        Next
        EnableButtons(True)
    End Sub


    Private Sub bbiSpeichern_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSpeichern.ItemClick
        ' Creates the row only if it is missing, so that the following UPDATE always has a row to
        ' change; it must run first.
        Dim sql_insert As String =
            "INSERT INTO cust_sepa_mgbeitrag (id_acl) " &
            "SELECT " & C_SharedData.ID_ACL & " " &
            "WHERE NOT EXISTS (SELECT ID_ACL FROM cust_sepa_mgbeitrag WHERE ID_ACL = " & C_SharedData.ID_ACL & ")"
        Dim sql_save As String =
            "
                Update cust_sepa_mgbeitrag
                set SEPA_MAIL_INHALT = '" & Replace(rtMailInhalt.RtfText, "'", "''") & "',
	                SEPA_MAIL_BETREFF = '" & Replace(textBetreff.Text, "'", "''") & "'
                        where id_acl = " & C_SharedData.ID_ACL

        Try
            C_Data.ExecuteSQL(sql_insert)
            C_Data.ExecuteSQL(sql_save)
        Catch ex As Exception
            MessageBox.Show("Einstellungen konnten nicht erfolgreich gespeichert werden!")
        End Try
        EnableButtons(True)
        ' Set even when the catch branch ran, so Run reports True after any save click.
        bolChange = True
    End Sub
    ''' <summary>
    ''' True means read mode, where only the edit button is active.
    ''' </summary>
    Private Sub EnableButtons(Value As Boolean)
        bbiBearbeiten.Enabled = Value
        bbiSpeichern.Enabled = Not Value
        rtMailInhalt.Enabled = Not Value
        textBetreff.Enabled = Not Value
    End Sub

    Private Sub bbiBearbeiten_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiBearbeiten.ItemClick
        EnableButtons(False)
    End Sub

    Private Sub bbiSchliessen_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSchliessen.ItemClick
        Me.Close()

    End Sub
End Class
