' Maps a tree node tag to the short type key that groups the tables behind that node, and adds a
' shorter GetColumn overload. TypGen first tries exact tags, many of which collapse onto one key,
' then falls back to prefix tests, and returns an empty string when nothing matches. The
' four-argument GetColumn forwards to its five-argument overload.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.Utils

Imports WfpCommGl.CommGl
Imports WfpCommGlDx.CommGlDx
Imports WfpDAL.CRUD_MIXED
Imports WfpDAL.CRUD_SQL
Imports LanreTo.G_Comm
Imports System.Data.SqlClient
Imports PelviRio


Partial Public Class C_Gen


   ''' <summary>
   ''' Exact tags win over the prefix tests in Case Else, so a tag listed here never reaches them
   ''' even if it starts with one of those prefixes.
   ''' </summary>
   Public Shared Function TypGen(ByVal pNodeTag As String) As String
      '--- zum NodeTag gehören Tabellen: ---
      Select Case pNodeTag
         '--- Spezialnamen:
         Case "REPORT_CUSTOM"
            Return "REPORT_ADDONS"

         'BER_MEL kann so bleiben
         Case "LOSVORGABE"
            Return "LOSVO"
         Case "LEIST_FOERDER"
            Return "FORD"
         ' Template variants and short aliases share the key of their base tag, so they resolve to
         ' the same tables.
         Case "BER_MEL", "TA_BM", "BER_MEL_VORLAGE"
            Return "BER_MEL"

         'TRANS_AUF kann so bleiben
         Case "TRANS_AUF", "TRANS_AUF_VORLAGE"
            Return "TRANS_AUF"

         Case "ANLIEFERBESTAETIGUNG", "ANLIEFERBESTAETIGUNG_VORLAGE", "TA_DC"
            Return "ANLIEFERUNG"
         Case "LIEFERSCHEIN", "LIEFERSCHEIN_VORLAGE"
            Return "LIEFERSCHEIN"
         Case "ANNAHMESCHEIN", "ANNAHMESCHEIN_VORLAGE"
            Return "ANNAHMESCHEIN"

         'CIM kann so bleiben
         Case "CIM"
            Return "CIM"
         Case "PERSRECHTE"
            Return "USERS"
         Case "WALDPFLEGEVERTRAGE", "WPV_PLAN_AUSWERTUNG", "WPV_LNW_AUSWERTUNG"
            Return "WPV_KOPF"

         '---
         Case "TABELLE"
            Return "TBL"
         Case "KLEINKUNDEN"
            Return "KK"
         Case "SP_TABELLE"
            Return "SP_TBL"
         Case "TABELLE_KLR"
            Return "TBL_KLR"
         Case "TABELLE_FOERDER"
            Return "TBL_FOERDER"
         Case "TABELLE_FBW"
            Return "TBL_FBW"
         Case "TABELLE_FMP"
            Return "TBL_FMP"
         Case "TABELLE_ELD"
            Return "TBL_ELD"
         ' These import tags are returned unchanged because each has its own template, unlike the
         ' rest, which map to a shared key.
         Case "STEHIMPAPR", "IMPELDAT", "IMPORTFHP", "IMPORTNGDATEI", "IMPORTWFP", "IMPORTCIM"
            Return pNodeTag  'eigene Templates
         Case "STEH_TABELLE"
            Return "STEH_TBL"

         ' Ten different tags, including ABRECHNUNG and the HDS variants, all resolve to HAB.
         Case "HAB", "HIZ", "ABSCHLAG", "LAGER_HDS", "AUFTRAG_HDS", "RECH_HDS", "BM_HDS", "ANDERUNG_HDS", "ANGEBOT_HDS", "ABRECHNUNG"
            Return "HAB"

         Case "WARENKATALOG"
            Return "WAREN"

         Case "ZEITERFASSUNG", "ZIZ"
            Return "ZEIT"

         Case "KIZ"
            Return "KLR"

         Case "MASCHINENBUCH"
            Return "MASCHINENBUCH"

         Case "AUFTRAGE"
            Return "AUFTRAG"
         Case "BELEGE", "BIZ"
            Return "BELEG"
         Case "FBW_BETRIEB"
            Return "PLAN_FBW"
         Case "FMP_HOLZEINSCHLAG", "FMP_PFLEGE", "FMP_PFLANZUNG", "FMP_KAEFER", "FMP_SONSTIGES"
            Return "PLAN_FMP"
         Case "VERSAND_MAIL_NO", "VERSAND_MAIL_YES", "VERSAND_DRUCK_NO", "VERSAND_DRUCK_YES"
            Return "VERSAND_MAIL"
         Case "FREIOBJEKTE"
            Return "FREIOBJEKTE"

         Case "OBJEKTTYPEN"
            Return "OBJEKTTYPEN"
         Case "STEH", "SIZ", "ANDERUNG_STEH"
            Return "STEH"
         Case "MITARBEIT_MONATRAP"
            Return "ADR"
         Case "BM"
            Return "BM"


         ' The prefixes tested here do not overlap, so their order does not change the result; for
         ' example "RECHFA_X" has Left 6 equal to "RECHFA" and yields RECH.
         Case Else
            ' Left returns the whole string when the tag is shorter than the requested length, so
            ' a short tag simply fails the comparison.
            If Left(pNodeTag, 3) = "ADR" Or pNodeTag = "AIZ" Then
               Return "ADR"
            ElseIf Left(pNodeTag, 6) = "RECHFA" Or pNodeTag = "VIZ" Then
               Return "RECH"
            ElseIf Left(pNodeTag, 9) = "ANGEBOTFA" Then
               Return "ANGEBOT"
            ElseIf Left(pNodeTag, 12) = "HOLZVERTRAGE" Or pNodeTag = "VERTRAGFADOC" Or pNodeTag = "KVIZ" Or pNodeTag = "TA_VERTRAG" Or pNodeTag = "VERTRAG_AUSWAHL" Then
               Return "VERTRAG"
            ElseIf Left(pNodeTag, 11) = "FREIOBJEKTE" Then
               Return "FREIOBJEKTE"
            ElseIf Left(pNodeTag, 10) = "HAB_KOMBI_" Then
               Return "HAB"
            ElseIf Left(pNodeTag, 12) = "LAGER_GRUPPE" Then
               Return "LAGER"
            Else
               ' An empty result signals that no type is known for this tag.
               Return ""
            End If

      End Select

   End Function


   Public Shared Function GetColumn(ByVal pTyp As String, ByVal pId As Integer, ByVal pAgregate As Boolean, ByVal pInGroupBy As Boolean) As String
      Dim xTmp As String = ""
      ' A throwaway local fills the fifth argument, and its value after the call is ignored.
      Return GetColumn(pTyp, pId, pAgregate, pInGroupBy, xTmp)
   End Function

End Class
