' Starts the application in one of three modes chosen by the command line: a cost-centre CSV
' export, an address CSV export, or the interactive main form. Before any work it takes a named
' mutex so only one instance runs, loads the ini/XML settings for language, skin and ribbon, and
' stores and checks the SQL connection string from the arguments. Both export modes write their
' file and return before the schema changes. The interactive path first adds missing columns and
' an option row to the database, then runs FrmMain only if CheckConnection succeeded.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading
Imports WfpDAL
Imports WfpOpenXMLCore
Imports WfpLoc
Imports WfpCommGlDx
Imports MelriTo

Imports MelriTo.C_SharedData

Public Class AppMgr


    ' The main entry point for the application.
    <STAThread()>
    Public Shared Sub Main(ByVal CmdArgs() As String)

        ' Filled from the first argument in each recognised argument layout. It stays empty with
        ' zero arguments or an unrecognised two-argument call, and then no connection is saved or
        ' checked.
        Dim sSqlConnStr As String = ""
        Dim sCmdACLID As String = ""
        Dim sCmdUserID As String = ""
        Dim bValueUmsetzung As Boolean = False  'Export Buchungen nach FiBu 3+ Umsetzung
        Dim bValueAdressen As Boolean = False  'Export Adressen nach FiBu 3+ Umsetzung
        Dim dt_export As DataTable
        Dim sSelection As String = ""
        Dim szQuery As String = ""

        C_SharedData.IniFilePath = Windows.Forms.Application.StartupPath & "\SEPA_Beitrag_NG.ini"

        ' Two arguments with "EXPORT_UMSETZUNG" select the cost-centre export. Three arguments
        ' with "EXPORT_ADR" select the address export, whose third argument is a selection string.
        ' Any other three arguments are read as connection string, user ID and ACL ID, in that
        ' order.
        Select Case My.Application.CommandLineArgs.Count
            Case 2
                If My.Application.CommandLineArgs.Item(1) = "EXPORT_UMSETZUNG" Then
                    bValueUmsetzung = True
                    sSqlConnStr = My.Application.CommandLineArgs.Item(0)
                End If

            Case 3
                If My.Application.CommandLineArgs.Item(1) = "EXPORT_ADR" Then
                    bValueAdressen = True
                    sSqlConnStr = My.Application.CommandLineArgs.Item(0)
                    sSelection = My.Application.CommandLineArgs.Item(2)
                Else
                    sSqlConnStr = My.Application.CommandLineArgs.Item(0)
                    sCmdUserID = My.Application.CommandLineArgs.Item(1)
                    sCmdACLID = My.Application.CommandLineArgs.Item(2)
                End If
        End Select

        ' The mutex is named after the product name, so each instance of the same product competes
        ' for it. WaitOne(0) returns at once instead of blocking. A second instance shows a
        ' message and ends the process.
        Dim appMutex As New Mutex(False, Windows.Forms.Application.ProductName)
        If appMutex.WaitOne(0, False) = False Then
            appMutex.Close()
            appMutex = Nothing
            MessageBox.Show(Windows.Forms.Application.ProductName & " läuft bereits!")
            End
        End If

        ' Skins and visual styles are switched on before any form exists;
        ' SetCompatibleTextRenderingDefault must be called before the first window is created.
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.Skins.SkinManager.EnableMdiFormSkins()

        Windows.Forms.Application.EnableVisualStyles()
        Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

        '**********************************************************************************************************
        ' Vorbelegung initiale Ribbonwerte
        '**********************************************************************************************************
        C_XML.IniXmlConfigOpen(C_SharedData.IniFilePath)
        ' The three-argument calls pass a value for each key before the two-argument calls below
        ' read the keys back.
        C_XML.IniXmlConfigKey("wfpLanguage", "DE", C_SharedData.IniFilePath)
        C_XML.IniXmlConfigKey("WfpSkin", "Office 2010 Silver", C_SharedData.IniFilePath)
        C_XML.IniXmlConfigRibbonKey("RibbonStyle", "Office2013", C_SharedData.IniFilePath)
        C_XML.IniXmlConfigRibbonKey("ShowExpButton", "1", C_SharedData.IniFilePath)

        ' This ini skin applies to the whole application until a per-user skin replaces it further
        ' down.
        Dim sSkin = C_XML.IniXmlConfigKey("WfpSkin", C_SharedData.IniFilePath)
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(sSkin)
        '
        '**********************************************************************************************************

        C_Loc.SetLanguage(C_XML.IniXmlConfigKey("wfpLanguage", C_SharedData.IniFilePath))

        ' Ribbonstyle initialisieren
        Select Case UCase(C_XML.IniXmlConfigRibbonKey("RibbonStyle", C_SharedData.IniFilePath))
            ' The comparison is on the upper-cased value, but the stored spelling is kept. For
            ' example, "office2010" matches and RibbStyle becomes "office2010", while "Foo" falls
            ' back to "Office2013".
            Case "DEFAULT", "OFFICE2007", "OFFICE2010", "MACOFFICE", "TABLETOFFICE", "OFFICEUNIVERSAL"
                RibbStyle = C_XML.IniXmlConfigRibbonKey("RibbonStyle", C_SharedData.IniFilePath)
            Case Else
                RibbStyle = "Office2013"
        End Select

        ' Any value other than "0", including an empty one, shows the button.
        RibbShowExpButton = C_XML.IniXmlConfigRibbonKey("ShowExpButton", C_SharedData.IniFilePath) <> "0"


        Dim bCheckConnection As Boolean = False
        If sSqlConnStr <> "" Then
            ' The check below reads C_ConnStr.ConnStr rather than sSqlConnStr, so the save at
            ' index 0 has to come first.
            C_ConnStr.ConnectionIndex = 0
            C_ConnStr.ConnStr_Save(sSqlConnStr)
            bCheckConnection = CheckConnection()
        End If

        If bValueUmsetzung Then
            ' A missing option or a missing directory ends the run without a message. A trailing
            ' backslash is added when absent, so "C:\Exp" becomes "C:\Exp\Kostenstellen.csv". The
            ' StreamWriter overwrites that file on each run.
            Dim sPfad As String = C_Optionen.GetText("PFAD_FIBU_UMSETZUNG")
            If sPfad = "" Then Exit Sub
            If Not System.IO.Directory.Exists(sPfad) Then Exit Sub
            If Right(sPfad, 1) <> "\" Then sPfad += "\"
            sPfad += "Kostenstellen.csv"

            dt_export = C_Data.Table("cust_wfp_FIBU_ADDISON_Umsetzung_Export")
            ' The first line holds the column names, joined by semicolons like the data rows.
            Dim columnNames = From column In dt_export.Columns.OfType(Of DataColumn)() Select column.ColumnName
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine(String.Join(";", columnNames))

            For Each row As DataRow In dt_export.Rows
                ' Semicolons inside values are turned into commas so that a field cannot split
                ' into two columns. For example, "A;B" is written as "A,B".
                Dim fields = row.ItemArray.Select(Function(obj) obj.ToString().Replace(";", ","))

                sb.AppendLine(String.Join(";", fields))
            Next

            Dim objWriter As New System.IO.StreamWriter(sPfad)
            objWriter.WriteLine(sb.ToString())
            objWriter.Flush()
            objWriter.Close()
            Exit Sub
        End If

        If bValueAdressen Then
            Dim sPfad As String = C_Optionen.GetText("PFAD_FIBU_ADR")
            If sPfad = "" Then Exit Sub
            If Not System.IO.Directory.Exists(sPfad) Then Exit Sub
            If Right(sPfad, 1) <> "\" Then sPfad += "\"
            ' The file name carries a local timestamp in yyyyMMdd_HHmmss form, so each run creates
            ' a new file. Unlike the cost-centre export, no header line is written.
            sPfad += System.DateTime.Now.ToString("yyyyMMdd_HHmmss") & "_Adressen.csv"

            ' Single quotes in the selection are doubled so the value stays inside its T-SQL
            ' string literal; for example, O'Neill becomes O''Neill. The literal 1 is passed as
            ' the second argument.
            dt_export = C_Data.Table("[cust_wfp_FIBU_ADDISON_DebiKredi] '" & sSelection.Replace("'", "''") & "', 1")

            Dim sb As New System.Text.StringBuilder()
            For Each row As DataRow In dt_export.Rows
                Dim fields = row.ItemArray.Select(Function(obj) obj.ToString().Replace(";", ","))
                sb.AppendLine(String.Join(";", fields))
            Next

            Dim objWriter As New System.IO.StreamWriter(sPfad)
            objWriter.WriteLine(sb.ToString())
            objWriter.Flush()
            objWriter.Close()
            Exit Sub

        End If

        ' One command on the shared connection carries each schema statement below in turn.
        Dim CurrCom As SqlClient.SqlCommand
        CurrCom = New SqlCommand
        CurrCom.Connection = C_Data.GetSqlConnection

        'Neue Spalte in T_WFP32_DOKUMENTE anlegen?
        szQuery = "alter table WFP32_DOKUMENTE ADD ID int IDENTITY(1,1) PRIMARY KEY"
        ' Each ALTER runs in its own Try with an empty Catch. The statements run at every start,
        ' and a failure, such as a column that already exists, does not stop the later steps.
        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        szQuery = "alter table WFP32_DOKUMENTE ADD DATUM_FALLIG DATE NULL"
        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        szQuery = "alter table WFP32_DOKUMENTE ADD ID_T_MWST int NULL"
        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        szQuery = "alter table WFP32_DOKUMENTE ADD HEKTAR NUMERIC (12, 4) NULL"
        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        szQuery = "alter table WFP32_DOKUMENTE ADD MWST_PROZENT NUMERIC (5, 2) NULL"
        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        ' The insert only happens when no row with this property name exists, so repeated starts
        ' add no duplicates.
        szQuery = " If Not exists(select ID from OPTIONEN where PROPERTY_NAME = 'SEPA_FBG_ZUORDNUNG_VORHANDEN') begin" & vbCrLf &
                  vbTab & "                insert into OPTIONEN (PROPERTY_NAME, NUMBER_VALUE)" & vbCrLf &
                  vbTab & "                   Select 'SEPA_FBG_ZUORDNUNG_VORHANDEN', 1" & vbCrLf &
                  "                   End"
        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        szQuery = "ALTER TABLE T_BEITRAGTYP ADD BRUTTO bit NULL, ID_T_MWST int NULL"

        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        szQuery = "ALTER TABLE WFP32_DOKUMENTE ADD DOKUMENT_FILE varbinary(max)"

        Try
            CurrCom.CommandText = szQuery
            CurrCom.ExecuteNonQuery()
        Catch ex As Exception

        End Try

        If bCheckConnection Then
            ' Prefixing "0" turns a missing argument into 0 instead of a conversion error. For
            ' example, "" gives "0", which is 0, and "7" gives "07", which is 7.
            C_SharedData.ID_ACL = CInt("0" & sCmdACLID)
            C_SharedData.ID_User = CInt("0" & sCmdUserID)

            If My.Application.CommandLineArgs.Count = 0 Then
                C_SharedData.ID_ACL = 1
                C_SharedData.ID_User = 2
            End If

            ' Only for a nonzero user does the per-user skin replace the ini skin set earlier.
            If C_SharedData.ID_User <> 0 Then 'User ist nicht Fallback
                sSkin = C_SharedData.UserSkin
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(sSkin)
            End If

            Dim frm = New FrmMain(False)

            ' Run blocks until the main form closes, and only then is the data connection closed.
            Windows.Forms.Application.Run(frm)
            C_Data.CloseConnection()
        End If

        ' Keeps the mutex object reachable until Main ends, so it cannot be collected and released
        ' while the form is still running.
        GC.KeepAlive(appMutex)

    End Sub

    ''' <summary>
    ''' Checks the connection string's keys by text before trying to open it. It splits on ";" and
    ''' matches keys with case-sensitive Contains. It returns False after showing a message if no
    ''' database is named, or if no integrated security is given and the User ID or password is
    ''' missing. Otherwise the result is whether C_Data.Instance returns an object. For example,
    ''' "Server=x;Database=M;Integrated Security=SSPI" passes the text checks without any
    ''' credentials.
    ''' </summary>
    Private Shared Function CheckConnection() As Boolean
        CheckConnection = False
        Try
            Dim sConnString As String = C_ConnStr.ConnStr
            If sConnString = "" Then
                C_MssgBox.ucMssgBox("Keine Datenbank in der SQL-Verbindung angegeben!", ucMssgBoxTyp.msgOKOnly + ucMssgBoxTyp.msgError, "", "")
                CheckConnection = False
                Exit Function
            End If
            Dim bDBSet As Boolean = False
            Dim bUserIDSet As Boolean = False
            Dim bPasswductSet As Boolean = False
            Dim bCredentialsNeeded As Boolean = False

            Dim sParts As String() = sConnString.Split(";")
            For i = 0 To sParts.Count - 1
                ' Only the text after the first "=" is checked, and any non-empty value counts,
                ' even a single space.
                If sParts(i).Contains("Initial Catalog") Or sParts(i).Contains("Database") Then
                    If sParts(i).Split("=").Count > 1 Then
                        If sParts(i).Split("=")(1) <> "" Then
                            bDBSet = True
                        End If
                    End If
                ElseIf sParts(i).Contains("Integrated Security") Or sParts(i).Contains("Trusted_Connection") Then
                    If sParts(i).Split("=").Count > 1 Then
                        ' The values "true" and "sspi", in any case, count. Any other value
                        ' still requires User ID and Password below.
                        If sParts(i).Split("=")(1).Trim.ToLower = "true" OrElse sParts(i).Split("=")(1).Trim.ToLower = "sspi" Then
                            ' A True value here skips the User ID and Password scan below.
                            bCredentialsNeeded = True
                        End If
                    End If
                End If
            Next
            If bDBSet = False Then
                C_MssgBox.ucMssgBox("Keine Datenbank in der SQL-Verbindung angegeben!", ucMssgBoxTyp.msgOKOnly + ucMssgBoxTyp.msgError, "", "")
                CheckConnection = False
                Exit Function
            End If

            'Without integrated security UID and Pwd are mandatory
            If Not bCredentialsNeeded Then
                For i = 0 To sParts.Count - 1
                    ' Because matching is case-sensitive, "user id" or "Pwd" keys are not
                    ' recognised. For example, "User ID=sa;Password=" leaves the password flag
                    ' False, so the credentials message is shown.
                    If sParts(i).Contains("User ID") Or sParts(i).Contains("UID") Then
                        If sParts(i).Split("=").Count > 1 Then
                            If sParts(i).Split("=")(1) <> "" Then
                                bUserIDSet = True
                            End If
                        End If
                    ElseIf sParts(i).Contains("Password") Or sParts(i).Contains("PWD") Then
                        If sParts(i).Split("=").Count > 1 Then
                            If sParts(i).Split("=")(1) <> "" Then
                                bPasswductSet = True
                            End If
                        End If
                    End If
                Next
                If Not bUserIDSet Or Not bPasswductSet Then
                    C_MssgBox.ucMssgBox("Keine Anmeldedaten in der SQL-Verbindung angegeben!", ucMssgBoxTyp.msgOKOnly + ucMssgBoxTyp.msgError, "", "")
                    CheckConnection = False
                    Exit Function
                End If
            End If
            CheckConnection = Not IsNothing(C_Data.Instance(sConnString))
            If Not CheckConnection Then C_MssgBox.ucMssgBox("Ungültige Connectionstring: " & vbCrLf & sConnString, ucMssgBoxTyp.msgOKOnly + ucMssgBoxTyp.msgInformation, "", "")
        Catch ex As Exception
            ' The exception text is shown. The result is True only if that dialog returns
            ' DialogResult.None.
            CheckConnection = C_MssgBox.ucMssgBox(ex.Message, ucMssgBoxTyp.msgOKOnly + ucMssgBoxTyp.msgInformation, "", "") = DialogResult.None
        End Try
    End Function


End Class
