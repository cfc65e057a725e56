Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.ConnectionParameters

''' <summary>
''' Bericht aus einer Custom-/AddOn-Vorlage (.repx). Die Vorlage bringt Bänder und Datenquelle mit;
''' ihre Abfrage liest die Parameter pID (Datensatz), pID_ADDON, pID_ACL und pID_USER und die in
''' ADDON_SELECTED_IDS abgelegte Auswahl dieses Benutzers.
''' </summary>
Public Class R_CustAddon
    Inherits XtraReport

    Private ID_KOPF As Integer = 0
    Private ID_AddOn As Integer = 0

    Public Sub New()
        MyBase.New()
        Me.Name = "CustomReportVorlage"
        Me.Parameters.AddRange(New Parameter() {
            New Parameter With {.Name = "pID", .Description = "Record ID", .Type = GetType(Integer), .Value = 0},
            New Parameter With {.Name = "pID_ACL", .Description = "ACL ID", .Type = GetType(Integer), .Value = 0},
            New Parameter With {.Name = "pID_USER", .Description = "USER ID", .Type = GetType(Integer), .Value = 0},
            New Parameter With {.Name = "pID_ADDON", .Description = "AddOn ID", .Type = GetType(Integer), .Value = 0}})
    End Sub

    ''' <summary>
    ''' Lädt die Vorlage (ein leerer Pfad gibt einen leeren Bericht) und setzt die Parameter aus
    ''' pID_KOPF, pID_AddOn und C_RepSharedData. Das Dokument wird nur mit bolCreateDocument gleich
    ''' erzeugt, sonst nach FillAddOnSelIds/FillAddCustomParameters durch den Aufrufer.
    ''' </summary>
    Public Sub New(pPathReportTemplate As String, pID_KOPF As Integer, pID_AddOn As Integer, bolCreateDocument As Boolean)
        Me.New()
        If pPathReportTemplate <> "" Then
            Me.LoadLayout(pPathReportTemplate)
        End If
        SetConnection()
        SetParameters(pID_KOPF, pID_AddOn, New Dictionary(Of String, Object))
        If bolCreateDocument Then CreateDocument()
    End Sub

    Public Sub SetParameters(_ID_KOPF As Integer, _ID_AddOn As Integer, colParametrs As Dictionary(Of String, Object))
        Me.ID_KOPF = _ID_KOPF
        Me.ID_AddOn = _ID_AddOn

        SetParameter("pID", Me.ID_KOPF)
        SetParameter("pID_ADDON", Me.ID_AddOn)
        SetParameter("pID_ACL", C_RepSharedData.ID_ACL)
        SetParameter("pID_USER", C_RepSharedData.ID_USER)
        ' Danach, damit ein gleichnamiger Eintrag die festen Werte überschreibt.
        FillAddCustomParameters(colParametrs)
    End Sub

    ''' <summary>
    ''' Legt die ausgewählten IDs (kommagetrennt) für diesen Benutzer, diese ACL und dieses AddOn in
    ''' ADDON_SELECTED_IDS ab; eine frühere Auswahl derselben drei wird vorher gelöscht.
    ''' </summary>
    Public Sub FillAddOnSelIds(pIds As String)
        DALReport.C_Data.ExecuteSQL("DELETE FROM ADDON_SELECTED_IDS WHERE ID_ADDON = @ID_ADDON AND ID_USERS = @ID_USERS AND ID_ACL = @ID_ACL",
                                    AuswahlParameter())
        For Each strId As String In Split(pIds, ",")
            If strId.Trim = "" Then Continue For
            Dim par As List(Of SqlClient.SqlParameter) = AuswahlParameter().ToList
            par.Add(DALReport.C_Data.ParBindInt32("@ID_SELECTED", strId.Trim))
            DALReport.C_Data.ExecuteSQL("INSERT INTO ADDON_SELECTED_IDS (DATUM, ID_USERS, ID_ACL, ID_ADDON, ID_SELECTED) VALUES (GETDATE(), @ID_USERS, @ID_ACL, @ID_ADDON, @ID_SELECTED)",
                                        par.ToArray)
        Next
    End Sub

    ''' <summary>
    ''' Übernimmt die Werte der Einträge, deren Schlüssel wie ein Parameter des Berichts heißt.
    ''' </summary>
    Public Sub FillAddCustomParameters(colParametrs As Dictionary(Of String, Object))
        For i = 0 To Me.Parameters.Count - 1
            If colParametrs.ContainsKey(Me.Parameters(i).Name) Then
                Me.Parameters(i).Value = colParametrs(Me.Parameters(i).Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Die Datenquelle der Vorlage liest über die Report-Verbindung von C_RepSharedData, nicht über
    ''' die in der Vorlage gespeicherte.
    ''' </summary>
    Public Sub SetConnection()
        If C_RepSharedData.GetConnectionString = "" Then Exit Sub
        Dim ds As SqlDataSource = TryCast(Me.DataSource, SqlDataSource)
        If ds IsNot Nothing Then
            ds.ConnectionParameters = New CustomStringConnectionParameters(C_RepSharedData.GetReportConnectionString)
        End If
    End Sub

    ' Eine Vorlage ohne einen der festen Parameter bekommt ihn, damit ihre Abfrage ihn lesen kann.
    Private Sub SetParameter(strName As String, value As Object)
        For i = 0 To Me.Parameters.Count - 1
            If Me.Parameters(i).Name = strName Then
                Me.Parameters(i).Value = value
                Exit Sub
            End If
        Next
        Me.Parameters.Add(New Parameter With {.Name = strName, .Type = GetType(Integer), .Value = value})
    End Sub

    Private Function AuswahlParameter() As SqlClient.SqlParameter()
        Return {DALReport.C_Data.ParBindInt32("@ID_ADDON", Me.ID_AddOn),
                DALReport.C_Data.ParBindInt32("@ID_USERS", C_RepSharedData.ID_USER),
                DALReport.C_Data.ParBindInt32("@ID_ACL", C_RepSharedData.ID_ACL)}
    End Function

End Class
