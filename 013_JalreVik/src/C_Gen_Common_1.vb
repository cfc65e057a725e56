' Builds report-generator column definitions for contract header data linked to a HAB record, with
' one block for each allowed invoice address category. The categories are read from T_KAT_ADRESS.
' For each one, the code appends a join column onto HAB_RECH_DATA and a join column onto
' VERTRAG_KOPF to the shared alHabVertrag list, followed by a run of data columns. Each data
' column is given as strings: an SQL select expression, a display format, an optional extra LEFT
' JOIN and a localized caption. Each column also passes the id of the column whose join introduces
' the alias it reads, so the joins chain from HAB through the contract header to the lookup
' tables.
Imports WfpDAL.C_Data
Imports MelriTo.C_Comm
Imports MelriTo.S_Comm
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports WfpLoc.C_Loc
Imports MelriTo.C_CommGl
Imports MelriTo.K_CommGl
Imports MelriTo.S_CommGl
Imports DevExpress.XtraEditors
Imports MidetorControlFrm.F_ControlFrm
Imports LanreTo.KwpNGcomm
Imports LanreTo.lingualRefs
Imports WfpCommGlDx
Imports MelriTo.C_CommStrings

Partial Public Class C_Gen


    ''' <summary>
    ''' Appends to alHabVertrag only; nothing is cleared here. The captions must be loaded before
    ''' the loop, because every column in every category reuses them.
    ''' </summary>
    Protected Shared Sub LoadAlHab_VermVertrag()
        ' Group 0 supplies the single caption prefix used in each category's group header.
        Dim spalten As Collection = LoadColString(0, "2871") ' Vermittlungsvertrag
        ' Group 2 supplies the captions for the individual data columns, looked up by key below. A
        ' key used below but not listed here would not be in the collection.
        Dim spalten2 As Collection = LoadColString(2,
                        " 60, 61, 62, 63, 73, 90,91, 118, 120, 122, 367, 489, 491, 497, 575, 680, 681, 682, 683 ,684, " &
                        "685, 686, 687, 688, 689, 690, 691, 692, 695, 720, 721, 723, 725, 726, 734, 735, 752, 757, 759, " &
                        "760, 762, 763, 764, 767, 768, 769, 770, 771, 772, 773, 774, 775, 776, 777, 778, 779, 780, 781, " &
                        "782, 783, 784, 785, 786, 796, 804, 805, 806, 807, 808, 809, 810, 869, 945,947, 1000, 1002, 1004, " &
                        "1006, 1007, 1009, 1010, 1011, 1070, 1071, 1546, 1556, 1557, 1562, 1550, 1764,1797, 1817, 1818, " &
                        "1819, 1820, 1821, 1845, 1846, 1874, 1875, 1970, 1971, 1972, 1973, 1974, 1975, 2152, 2155, 2156, " &
                        "2157, 2158, 2159, 2160, 2161,2224,2682,2683,2684,2768,2182")

        ' Base id for the whole block. Each category's ids are offset from it by the category's
        ' database ID times alAdrKat_FieldCount.
        Dim i_id As Integer = alHabVertrag_ColumnID
        ' Only categories that are not flagged UNZULASSIG and are flagged IST_RECHNUNG are used,
        ' in LDNR order. The caption falls back from BEZEICHNUNG_VERTRAG to LANG to KURZ. LV_TYP
        ' wraps the first two characters of KURZ, giving for example "(HVVTKAB)" for KURZ "ABC".
        ' IST_AUSGANGSRECHNUNG is forced to 0 when null, so the comparison below never meets
        ' DBNull. With no matching rows, nothing is added.
        Dim dtAdrKat As DataTable = WfpDAL.C_Data.Table("SELECT ID, ISNUll(BEZEICHNUNG_VERTRAG ,ISNULL(LANG,KURZ)) AS LANG ,TYP, '(HVVTK'+ LEFT(KURZ,2) + ')'  LV_TYP , ISNULL(IST_AUSGANGSRECHNUNG,0) IST_AUSGANGSRECHNUNG " &
                                                    " FROM T_KAT_ADRESS WHERE ISNULL(UNZULASSIG,0)=0 AND ISNULL(IST_RECHNUNG,0)=1 ORDER BY LDNR")
        ' The row index i drives OriginalColumnId and OrigColId2, while the category's ID drives
        ' the primary column id. The two numbering schemes therefore differ whenever the IDs are
        ' not 0, 1, 2 in row order.
        For i As Integer = 0 To dtAdrKat.Rows.Count - 1
            Dim AllowAusgang As Boolean = True ' only relevant if IST_AUSGANGSRECHNUNG = True  if userrights allow access to data 

            ' AllowAusgangRechData is only consulted for categories flagged as outgoing invoices.
            ' Every other category keeps full access.
            If dtAdrKat.Rows(i)("IST_AUSGANGSRECHNUNG") = True Then
                AllowAusgang = AllowAusgangRechData()
            End If

            ' TYP is part of every table alias. Two categories with the same TYP would produce
            ' duplicate aliases in the combined SQL.
            Dim KatAlias As String = "HRD_VK_" & dtAdrKat.Rows(i)("TYP")
            Dim AdrAlias As String = "HVVTK_" & dtAdrKat.Rows(i)("TYP")
            Dim FreeAlias As String = "HVVTKFREE_" & dtAdrKat.Rows(i)("TYP")

            Dim sJoin As String
            ' Ties the category's HAB_RECH_DATA row to the current HAB and to this category's ID.
            ' Every later join in the block hangs off this alias.
            sJoin = String.Format(" LEFT JOIN HAB_RECH_DATA {0} ON {0}.ID_T_KAT_ADRESS = {1} AND {0}.ID_HAB = HAB.ID", KatAlias, dtAdrKat.Rows(i)("ID"))
            ' Root column of the category, with no select expression, no caption and 0 in the
            ' position where other columns pass a parent id. Example, assuming
            ' alHabVertrag_ColumnID = 50000 and alAdrKat_FieldCount = 100: category ID 7 in row 2
            ' gets id 50700, OriginalColumnId 13600 and OrigColId2 50200.
            alHabVertrag.Add(New GeneratorColumn(i_id + dtAdrKat.Rows(i)("ID") * alAdrKat_FieldCount, "", "", sJoin, "", 0, "", New StringsColumn("basis")) With {.OriginalColumnId = 13000 + i * 300, .OrigColId2 = i_id + i * alAdrKat_FieldCount})

            ' Start of this category's range in the row-index numbering that feeds OrigColId2. In
            ' the example above it is 50201.
            Dim i_Adr As Integer = i_id + i * alAdrKat_FieldCount + 1
            ' Start of this category's range in the ID-based numbering, one past the root. In the
            ' example above it is 50701. The offsets below reach iStart + 52, so the ranges of
            ' different categories stay apart only while alAdrKat_FieldCount is larger than 53.
            Dim iStart As Integer = i_id + dtAdrKat.Rows(i)("ID") * alAdrKat_FieldCount + 1
            ' All columns of this category share this group header and group key, so the category
            ' appears as its own group in the column chooser.
            Dim sOxxx As StringsColumn = StringsColumn.GroupColumn(spalten("2871") & "-" & dtAdrKat.Rows(i)("LANG").ToString & " " & dtAdrKat.Rows(i)("LV_TYP").ToString, dtAdrKat.Rows(i)("LV_TYP").ToString)

            ' Joins the contract header through the HAB_RECH_DATA alias. It passes the root id,
            ' whose join defines KatAlias. Offset +1 is used only by this join column.
            alHabVertrag.Add(New GeneratorColumn(iStart, "", "", String.Format(" LEFT JOIN VERTRAG_KOPF {0} ON {0}.ID={1}.ID_VERTRAG_KOPF", AdrAlias, KatAlias), "", i_id + dtAdrKat.Rows(i)("ID") * alAdrKat_FieldCount, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1, .OrigColId2 = i_Adr})

            ' When AllowAusgang is False, the select expression becomes the literal NULL, but the
            ' column and its ids are still created. The layout therefore stays the same whatever
            ' the user's rights, and only the values are blanked.
            alHabVertrag.Add(New GeneratorColumn(iStart + 2, If(AllowAusgang, AdrAlias & ".NUMMER", "NULL"), "", "", spalten2("762"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 2, .OrigColId2 = i_Adr + 2}) '  762 
            alHabVertrag.Add(New GeneratorColumn(iStart + 3, If(AllowAusgang, AdrAlias & ".VERTRAG_NR_EXTERN", "NULL"), "", "", spalten2("2182"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 3, .OrigColId2 = i_Adr + 3}) '  TT mmmm JJJJ Ext Kdnr
            alHabVertrag.Add(New GeneratorColumn(iStart + 4, If(AllowAusgang, AdrAlias & ".DATUM_GESPERRT", "NULL"), "dd.MM.yyyy", "", spalten2("806"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 4, .OrigColId2 = i_Adr + 4})   ' 806  DatumGesperrt
            ' Lookup columns carry their own LEFT JOIN with an alias prefixed by AdrAlias. Several
            ' joins onto USERS in the same category therefore get distinct aliases.
            alHabVertrag.Add(New GeneratorColumn(iStart + 5, If(AllowAusgang, AdrAlias & "_USERS_GESPERRT.KURZ", "NULL"), "",
                     " LEFT JOIN USERS " & AdrAlias & "_USERS_GESPERRT ON " & AdrAlias & "_USERS_GESPERRT.ID = " & AdrAlias & ".ID_USERS_GESPERRT",
                     spalten2("807"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 5, .OrigColId2 = i_Adr + 5}) '  807  Benutzer_Gesperrt
            ' Date columns pass the "dd.MM.yyyy" display format. All other columns read directly
            ' from AdrAlias, so they pass iStart as their parent.
            alHabVertrag.Add(New GeneratorColumn(iStart + 6, If(AllowAusgang, AdrAlias & ".DATUM_FREIGABE", "NULL"), "dd.MM.yyyy", "", spalten2("808"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 6, .OrigColId2 = i_Adr + 6}) ' 808  Datum_Freigabe (Keine Verrechnung, da Rechnung Falsch !) - gehört genaugenommen in dieser Form nicht hin
            alHabVertrag.Add(New GeneratorColumn(iStart + 7, If(AllowAusgang, AdrAlias & "_USERS_FREIGABE.KURZ", "NULL"), "",
                     " LEFT JOIN USERS " & AdrAlias & "_USERS_FREIGABE ON " & AdrAlias & "_USERS_FREIGABE.ID = " & AdrAlias & ".ID_USERS_FREIGABE",
                     spalten2("809"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 7, .OrigColId2 = i_Adr + 7}) ' 809  Benutzer Freigabe
            alHabVertrag.Add(New GeneratorColumn(iStart + 8, If(AllowAusgang, AdrAlias & ".DATUM_ABGESCHLOSSEN", "NULL"), "dd.MM.yyyy", "", spalten2("804"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 8, .OrigColId2 = i_Adr + 8}) ' 804  Datum_Abgeschlossen
            alHabVertrag.Add(New GeneratorColumn(iStart + 9, If(AllowAusgang, AdrAlias & "_USERS_ABGESCHLOSSEN.KURZ", "NULL"), "",
                     " LEFT JOIN USERS " & AdrAlias & "_USERS_ABGESCHLOSSEN ON " & AdrAlias & "_USERS_ABGESCHLOSSEN.ID = " & AdrAlias & ".ID_USERS_ABGESCHLOSSEN",
                     spalten2("805"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 9, .OrigColId2 = i_Adr + 9}) '  805  Benutzer_Abgeschlossen
            alHabVertrag.Add(New GeneratorColumn(iStart + 10, If(AllowAusgang, AdrAlias & ".DATUM_VERTRAG", "NULL"), "dd.MM.yyyy", "", spalten2("764"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 10, .OrigColId2 = i_Adr + 10}) ' 764  Datum_Vertrag
            ' This join introduces the _T_RECHNUNGSART alias, which the next column also reads.
            alHabVertrag.Add(New GeneratorColumn(iStart + 11, If(AllowAusgang, AdrAlias & "_T_RECHNUNGSART.NUMMER", "NULL"), "",
                     " LEFT JOIN T_RECHNUNGSART " & AdrAlias & "_T_RECHNUNGSART ON " & AdrAlias & "_T_RECHNUNGSART.ID = " & AdrAlias & ".ID_T_RECHNUNGSART",
                     spalten2("810"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 11, .OrigColId2 = i_Adr + 11}) ' 810  RechnArt Nr
            ' Reuses the join from column iStart + 11 instead of repeating it, so it passes iStart
            ' + 11 as its parent id, not iStart.
            alHabVertrag.Add(New GeneratorColumn(iStart + 12, If(AllowAusgang, AdrAlias & "_T_RECHNUNGSART.LANG", "NULL"), "", "", spalten2("763"), iStart + 11, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 12, .OrigColId2 = i_Adr + 12}) ' 763  RechnArt

            ' The same KURZ/LANG pairing is repeated for HABART, ERFUELLUNGSORT_TYP and LIEFERART.
            ' In each pair, the KURZ column owns the join and the LANG column points to it.
            alHabVertrag.Add(New GeneratorColumn(iStart + 13, If(AllowAusgang, AdrAlias & "_T_HABART.KURZ", "NULL"), "",
                     " LEFT JOIN T_HABART " & AdrAlias & "_T_HABART ON " & AdrAlias & "_T_HABART.ID = " & AdrAlias & ".ID_T_HABART",
                     spalten2("1974"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 13, .OrigColId2 = i_Adr + 13}) ' 1974  HAB Art
            alHabVertrag.Add(New GeneratorColumn(iStart + 14, If(AllowAusgang, AdrAlias & "_T_HABART.LANG", "NULL"), "", "", spalten2("1970"), iStart + 13, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 14, .OrigColId2 = i_Adr + 14}) ' 1970  HAB Art

            alHabVertrag.Add(New GeneratorColumn(iStart + 15, If(AllowAusgang, AdrAlias & "_T_ERFUELLUNGSORT_TYP.KURZ", "NULL"), "",
                     " LEFT JOIN T_ERFUELLUNGSORT_TYP " & AdrAlias & "_T_ERFUELLUNGSORT_TYP ON " & AdrAlias & "_T_ERFUELLUNGSORT_TYP.ID = " & AdrAlias & ".ID_T_ERFUELLUNGSORT_TYP",
                     spalten2("2155"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 15, .OrigColId2 = i_Adr + 15}) ' 2155 Art Ausgangs Erfüllungsort
            ' The caption combines two keys, so the LANG variant is told apart from the KURZ
            ' column that carries key 2155 alone.
            alHabVertrag.Add(New GeneratorColumn(iStart + 16, If(AllowAusgang, AdrAlias & "_T_ERFUELLUNGSORT_TYP.LANG", "NULL"), "", "", spalten2("2155") & " " & spalten2("1071"), iStart + 15, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 16, .OrigColId2 = i_Adr + 16}) ' 2155 Art Ausgangs Erfüllungsort

            alHabVertrag.Add(New GeneratorColumn(iStart + 17, If(AllowAusgang, AdrAlias & "_T_LIEFERART.KURZ", "NULL"), "",
                     " LEFT JOIN T_LIEFERART " & AdrAlias & "_T_LIEFERART ON " & AdrAlias & "_T_LIEFERART.ID = " & AdrAlias & ".ID_T_LIEFERART",
                     spalten2("1975"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 17, .OrigColId2 = i_Adr + 17}) ' 1975  Lieferart 
            alHabVertrag.Add(New GeneratorColumn(iStart + 18, If(AllowAusgang, AdrAlias & "_T_LIEFERART.LANG", "NULL"), "", "", spalten2("1971"), iStart + 17, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 18, .OrigColId2 = i_Adr + 18}) ' 1971  Lieferart 
            alHabVertrag.Add(New GeneratorColumn(iStart + 19, If(AllowAusgang, AdrAlias & ".DATUM_LIEFER_VON", "NULL"), "dd.MM.yyyy", "", spalten2("767"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 19, .OrigColId2 = i_Adr + 19}) ' 767  DatumLiefer Von
            alHabVertrag.Add(New GeneratorColumn(iStart + 20, If(AllowAusgang, AdrAlias & ".DATUM_LIEFER_BIS", "NULL"), "dd.MM.yyyy", "", spalten2("768"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 20, .OrigColId2 = i_Adr + 20}) ' 768  DatumLiefer Bis
            ' The three ADR joins use distinct alias suffixes, because they read the same ADR
            ' table through different foreign keys of the contract header.
            alHabVertrag.Add(New GeneratorColumn(iStart + 21, If(AllowAusgang, AdrAlias & "_ADR_KU.KURZBEZEICHNUNG", "NULL"), "",
                     " LEFT JOIN ADR " & AdrAlias & "_ADR_KU ON " & AdrAlias & "_ADR_KU.ID = " & AdrAlias & ".ID_ADR_KU",
                     spalten2("796"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 21, .OrigColId2 = i_Adr + 21}) ' 796  Kunde (Kurzbez.)
            alHabVertrag.Add(New GeneratorColumn(iStart + 22, If(AllowAusgang, AdrAlias & "_ADR_ANSP_KU.KURZBEZEICHNUNG", "NULL"), "",
                     " LEFT JOIN ADR " & AdrAlias & "_ADR_ANSP_KU ON " & AdrAlias & "_ADR_ANSP_KU.ID = " & AdrAlias & ".ID_ADR_ANSPP_KU",
                     spalten2("1972"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 22, .OrigColId2 = i_Adr + 22}) ' 1972  Ansprchp. Kunde (Kurzbez.)
            alHabVertrag.Add(New GeneratorColumn(iStart + 23, If(AllowAusgang, AdrAlias & "_ADR_ANSP_WB.KURZBEZEICHNUNG", "NULL"), "",
                     " LEFT JOIN ADR " & AdrAlias & "_ADR_ANSP_WB ON " & AdrAlias & "_ADR_ANSP_WB.ID = " & AdrAlias & ".ID_ADR_ANSPP_WB",
                     spalten2("1973"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 23, .OrigColId2 = i_Adr + 23}) ' 1973  Ansprechp. WB (Kurzbez.)

            ' Creation and change audit fields. Each user short name needs its own USERS join,
            ' keyed by the matching user id field.
            alHabVertrag.Add(New GeneratorColumn(iStart + 24, If(AllowAusgang, AdrAlias & ".DATUM", "NULL"), "dd.MM.yyyy", "", spalten2("62"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 24, .OrigColId2 = i_Adr + 24}) '  created 
            alHabVertrag.Add(New GeneratorColumn(iStart + 25, If(AllowAusgang, AdrAlias & "_USERS.KURZ", "NULL"), "",
                             " LEFT JOIN USERS " & AdrAlias & "_USERS ON " & AdrAlias & "_USERS.ID = " & AdrAlias & ".ID_USERS",
                             spalten2("60"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 25, .OrigColId2 = i_Adr + 25}) ' 60 created by
            alHabVertrag.Add(New GeneratorColumn(iStart + 26, If(AllowAusgang, AdrAlias & ".DATUM_ANDERUNG", "NULL"), "dd.MM.yyyy", "", spalten2("63"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 26, .OrigColId2 = i_Adr + 26}) '  chgd  
            alHabVertrag.Add(New GeneratorColumn(iStart + 27, If(AllowAusgang, AdrAlias & "_USERS_AND.KURZ", "NULL"), "",
                             " LEFT JOIN USERS " & AdrAlias & "_USERS_AND ON " & AdrAlias & "_USERS_AND.ID = " & AdrAlias & ".ID_USERS_ANDERUNG",
                             spalten2("61"), iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 27, .OrigColId2 = i_Adr + 27}) ' 61    changed by

            ' Join column for the contract's free fields, matched on ID_VERTRAG_KOPF. It has no
            ' select expression of its own, and every free-field column below names it as parent.
            alHabVertrag.Add(New GeneratorColumn(iStart + 28, "", "", String.Format(" LEFT JOIN VERTRAG_KOPF_FREE {0} ON {0}.ID_VERTRAG_KOPF={1}.ID", FreeAlias, AdrAlias), "", iStart, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 28, .OrigColId2 = i_Adr + 28})
            ' Free texts, free dates (+32 to +34) and free numbers (+35 to +37) all read FreeAlias
            ' directly. The numbers use the "0.00" format.
            alHabVertrag.Add(New GeneratorColumn(iStart + 29, If(AllowAusgang, FreeAlias & ".FREITEXT1", "NULL"), "", "", spalten2("772"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 29, .OrigColId2 = i_Adr + 29})
            alHabVertrag.Add(New GeneratorColumn(iStart + 30, If(AllowAusgang, FreeAlias & ".FREITEXT2", "NULL"), "", "", spalten2("773"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 30, .OrigColId2 = i_Adr + 30})
            alHabVertrag.Add(New GeneratorColumn(iStart + 31, If(AllowAusgang, FreeAlias & ".FREITEXT3", "NULL"), "", "", spalten2("774"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 31, .OrigColId2 = i_Adr + 31})

            alHabVertrag.Add(New GeneratorColumn(iStart + 32, If(AllowAusgang, FreeAlias & ".FREIDATUM1", "NULL"), "dd.MM.yyyy", "", spalten2("769"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 32, .OrigColId2 = i_Adr + 32})
            alHabVertrag.Add(New GeneratorColumn(iStart + 33, If(AllowAusgang, FreeAlias & ".FREIDATUM2", "NULL"), "dd.MM.yyyy", "", spalten2("770"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 33, .OrigColId2 = i_Adr + 33})
            alHabVertrag.Add(New GeneratorColumn(iStart + 34, If(AllowAusgang, FreeAlias & ".FREIDATUM3", "NULL"), "dd.MM.yyyy", "", spalten2("771"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 34, .OrigColId2 = i_Adr + 34})

            alHabVertrag.Add(New GeneratorColumn(iStart + 35, If(AllowAusgang, FreeAlias & ".FREINUM1", "NULL"), "0.00", "", spalten2("775"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 35, .OrigColId2 = i_Adr + 35})
            alHabVertrag.Add(New GeneratorColumn(iStart + 36, If(AllowAusgang, FreeAlias & ".FREINUM2", "NULL"), "0.00", "", spalten2("776"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 36, .OrigColId2 = i_Adr + 36})
            alHabVertrag.Add(New GeneratorColumn(iStart + 37, If(AllowAusgang, FreeAlias & ".FREINUM3", "NULL"), "0.00", "", spalten2("777"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 37, .OrigColId2 = i_Adr + 37})

            ' Each of the three T_RELTABLE references gets its own alias suffix 1, 2 or 3. Its
            ' KURZ column owns the join, and its LANG and BESCHREIBUNG columns name that KURZ
            ' column as parent.
            alHabVertrag.Add(New GeneratorColumn(iStart + 38, If(AllowAusgang, FreeAlias & "_T_RELTABLE1.KURZ", "NULL"), "", " LEFT JOIN T_RELTABLE " & FreeAlias & "_T_RELTABLE1 ON " & FreeAlias & "_T_RELTABLE1.ID = " & FreeAlias & ".ID_T_RELTABLE1", spalten2("778"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 38, .OrigColId2 = i_Adr + 38})
            ' The caption is the reference's caption plus a suffix key, which keeps the LANG and
            ' BESCHREIBUNG variants apart from the KURZ column.
            alHabVertrag.Add(New GeneratorColumn(iStart + 39, If(AllowAusgang, FreeAlias & "_T_RELTABLE1.LANG", "NULL"), "", "", spalten2("778") & " " & spalten2("1071"), iStart + 38, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 39, .OrigColId2 = i_Adr + 39})
            alHabVertrag.Add(New GeneratorColumn(iStart + 40, If(AllowAusgang, FreeAlias & "_T_RELTABLE1.BESCHREIBUNG", "NULL"), "", "", spalten2("778") & " " & spalten2("2768"), iStart + 38, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 40, .OrigColId2 = i_Adr + 40})

            alHabVertrag.Add(New GeneratorColumn(iStart + 41, If(AllowAusgang, FreeAlias & "_T_RELTABLE2.KURZ", "NULL"), "", " LEFT JOIN T_RELTABLE " & FreeAlias & "_T_RELTABLE2 ON " & FreeAlias & "_T_RELTABLE2.ID = " & FreeAlias & ".ID_T_RELTABLE2", spalten2("779"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 41, .OrigColId2 = i_Adr + 41})
            alHabVertrag.Add(New GeneratorColumn(iStart + 42, If(AllowAusgang, FreeAlias & "_T_RELTABLE2.LANG", "NULL"), "", "", spalten2("779") & " " & spalten2("1071"), iStart + 41, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 42, .OrigColId2 = i_Adr + 42})
            alHabVertrag.Add(New GeneratorColumn(iStart + 43, If(AllowAusgang, FreeAlias & "_T_RELTABLE2.BESCHREIBUNG", "NULL"), "", "", spalten2("779") & " " & spalten2("2768"), iStart + 41, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 43, .OrigColId2 = i_Adr + 43})

            alHabVertrag.Add(New GeneratorColumn(iStart + 44, If(AllowAusgang, FreeAlias & "_T_RELTABLE3.KURZ", "NULL"), "", " LEFT JOIN T_RELTABLE " & FreeAlias & "_T_RELTABLE3 ON " & FreeAlias & "_T_RELTABLE3.ID = " & FreeAlias & ".ID_T_RELTABLE3", spalten2("780"), iStart + 28, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 44, .OrigColId2 = i_Adr + 44})
            alHabVertrag.Add(New GeneratorColumn(iStart + 45, If(AllowAusgang, FreeAlias & "_T_RELTABLE3.LANG", "NULL"), "", "", spalten2("780") & " " & spalten2("1071"), iStart + 44, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 45, .OrigColId2 = i_Adr + 45})
            alHabVertrag.Add(New GeneratorColumn(iStart + 46, If(AllowAusgang, FreeAlias & "_T_RELTABLE3.BESCHREIBUNG", "NULL"), "", "", spalten2("780") & " " & spalten2("2768"), iStart + 44, "", sOxxx) With {.OriginalColumnId = 13000 + i * 300 + 1 + 46, .OrigColId2 = i_Adr + 46})


            ' ES (Lieferstelle)

            alHabVertrag.Add(New GeneratorColumn(iStart + 47, If(AllowAusgang, AdrAlias & "_T_BUNDESLAND.KURZ", "NULL"), "",
                     " LEFT JOIN T_BUNDESLAND " & AdrAlias & "_T_BUNDESLAND ON " & AdrAlias & "_T_BUNDESLAND.ID = " & AdrAlias & ".ID_T_BUNDESLAND_ES",
                     (spalten2("2152") & " - " & spalten2("2159")), iStart, "", sOxxx)) ' 2152  Ausgangs Liefer Adresse + 2159  Bundesland
            ' The delivery-site columns from +47 on read the *_ES fields of the contract header.
            ' Their captions are prefixed with key 2152. Unlike the earlier columns, they do not
            ' set OriginalColumnId or OrigColId2 here.
            alHabVertrag.Add(New GeneratorColumn(iStart + 48, If(AllowAusgang, AdrAlias & ".PLZ_ES", "NULL"), "", "", (spalten2("2152") & " - " & spalten2("2160")), iStart, "", sOxxx)) ' 2160  PLZ
            alHabVertrag.Add(New GeneratorColumn(iStart + 49, If(AllowAusgang, AdrAlias & ".ORT_ES", "NULL"), "", "", (spalten2("2152") & " - " & spalten2("2161")), iStart, "", sOxxx)) ' 2161  Ort
            ' The storage location and nation use the same pattern as above: a per-category
            ' aliased LEFT JOIN onto a lookup table, keyed by an _ES foreign key.
            alHabVertrag.Add(New GeneratorColumn(iStart + 50, If(AllowAusgang, AdrAlias & "_ADR_LAGERPLATZ.LAGERNAME", "NULL"), "",
                     " LEFT JOIN ADR_LAGERPLATZ " & AdrAlias & "_ADR_LAGERPLATZ ON " & AdrAlias & "_ADR_LAGERPLATZ.ID = " & AdrAlias & ".ID_ADR_LAGERPLATZ_ES",
                     (spalten2("2152") & " - " & spalten2("2157")), iStart, "", sOxxx)) ' 2157  Lagerplatzname
            alHabVertrag.Add(New GeneratorColumn(iStart + 51, If(AllowAusgang, AdrAlias & "_T_NATIONEN.KURZ_NATIO", "NULL"), "",
                     " LEFT JOIN T_NATIONEN " & AdrAlias & "_T_NATIONEN ON " & AdrAlias & "_T_NATIONEN.ID = " & AdrAlias & ".ID_T_NATIONEN_ES",
                     (spalten2("2152") & " - " & spalten2("2158")), iStart, "", sOxxx)) ' 2158  Nation
            ' Last column of the block, at offset +52. Together with the +1 start, this is why
            ' each category needs more than 53 ids of room.
            alHabVertrag.Add(New GeneratorColumn(iStart + 52, If(AllowAusgang, AdrAlias & "_ACL_ORG.LANG", "NULL"), "",
                     " LEFT JOIN ACL " & AdrAlias & "_ACL_ORG ON " & AdrAlias & "_ACL_ORG.ID = " & AdrAlias & ".ID_ACL_ORG",
                     spalten2("91"), iStart, "", sOxxx)) ' 91  Organisation


        Next
        ' Drops the local reference once every category has been turned into columns. The
        ' generated definitions do not keep the DataTable itself.
        dtAdrKat = Nothing
    End Sub

End Class
