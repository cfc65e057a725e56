' Maps a grid node tag to the columns a table shows by default, as a list of column-number
' strings. Fixed tags are matched first, and tag prefixes are checked only when no fixed tag
' matches.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports System.Data.SqlClient
Imports MelriTo.C_TextFl
Imports MelriTo.C_TextKonst
Imports DevExpress.Utils

Partial Public Class C_Gen


#Region "Standardspalten in den Tabellen anzeigen"

    ''' <summary>
    ''' Returns the column numbers for the given tag in the order they are written, so callers
    ''' receive them unsorted. Several tags share one list, for example every TABELLE variant gets
    ''' "2;3".
    ''' </summary>
    Public Shared Function SetDefaultColumn(pNodeTag As String) As ArrayList
        Dim ret As New ArrayList
        Dim str As String = ""
        Select Case pNodeTag
            ' The order is kept as written: "9;15;10;11;7;13" yields "9", "15", "10", "11", "7"
            ' and "13".
            Case "LEIST_FOERDER" : str = "9;15;10;11;7;13"
            Case "LOSVORGABE" : str = "6;7;8;9;11;13;15;16;17;18;19;21"
            Case "REPORT_CUSTOM" : str = "4;5"
            Case "BER_MEL", "TA_BM" : str = "2;7;5;6;33;38;14;15;20"
            Case "BER_MEL_VORLAGE" : str = "2"
            Case "TRANS_AUF" : str = "2;3;6"
            Case "TRANS_AUF_VORLAGE" : str = "2"
            Case "ANLIEFERBESTAETIGUNG", "TA_DC" : str = "2;11;4;5;13;14"
            Case "ANLIEFERBESTAETIGUNG_VORLAGE" : str = "2"
            Case "LIEFERSCHEIN" : str = "2;3;6"
            Case "LIEFERSCHEIN_VORLAGE" : str = "2"
            Case "ANNAHMESCHEIN" : str = "2;3;6"
            Case "ANNAHMESCHEIN_VORLAGE" : str = "2"
            Case "CIM" : str = "2;10;11;12;7"
            Case "PERSRECHTE" : str = "2;5;4;9;6;7;8"
            Case "TABELLE", "SP_TABELLE",
                "TABELLE_KLR", "TABELLE_FOERDER",
                "TABELLE_ELD", "STEH_TABELLE",
                "TABELLE_FBW", "TABELLE_FMP" : str = "2;3"
            Case "WARENKATALOG" : str = "2;4;3;11"
            Case "MITARBEIT_MONATRAP"
                str = "2;5;8;9;10;11;12"
            Case "ZEITERFASSUNG", "ZIZ" : str = "4;3"
            Case "KIZ" : str = "2;3"
            Case "MASCHINENBUCH" : str = "2;3"
            Case "AUFTRAGE" : str = "2;3;8"
            Case "BELEGE", "BIZ" : str = "2;3"
            ' This tag has no assignment, so str stays empty, the same as for a tag that matches
            ' nothing.
            Case "FREIOBJEKTE"
            Case "STEHIMPAPR", "IMPELDAT", "IMPORTFHP",
                "IMPORTNGDATEI", "IMPORTWFP", "IMPORTCIM" : str = "2;3;4;5"
            Case "OBJEKTTYPEN" : str = "2;3"
            Case "HAB", "HIZ" : str = "10;12;13;71"
            Case "IMPORT_HAB" : str = "51;50;49;56;40;52;57;59;60;62;64;65;66;67;68;365;81;83;72;74;75;71"
            Case "STEH", "SIZ", "ANDERUNG_STEH" : str = "2;8;10;12"
            Case "WALDPFLEGEVERTRAGE", "WPV_PLAN_AUSWERTUNG", "WPV_LNW_AUSWERTUNG" : str = "2;4;3"
            Case "BM" : str = "2;4;5;6"
            Case "FMP_HOLZEINSCHLAG", "FMP_PFLEGE",
                "FMP_PFLANZUNG", "FMP_KAEFER",
                "FMP_SONSTIGES" : str = "2;31;26;27;28;37;5;7"
            Case "FBW_BETRIEB" : str = "18;10;12;13;14;16;15"
            Case "VERSAND_MAIL_NO", "VERSAND_DRUCK_NO" : str = "5;10;6;11;4;15;18"
            Case "VERSAND_MAIL_YES", "VERSAND_DRUCK_YES" : str = "5;10;6;11;14;12;4;15;18"
            Case "TA_VERTRAG" : str = "2;44;45;46;47;48"
            Case "VERTRAG_AUSWAHL" : str = "2;14;136;22;17;18;23"
            Case Else
                ' Prefixes are tested top to bottom and the first match wins. For example,
                ' "ADR_KUNDE" takes the ADR branch, and "RECHFA_2" takes the RECHFA branch. A tag
                ' that matches no prefix leaves str empty.
                If Left(pNodeTag, 3) = "ADR" Or pNodeTag = "AIZ" Then
                    str = "2;5;8;9;10;11;12"
                ElseIf Left(pNodeTag, 6) = "RECHFA" Or pNodeTag = "VIZ" Then
                    str = "2;14;21;22;25"
                ElseIf Left(pNodeTag, 9) = "ANGEBOTFA" Then
                    str = "2;14;44;45;47;21;22;25"
                ElseIf Left(pNodeTag, 12) = "HOLZVERTRAGE" Then
                    str = "2;14;22"
                ElseIf Left(pNodeTag, 12) = "LAGER_GRUPPE" Then
                    ' For warehouse-group tags, the list comes from a new C_Gen_Lager instance
                    ' instead of a literal.
                    Dim myCls_Lager As New C_Gen_Lager
                    str = myCls_Lager.SetDefaultColumn()
                End If
        End Select
        ' Each number is added as a string without conversion, so callers that need integers must
        ' convert them themselves.
        Dim mystringarr() As String = Split(str, ";")
        For ii As Integer = 0 To UBound(mystringarr)
            ret.Add(mystringarr(ii))
        Next
        Return ret
    End Function

#End Region

End Class
