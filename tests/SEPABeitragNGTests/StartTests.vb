Imports System.Data.SqlClient

''' <summary>
''' The start as its users make it: AppMgr.Main with a connection string, a user and an ACL, against
''' the SQL Server stand-in and a catalog made from the program's db scripts with their sample data.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MainUpgradesSchemaAndOpensMainWindowWithFbgListAndFeeTypes()
        Dim connStr = TestCatalog.Create("SEPABeitragNG_Start")
        Dim fbg As New List(Of String), feeTypes As New List(Of String), root As String = "", mandant As String = "", glaubigerId As String = ""
        Using w As New MainWindow(connStr)
            w.OnUi(Sub()
                       Dim gvBMD = CType(w.Member("gvBMD"), DevExpress.XtraGrid.Views.Grid.GridView)
                       For i = 0 To gvBMD.RowCount - 1
                           fbg.Add(gvBMD.GetRowCellValue(i, "KURZBEZEICHNUNG").ToString)
                       Next
                       Dim tree = CType(w.Member("tlRechJournal"), DevExpress.XtraTreeList.TreeList)
                       root = tree.Nodes(0)(0).ToString
                       For Each n As DevExpress.XtraTreeList.Nodes.TreeListNode In tree.Nodes(0).Nodes
                           feeTypes.Add(n(0).ToString)
                       Next
                       mandant = CType(w.Member("txtMandant"), Control).Text
                       glaubigerId = CType(w.Member("txtGlaubID"), Control).Text
                   End Sub)
        End Using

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
End Class
