' Rewrites the generator column IDs stored in saved configurations across many tables and in the
' DevExpress layout models, using the in-memory GeneratorColumn lists to look up each stored ID.
' Convert_Generator_IDS builds those lists and opens one database transaction. Inside it, each
' table/field/query triple goes to DoConvertion_GenIDs_Table, and the method itself rewrites
' MODELS.PREVIEWROW_FORMAT tokens and STRINGS_FELDS_CUST.ID_FELD values. Only after that
' transaction commits are the MODELS.DX_MODEL blobs processed, each one updated and error-reported
' on its own. Delivery-note data is always looked up in a separate column list from all other
' data.
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DataTable = System.Data.DataTable
Imports System.Xml.Linq
Imports System.Runtime.Serialization.Formatters.Binary

Imports DevExpress.XtraSplashScreen
Imports MelriTo
Imports MelriTo.C_MssgBox
Imports MelriTo.C_WaitSplash
Imports MidetorCommGl
Imports MidetorControlFrm
Imports WfpDAL.C_Data

Partial Public Class C_Gen

#Region "DB finc for frmGenerator_Befehle"


    'Alle Generatoren mit Selektion - View_Value wird angepasst
    Public Shared Function Convert_Generator_IDS(ByVal parentForm As Form, ByVal Action As Integer) As Boolean
        ' The result starts as False and becomes True only after Commit, so every Catch that exits
        ' early reports failure to the caller.
        Convert_Generator_IDS = False
        ' Neu By Typ mit Liste zu Generator_Innen speichern 01.04.2020

        Dim al_ColumnsInnen As New List(Of GeneratorColumn)
        ' The wait form opened here is closed in each Catch below and again at the very end; its
        ' description is updated per table as a progress hint.
        SplashScreenManager.ShowForm(parentForm, GetType(WaitForm), True, True, False)
        SplashScreenManager.Default.SetWaitFormCaption("Bitte warten - Generator aktualisiseren")
        SplashScreenManager.Default.SetWaitFormDescription("Bitte warten ....")

        ' The shared lists are loaded only when empty and are reused across calls. All four groups
        ' are concatenated into one lookup list for every relation except delivery notes.
        If alHabVertrag.Count = 0 Then LoadAlHab_VermVertrag()
        al_ColumnsInnen.AddRange(alHabVertrag)
        If alRech.Count = 0 Then LoadalRech(True, "")
        al_ColumnsInnen.AddRange(alRech)

        ' Unlike the other lists, the HAB order list is reloaded on every call before it is
        ' copied.
        LoadAlAuftrag("HAB")
        al_ColumnsInnen.AddRange(alAuftrag)

        If alHAB.Count = 0 Then LoadAlHab()
        al_ColumnsInnen.AddRange(alHAB)

        ' Lieferschein
        Dim al_ColumnsLsInnen As New List(Of GeneratorColumn)
        ' Delivery-note columns stay in their own list because their IDs are looked up separately
        ' whenever the relation or GEN_TYP names LIEFERSCHEIN.
        If alLieferschein.Count = 0 Then LoadAlLieferschein()
        al_ColumnsLsInnen.AddRange(alLieferschein)

        ' Each entry is {table name, field name, select}. Each select aliases the stored text as
        ' CONFIG and filters out NULLs, so the converter can read every table the same way.
        Dim alTables As New ArrayList
        alTables.Add(New String() {"ANGEBOT_KOPF", "CONFIG_HOLZ", "SELECT ID, CONFIG_HOLZ CONFIG FROM ANGEBOT_KOPF WHERE CONFIG_HOLZ IS NOT NULL"})
        alTables.Add(New String() {"ANGEBOT_KOPF", "CONFIG_WAREN", "SELECT ID, CONFIG_WAREN CONFIG FROM ANGEBOT_KOPF WHERE CONFIG_WAREN IS NOT NULL"})


        alTables.Add(New String() {"AUFTRAG_KOPF", "CONFIG_HOLZ", "SELECT ID, CONFIG_HOLZ CONFIG FROM AUFTRAG_KOPF WHERE CONFIG_HOLZ IS NOT NULL"})
        alTables.Add(New String() {"AUFTRAG_KOPF_WAREN", "CONFIG_WAREN", "SELECT ID, CONFIG_WAREN CONFIG FROM AUFTRAG_KOPF_WAREN WHERE CONFIG_WAREN IS NOT NULL"})

        alTables.Add(New String() {"RECH_KOPF", "CONFIG_HOLZ", "SELECT ID, CONFIG_HOLZ CONFIG FROM RECH_KOPF WHERE CONFIG_HOLZ IS NOT NULL"})
        alTables.Add(New String() {"RECH_KOPF", "CONFIG_WAREN", "SELECT ID, CONFIG_WAREN CONFIG FROM RECH_KOPF WHERE CONFIG_WAREN IS NOT NULL"})

        alTables.Add(New String() {"BM_KOPF", "CONFIG_HOLZ", "SELECT ID, CONFIG_HOLZ CONFIG FROM BM_KOPF WHERE CONFIG_HOLZ IS NOT NULL"})

        alTables.Add(New String() {"VERTRAG_KOPF", "CONFIG_WAREN", "SELECT ID, CONFIG_WAREN CONFIG FROM VERTRAG_KOPF WHERE CONFIG_WAREN IS NOT NULL"})

        ' MODELS queries also return RELATION, which tells the converter which column list applies
        ' to that row.
        alTables.Add(New String() {"MODELS", "MODEL", "SELECT ID, MODEL CONFIG, RELATION FROM MODELS WHERE  MODEL IS NOT NULL"})
        alTables.Add(New String() {"MODELS", "MODEL_PREVIEWROW", "SELECT ID, MODEL_PREVIEWROW CONFIG, RELATION FROM MODELS WHERE  MODEL_PREVIEWROW IS NOT NULL"})

        alTables.Add(New String() {"VERTRAG_PREIS", "SELEKTION_NG", "SELECT ID, SELEKTION_NG CONFIG FROM VERTRAG_PREIS WHERE  SELEKTION_NG IS NOT NULL"})
        alTables.Add(New String() {"VERTRAG_MENGEN", "SELEKTION_NG", "SELECT ID, SELEKTION_NG CONFIG FROM VERTRAG_MENGEN WHERE  SELEKTION_NG IS NOT NULL"})

        ' Action 2 additionally converts the SUBSET_DEF column of the five discount tables; any
        ' other Action value leaves them untouched.
        If Action = 2 Then
            ' Subset_Table

            alTables.Add(New String() {"RECH_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM RECH_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
            alTables.Add(New String() {"VERTRAG_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM VERTRAG_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
            alTables.Add(New String() {"ANGEBOT_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM ANGEBOT_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})

            alTables.Add(New String() {"MODELS_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM MODELS_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
            alTables.Add(New String() {"T_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM T_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})

        End If

        ' Everything up to Commit runs in one transaction, so a failure in any table rolls back
        ' the changes to all of them.
        BeginTransaction()
        Try
            For i As Integer = 0 To alTables.Count - 1
                Dim Tablename As String = CStr(alTables.Item(i)(0))
                Dim FeldName As String = CStr(alTables.Item(i)(1))
                Dim sqlSEl As String = CStr(alTables.Item(i)(2))
                SplashScreenManager.Default.SetWaitFormDescription("Tabelle .... " & Tablename)
                ' The conversion of each listed table and field is delegated to this call, which
                ' receives both column lists and the Action value.
                DoConvertion_GenIDs_Table(Action, al_ColumnsInnen, al_ColumnsLsInnen, Tablename, FeldName, sqlSEl)
            Next i

            SplashScreenManager.Default.SetWaitFormDescription("Tabelle .... PREVIEWROW_FORMAT")
            ' PREVIEWROW_FORMAT is handled here rather than through alTables, because its values
            ' are placeholder tokens inside free text and not generator configs.
            Dim Table As DataTable = WfpDAL.C_Data.Table("SELECT ID, PREVIEWROW_FORMAT CONFIG, RELATION FROM MODELS WHERE  PREVIEWROW_FORMAT IS NOT NULL")
            For tr As Integer = 0 To Table.Rows.Count - 1
                Dim id As Integer = CInt(Table.Rows(tr).Item("ID"))
                Dim config As String = Table.Rows(tr).Item("CONFIG").ToString()
                Dim relation As String = Table.Rows.Item(tr).Item("RELATION").ToString()

                Dim alIdReplace As New ArrayList ' alt,neu

                ' Tokens look like <<v12>> or <<c12>>: two angle brackets, v or c, then digits.
                Dim paramRegex As New Regex("<<(v|c)\d+>>")
                Dim matches As MatchCollection = paramRegex.Matches(config)
                For mi As Integer = 0 To matches.Count - 1
                    Dim inId As Integer
                    ' Stripping the brackets turns <<v12>> into v12. The first character is the
                    ' token kind, and the rest parses to 12; the leading "0" keeps CInt from
                    ' failing on an empty string.
                    Dim InParam As String = Replace(Replace(matches(mi).Value, ">", ""), "<", "")
                    Dim InTypVon As String = Left(InParam, 1)
                    inId = CInt("0" & InParam.Substring(1))

                    Dim inCol As GeneratorColumn = Nothing
                    'Tabelle, Field, Id > RETURN Generator ID's
                    '  check aL_ColumnsLsInnen und aL_ColumnsInnen ----- relation
                    If Action = 2 Then
                        If relation = "VIEW_LIEFERSCHEIN" Then
                            ' The lookup chooses the delivery-note list when RELATION is
                            ' VIEW_LIEFERSCHEIN and the combined list otherwise, taking the first
                            ' column whose ColId equals the parsed number. Both Action branches
                            ' perform the same lookup.
                            inCol = al_ColumnsLsInnen.Select(Function(l) l).Where(Function(le) inId = le.ColId).FirstOrDefault()
                        Else
                            inCol = al_ColumnsInnen.Select(Function(l) l).Where(Function(le) inId = le.ColId).FirstOrDefault()
                        End If
                    Else
                        If relation = "VIEW_LIEFERSCHEIN" Then
                            inCol = al_ColumnsLsInnen.Select(Function(l) l).Where(Function(le) inId = le.ColId).FirstOrDefault()
                        Else
                            inCol = al_ColumnsInnen.Select(Function(l) l).Where(Function(le) inId = le.ColId).FirstOrDefault()
                        End If
                    End If
                    If Not inCol Is Nothing Then
                        ' Each pair stores {old token, token with the number replaced by the found
                        ' column's ColId}. VB's Replace converts both integers to text, so <<v12>>
                        ' with ColId 12 becomes the pair {<<v12>>, <<v12>>}.
                        alIdReplace.Add(New String() {matches(mi).Value, Replace(matches(mi).Value, inId, inCol.ColId)})
                    End If
                Next mi

                'Replace
                If alIdReplace.Count > 0 Then
                    For iR As Integer = 0 To alIdReplace.Count - 1
                        ' Replacements are applied one after another to the whole text, so every
                        ' occurrence of a token changes, not only the matched position.
                        config = Replace(config, alIdReplace(iR)(0), alIdReplace(iR)(1))
                    Next iR
                    ' Concatenating "0" before the ID yields, for example, ID=015, which SQL
                    ' Server reads as 15. The format text goes in as a parameter, not spliced into
                    ' the SQL.
                    ExecuteSQL("UPDATE MODELS SET PREVIEWROW_FORMAT = @p_format WHERE ID=0" & id,
                        New SqlParameter() {New SqlParameter("@p_format", config)})
                End If
            Next tr
            Table = Nothing

            SplashScreenManager.Default.SetWaitFormDescription("Tabelle .... STRINGS_FELDS_CUST")

            ' Fehler wenn nach gen_typ sortiert?
            ' Spaltenreihenfolge ändern> von hinten nach vorne
            Dim table2 As DataTable = WfpDAL.C_Data.Table("SELECT ID, GEN_TYP, ID_FELD FROM STRINGS_FELDS_CUST WHERE ID_FELD >=1000 " & _
                 " ORDER BY ID_FELD DESC")
            ' Only custom field IDs of 1000 and above are processed, highest first.
            For tr As Integer = 0 To table2.Rows.Count - 1
                Dim idCustFeld As Integer
                ' The "0" prefix turns an empty ID_FELD into 0, and the check below then skips
                ' that row.
                idCustFeld = CInt("0" & table2.Rows(tr).Item("ID_FELD").ToString())
                Dim gen_typ As String = table2.Rows(tr).Item("GEN_TYP").ToString()
                If idCustFeld > 0 Then
                    Dim co As Integer = 0
                    If Action = 2 Then
                        ' Delivery-note rows use the delivery-note list; every other GEN_TYP uses
                        ' the combined list. The found column's ColId is taken, and 0 (the Integer
                        ' default) means no match.
                        If table2.Rows(tr).Item("GEN_TYP") = "LIEFERSCHEIN" Then
                            co = al_ColumnsLsInnen.Select(Function(l) l). _
                                Where(Function(le) idCustFeld = le.ColId).Select(Function(g) g.ColId).FirstOrDefault()
                        Else
                            co = al_ColumnsInnen.Select(Function(l) l). _
                                Where(Function(le) idCustFeld = le.ColId).Select(Function(g) g.ColId).FirstOrDefault()
                        End If
                    Else
                        If table2.Rows(tr).Item("GEN_TYP") = "LIEFERSCHEIN" Then
                            co = al_ColumnsLsInnen.Select(Function(l) l). _
                                Where(Function(le) idCustFeld = le.ColId).Select(Function(g) g.ColId).FirstOrDefault()
                        Else
                            co = al_ColumnsInnen.Select(Function(l) l). _
                                Where(Function(le) idCustFeld = le.ColId).Select(Function(g) g.ColId).FirstOrDefault()
                        End If
                    End If
                    ' A result of 0 means no matching column, so the row is left as it is.
                    If co > 0 Then
                        Try
                            ExecuteSQL("UPDATE STRINGS_FELDS_CUST SET ID_FELD = 0" & co & " WHERE GEN_TYP=@p_gentyp AND ID_FELD = 0" & idCustFeld,
                                New SqlParameter() {New SqlParameter("@p_gentyp", gen_typ)})
                        Catch ex As Exception
                            ' If the UPDATE throws, the row for this GEN_TYP and old ID is deleted
                            ' instead. An exception from the DELETE reaches the outer handlers and
                            ' rolls back the whole transaction.
                            ExecuteSQL("DELETE FROM STRINGS_FELDS_CUST WHERE GEN_TYP=@p_gentyp AND ID_FELD = 0" & idCustFeld,
                                New SqlParameter() {New SqlParameter("@p_gentyp", gen_typ)})
                        End Try
                    End If
                End If
            Next tr
            table2 = Nothing

            ' The conversion is counted as successful once the transaction commits; later DX model
            ' errors do not change the return value.
            Commit()
            Convert_Generator_IDS = True
        Catch ex As OverflowException
            SplashScreenManager.CloseForm(False)
            Rollback()
            ucMssgBox("Fehler(OverflowException) Convert Ids" & vbNewLine & ex.ToString, ucMssgBoxTyp.Criticle)
            Exit Function
        Catch ex As ArithmeticException
            SplashScreenManager.CloseForm(False)
            Rollback()
            ucMssgBox("Fehler(ArithmeticException) Convert Ids" & vbNewLine & ex.ToString, ucMssgBoxTyp.Criticle)
            Exit Function
        Catch ex As Exception
            SplashScreenManager.CloseForm(False)
            Rollback()
            ucMssgBox("Fehler Convert Ids" & vbNewLine & ex.ToString, ucMssgBoxTyp.Criticle)
            Exit Function
        End Try

        ' Devexpres MODELS.DX_MODEL:  
        '  c<ID> oder col<ID> 
        '    - c<ID>_X oder col<ID>_X - für AdressenKat_Felder
        '    - col<ID>_Y für Innen_Felder


        SplashScreenManager.Default.SetWaitFormDescription("Tabelle .... Devexpress Models")

        Dim DX_ModelId As Integer = 0
        ' Cockpit models are excluded. Each remaining model with a layout is processed outside the
        ' transaction, so each update stands on its own.
        Dim table3 As DataTable = WfpDAL.C_Data.Table("SELECT ID, RELATION,NAME FROM MODELS WHERE RELATION <> 'VIEW_COCKPIT' AND " & _
                                            " DX_MODEL IS NOT NULL")
        For tr As Integer = 0 To table3.Rows.Count - 1
            ' A failure in one model is shown to the user and the loop moves on to the next model;
            ' models already updated stay changed.
            Try
                Dim relation As String = table3.Rows.Item(tr).Item("RELATION").ToString()
                DX_ModelId = CInt("0" & table3.Rows.Item(tr).Item("ID").ToString())
                ' The layout is read as raw bytes in a separate query per model, using the same
                ' "0"-prefixed numeric ID form.
                Dim dbByteV As Byte() = VarBinaryValue("SELECT DX_MODEL FROM MODELS WHERE MODELS.ID = 0" & DX_ModelId)
                If Not IsNothing(dbByteV) Then

                    Dim modelStream As New MemoryStream(dbByteV)
                    Dim modelFormatter As New BinaryFormatter()
                    ' The binder limits deserialization to a MemoryStream from mscorlib. Any other
                    ' type in the blob throws, and that model is reported by the Catch below.
                    modelFormatter.Binder = New ModelStreamBinder()

                    ' The stored layout is a serialized MemoryStream that holds XML. Its position
                    ' is reset so XDocument reads from the start.
                    Dim objectGraph As MemoryStream = CType(modelFormatter.Deserialize(modelStream), MemoryStream)
                    objectGraph.Position = 0

                    Dim hasChanged As Boolean = False

                    Dim doc As XDocument = XDocument.Load(objectGraph)
                    ' This collects every element whose name attribute is Tag. An element that has
                    ' attributes but no name attribute makes Attribute return Nothing and throws,
                    ' which sends the model to the error handler.
                    Dim tagList As List(Of XElement) = (From el In doc.Root.Descendants() _
                                                            Where el.HasAttributes AndAlso el.Attribute("name").Value = "Tag" _
                                                            Select el).ToList()
                    For i As Integer = 0 To tagList.Count - 1
                        If Not tagList.Item(i) Is Nothing Then
                            Dim v As String = tagList.Item(i).Value
                            ' Only tags with exactly one underscore, such as col12_1005 or c12_3,
                            ' are converted; any other tag text is ignored.
                            Dim vsplit As String() = Split(v, "_")
                            If vsplit.Count = 2 Then
                                ' For col12_1005, the part after the underscore parses to 1005.
                                ' Removing "col" and then "c" from the first part leaves 12 as
                                ' inColID.
                                Dim inRestSpalte As Integer = CInt("0" & vsplit(1))
                                Dim inColID As Integer = CInt("0" & Replace(Replace(vsplit(0), "col", ""), "c", ""))
                                ' Inner Feld                                          
                                If inRestSpalte >= alAdrKat_FieldCount Then ' inner field
                                    ' Only values at or above alAdrKat_FieldCount are treated as
                                    ' inner fields and looked up in a column list; lower values
                                    ' are address-category fields and keep their number.
                                    Dim col As GeneratorColumn = Nothing

                                    If Action = 2 Then
                                        If relation = "VIEW_LIEFERSCHEIN" Then
                                            col = al_ColumnsLsInnen.Select(Function(l) l).Where(Function(le) inRestSpalte = le.ColId).FirstOrDefault()
                                        Else
                                            col = al_ColumnsInnen.Select(Function(l) l).Where(Function(le) inRestSpalte = le.ColId).FirstOrDefault()
                                        End If
                                    Else
                                        If relation = "VIEW_LIEFERSCHEIN" Then
                                            col = al_ColumnsLsInnen.Select(Function(l) l).Where(Function(le) inRestSpalte = le.ColId).FirstOrDefault()
                                        Else
                                            col = al_ColumnsInnen.Select(Function(l) l).Where(Function(le) inRestSpalte = le.ColId).FirstOrDefault()
                                        End If
                                    End If
                                    If Not col Is Nothing Then
                                        hasChanged = True
                                        ' Only the part after the underscore is rewritten. The col
                                        ' or c prefix and its number are kept, giving for example
                                        ' col12_ followed by the found ColId.
                                        v = vsplit(0) & "_" & col.ColId
                                        tagList.Item(i).Value = v
                                    End If
                                End If
                                ' Umkehren Position in der Spalte - nur für Inner und AdrKat + c<ID>
                                If inRestSpalte > 0 AndAlso Not tagList.Item(i).Parent Is Nothing Then
                                    ' The VisibleIndex element is searched among the Tag element's
                                    ' siblings under the same parent, and only the first match is
                                    ' changed.
                                    Dim le As XElement = (From e In tagList.Item(i).Parent.Elements() _
                                                          Select e _
                                                          Where e.HasAttributes AndAlso e.Attribute("name").Value = "VisibleIndex").FirstOrDefault()
                                    If Not le Is Nothing Then
                                        hasChanged = True
                                        ' The visible position is derived from the number before
                                        ' the underscore, so col12_5 gets VisibleIndex 11; any tag
                                        ' part after the underscore that is 0 or empty leaves the
                                        ' index unchanged.
                                        le.Value = CStr(inColID - 1)
                                    End If
                                End If
                            End If
                        End If
                    Next i
                    ' Models with no rewritten tag or index are not written back.
                    If hasChanged Then
                        Dim memoryStreamSave As New MemoryStream()
                        Dim objectGraphNew As New MemoryStream
                        doc.Save(objectGraphNew)
                        objectGraphNew.Position = 0
                        Dim binaryFormatterSave As New BinaryFormatter()
                        ' The edited XML is wrapped again as a serialized MemoryStream, the same
                        ' shape the binder accepts when reading.
                        binaryFormatterSave.Serialize(memoryStreamSave, objectGraphNew)

                        ' The new blob is bound as a varbinary parameter and written back to the
                        ' same model ID.
                        ExecuteSQL("UPDATE MODELS SET DX_MODEL = @p_value  WHERE ID = 0" & DX_ModelId,
                            New SqlParameter() {ParBindVarBinary("@p_value", memoryStreamSave.ToArray())})
                    End If
                End If
            Catch ex As Exception
                ' The message shows the model's ID, NAME and RELATION so the failing layout can be
                ' found; the loop then continues.
                ucMssgBox("Fehler: Converting MODELS.DX_MODEL: " & vbNewLine & vbNewLine & "ID = " & DX_ModelId & vbNewLine &
                          "NAME = " & table3.Rows.Item(tr).Item("NAME").ToString() & vbNewLine &
                          "RELATION = " & table3.Rows.Item(tr).Item("RELATION").ToString() & vbNewLine & vbNewLine & ex.ToString(), ucMssgBoxTyp.Criticle)
            End Try
        Next tr
        ' Closing the wait form here also covers runs in which some DX models failed.
        SplashScreenManager.CloseForm(False)
    End Function

    ' Gespeicherte Layouts enthalten nur einen MemoryStream
    Private NotInheritable Class ModelStreamBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Deserialization calls this once for each type in the stream; only MemoryStream is
        ''' accepted, and only when its assembly name begins with mscorlib.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(MemoryStream).FullName AndAlso assemblyName IsNot Nothing AndAlso
               assemblyName.StartsWith("mscorlib", StringComparison.Ordinal) Then
                Return GetType(MemoryStream)
            End If
            ' Throwing here stops deserialization of the whole blob, so no partly read layout
            ' reaches the conversion.
            Throw New SerializationException("Unerwarteter Typ im Layout: " & typeName)
        End Function
    End Class

#End Region


End Class
