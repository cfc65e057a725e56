' Builds a contract report for one contract. The constructors point every table adapter at the
' "Rep" connection string, optionally load a saved layout, and then call FillIDs to fill the
' report's typed dataset from the contract ID. FillIDs fills the contract tables and merges extra
' price columns from a custom stored procedure into the price table. It then looks up the Mandant
' and customer addresses with direct queries and loads the two RTF supplementary texts. Those
' texts pass through a temporary rich-edit control, where text-module abbreviations are replaced
' by fixed texts or by the result of a database function. At print time, the two selection cells
' turn their semicolon-separated contents into one line per entry.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraRichEdit.API.Native
Imports JalreVik
Imports WfpDAL

Partial Public Class R_Vertrag_Selektionen
    ''' <summary>
    ''' Filled once in the constructor and passed to C_Sel.KonvToText for every selection entry
    ''' printed by the two BeforePrint handlers.
    ''' </summary>
    Private cbMain As New ComboBox()

    Public Sub New()
        InitializeComponent()
        C_Gen.ComboTypFill("RECH_HDS", cbMain, "")
        Me.Name = "VERTRAG__Vorlage"
        SetConnStr()
    End Sub

    ''' <summary>
    ''' Vertrag_IDs must hold a single integer ID, because FillIDs converts it with CInt and
    ''' FillZusTextRTF takes an Integer; a value such as "12,13" throws. The data is filled whether
    ''' or not the template file exists, and an empty path or missing file keeps the designer
    ''' layout.
    ''' </summary>
    Friend Sub New(ByVal PathReportTemplate As String, ByVal Vertrag_IDs As String)
        Me.New()
        If PathReportTemplate <> "" Then
            If IO.File.Exists(PathReportTemplate) Then
                Me.LoadLayout(PathReportTemplate)
                ' Applied again after the layout is loaded, so the adapters end with the "Rep"
                ' connection string whatever the layout restored.
                SetConnStr()
            End If
        End If
        FillIDs(Vertrag_IDs)
    End Sub

    Private Sub SetConnStr()
        ' All twelve adapters get the same connection string. An adapter added to the report must
        ' be listed here, or it is not pointed at the "Rep" connection.
        TaWfp_REP_VERTRAG_KOPF_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_VERTRAG_MENGEN_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_VERTRAG_PREIS_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_ADR_Mandant_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_VERTRAG_ABSCHLAG_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_ADR_KUNDE_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_VERTRAG_WAREN_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_VERTRAG_ZERT_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaCust_wfp_REP_VERTRAG_MENGEN_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaCust_wfp_REP_VERTRAG_KOPF_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
        TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL.Connection.ConnectionString = C_ConnStr.ConnStrWfpNg("Rep")
    End Sub

    Private Sub FillIDs(ByVal Vertrag_IDs As String)
        ' Each adapter gets its command timeout set right before its Fill. Most adapters take the
        ' ID as a string, while the cust Kopf adapter below takes it converted to an integer.
        TaWfp_REP_VERTRAG_KOPF_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_KOPF_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_KOPF_SEL, Vertrag_IDs)
        TaWfp_REP_VERTRAG_MENGEN_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_MENGEN_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_MENGEN_SEL, Vertrag_IDs)
        TaWfp_REP_VERTRAG_PREIS_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_PREIS_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_PREIS_SEL, Vertrag_IDs)
        ' Must follow the price Fill, because it adds columns to the price rows already loaded and
        ' matches those rows by their ID.
        AddCustomDatasource_VERTRAG_PREIS(Vertrag_IDs)
        TaWfp_REP_VERTRAG_ABSCHLAG_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_ABSCHLAG_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_ABSCHLAG_SEL, Vertrag_IDs)
        TaWfp_REP_VERTRAG_WAREN_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_WAREN_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_WAREN_SEL, Vertrag_IDs)
        TaWfp_REP_VERTRAG_ZERT_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_ZERT_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_ZERT_SEL, Vertrag_IDs)
        TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL.SetCommandTimeout()
        TaWfp_REP_VERTRAG_ZUGEORDNETE_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_VERTRAG_ZUGEORDNETE_SEL, Vertrag_IDs)
        TaCust_wfp_REP_VERTRAG_MENGEN_SEL.SetCommandTimeout()
        TaCust_wfp_REP_VERTRAG_MENGEN_SEL.Fill(DsVertrag_Selektionen1.cust_wfp_REP_VERTRAG_MENGEN_SEL, Vertrag_IDs)
        TaCust_wfp_REP_VERTRAG_KOPF_SEL.SetCommandTimeout()
        TaCust_wfp_REP_VERTRAG_KOPF_SEL.Fill(DsVertrag_Selektionen1.cust_wfp_REP_VERTRAG_KOPF_SEL, CInt(Vertrag_IDs))
        TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL.SetCommandTimeout()
        TaCust_wfp_REP_VERTRAG_LIEFERPLAN_SEL.Fill(DsVertrag_Selektionen1.cust_wfp_REP_VERTRAG_LIEFERPLAN_SEL, Vertrag_IDs)
        Dim ID_ADRESSE_MANDANT As Integer = 0
        ' The trailing "0" and the appended CInt value form one literal: ID 42 gives "WHERE
        ' VERTRAG_KOPF.ID = 042", which SQL Server reads as 42. The customer and RTF queries below
        ' use the same pattern.
        Dim SQL As String = "SELECT  VERTRAG_KOPF.ID_ADR_KU,  ACL4.ID_ADR , ACL3.ID_ADR , ACL2.ID_ADR, ACL1.ID_ADR,  ACL0.ID_ADR   FROM ACL LEFT JOIN ACL ACL0 ON ACL0.ID = ACL.ID_ACL_0  LEFT JOIN ACL ACL1 ON ACL1.ID = ACL.ID_ACL_1  LEFT JOIN ACL ACL2 ON ACL2.ID = ACL.ID_ACL_2  LEFT JOIN ACL ACL3 ON ACL3.ID = ACL.ID_ACL_3  LEFT JOIN ACL ACL4 ON ACL4.ID = ACL.ID_ACL_4  LEFT JOIN VERTRAG_KOPF ON VERTRAG_KOPF.ID_ACL_ORG =ACL.ID  WHERE VERTRAG_KOPF.ID = 0"
        SQL = SQL & CInt(Vertrag_IDs)
        Dim datATemp As DataTable = C_Data.Table(SQL)
        If datATemp.Rows.Count > 0 Then
            ' Columns are scanned from last to first, that is ACL0, ACL1 up to ACL4 and finally
            ' ID_ADR_KU, and the first non-empty value wins. With ACL0 empty and ACL1 = 17, the
            ' Mandant address is 17. If every column is empty or no row is found, the ID stays 0.
            For i As Integer = datATemp.Columns.Count - 1 To 0 Step -1
                If Not datATemp.Rows(0)(i).ToString = "" Then
                    ID_ADRESSE_MANDANT = CInt(datATemp.Rows(0)(i).ToString)
                    Exit For
                End If
            Next
        Else
            ID_ADRESSE_MANDANT = 0
        End If
        TaWfp_REP_ADR_Mandant_SEL.SetCommandTimeout()
        TaWfp_REP_ADR_Mandant_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_ADR_Mandant_SEL, ID_ADRESSE_MANDANT, 0)
        Dim ID_ADRESSE_KUNDE As Integer = 0
        datATemp = C_Data.Table("SELECT VERTRAG_KOPF.ID_ADR_KU  FROM VERTRAG_KOPF WHERE VERTRAG_KOPF.ID =0" & CInt(Vertrag_IDs))
        If datATemp.Rows.Count > 0 Then
            ' Prefixing "0" yields a numeric string such as "042", which is implicitly converted
            ' to 42.
            ID_ADRESSE_KUNDE = ("0" & datATemp.Rows(0)("ID_ADR_KU"))
        End If
        datATemp = Nothing
        TaWfp_REP_ADR_KUNDE_SEL.SetCommandTimeout()
        TaWfp_REP_ADR_KUNDE_SEL.Fill(DsVertrag_Selektionen1.wfp_REP_ADR_KUNDE_SEL, ID_ADRESSE_KUNDE, 0)
        ' The string ID is converted implicitly to the Integer parameter of FillZusTextRTF.
        FillZusTextRTF(Vertrag_IDs)

    End Sub

    ''' <summary>
    ''' Reads a custom result set for the contract and appends its columns to the price table, so a
    ''' layout can bind to extra price fields. Nothing changes unless the result contains
    ''' ID_VERTRAG_PREIS. A column whose name already exists in the price table is skipped entirely,
    ''' including its values.
    ''' </summary>
    Private Sub AddCustomDatasource_VERTRAG_PREIS(ByVal Vertrag_IDs As String)
        With Me.DsVertrag_Selektionen1.wfp_REP_VERTRAG_PREIS_SEL

            ' The NVarChar parameter is sized to the length of the ID string, for example 2 for
            ' "42".
            Dim datatemp As DataTable = C_Data.Table("cust_wfp_REP_VERTRAG_PREIS_SEL", {C_Data.ParBindNVarCh("ID_VERTRAG_KOPF", Vertrag_IDs.Length, Vertrag_IDs)})
            If datatemp.Columns.Contains("ID_VERTRAG_PREIS") Then
                For j As Integer = 0 To datatemp.Columns.Count - 1
                    If datatemp.Columns(j).ColumnName <> "ID_VERTRAG_PREIS" AndAlso datatemp.Columns(j).ColumnName <> "ID_VERTRAG_KOPF" Then
                        Dim ColName As String = datatemp.Columns(j).ColumnName
                        Dim FKDataColumn As New DataColumn(ColName, datatemp.Columns(j).DataType)
                        FKDataColumn.Caption = datatemp.Columns(j).Caption
                        If Not .Columns.Contains(ColName) Then
                            .Columns.Add(FKDataColumn)
                            If datatemp.Rows.Count > 0 Then
                                For i As Integer = 0 To .Rows.Count - 1
                                    ' Each price row's ID is matched against ID_VERTRAG_PREIS, and
                                    ' only the first matching custom row is used. Price rows
                                    ' without a match keep a null in the new column.
                                    Dim ID_VERTRAG_PREIS As Integer = "0" & .Rows(i)("ID")
                                    Dim dr As DataRow = (From r As DataRow In datatemp Where r.Field(Of Integer)("ID_VERTRAG_PREIS") = ID_VERTRAG_PREIS).FirstOrDefault()
                                    If dr IsNot Nothing Then
                                        .Rows(i)(ColName) = dr(datatemp.Columns(j).ColumnName)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            End If
            ' Accepts the copied values so they do not appear as pending row changes; this also
            ' runs when no column was added.
            .AcceptChanges()
        End With
    End Sub

    'Selektionen zusammenstellen
    Private Sub xrtcMengenSelektion_BeforePrint(sender As Object, e As CancelEventArgs) Handles xrtcMengenSelektion.BeforePrint
        ' The cell text is a semicolon-separated list. Each entry is converted by C_Sel.KonvToText
        ' and written on its own line, so "A;B" prints as two lines and the result ends with a
        ' line break. Empty text is left as it is.
        If Me.xrtcMengenSelektion.Text <> "" Then
            Dim datatemp As String = Me.xrtcMengenSelektion.Text
            Dim _Array As String() = Split(datatemp, ";"c)
            Me.xrtcMengenSelektion.Text = ""
            For i As Integer = 0 To UBound(_Array)
                Me.xrtcMengenSelektion.Text &= C_Sel.KonvToText(_Array(i), cbMain) & Environment.NewLine
            Next
        End If
    End Sub

    'Selektionen zusammenstellen
    Private Sub xrtcPreisSelektion_BeforePrint(sender As Object, e As CancelEventArgs) Handles xrtcPreisSelektion.BeforePrint
        ' Same conversion as the quantity selection: one converted entry per line, and empty text
        ' is left unchanged.
        If Me.xrtcPreisSelektion.Text <> "" Then
            Dim datatemp As String = Me.xrtcPreisSelektion.Text
            Dim _Array As String() = Split(datatemp, ";"c)
            Me.xrtcPreisSelektion.Text = ""
            For i As Integer = 0 To UBound(_Array)
                Me.xrtcPreisSelektion.Text &= C_Sel.KonvToText(_Array(i), cbMain) & Environment.NewLine
            Next
        End If
    End Sub


    ''' <summary>
    ''' Loads ZUS_TEXT_RTF1 and ZUS_TEXT_RTF2 into xrtZustext1 and xrtZustext2. A null column clears
    ''' its cell. Otherwise the bytes go through a temporary RichEditControl, text modules are
    ''' replaced, the RTF is exported and the control is disposed.
    ''' </summary>
    Private Sub FillZusTextRTF(id As Integer)
        Dim ob_ZustextRTF1 As Byte() = C_Data.VarBinaryValue("SELECT VERTRAG_KOPF.ZUS_TEXT_RTF1 AS ZUSTEXT_RTF " &
       " FROM VERTRAG_KOPF " &
       " WHERE VERTRAG_KOPF.ID=0" & id)
        If ob_ZustextRTF1 Is Nothing Then
            Me.xrtZustext1.Rtf = ""
        Else
            Dim ZustextRTF1 As New DevExpress.XtraRichEdit.RichEditControl
            FillZustexfRTF(id, ZustextRTF1, ob_ZustextRTF1, True)
            Me.xrtZustext1.Rtf = ZustextRTF1.Document.GetRtfText(ZustextRTF1.Document.Range)
            ZustextRTF1.Dispose()
        End If

        Dim ob_ZustextRTF2 As Byte() = C_Data.VarBinaryValue("SELECT VERTRAG_KOPF.ZUS_TEXT_RTF2 AS ZUSTEXT_RTF " &
       " FROM VERTRAG_KOPF " &
       " WHERE VERTRAG_KOPF.ID=0" & id)
        If ob_ZustextRTF2 Is Nothing Then
            Me.xrtZustext2.Rtf = ""
        Else
            Dim ZustextRTF2 As New DevExpress.XtraRichEdit.RichEditControl
            FillZustexfRTF(id, ZustextRTF2, ob_ZustextRTF2, True)
            Me.xrtZustext2.Rtf = ZustextRTF2.Document.GetRtfText(ZustextRTF2.Document.Range)
            ZustextRTF2.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Loads obj into rec and, when bolView is True and the document has text, replaces every
    ''' contract text-module abbreviation (KURZ) found in it. Text is set first, so a DBNull value
    ''' leaves the control empty and skips the replacement; a byte array is then loaded as RTF,
    ''' replacing that text.
    ''' </summary>
    Private Sub FillZustexfRTF(ID As Integer, ByRef rec As DevExpress.XtraRichEdit.RichEditControl, obj As Object, bolView As Boolean)
        rec.Text = obj.ToString
        If Not IsDBNull(obj) Then
            Dim str As New System.IO.MemoryStream(DirectCast(obj, Byte()))
            rec.Document.LoadDocument(str, DevExpress.XtraRichEdit.DocumentFormat.Rtf)
        End If
        If rec.Text <> "" And bolView = True Then
            Dim dtText As DataTable = C_Data.Table("SELECT KURZ,LANG,PACKAGE_AUFRUF FROM T_TEXTBAUSTEIN WHERE ISNULL(IST_VERTRAG,0)=1")
            For o As Integer = 0 To dtText.Rows.Count - 1
                If rec.Document.FindAll(dtText.Rows(o).Item("KURZ").ToString, SearchOptions.None).Length > 0 Then
                    ' PACKAGE_AUFRUF selects the replacement: empty means the fixed LANG text,
                    ' otherwise it is a call such as "dbo.fnX('A',ID)". That call is split into
                    ' Caller "dbo.fnX" and the argument list "'A',ID". Without a trailing
                    ' parenthesised list Caller stays empty, the existence check finds nothing and
                    ' the placeholder text is used.
                    Dim Base As String = dtText.Rows(o).Item("PACKAGE_AUFRUF").ToString.Trim
                    If Base <> "" Then
                        Dim Caller As String = ""
                        If InStr(Base, "(") <> 0 And Strings.Right(Base, 1) = ")" Then
                            Caller = Mid(Base, 1, InStr(Base, "(") - 1)
                            Base = Mid(Base, InStr(Base, "(") + 1)
                            Base = Mid(Base, 1, Base.Length - 1)
                        End If
                        ' The call runs only when sysobjects holds an object of that name that is
                        ' not a procedure.
                        If C_Data.Table(" SELECT  COUNT(name) " & _
                                        " FROM dbo.sysobjects " & _
                                        " WHERE   id = OBJECT_ID(N'" & Caller & "') " & _
                                        " AND OBJECTPROPERTY(id, N'IsProcedure') = 0 ").Rows(0).Item(0) > 0 Then
                            Dim PParray As String() = Base.Split(CChar(","))
                            Dim PParameter As String = ""
                            ' Arguments are split at every comma. Quoted arguments are passed as
                            ' given, and each unquoted argument is replaced by the contract ID, so
                            ' "'A',ID" with ID 42 becomes "'A',42".
                            For k As Integer = 0 To UBound(PParray)
                                Base = PParray(k).ToString.Trim()
                                If Strings.Left(Base, 1) = "'" And Strings.Right(Base, 1) = "'" Then
                                    Base = Mid(Base, 2, Base.Length - 2)
                                    PParameter = PParameter & IIf(PParameter = "", "", ",") & "'" & Base & "'"
                                Else
                                    PParameter = PParameter & IIf(PParameter = "", "", ",") & ID
                                End If
                            Next
                            Try
                                ' The first cell of the result replaces the abbreviation. Any
                                ' error while running the call writes "Fehler!!!" into the text
                                ' instead.
                                Base = C_Data.Table(" SELECT " & Caller & "(" & PParameter & ")").Rows(0).Item(0).ToString
                            Catch ex As Exception
                                Base = "Fehler!!!"
                            End Try
                        Else
                            Base = "[Ergebnis ist nicht definiert$]"
                        End If
                    Else
                        Base = dtText.Rows(o).Item("LANG").ToString
                    End If
                    ' Every occurrence of the abbreviation in the document is replaced with the
                    ' chosen text.
                    rec.Document.ReplaceAll(dtText.Rows(o).Item("KURZ").ToString, Base, SearchOptions.None)
                End If
            Next
            dtText = Nothing
        End If
    End Sub

End Class
