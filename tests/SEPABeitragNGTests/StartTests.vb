Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports SEPA_Beitrag_NG

''' <summary>
''' The start as its users make it: AppMgr.Main with a connection string, a user and an ACL, against
''' the SQL Server stand-in and a catalog made from the program's db scripts with their sample data.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainUpgradesSchemaAndOpensMainWindowWithFbgListAndFeeTypes()
        Dim connStr = TestCatalog.Create("SEPABeitragNG_Start")
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Try
                                     ' Main reads its arguments from My.Application (one per thread).
                                     Dim app = GetType(AppMgr).Assembly.GetType("SEPA_Beitrag_NG.My.MyProject").
                                         GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                                     app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).
                                         SetValue(app, New ReadOnlyCollection(Of String)({connStr, "2", "1"}))
                                     FreeLeftMutex()
                                     AppMgr.Main(Nothing)
                                 Catch ex As Exception
                                     failure = ex
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()

        Dim frm As Form = Nothing
        Dim until = Date.Now.AddSeconds(120)
        Do While frm Is Nothing AndAlso ui.IsAlive AndAlso Date.Now < until
            Thread.Sleep(200)
            frm = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault(Function(f) f.IsHandleCreated AndAlso f.Visible)
        Loop
        Assert.True(frm IsNot Nothing, "no main window; " & If(failure?.ToString, ""))

        Dim fbg As New List(Of String), feeTypes As New List(Of String), root As String = "", mandant As String = "", glaubigerId As String = ""
        frm.Invoke(Sub()
                       Dim gvBMD = CType(Member(frm, "gvBMD"), DevExpress.XtraGrid.Views.Grid.GridView)
                       For i = 0 To gvBMD.RowCount - 1
                           fbg.Add(gvBMD.GetRowCellValue(i, "KURZBEZEICHNUNG").ToString)
                       Next
                       Dim tree = CType(Member(frm, "tlRechJournal"), DevExpress.XtraTreeList.TreeList)
                       root = tree.Nodes(0)(0).ToString
                       For Each n As DevExpress.XtraTreeList.Nodes.TreeListNode In tree.Nodes(0).Nodes
                           feeTypes.Add(n(0).ToString)
                       Next
                       mandant = CType(Member(frm, "txtMandant"), Control).Text
                       glaubigerId = CType(Member(frm, "txtGlaubID"), Control).Text
                       frm.Close()
                   End Sub)
        Assert.True(ui.Join(60000), "the program did not end after its main window closed")
        Assert.Null(failure)

        Assert.Equal({"FBG Oberland", "FBG Unterland"}, fbg)
        Assert.Equal("Beiträge", root)
        Assert.Equal({"Mitgliedsbeitrag", "Flächenbeitrag", "Verwaltungsbeitrag"}, feeTypes)
        Assert.Equal("Forstbetriebsgemeinschaft Oberland w.V.", mandant)
        Assert.Equal("DE98ZZZ09999999999", glaubigerId)

        ' The schema upgrades of the start: the columns they add can be read.
        Using cn As New SqlConnection(connStr)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ID, DATUM_FALLIG, HEKTAR, MWST_PROZENT, DOKUMENT_FILE FROM WFP32_DOKUMENTE WHERE 1 = 0", cn)
                cmd.ExecuteReader().Close()
            End Using
            Using cmd As New SqlCommand("SELECT BRUTTO, ID_T_MWST FROM T_BEITRAGTYP WHERE 1 = 0", cn)
                cmd.ExecuteReader().Close()
            End Using
            Using cmd As New SqlCommand("SELECT NUMBER_VALUE FROM OPTIONEN WHERE PROPERTY_NAME = 'SEPA_FBG_ZUORDNUNG_VORHANDEN'", cn)
                Assert.Equal(1, Convert.ToInt32(cmd.ExecuteScalar()))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Main holds its single-instance mutex until its process ends; the thread of an earlier test that ran
    ''' Main has ended with it. Taking the abandoned mutex over and releasing it frees it for this start.
    ''' </summary>
    Private Shared Sub FreeLeftMutex()
        Using m As New Mutex(False, Application.ProductName)
            Try
                If m.WaitOne(0, False) Then m.ReleaseMutex()
            Catch ex As AbandonedMutexException
                m.ReleaseMutex()
            End Try
        End Using
    End Sub

    Private Shared Function Member(frm As Form, name As String) As Object
        Return GetType(FrmMain).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm)
    End Function
End Class
