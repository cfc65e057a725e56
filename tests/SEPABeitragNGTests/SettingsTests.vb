Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports SEPA_Beitrag_NG

''' <summary>
''' The settings dialog (FrmEinstellungen, from the ribbon's Einstellungen) and its mail template editor
''' (FormMailEditor), through their buttons against the SQL Server stand-in; and that the main window and the
''' jobs read what they save (FrmMain.GetSetting: the ACL's row of CUST_SEPA_MGBEITRAG, else the global options).
''' </summary>
Public Class SettingsTests

    Private connStr As String

    <Fact>
    Public Sub SettingsShowGlobalOptionsUntilSavedThenTheAclRowWithVatPerFeeTypeWhichTheJobsRead()
        connStr = TestCatalog.Create("SEPABeitragNG_Settings")
        Using w As New MainWindow(connStr)
            ' No row for ACL 1 yet: the global options, also for the kinds the jobs spell in capitals.
            Assert.Equal(1, CInt(GetSetting(w, "SEPA_PDF_EINZEL_PRO_BELEG", "NUMBER")))
            Assert.True(CBool(w.Member("bolFBGZuordnungVorhanden")))

            Dim dlg = OpenSettings(w)
            w.OnUi(Sub()
                       Assert.Equal("/tmp/SEPABeitragNG/export", M(dlg, "ucpcSEPAExportPfad").Value)
                       Assert.Equal("UTF-8 mit BOM", M(dlg, "cmbEncoding").Text)
                       Assert.True(M(dlg, "chkFBGZuordnungVorhanden").Checked)
                       M(dlg, "bbiCoreBearbeiten").PerformClick()
                       ' "PDF in DB" only with one PDF per document.
                       M(dlg, "chkPDFInDBSpeichern").Checked = True
                       M(dlg, "chkEinzelPDF_proBeleg").Checked = False
                       Assert.False(M(dlg, "chkPDFInDBSpeichern").Enabled)
                       Assert.False(M(dlg, "chkPDFInDBSpeichern").Checked)
                       M(dlg, "chkEinzelPDF_proBeleg").Checked = True
                       Assert.True(M(dlg, "chkPDFInDBSpeichern").Enabled)
                       M(dlg, "chkPDFInDBSpeichern").Checked = True
                       M(dlg, "chkFBGZuordnungVorhanden").Checked = False
                       M(dlg, "chkDisableExportProtocol").Checked = True
                       M(dlg, "ucpcSEPAExportPfad").Value = "/tmp/SEPABeitragNG_Settings/export"
                       M(dlg, "gvSteuer").SetRowCellValue(1, "PROZENT", 7)
                       M(dlg, "gvSteuer").SetRowCellValue(1, "BRUTTO", True)
                       M(dlg, "cmbEncoding").SelectedIndex = -1
                       M(dlg, "cmbEncoding").Text = ""
                   End Sub)

            ' Without an encoding nothing is written.
            Assert.Equal({"Ein Encoding muss gewählt sein!"}, w.OnUiAnswering(Sub() M(dlg, "bbiCoreSpeichern").PerformClick()))
            Assert.Empty(Rows("SELECT * FROM CUST_SEPA_MGBEITRAG"))

            ' The first save inserts the ACL's row, a second one updates it.
            w.OnUi(Sub()
                       M(dlg, "cmbEncoding").SelectedItem = "UTF-16"
                       M(dlg, "bbiCoreSpeichern").PerformClick()
                       M(dlg, "bbiCoreBearbeiten").PerformClick()
                       M(dlg, "chkGebuehrenZusammenfassen").Checked = True
                       M(dlg, "bbiCoreSpeichern").PerformClick()
                   End Sub)
            CloseDialog(w, dlg)
            Dim row = Rows("SELECT * FROM CUST_SEPA_MGBEITRAG").Single()
            Assert.Equal(1, CInt(row("ID_ACL")))
            Assert.Equal("/tmp/SEPABeitragNG_Settings/export", row("SEPA_MGBEITRAG_EXPORT_PFAD"))
            Assert.Equal("UTF-16", row("SEPA_MGBEITRAG_ENCODING"))
            Assert.Equal({False, True, True, True, True},
                         {"SEPA_FBG_ZUORDNUNG_VORHANDEN", "SEPA_PDF_EINZEL_PRO_BELEG", "SEPA_PDF_IN_DB_SPEICHERN",
                          "SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN", "SEPA_GEBUEHREN_ZUSAMMENFASSEN"}.Select(Function(c) CBool(row(c))))
            ' The VAT per fee type: the rate is stored as the T_MWST row of that rate.
            Dim fee = Rows("SELECT T.LANG, T.BRUTTO, M.PROZENT FROM T_BEITRAGTYP T JOIN T_MWST M ON M.ID = T.ID_T_MWST").Single()
            Assert.Equal("Flächenbeitrag", fee("LANG"))
            Assert.True(CBool(fee("BRUTTO")))
            Assert.Equal(7D, CDec(fee("PROZENT")))

            ' The main window and the jobs now read the ACL's row.
            Assert.False(CBool(w.Member("bolFBGZuordnungVorhanden")))
            Assert.Equal("UTF-16", GetSetting(w, "SEPA_MGBEITRAG_ENCODING", "TEXT"))
            Assert.True(CBool(GetSetting(w, "SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN", "NUMBER")))

            ' Opened again, the dialog shows the row.
            dlg = OpenSettings(w)
            w.OnUi(Sub()
                       Assert.Equal("/tmp/SEPABeitragNG_Settings/export", M(dlg, "ucpcSEPAExportPfad").Value)
                       Assert.Equal("UTF-16", M(dlg, "cmbEncoding").Text)
                       Assert.False(M(dlg, "chkFBGZuordnungVorhanden").Checked)
                       Assert.True(M(dlg, "chkPDFInDBSpeichern").Checked)
                   End Sub)
            CloseDialog(w, dlg)
        End Using
    End Sub

    <Fact>
    Public Sub MailTemplateSavedFirstMakesTheRowWhoseMissingEncodingTheSettingsRefuseUntilChosen()
        connStr = TestCatalog.Create("SEPABeitragNG_SettingsMail")
        Dim shipped = Path.Combine(AppContext.BaseDirectory, "SEPAExport_Protokoll.repx")
        Dim protokoll = Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")
        If protokoll <> shipped Then File.Copy(shipped, protokoll, True)
        Try
            Using w As New MainWindow(connStr)
                Dim dlg = OpenSettings(w)

                ' The protocol template in the design tool.
                w.OnUi(Sub() M(dlg, "btnDesignExportProtocol").PerformClick())
                Dim designer = w.WaitFor(Of DevExpress.XtraReports.UserDesigner.XRDesignRibbonForm)()
                w.OnUi(Sub()
                           Assert.Contains("SEPAExport_Protokoll.repx", designer.Text)
                           designer.Close()
                       End Sub)

                ' The mail template: subject and RTF body for the ACL, in a row made for it.
                Dim mail = OpenDialog(Of FormMailEditor)(w, Sub() M(dlg, "bbiMailEditor").PerformClick())
                w.OnUi(Sub()
                           M(mail, "bbiBearbeiten").PerformClick()
                           M(mail, "textBetreff").Text = "Ihre Beitragsrechnung"
                           M(mail, "rtMailInhalt").RtfText = "{\rtf1\ansi Sehr geehrte Mitglieder,\par anbei Ihre Beitragsrechnung.\par}"
                           M(mail, "bbiSpeichern").PerformClick()
                       End Sub)
                CloseDialog(w, mail)
                Assert.Equal("Ihre Beitragsrechnung", GetSetting(w, "SEPA_MAIL_BETREFF", "TEXT"))
                Assert.Contains("anbei Ihre Beitragsrechnung", GetSetting(w, "SEPA_MAIL_INHALT", "TEXT").ToString())
                CloseDialog(w, dlg)

                ' The settings show that row: no encoding yet, so Speichern is refused until one is chosen.
                dlg = OpenSettings(w)
                Assert.Equal("", CStr(w.OnUi(Function() M(dlg, "cmbEncoding").Text)))
                w.OnUi(Sub() M(dlg, "bbiCoreBearbeiten").PerformClick())
                Assert.Equal({"Ein Encoding muss gewählt sein!"}, w.OnUiAnswering(Sub() M(dlg, "bbiCoreSpeichern").PerformClick()))
                Assert.IsType(Of DBNull)(Rows("SELECT SEPA_MGBEITRAG_ENCODING FROM CUST_SEPA_MGBEITRAG").Single()(0))
                Assert.Empty(w.OnUiAnswering(Sub()
                                                 M(dlg, "cmbEncoding").SelectedItem = "UTF-8"
                                                 M(dlg, "bbiCoreSpeichern").PerformClick()
                                             End Sub))
                Dim row = Rows("SELECT SEPA_MGBEITRAG_ENCODING, SEPA_MAIL_BETREFF FROM CUST_SEPA_MGBEITRAG").Single()
                Assert.Equal({"UTF-8", "Ihre Beitragsrechnung"}, {row(0), row(1)})

                ' Opened again, the editor shows the template.
                mail = OpenDialog(Of FormMailEditor)(w, Sub() M(dlg, "bbiMailEditor").PerformClick())
                Assert.Equal("Ihre Beitragsrechnung", CStr(w.OnUi(Function() M(mail, "textBetreff").Text)))
                Assert.Contains("anbei Ihre Beitragsrechnung", CStr(w.OnUi(Function() M(mail, "rtMailInhalt").Text)))
                CloseDialog(w, mail)
                CloseDialog(w, dlg)
            End Using
        Finally
            If protokoll <> shipped Then File.Delete(protokoll)
        End Try
    End Sub

    ' ---- the steps a user takes ----

    Private ReadOnly running As New Dictionary(Of Form, IAsyncResult)

    ''' <summary>Clicks Einstellungen in the main window; returns the dialog once it shows (it stays modal).</summary>
    Private Function OpenSettings(w As MainWindow) As FrmEinstellungen
        Return OpenDialog(Of FrmEinstellungen)(w, Sub() CType(w.Member("bbiEinstellungen"), DevExpress.XtraBars.BarItem).PerformClick())
    End Function

    Private Function OpenDialog(Of T As Form)(w As MainWindow, click As Action) As T
        Dim started As IAsyncResult
        ' Without the test thread's culture, as MainWindow.OnUi.
        Using ExecutionContext.SuppressFlow()
            started = w.Form.BeginInvoke(click)
        End Using
        Dim dlg = w.WaitFor(Of T)()
        running(dlg) = started
        Return dlg
    End Function

    ''' <summary>Schließen in a dialog; waits until the click that opened it has ended.</summary>
    Private Sub CloseDialog(w As MainWindow, dlg As Form)
        w.OnUi(Sub()
                   M(dlg, If(TypeOf dlg Is FormMailEditor, "bbiSchliessen", "bbiCoreClose")).PerformClick()
               End Sub)
        Assert.True(running(dlg).AsyncWaitHandle.WaitOne(60000), dlg.Name & " did not close")
        running.Remove(dlg)
    End Sub

    ''' <summary>A control or component of a dialog by its name (the designer declares them Friend).</summary>
    Private Shared Function M(dlg As Form, name As String) As Object
        Return dlg.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(dlg)
    End Function

    ''' <summary>The setting as the main window's jobs read it.</summary>
    Private Function GetSetting(w As MainWindow, name As String, kind As String) As Object
        Dim m = GetType(FrmMain).GetMethod("GetSetting", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return w.OnUi(Function() m.Invoke(w.Form, New Object() {name, kind}))
    End Function

    Private Function Rows(sql As String) As DataRow()
        Using da As New SqlDataAdapter(sql, connStr)
            Dim dt As New DataTable
            da.Fill(dt)
            Return dt.Select()
        End Using
    End Function
End Class
