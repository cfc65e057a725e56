' Sets up the shared column-group data that C_Gen's list views draw on, and adds a LoadListView
' overload. When the type is first used, each grUni_ group field gets a fresh StringsColumn
' instance. One LoadGeneratorColString call then returns a dictionary of loaded groups, and the
' fields are reassigned from it by key. The shared lists, fields and groups are held once for the
' whole type, so every C_Gen instance and derived class sees the same state. The overload fills in
' an empty list for the one argument its shorter signature leaves out.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel
Imports System.Windows.Forms
Imports PelviRio
Imports WfpLoc
Imports LanreTo.C_Comm

Partial Public Class C_Gen
    ''' <summary>
    ''' Shared across all instances of C_Gen and its derived classes, so whatever one caller adds to
    ''' this list, every other caller sees.
    ''' </summary>
    Protected Shared alHabZert As New List(Of GeneratorColumn)
    ''' <summary>
    ''' With As New in a multi-variable declaration, Visual Basic creates a separate List for each
    ''' name, so these six lists never share storage with each other or with alHabZert.
    ''' </summary>
    Protected Shared alHABART, alHAB, alRech, alAuftrag, alHabVertrag, alLieferschein As New List(Of GeneratorColumn)

    ''' <summary>
    ''' This is shared, changeable state common to the whole type. Whatever a caller assigns here
    ''' stays visible to later callers until it is assigned again.
    ''' </summary>
    Protected Shared LoadAlAuftragTypIZ As String = ""

    ''' <summary>
    ''' Shared field initializers run before the body of Shared Sub New, so this collection is
    ''' loaded once, when the type is initialized, and the ReadOnly modifier keeps the reference
    ''' fixed afterwards.
    ''' </summary>
    Private Shared ReadOnly colStringUni As Collection = C_Loc.LoadColString(0, "1294,1295,1668,1695,1699,3154")

    ''' <summary>
    ''' This runs once, automatically, before the first use of C_Gen. If anything in it throws, the
    ''' runtime reports a TypeInitializationException, and the type stays unusable for the rest of
    ''' the process.
    ''' </summary>
    Shared Sub New()
        ' Each group field first receives its own StringsColumn, so none of them is Nothing if it
        ' is read before the lookups below replace it.
        grUni_Adr = New StringsColumn()
        grUni_AdrFrei = New StringsColumn()
        grUni_AdrErweitert = New StringsColumn()
        grUniAdrKunde = New StringsColumn()
        grUniAdrArbeiter = New StringsColumn()
        grUni_AdrKategorienGruppen = New StringsColumn()
        grUni_AdrAnsprechpartner = New StringsColumn()
        grUni_AdrZugeordneteAdressen = New StringsColumn()
        grUni_AdrBankverbindung = New StringsColumn()
        grUni_AdrWaldbesitzer = New StringsColumn()
        grUni_AdrZertifizierungen = New StringsColumn()
        grUni_AdrBeitraege = New StringsColumn()
        grUni_AdrGebuhren = New StringsColumn()
        grUni_AdrJournal = New StringsColumn()
        grUni_AdrDokumente = New StringsColumn()
        grUni_AdrBelege = New StringsColumn()
        grUni_AdrGemarkungen = New StringsColumn()
        grUni_AdrWaldorte = New StringsColumn()
        grUni_AdrLohn = New StringsColumn()
        grUni_AdrLagerplatz = New StringsColumn()

        grUni_HabKopfDaten = New StringsColumn()
        grUni_HabKopfFrei = New StringsColumn()
        grUni_HabDaten = New StringsColumn()
        grUni_HabDatenFrei = New StringsColumn()
        grUni_HabLos = New StringsColumn()
        grUni_HabLosfrei = New StringsColumn()
        grUni_HabPolter = New StringsColumn()
        grUni_HabPolterFrei = New StringsColumn()
        grUni_HabVermarktung = New StringsColumn()

        grUni_AuftragVermarktung = New StringsColumn()
        grUni_AuftragAnfrage = New StringsColumn()
        grUni_AuftragWaldort = New StringsColumn()
        grUni_AuftragFrei = New StringsColumn()
        grUni_AuftragWaren = New StringsColumn()

        grUni_BmKopf = New StringsColumn()
        grUni_BmKopfFrei = New StringsColumn()
        grUni_BelegKopf = New StringsColumn()
        grUni_BelegKLR = New StringsColumn()
        grUni_GeoTypObejctTable = New StringsColumn()
        grUni_GeoTypObejctField = New StringsColumn()
        grUni_AngebotKopf = New StringsColumn()
        grUni_AngebotWaren = New StringsColumn()
        grUni_AngebotAbschlag = New StringsColumn()
        grUni_AngebotMwSt = New StringsColumn()

        grUni_RechnungKopf = New StringsColumn()
        grUni_RechnungKopfFrei = New StringsColumn()
        grUni_RechnungWaren = New StringsColumn()
        grUni_RechnungAbschlag = New StringsColumn()
        grUni_RechnungMwSt = New StringsColumn()

        grUni_VertragKopf = New StringsColumn()
        grUni_VertragAdrKunde = New StringsColumn()
        grUni_VertragWaren = New StringsColumn()
        grUni_VertragPreise = New StringsColumn()
        grUni_VertragMengen = New StringsColumn()

        grUni_BereitsMeldung = New StringsColumn()
        grUni_TransportAuftrag = New StringsColumn()
        grUni_Lieferschei = New StringsColumn()
        grUni_LieferscheinDetail = New StringsColumn()
        grUni_AnlieferBestaetigung = New StringsColumn()
        grUni_LogistikFHP = New StringsColumn()

        grUni_WPVkopf = New StringsColumn()
        grUni_WPVplan = New StringsColumn()
        grUni_WPVnachweis = New StringsColumn()
        grUni_WPVwaldorte = New StringsColumn()
        grUni_WPVgemarkung = New StringsColumn()
        grUni_WPVsortiment = New StringsColumn()
        grUni_WPVmaterial = New StringsColumn()
        grUni_WPVwaldbesitzer = New StringsColumn()
        grUni_StehProtokllKopf = New StringsColumn()
        grUni_StehProtokllHA = New StringsColumn()
        grUni_Warenkatalog = New StringsColumn()
        grUni_Mashchienen = New StringsColumn()
        grUni_CIM = New StringsColumn()
        grUni_CIMFree = New StringsColumn()
        grUni_CIMEvu = New StringsColumn()
        grUni_CIMEvuDetail = New StringsColumn()

        ' The result is keyed by id string. The Dictionary indexer throws KeyNotFoundException
        ' when a key is absent, so every key read below must be among the entries this call
        ' returns.
        Dim c As Dictionary(Of String, StringsColumn) = LoadGeneratorColString("GROUPS", 1, " 2296, 2297, 2298, 2299, 2300, 2301, 2302, 2303, 2308, 2309, 2310, 2311, 2314, 2315, 2339, 2340, 2341, 2342, 2343, 2344, 2345, 2346, 2347, 2348, 2349, 2350, 2351, 2352, 2353, 2354, 2355, 2356, 2365, 2367, 2369, 2371, 2373, 2375, 2376, 2377, 2378, 2379, 2381, 2383, 2385, 2387, 2389, 2391, 2393, 2395, 2397, 2419, 2421, 2423, 2425, 2427, 2428, 2430, 2432, 2434, 2436, 2438, 2440, 2442, 2444, 2446, 2452, 2511, 2512,2515,2517,2702,2835,2853,2854,2855,3309,3708,3709,3712,3710,3711")
        ' Each address field is bound to its group by key, not by where that id sits in the list
        ' passed above. For example, grUniAdrKunde reads "2512" even though that id appears near
        ' the end of the list.
        grUni_Adr = c("2339")
        grUni_AdrFrei = c("2340")
        grUni_AdrErweitert = c("2341")
        grUniAdrKunde = c("2512")
        grUniAdrArbeiter = c("2511")
        grUni_AdrKategorienGruppen = c("2342")
        grUni_AdrAnsprechpartner = c("2343")
        grUni_AdrZugeordneteAdressen = c("2344")
        grUni_AdrBankverbindung = c("2345")
        grUni_AdrWaldbesitzer = c("2346")
        grUni_AdrZertifizierungen = c("2347")
        grUni_AdrBeitraege = c("2348")
        grUni_AdrGebuhren = c("2349")
        grUni_AdrJournal = c("2350")
        grUni_AdrDokumente = c("2351")
        grUni_AdrBelege = c("2352")
        grUni_AdrGemarkungen = c("2353")
        grUni_AdrWaldorte = c("2354")
        grUni_AdrLohn = c("2355")
        grUni_AdrLagerplatz = c("2356")

        ' The keys here do not follow the order of the fields. grUni_HabLos reads "2298" while
        ' grUni_HabDaten reads "2301", so change an assignment only by its key, never by its
        ' position.
        grUni_HabKopfDaten = c("2296")
        grUni_HabKopfFrei = c("2297")
        grUni_HabDaten = c("2301")
        grUni_HabDatenFrei = c("2302")
        grUni_HabLos = c("2298")
        grUni_HabLosfrei = c("2299")
        grUni_HabPolter = c("2300")
        grUni_HabPolterFrei = c("2835")
        grUni_HabVermarktung = c("2303")

        ' In the same way, grUni_AuftragFrei takes "2309" and grUni_AuftragWaldort takes "2310",
        ' even though they are written in the opposite order.
        grUni_AuftragVermarktung = c("2311")
        grUni_AuftragAnfrage = c("2308")
        grUni_AuftragWaldort = c("2310")
        grUni_AuftragFrei = c("2309")
        grUni_AuftragWaren = c("2397")

        grUni_BmKopf = c("2314")
        grUni_BmKopfFrei = c("2315")
        grUni_BelegKopf = c("2365")
        grUni_BelegKLR = c("2367")
        grUni_GeoTypObejctTable = c("2369")
        grUni_GeoTypObejctField = c("2371")
        grUni_AngebotKopf = c("2373")
        grUni_AngebotWaren = c("2377")
        grUni_AngebotAbschlag = c("2381")
        grUni_AngebotMwSt = c("2389")

        ' grUni_RechnungKopfFrei takes "3309", which lies outside the 2375–2391 range used by the
        ' other invoice groups. It still resolves, because that id is included in the list passed
        ' to LoadGeneratorColString.
        grUni_RechnungKopf = c("2375")
        grUni_RechnungKopfFrei = c("3309")
        grUni_RechnungWaren = c("2379")
        grUni_RechnungAbschlag = c("2383")
        grUni_RechnungMwSt = c("2391")

        grUni_VertragKopf = c("2385")
        grUni_VertragAdrKunde = c("2452")
        grUni_VertragWaren = c("2387")
        grUni_VertragPreise = c("2393")
        grUni_VertragMengen = c("2395")

        grUni_BereitsMeldung = c("2419")
        grUni_TransportAuftrag = c("2421")
        grUni_Lieferschei = c("2423")
        grUni_LieferscheinDetail = c("2425")
        ' This field, the two after it, and grUni_CIMFrachtbrief at the CIM block get their value
        ' only from the dictionary. They have no separate New earlier in this method.
        grUni_LieferscheinWaren = c("2853")
        grUni_LieferscheinVermarktung = c("2854")
        grUni_LieferscheinFrei = c("2855")
        grUni_AnlieferBestaetigung = c("2427")
        grUni_LogistikFHP = c("2702")

        ' The CIM groups read keys 3708 through 3712, and all five of these ids appear at the end
        ' of the list passed above.
        grUni_CIM = c("3708")
        grUni_CIMFree = c("3709")
        grUni_CIMEvu = c("3710")
        grUni_CIMEvuDetail = c("3711")
        grUni_CIMFrachtbrief = c("3712")

        ' From here to the end, the fields read mostly odd-spaced keys, such as "2428", "2430" and
        ' "2432", which match the entries in the list passed above.
        grUni_WPVkopf = c("2428")
        grUni_WPVplan = c("2430")
        grUni_WPVnachweis = c("2432")
        grUni_WPVwaldorte = c("2434")
        grUni_WPVgemarkung = c("2436")
        grUni_WPVsortiment = c("2438")
        grUni_WPVmaterial = c("2440")
        grUni_WPVwaldbesitzer = c("2442")
        grUni_StehProtokllKopf = c("2444")
        grUni_StehProtokllHA = c("2446")
        grUni_Warenkatalog = c("2515")
        grUni_Mashchienen = c("2517")
    End Sub

    ''' <summary>
    ''' This overload has no parameter for the third list. The ByRef grid and combo box are passed
    ''' straight through, so any reassignment made by the full overload reaches the caller's
    ''' variables.
    ''' </summary>
    Public Shared Sub LoadListView(pGrouping As Boolean, pArrListOfId As ArrayList, pNodeTag As String, pStrFrom As String, pStrWhere As String, ByRef pGcLvByRef As GridControl, ByRef pCbMainByRef As ComboBox, pSelFieldID As Integer, pRefreshDataSource As Boolean, pIstIZ As Boolean)
        ' A new empty ArrayList fills the third position on every call, so the full overload never
        ' receives Nothing there and never keeps a list from an earlier call.
        LoadListView(pGrouping, pArrListOfId, New ArrayList(), pNodeTag, pStrFrom, pStrWhere, pGcLvByRef, pCbMainByRef, pSelFieldID, pRefreshDataSource, pIstIZ)
    End Sub

End Class
