' Rewrites stored column IDs inside the SUBSET_DEF configuration strings of five Abschlag tables,
' replacing each old ID with the ColId of the matching GeneratorColumn.
' Convert_Generator_IDS_Abschlag gathers the shared cached GeneratorColumn lists into one general
' list and one Lieferschein list. It then passes each table's select statement to
' DoConvertion_GenIDs_Table, which parses every CONFIG value, swaps matched IDs and writes changed
' rows back with an UPDATE. All updates run inside one WfpDAL transaction that is committed only
' after every table succeeds, while a DevExpress wait form shows which table is being processed.
Imports DevExpress.XtraEditors

Partial Public Class C_Gen
    ''' <summary>
    ''' Shared caches of GeneratorColumn entries kept between calls. Except alAuftrag, each list is
    ''' loaded here only when its Count is 0, so a populated list is reused as it is.
    ''' </summary>
    Protected Shared alHAB As List(Of GeneratorColumn),
                     alRech As List(Of GeneratorColumn),
                     alAuftrag As List(Of GeneratorColumn),
                     alHabVertrag As List(Of GeneratorColumn),
                     alLieferschein As List(Of GeneratorColumn)

    ''' <summary>
    ''' Returns True only when all five tables were converted and the transaction committed. On any
    ''' exception inside the loop it rolls back, closes the wait form, shows the error text and
    ''' returns False.
    ''' </summary>
    Public Shared Function Convert_Generator_IDS_Abschlag(parentForm As Form) As Boolean
        Convert_Generator_IDS_Abschlag = False
        Dim alAllIds As New List(Of GeneratorColumn)
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(parentForm, GetType(MidetorControlFrm.WaitForm), True, True, False)
        DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormCaption("Bitte warten - Generator aktualisiseren")
        DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Bitte warten ....")
        ' The order of the AddRange calls matters: lookups use FirstOrDefault, so if two lists
        ' hold entries with the same original ID, the earlier list (HabVertrag, then Rech,
        ' Auftrag, HAB) supplies the new ColId.
        If (alHabVertrag.Count = 0) Then _
            LoadAlHab_VermVertrag()
        alAllIds.AddRange(alHabVertrag)

        If (alRech.Count = 0) Then _
            LoadalRech(True, "")
        alAllIds.AddRange(alRech)

        ' Unlike the other lists, alAuftrag is reloaded with "HAB" on every call.
        LoadAlAuftrag("HAB")
        alAllIds.AddRange(alAuftrag)

        If (alHAB.Count = 0) Then _
            LoadAlHab()
        alAllIds.AddRange(alHAB)

        ' Lieferschein columns are kept apart because the conversion searches them only for rows
        ' whose relation is a Lieferschein selection or view.
        Dim alAllLogIds As New List(Of GeneratorColumn)
        If (alLieferschein.Count = 0) Then _
            LoadAlLieferschein()
        alAllLogIds.AddRange(alLieferschein)



        ' Each entry is {table, column to update, select}. The select aliases SUBSET_DEF as CONFIG
        ' because DoConvertion_GenIDs_Table reads the ID and CONFIG columns by those names.
        Dim aSubsetTabs As New ArrayList
        aSubsetTabs.Add({"RECH_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM RECH_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
        aSubsetTabs.Add({"VERTRAG_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM VERTRAG_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
        aSubsetTabs.Add({"ANGEBOT_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM ANGEBOT_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
        aSubsetTabs.Add({"MODELS_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM MODELS_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})
        aSubsetTabs.Add({"T_ABSCHLAG", "SUBSET_DEF", "SELECT ID, SUBSET_DEF CONFIG FROM T_ABSCHLAG WHERE SUBSET_DEF IS NOT NULL"})

        ' One transaction spans all five tables, so a failure in any of them undoes the UPDATEs
        ' already written to earlier ones.
        WfpDAL.C_Data.BeginTransaction()

        Try
            For j As Integer = 0 To aSubsetTabs.Count - 1
                Dim strTable As String = aSubsetTabs(j)(0)
                Dim strColumn As String = aSubsetTabs(j)(1)
                Dim strSQL As String = aSubsetTabs(j)(2)
                ' Only the description changes per table, so the wait form shows which table is in
                ' progress.
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Tabelle .... " + strTable)
                ' Action 0 makes the lookup match on OriginalColumnId rather than OrigColId2.
                DoConvertion_GenIDs_Table(0, alAllIds, alAllLogIds, strTable, strColumn, strSQL)
            Next

            ' Commit runs only after every table returned without an exception, and the result
            ' flag is set only after it.
            WfpDAL.C_Data.Commit()
            Convert_Generator_IDS_Abschlag = True
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)

        Catch eox As OverflowException
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            WfpDAL.C_Data.Rollback()
            MelriTo.C_MssgBox.ucMssgBox("Fehler(OverflowException) Convert Ids Abschlag" &
                                vbCrLf & eox.ToString, MelriTo.ucMssgBoxTyp.Information, "", "")
        Catch eax As ArithmeticException
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            WfpDAL.C_Data.Rollback()
            MelriTo.C_MssgBox.ucMssgBox("Fehler(ArithmeticException) Convert Ids Abschlag" &
                                vbCrLf & eax.ToString, MelriTo.ucMssgBoxTyp.Information, "", "")
        Catch ex As Exception
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            WfpDAL.C_Data.Rollback()
            MelriTo.C_MssgBox.ucMssgBox("Fehler Convert Ids Abschlag" & vbCrLf & ex.ToString, MelriTo.ucMssgBoxTyp.Information, "", "")
        End Try

    End Function

    ''' <summary>
    ''' For each row returned by strSQL, rewrites the IDs held in its CONFIG text and issues an
    ''' UPDATE on strTable.strColumn only if at least one ID was replaced. Action 2 matches against
    ''' OrigColId2, and any other value matches against OriginalColumnId.
    ''' </summary>
    Private Shared Sub DoConvertion_GenIDs_Table(Action As Integer, listIds As List(Of GeneratorColumn),
                                                 listLogistikIds As List(Of GeneratorColumn), strTable As String, strColumn As String, strSQL As String)
        Dim tbDef As DataTable, strNewConfig As String, strRelationTable As String = ""

        tbDef = WfpDAL.C_Data.Table(strSQL)
        For r As Integer = 0 To tbDef.Rows.Count - 1
            Dim hasChanged As Boolean = False
            ' CInt throws on a NULL or out-of-range ID, which ends the whole conversion through
            ' the caller's handlers.
            Dim Id As Integer = CInt(tbDef.Rows(r)("ID"))
            Dim strConfig As String = tbDef.Rows(r)("CONFIG").ToString
            strRelationTable = ""
            ' RELATION is read only for MODELS rows. For every other table strRelationTable stays
            ' empty, so the Lieferschein list is never chosen for them.
            If (strTable = "MODELS") Then
                strRelationTable = tbDef.Rows(r)("RELATION").ToString
            End If
            Dim tmpSkip As Boolean = True
            ' tmpSkip True does not skip the row; it selects the column-definition format below.
            ' It is True when the relation starts with "SEL_" or the table is one of the listed
            ' price, quantity or Abschlag tables, so all five tables from
            ' Convert_Generator_IDS_Abschlag take that path.
            If Not strRelationTable.StartsWith("SEL_") AndAlso
                    strTable <> "VERTRAG_PREIS" AndAlso
                    strTable <> "VERTRAG_MENGEN" AndAlso
                    strTable <> "RECH_ABSCHLAG" AndAlso
                    strTable <> "VERTRAG_ABSCHLAG" AndAlso
                    strTable <> "ANGEBOT_ABSCHLAG" AndAlso
                    strTable <> "MODELS_ABSCHLAG" AndAlso
                    strTable <> "T_ABSCHLAG" Then
                tmpSkip = False
            End If
            If (tmpSkip) Then
                ' In this format CONFIG is a ';'-separated list of column definitions. Each
                ' definition has '|'-separated fields, and its first field is the one replaced
                ' when a match is found.
                Dim strColDefs() As String = Split(strConfig, ";")
                ' searchOrigTabelId is declared once outside the loop and passed to C_Sel.ReCode
                ' for each definition. A lookup follows only when its value is above 0 after that
                ' call.
                Dim searchOrigTabelId As Integer = 0
                Dim actColIdx As Integer = 0
                Dim actColName As String = ""

                For sc As Integer = 0 To UBound(strColDefs)
                    C_Sel.ReCode(strColDefs(sc), searchOrigTabelId, actColIdx, actColName)
                    If searchOrigTabelId > 0 Then
                        Dim tmpOrigColumn As GeneratorColumn = Nothing

                        If (Action = 2) Then
                            If (strRelationTable = "SEL_LIEFERSCHEIN") Then
                                tmpOrigColumn = listLogistikIds.Select(Function(l) As GeneratorColumn
                                                                           Return l
                                                                       End Function).Where(Function(x As GeneratorColumn)
                                                                                               Return x.OrigColId2 = searchOrigTabelId
                                                                                           End Function).FirstOrDefault
                            Else
                                tmpOrigColumn = listIds.Select(Function(l) As GeneratorColumn
                                                                   Return l
                                                               End Function).Where(Function(x As GeneratorColumn)
                                                                                       Return x.OrigColId2 = searchOrigTabelId
                                                                                   End Function).FirstOrDefault
                            End If
                        Else
                            If (strRelationTable = "SEL_LIEFERSCHEIN") Then
                                tmpOrigColumn = listLogistikIds.Select(Function(l) As GeneratorColumn
                                                                           Return l
                                                                       End Function).Where(Function(x As GeneratorColumn)
                                                                                               Return x.OriginalColumnId = searchOrigTabelId
                                                                                           End Function).FirstOrDefault
                            Else
                                tmpOrigColumn = listIds.Select(Function(l) As GeneratorColumn
                                                                   Return l
                                                               End Function).Where(Function(x As GeneratorColumn)
                                                                                       Return x.OriginalColumnId = searchOrigTabelId
                                                                                   End Function).FirstOrDefault
                            End If
                        End If
                        ' With no match the definition stays as it is. For example, "17|A|B" with
                        ' a match whose ColId is 42 becomes "42|A|B".
                        If (tmpOrigColumn IsNot Nothing) Then
                            Dim tmpStrDef() As String
                            tmpStrDef = Split(strColDefs(sc), "|")
                            If (tmpStrDef.Count > 0) Then
                                tmpStrDef(0) = tmpOrigColumn.ColId
                                hasChanged = True
                                strColDefs(sc) = Join(tmpStrDef, "|")
                            End If
                        End If
                    End If
                Next

                ' hasChanged covers the whole row, so the row is written once, after all its
                ' definitions have been processed.
                If (hasChanged) Then
                    strNewConfig = Join(strColDefs, ";")

                    ' Single quotes in the new text are doubled to keep the SQL literal intact.
                    ' The ID is appended after "ID=0", so Id 15 gives "WHERE ID=015", which a
                    ' numeric comparison treats as 15.
                    Dim strSQL_N As String = "UPDATE " & strTable & " SET " & strColumn & " = '" & Replace(strNewConfig, "'", "''") & "' WHERE ID=0" & Id
                    WfpDAL.C_Data.ExecuteSQL(strSQL_N)
                End If
            Else
                ' Other format: '|'-separated groups of ';'-separated numeric IDs. Each positive
                ' ID is replaced in place by the matching ColId.
                Dim strRela() As String = Split(strConfig, "|")
                For su As Integer = 0 To strRela.Count - 1
                    Dim tmpL() As String = Split(strRela(su), ";")
                    For n As Integer = 0 To tmpL.Count - 1
                        ' Blank, non-numeric and non-positive tokens are kept unchanged; for
                        ' example, in "12;abc;0" only 12 is looked up.
                        If Trim(tmpL(n)) <> "" AndAlso IsNumeric(tmpL(n)) AndAlso CDbl(tmpL(n)) > 0 Then
                            ' The leading "0" does not change a positive integer ("12" becomes
                            ' "012", which is 12). A token beyond the Int32 range, such as
                            ' "3000000000", passes the check above but makes CInt throw
                            ' OverflowException, which the caller turns into a rollback.
                            Dim searchOrigTabelId As Integer = CInt("0" & tmpL(n))
                            Dim tmpOrigCol As GeneratorColumn = Nothing
                            If (Action = 2) Then
                                ' strRelationTable can be non-empty only for MODELS rows, so the
                                ' Lieferschein list applies here only when a MODELS row has the
                                ' relation VIEW_LIEFERSCHEIN.
                                If (strRelationTable = "VIEW_LIEFERSCHEIN") Then
                                    tmpOrigCol = listLogistikIds.Select(Function(l) As GeneratorColumn
                                                                            Return l
                                                                        End Function).Where(Function(x As GeneratorColumn)
                                                                                                Return x.OrigColId2 = searchOrigTabelId
                                                                                            End Function).FirstOrDefault
                                Else
                                    tmpOrigCol = listIds.Select(Function(l) As GeneratorColumn
                                                                    Return l
                                                                End Function).Where(Function(x As GeneratorColumn)
                                                                                        Return x.OrigColId2 = searchOrigTabelId
                                                                                    End Function).FirstOrDefault
                                End If
                            Else
                                If (strRelationTable = "VIEW_LIEFERSCHEIN") Then
                                    tmpOrigCol = listLogistikIds.Select(Function(l) As GeneratorColumn
                                                                            Return l
                                                                        End Function).Where(Function(x As GeneratorColumn)
                                                                                                Return x.OriginalColumnId = searchOrigTabelId
                                                                                            End Function).FirstOrDefault
                                Else
                                    tmpOrigCol = listIds.Select(Function(l) As GeneratorColumn
                                                                    Return l
                                                                End Function).Where(Function(x As GeneratorColumn)
                                                                                        Return x.OriginalColumnId = searchOrigTabelId
                                                                                    End Function).FirstOrDefault
                                End If
                            End If
                            If (tmpOrigCol IsNot Nothing) Then
                                hasChanged = True
                                tmpL(n) = tmpOrigCol.ColId
                            End If
                        End If
                    Next
                    ' hasChanged is per row, so once one group has changed, every later group is
                    ' rejoined too. Rejoining with ';' reproduces an unchanged group exactly, so
                    ' that has no effect on its text.
                    If (hasChanged) Then
                        strRela(su) = Join(tmpL, ";")
                    End If
                Next
                If (hasChanged) Then
                    strNewConfig = Join(strRela, "|")

                    ' This UPDATE uses the same quoting and "ID=0" prefix as the other one. When
                    ' called from Convert_Generator_IDS_Abschlag, it runs while that method's
                    ' transaction is still open.
                    Dim strSQL_N As String = "UPDATE " & strTable & " SET " & strColumn & " = '" & Replace(strNewConfig, "'", "''") & "' WHERE ID=0" & Id
                    WfpDAL.C_Data.ExecuteSQL(strSQL_N)

                End If
            End If
        Next

    End Sub

    Private Sub aaa()

    End Sub


End Class
