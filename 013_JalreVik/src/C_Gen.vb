' Holds class-wide state that every user of C_Gen shares: two public strings, a fixed set of
' integer column ID bases with a field count, and one StringsColumn slot per grid area. Because
' every member is Shared, one assignment is seen by all instances and callers at once, and the
' parameterless constructor sets nothing. Both strings and every StringsColumn slot start as
' Nothing, so code must assign a slot before reading it. The protected slots are reachable from
' derived classes, while the underscored fields are usable only inside C_Gen.
Partial Public Class C_Gen
    ''' <summary>
    ''' Public and Shared, so any code can overwrite t at any time; reading it yields whatever was
    ''' last stored, or Nothing before the first assignment.
    ''' </summary>
    Public Shared t As String
    ''' <summary>
    ''' Shared in the same way as t: there is a single slot for all callers, so the last assignment
    ''' wins and earlier text is lost.
    ''' </summary>
    Public Shared GVstrSQL As String

    ''' <summary>
    ''' The column ID constants ascend, with uneven gaps: 99900 − 98900 = 1000 and 100000 − 99900 =
    ''' 100, then from alHAB_ColumnID each step is 200000 (300000, 500000, 700000, 900000). As Const
    ''' values they are compiled into the code that uses them, so a changed value only reaches other
    ''' assemblies once those are rebuilt.
    ''' </summary>
    Public Const alHabZert_ColumnID As Integer = 98900
    Public Const alHABART_ColumnID As Integer = 99900
    Public Const alHAB_ColumnID As Integer = 100000
    Public Const alAuftrag_ColumnID As Integer = 300000
    Public Const alRech_ColumnID As Integer = 500000
    Public Const alLieferschein_ColumnID As Integer = 700000
    Public Const alHabVertrag_ColumnID As Integer = 900000

    ''' <summary>
    ''' Its value of 1000 equals the gap between alHabZert_ColumnID and alHABART_ColumnID. Like the
    ''' other constants, it is fixed at compile time and cannot be changed at run time.
    ''' </summary>
    Public Const alAdrKat_FieldCount As Integer = 1000


    ''' <summary>
    ''' The instance constructor is empty, so creating a C_Gen leaves every shared member exactly as
    ''' it was.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' These are auto-implemented Protected Shared properties. Derived classes can read and assign
    ''' them, each holds one value for the whole class, and each returns Nothing until it is first
    ''' set.
    ''' </summary>
    Protected Shared Property grUni_Adr As StringsColumn
    Protected Shared Property grUni_AdrFrei As StringsColumn
    Protected Shared Property grUni_AdrErweitert As StringsColumn
    Protected Shared Property grUniAdrKunde As StringsColumn
    Protected Shared Property grUniAdrArbeiter As StringsColumn
    Protected Shared Property grUni_AdrKategorienGruppen As StringsColumn
    Protected Shared Property grUni_AdrAnsprechpartner As StringsColumn
    Protected Shared Property grUni_AdrZugeordneteAdressen As StringsColumn
    Protected Shared Property grUni_AdrBankverbindung As StringsColumn
    Protected Shared Property grUni_AdrWaldbesitzer As StringsColumn
    Protected Shared Property grUni_AdrZertifizierungen As StringsColumn
    Protected Shared Property grUni_AdrBeitraege As StringsColumn
    Protected Shared Property grUni_AdrGebuhren As StringsColumn
    Protected Shared Property grUni_AdrJournal As StringsColumn
    Protected Shared Property grUni_AdrDokumente As StringsColumn
    Protected Shared Property grUni_AdrBelege As StringsColumn
    Protected Shared Property grUni_AdrGemarkungen As StringsColumn
    Protected Shared Property grUni_AdrWaldorte As StringsColumn
    Protected Shared Property grUni_AdrLohn As StringsColumn
    Protected Shared Property grUni_AdrLagerplatz As StringsColumn
    Protected Shared Property grUni_HabKopfDaten As StringsColumn
    Protected Shared Property grUni_HabKopfFrei As StringsColumn
    Protected Shared Property grUni_HabDaten As StringsColumn
    Protected Shared Property grUni_HabDatenFrei As StringsColumn
    Protected Shared Property grUni_HabLos As StringsColumn
    Protected Shared Property grUni_HabLosfrei As StringsColumn
    Protected Shared Property grUni_HabPolter As StringsColumn
    Protected Shared Property grUni_HabPolterFrei As StringsColumn
    Protected Shared Property grUni_HabVermarktung As StringsColumn
    Protected Shared Property grUni_AuftragVermarktung As StringsColumn
    Protected Shared Property grUni_AuftragAnfrage As StringsColumn
    Protected Shared Property grUni_AuftragWaldort As StringsColumn
    Protected Shared Property grUni_AuftragFrei As StringsColumn
    Protected Shared Property grUni_AuftragWaren As StringsColumn
    Protected Shared Property grUni_BmKopf As StringsColumn
    Protected Shared Property grUni_BmKopfFrei As StringsColumn
    Protected Shared Property grUni_BelegKopf As StringsColumn
    Protected Shared Property grUni_BelegKLR As StringsColumn
    Protected Shared Property grUni_GeoTypObejctTable As StringsColumn
    Protected Shared Property grUni_GeoTypObejctField As StringsColumn
    Protected Shared Property grUni_AngebotKopf As StringsColumn
    Protected Shared Property grUni_AngebotWaren As StringsColumn
    Protected Shared Property grUni_AngebotAbschlag As StringsColumn
    Protected Shared Property grUni_AngebotMwSt As StringsColumn
    Protected Shared Property grUni_RechnungKopf As StringsColumn
    Protected Shared Property grUni_RechnungKopfFrei As StringsColumn
    Protected Shared Property grUni_RechnungWaren As StringsColumn
    Protected Shared Property grUni_RechnungAbschlag As StringsColumn
    Protected Shared Property grUni_RechnungMwSt As StringsColumn
    Protected Shared Property grUni_VertragKopf As StringsColumn
    Protected Shared Property grUni_VertragAdrKunde As StringsColumn
    Protected Shared Property grUni_VertragWaren As StringsColumn
    Protected Shared Property grUni_VertragPreise As StringsColumn
    Protected Shared Property grUni_VertragMengen As StringsColumn
    Protected Shared Property grUni_BereitsMeldung As StringsColumn
    Protected Shared Property grUni_TransportAuftrag As StringsColumn
    Protected Shared Property grUni_Lieferschei As StringsColumn
    Protected Shared Property grUni_LieferscheinDetail As StringsColumn
    Protected Shared Property grUni_LieferscheinWaren As StringsColumn
    Protected Shared Property grUni_LieferscheinVermarktung As StringsColumn
    Protected Shared Property grUni_LieferscheinFrei As StringsColumn
    Protected Shared Property grUni_AnlieferBestaetigung As StringsColumn
    Protected Shared Property grUni_LogistikFHP As StringsColumn
    Protected Shared Property grUni_WPVkopf As StringsColumn
    Protected Shared Property grUni_WPVplan As StringsColumn
    Protected Shared Property grUni_WPVnachweis As StringsColumn
    Protected Shared Property grUni_WPVwaldorte As StringsColumn
    Protected Shared Property grUni_WPVgemarkung As StringsColumn
    Protected Shared Property grUni_WPVsortiment As StringsColumn
    ''' <summary>
    ''' These fields are Private, so only code inside C_Gen can read or set them. Like the
    ''' properties above, they hold Nothing until assigned.
    ''' </summary>
    Private Shared _grUni_WPVmaterial As StringsColumn
    Private Shared _grUni_WPVwaldbesitzer As StringsColumn
    Private Shared _grUni_StehProtokllKopf As StringsColumn
    Private Shared _grUni_StehProtokllHA As StringsColumn
    Private Shared _grUni_Warenkatalog As StringsColumn
    Private Shared _grUni_Mashchienen As StringsColumn
    Private Shared _grUni_CIM As StringsColumn
    Private Shared _grUni_CIMFree As StringsColumn
    Private Shared _grUni_CIMEvu As StringsColumn
    Private Shared _grUni_CIMEvuDetail As StringsColumn
    Private Shared _grUni_CIMFrachtbrief As StringsColumn


End Class
