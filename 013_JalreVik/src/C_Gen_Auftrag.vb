' Builds and caches a shared list of generator columns for invoice-relevant address categories,
' rebuilt for each document type. One query reads the categories. Each category then adds four
' columns, reading KURZBEZEICHNUNG, PREIS_EINH, NUMMER and KURZ. Their SQL fragments join
' AUFTRAG_RECH_DATA under a per-category alias. The list and the type it was built for are shared
' static state, so calls with the same type reuse it.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports DevExpress.XtraDataLayout
Imports DevExpress.XtraEditors
Imports MelriTo
Imports PelviRio
Imports WfpDAL.C_Data
Imports WfpLoc
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.XtraReports.UI
Imports DevExpress.Data
Partial Public Class C_Gen
 
    ''' <summary>
    ''' Rebuilds only when the type changes or the list is empty. A repeat call for the same type
    ''' that already has columns returns at once.
    ''' </summary>
    Protected Shared Sub LoadAlAuftrag(_typIZ As String)
        If LoadAlAuftragTypIZ = _typIZ Then
            If alAuftrag.Count Then
                Exit Sub
            End If
        Else
            alAuftrag.Clear()
        End If
        LoadAlAuftragTypIZ = _typIZ
        ' Captions combine each category's LANG with one of these localized strings.
        Dim col As Collection = C_Loc.LoadColString(0, "728,724,723,729,726")
        ' Only categories not flagged UNZULASSIG and flagged IST_RECHNUNG are read, in LDNR order.
        ' LANG falls back to KURZ when it is NULL.
        Dim dt As DataTable = Table("SELECT ID,ISNULL(LANG,KURZ) AS LANG,TYP, ISNULL(IST_AUSGANGSRECHNUNG,0) IST_AUSGANGSRECHNUNG " _
        & " FROM T_KAT_ADRESS WHERE ISNULL(UNZULASSIG,0)=0 AND ISNULL(IST_RECHNUNG,0)=1 ORDER BY LDNR")
        For i As Integer = 0 To dt.Rows.Count - 1
            Dim _allow As Boolean = True
            If dt.Rows(i)("IST_AUSGANGSRECHNUNG") = True Then
                ' For outgoing-invoice categories, AllowAusgangRechData decides whether the four
                ' columns read real fields or the literal NULL.
                _allow = AllowAusgangRechData()
            End If
            ' Aliases are unique per category through TYP, so several categories can be joined in
            ' one query. For example, TYP "X" gives ARD_X, ARD_X_ADR, ARD_X_VERTRAG and ARD_X_ME.
            Dim _adrAusgTab As String = "ARD_" & dt.Rows(i)("TYP")
            Dim _adrAusgADR_TAB As String = "ARD_" & dt.Rows(i)("TYP") & "_ADR"
            Dim _adrAusgVERTRAG_TAB As String = "ARD_" & dt.Rows(i)("TYP") & "_VERTRAG"
            Dim _adrAusgTME_TAB As String = "ARD_" & dt.Rows(i)("TYP") & "_ME"
            Dim newLinesUntergruppenAuft As String = ""
            ' The base join links to HAB or AUFTRAG_KOPF depending on the type. Any other type
            ' leaves it empty.
            Select Case _typIZ
                Case "HAB", "BM"
                    newLinesUntergruppenAuft = $" LEFT JOIN AUFTRAG_RECH_DATA {_adrAusgTab} ON {_adrAusgTab}.ID_T_KAT_ADRESS = {dt.Rows(i)("ID")} AND {_adrAusgTab}.ID_AUFTRAG_KOPF = HAB.ID_AUFTRAG_KOPF"
                Case "AUFTRAG"
                    newLinesUntergruppenAuft = $" LEFT JOIN AUFTRAG_RECH_DATA {_adrAusgTab} ON {_adrAusgTab}.ID_T_KAT_ADRESS = {dt.Rows(i)("ID")} AND {_adrAusgTab}.ID_AUFTRAG_KOPF = AUFTRAG_KOPF.ID"
            End Select

            ' Column ids are keyed by the category ID, while OriginalColumnId and OrigColId2 are
            ' keyed by row position i. For example, i=1, ID=5 and offset 2 give alAuftrag_ColumnID
            ' + 5*alAdrKat_FieldCount + 2 and OriginalColumnId 3102.
            alAuftrag.Add(New GeneratorColumn(alAuftrag_ColumnID + dt.Rows(i)("ID") * alAdrKat_FieldCount + 0, If(_allow, _adrAusgADR_TAB & ".KURZBEZEICHNUNG", "NULL"), "", $" LEFT JOIN ADR {_adrAusgADR_TAB} ON {_adrAusgADR_TAB}.ID = " & _adrAusgTab & ".ID_ADR", dt.Rows(i)("LANG") & "-" & col("728"), newLinesUntergruppenAuft) With {.OriginalColumnId = 3000 + i * 100 + 0, .OrigColId2 = alAuftrag_ColumnID + i * alAdrKat_FieldCount + 0})
            alAuftrag.Add(New GeneratorColumn(alAuftrag_ColumnID + dt.Rows(i)("ID") * alAdrKat_FieldCount + 1, If(_allow, _adrAusgTab & ".PREIS_EINH", "NULL"), "0.00", "", dt.Rows(i)("LANG") & "-" & col("724"), newLinesUntergruppenAuft) With {.OriginalColumnId = 3000 + i * 100 + 1, .OrigColId2 = alAuftrag_ColumnID + i * alAdrKat_FieldCount + 1})
            alAuftrag.Add(New GeneratorColumn(alAuftrag_ColumnID + dt.Rows(i)("ID") * alAdrKat_FieldCount + 2, If(_allow, _adrAusgVERTRAG_TAB & ".NUMMER", "NULL"), "", $" LEFT JOIN VERTRAG_KOPF {_adrAusgVERTRAG_TAB} ON {_adrAusgVERTRAG_TAB}.ID = " & _adrAusgTab & ".ID_VERTRAG_KOPF", dt.Rows(i)("LANG") & "-" & col("729"), newLinesUntergruppenAuft) With {.OriginalColumnId = 3000 + i * 100 + 2, .OrigColId2 = alAuftrag_ColumnID + i * alAdrKat_FieldCount + 2})
            alAuftrag.Add(New GeneratorColumn(alAuftrag_ColumnID + dt.Rows(i)("ID") * alAdrKat_FieldCount + 3, If(_allow, _adrAusgTME_TAB & ".KURZ", "NULL"), "", $" LEFT JOIN T_ME {_adrAusgTME_TAB} ON {_adrAusgTME_TAB}.ID = " & _adrAusgTab & ".ID_T_ME", dt.Rows(i)("LANG") & "-" & col("723"), newLinesUntergruppenAuft) With {.OriginalColumnId = 3000 + i * 100 + 3, .OrigColId2 = alAuftrag_ColumnID + i * alAdrKat_FieldCount + 3})
        Next
        dt = Nothing
    End Sub
End Class
