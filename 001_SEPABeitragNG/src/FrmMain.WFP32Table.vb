Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList.Columns
Imports WfpDAL.C_Data

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Inserts one contribution document per qualifying address for the given type and the year of
    ''' deMonthYear, using a single INSERT ... SELECT. strBeitragNamen is used only as the title of
    ''' the closing message. A string argument, such as the caller's "0" &amp; Tag, converts
    ''' implicitly to Integer, so an empty Tag becomes 0.
    ''' </summary>
    Private Sub InsertBeitragInWFP32Table(ID_Beitragstyp As Integer, strBeitragNamen As String, strZahlart As String)

        Dim StrSQL As String = ""
        Dim strFBGAdress As String = ""
        Dim bolGratisType As Boolean = True
        Dim dblBeitrag As Double = 0

        Try

            ' GetSelectedRows is empty when no BMD row is selected, so index 0 throws and the
            ' catch stores "0". The FBG filter then matches only addresses without an FBG
            ' assignment, because ISNULL turns a missing one into 0.
            strFBGAdress = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")

        Catch ex As Exception

            strFBGAdress = 0

        End Try


        ' The amount is the larger of the computed contribution and MIN_BEITRAG. Each is rounded
        ' to 2 places and, unless the type is BRUTTO, raised by the tax rate. The computed part is
        ' FIXBEITRAG plus area: area up to FLACHE is charged at FLACHENBEIRTRAG and area above it
        ' at WEITERE, and ANGEFANGENE = 1 rounds area up with CEILING. Example: FIX 10, FLACHE 5,
        ' rate 2, WEITERE 1, forest 7.3 with ANGEFANGENE 1 gives 10 + 3*1 + 5*2 = 23, and at 20%
        ' tax 27.60. A MIN_BEITRAG of 30 yields 36.00 instead.
        StrSQL = "insert into WFP32_DOKUMENTE (ID_ADR, ART, LASTUPDATE, ZAHLDATUM, ZAHLBETRAG, DOC_NUMMER, BEMERKUNG, BUCHUNGSJAHR, DOC_DIRECTORY, DOC_FILENAME, DATUM, DATUM_FALLIG, HEKTAR, MWST_PROZENT) " & vbCr &
            " Select ADR.ID, T_BEITRAGTYP.LANG ART,  " & vbCr &
                    "        GETDATE() LASTUPDATE, NULL ZAHLDATUM,  " & vbCrLf &
                                    "                        ( SELECT MAX (BEITRAG) FROM (VALUES " & vbCr &
                    " 		 (ROUND( ROUND((ISNULL(ADR_BEITRAEGE.FIXBEITRAG,0) +  " & vbCr &
                    " 			 ( Case when   ISNULL( ADR_WB.FLAECHE_WALD,0) > ISNULL(ADR_BEITRAEGE.FLACHE,0) " & vbCr &
                    " 				THEN (CASE WHEN (  ISNULL(ADR_BEITRAEGE.ANGEFANGENE,0) = 1 ) " & vbCr &
                    " 						THEN " & vbCr &
                    " 						+ 	(CEILING((ISNULL(ADR_WB.FLAECHE_WALD,0) - ISNULL(ADR_BEITRAEGE.FLACHE,0)))) * ISNULL( ADR_BEITRAEGE.WEITERE,0) " & vbCr &
                    " 						+	(ISNULL( ADR_BEITRAEGE.FLACHE,CEILING(ADR_WB.FLAECHE_WALD)) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) " & vbCr &
                    " 						Else " & vbCr &
                    " 						+ 	(ISNULL( ADR_WB.FLAECHE_WALD,0) - ISNULL(ADR_BEITRAEGE.FLACHE,0)) * ISNULL( ADR_BEITRAEGE.WEITERE,0) " & vbCr &
                    " 						+	(ISNULL( ADR_BEITRAEGE.FLACHE,ADR_WB.FLAECHE_WALD) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) " & vbCr &
                    " 						End " & vbCr &
                    " 						) " & vbCr &
                    " 				Else (Case When (  ISNULL(ADR_BEITRAEGE.ANGEFANGENE,0) = 1 ) " & vbCr &
                    " 						THEN " & vbCr &
                    " 						+	 (CEILING(ISNULL( ADR_WB.FLAECHE_WALD,0)) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) " & vbCr &
                    " 						Else " & vbCr &
                    " 						+	( ISNULL( ADR_WB.FLAECHE_WALD,0) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) " & vbCr &
                    " 						End " & vbCr &
                    " 					 )END) " & vbCr &
                    " 				),2) * CASE WHEN ISNULL(T_BEITRAGTYP.BRUTTO,0) = 1 THEN 1 ELSE ((100 + ISNULL(T_MWST.PROZENT,0))/100.00)END,2)),
                           (round(ISNULL(ADR_BEITRAEGE.MIN_BEITRAG,0) * CASE WHEN ISNULL(T_BEITRAGTYP.BRUTTO,0) = 1 THEN 1 ELSE ((100 + ISNULL(T_MWST.PROZENT,0))/100.00)END,2) )) as value(BEITRAG)) AS SUM_BEITRAG, " & vbCr &
                    " 		 '' As DOC_NUMMER, " & vbCr &
                    " 		 T_BEITRAGTYP.LANG + ' für das Jahr ' + cast(" & deMonthYear.DateTime.Year & " as nvarchar(4)) as BEMERKUNG,  " & vbCr &
                                "             " & deMonthYear.DateTime.Year & " As BUCHUNGSJAHR, NULL DOC_DIRECTORY, NULL DOC_FILENAME, " & vbCr &
                                "             convert(date,'" & deBelegdatum.EditValue.ToString & "',104) As DATUM, convert(date,'" & deFaelligkeit.EditValue.ToString & "',104) as DATUM_FALLIG, ISNULL(ADR_WB.FLAECHE_WALD,0) AS HEKTAR, ISNULL(T_MWST.PROZENT,0) as MWST " & vbCr &
                    " 	From ADR inner Join ADR_BEITRAEGE On ADR.ID = ADR_BEITRAEGE.ID_ADR  " & vbCrLf &
                    "                      inner join ADR_KAT On ADR_KAT.ID_ADR = ADR.ID And ADR_KAT.ID_T_KAT_ADRESS = (Select top 1 ID from T_KAT_ADRESS where IST_WALDBESITZER = 1 And UNZULASSIG = 0 And TYP = 'WALDB')" & vbCrLf &
                    "               		  inner Join T_BEITRAGTYP on T_BEITRAGTYP.ID = ADR_BEITRAEGE.ID_T_BEITRAGTYP And T_BEITRAGTYP.ID = " & ID_Beitragstyp & vbCr &
                    "     left join T_MWST on T_MWST.ID = T_BEITRAGTYP.ID_T_MWST " & vbCr &
                    "         left Join ADR_WB on ADR_WB.ID_ADR = ADR.ID " & vbCr &
                    "                 Left join (Select id_adr, buchungsjahr, art from WFP32_DOKUMENTE) As BereitsVorhanden  " & vbCr &
             "         			On BereitsVorhanden.ID_ADR = ADR.ID And isnull(BereitsVorhanden.BUCHUNGSJAHR,'') = " & deMonthYear.DateTime.Year & " And ISNULL(BereitsVorhanden.ART,'') = T_BEITRAGTYP.LANG  " & vbCr &
                    "    where  " & IIf(bolFBGZuordnungVorhanden, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & strFBGAdress & " AND ", " ") & "  " & vbCrLf &
                     "                    ADR.UNZULASSIG = 0  and BereitsVorhanden.ID_ADR is null and ISNULL(ADR_WB.ID_ADR_WBFBG,0) <> ADR_WB.ID" & vbCrLf &
                     "                   and (CASE WHEN ADR.IST_BANKEINZUG_BEITRAG = 1 then 'BANKEINZUG' WHEN ADR.IST_RECHNUNG_BEITRAG = 1 THEN 'RECHNUNG' ELSE '' end = '" & Replace(strZahlart, "'", "''") & "' OR 'ALLE' = '" & Replace(strZahlart, "'", "''") & "')" & vbCrLf &
                    "                   and isnull(ADR_WB.DATUM_AUSTRITT,convert(date,'31.12.2099',104)) >= convert(date,'31.12." & deMonthYear.DateTime.Year & "',104)  " & vbCrLf &
                    "                    " & strWhereALCFilter


        ' The left join on existing documents with IS NULL skips addresses that already have a
        ' document with this ART and year, so a repeated run adds nothing. Bank collection wins
        ' over invoice when both flags are set, and 'ALLE' matches every address. An empty exit
        ' date counts as 31.12.2099, so an address leaving before 31 December of the year is
        ' skipped. Without an ADR_WB row, ADR_WB.ID is NULL, the <> test is unknown and the
        ' address is excluded. Style 104 reads dd.mm.yyyy, so the date editors' text must have
        ' that form.
        ExecuteSQL(StrSQL)

        ' Shown once the statement has run, whatever number of rows it inserted, including none.
        MsgBox("Der Beitrag wurde in den Belegen erfolgreich hinterlegt.", vbOKOnly + vbInformation, strBeitragNamen)

    End Sub

    ''' <summary>
    ''' Deletes the documents behind the rows selected in gvJournal after a confirmation. Deletion
    ''' is limited to the year of deMonthYear and, when bolFBGZuordnungVorhanden is set, to the FBG
    ''' selected in gvBMD.
    ''' </summary>
    Private Sub DeleteBeitragInWFP32Table(ID_Beitragstyp As Integer)

        Dim StrSQL As String = ""
        Dim al As New ArrayList

        Dim strID As String = ""
        Dim StrArray(0) As String
        Dim strFBGAdress As String = ""

        Try

            ' Same fallback as in the insert: with no BMD selection the filter value becomes "0".
            strFBGAdress = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")

        Catch ex As Exception

            strFBGAdress = 0

        End Try


        ' GetSelectedRows yields row handles. They are collected first so that the confirmation
        ' can show their count and each handle can be resolved to its ID later.
        For Each selection In gvJournal.GetSelectedRows

            al.Add(selection)

        Next

        If al.Count = 0 Then

            MsgBox("Achtung! Es sind keine Beiträge zum Löschen markiert.")

            Exit Sub
        End If

        Dim intMessageboxAnswer As Integer

        intMessageboxAnswer = MsgBox("Wollen Sie die " & al.Count & " markierten gespeicherten Beiträge wirklich löschen?", MsgBoxStyle.YesNo, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " löschen")

        ' Any answer other than Yes leaves the data unchanged.
        If intMessageboxAnswer <> MsgBoxResult.Yes Then


            Exit Sub


        End If

        For intCheckBeitrag As Integer = 0 To al.Count - 1


            ' A document is removed only if its ID matches, it lies in the selected year, its ART
            ' equals some T_BEITRAGTYP.LANG and it passes the FBG filter. Otherwise its DELETE
            ' affects no row.
            strID = gvJournal.GetDataRow(al(intCheckBeitrag)).Item("ID").ToString

            StrArray(UBound(StrArray)) = "delete WFP32_DOKUMENTE from WFP32_DOKUMENTE 
                                inner join T_BEITRAGTYP on T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                                    left join ADR_WB on ADR_WB.ID_ADR =  WFP32_DOKUMENTE.ID_ADR
                            where " & IIf(bolFBGZuordnungVorhanden, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & strFBGAdress & " AND ", " ") & " 
                            WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "' 
                            AND WFP32_DOKUMENTE.ID = " & strID
            ' StrArray always keeps one empty slot at its end for the next statement, so after k
            ' statements UBound is k.
            ReDim Preserve StrArray(UBound(StrArray) + 1)


            ' A batch is sent after 101 statements or at the last row; for example, 250 rows run
            ' as batches of 101, 101 and 48. The empty slot only adds a trailing line break, and
            ' ReDim StrArray(0) starts the next batch.
            If intCheckBeitrag = al.Count - 1 OrElse UBound(StrArray) > 100 Then

                StrSQL = Join(StrArray, vbCrLf)
                ExecuteSQL(StrSQL)
                ReDim StrArray(0)

            End If

        Next

        MsgBox("Der Beitrag wurde erfolgreich gelöscht.")

    End Sub

    ''' <summary>
    ''' Recalculates the unpaid documents among the selected journal rows with the same formula as
    ''' the insert. The document's ART is used to find its contribution type. Rows are chosen by ID,
    ''' year and member conditions only; there is no payment-type, FBG or ALC filter in these
    ''' statements.
    ''' </summary>
    Private Sub RefreshBeitragInWFP32Table()

        Dim StrSQL As String = ""
        Dim al As New ArrayList

        Dim strID As String = ""
        Dim StrArray(0) As String
        Dim strFBGAdress As String = ""

        Try

            strFBGAdress = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")

        Catch ex As Exception

            strFBGAdress = 0

        End Try


        For Each selection In gvJournal.GetSelectedRows

            al.Add(selection)

        Next

        ' With nothing marked, the method stops before asking for confirmation.
        If al.Count = 0 Then

            MsgBox("Um Beiträge neu zu berechnen müssen Sie erst die gewünschten Zeilen markieren." & vbCr & "Info: Es können nur Beiträge aktualisiert werden ohne Zahldatum.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " neu berechnen")

            Exit Sub
        End If

        Dim intMessageboxAnswer As Integer

        intMessageboxAnswer = MsgBox("Wollen Sie die " & al.Count & " markierten gespeicherten Beiträge wirklich neu berechnen?" & vbCr & "Info: Es können nur Beiträge aktualisiert werden ohne Zahldatum.", MsgBoxStyle.YesNo, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " neu berechnen")

        If intMessageboxAnswer <> MsgBoxResult.Yes Then

            Exit Sub

        End If

        For intCheckBeitrag As Integer = 0 To al.Count - 1


            strID = gvJournal.GetDataRow(al(intCheckBeitrag)).Item("ID").ToString

            ' Each ID gets two statements. The first clears amount, remark, area and tax rate of
            ' an unpaid document, and the second fills them again. The reset has none of the
            ' second statement's member conditions, so a document whose address is now unzulässig,
            ' has left before year end or has lost its category keeps these columns NULL. The SQL
            ' comments end at line breaks and Join uses vbCrLf, so a trailing -- comment never
            ' swallows the next statement.
            StrArray(UBound(StrArray)) = " 
                        --Wir machen es ganz einfach:
                        --Wir setzen die selektierten Zeilen zurück, außer sie sind schon bezahlt!
                        UPDATE WFP32_DOKUMENTE 
                            SET LASTUPDATE = GETDATE(),
                                   ZAHLBETRAG = NULL, 
                                    BEMERKUNG = NULL,
                                    HEKTAR = NULL,
                                    MWST_PROZENT = NULL
                        where
                            WFP32_DOKUMENTE.ZAHLDATUM IS NULL
                            AND WFP32_DOKUMENTE.ID = " & strID & "

                        --Und jetzt gibt es die Neuberechnung
                        UPDATE WFP32_DOKUMENTE 
                        SET LASTUPDATE = GETDATE(),  
                        ZAHLBETRAG = ( SELECT MAX (BEITRAG) FROM (VALUES
                 		 (ROUND( ROUND((ISNULL(ADR_BEITRAEGE.FIXBEITRAG,0) +  
                			 ( Case when   ISNULL( ADR_WB.FLAECHE_WALD,0) > ISNULL(ADR_BEITRAEGE.FLACHE,0)
                 				THEN (CASE WHEN (  ISNULL(ADR_BEITRAEGE.ANGEFANGENE,0) = 1 )
                 						THEN 
                 						+ 	(CEILING((ISNULL(ADR_WB.FLAECHE_WALD,0) - ISNULL(ADR_BEITRAEGE.FLACHE,0)))) * ISNULL( ADR_BEITRAEGE.WEITERE,0) 
                 						+	(ISNULL( ADR_BEITRAEGE.FLACHE,CEILING(ADR_WB.FLAECHE_WALD)) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0))
                 						Else 
                 						+ 	(ISNULL( ADR_WB.FLAECHE_WALD,0) - ISNULL(ADR_BEITRAEGE.FLACHE,0)) * ISNULL( ADR_BEITRAEGE.WEITERE,0) 
                 						+	(ISNULL( ADR_BEITRAEGE.FLACHE,ADR_WB.FLAECHE_WALD) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) 
                 						End 
                 						) 
                				Else (Case When (  ISNULL(ADR_BEITRAEGE.ANGEFANGENE,0) = 1 ) 
                 						THEN 
                 						+	 (CEILING(ISNULL( ADR_WB.FLAECHE_WALD,0)) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) 
                 						Else 
                 						+	( ISNULL( ADR_WB.FLAECHE_WALD,0) * ISNULL( ADR_BEITRAEGE.FLACHENBEIRTRAG,0)) 
                 						End 
                 					 )END) 
                 				),2) * CASE WHEN ISNULL(T_BEITRAGTYP.BRUTTO,0) = 1 THEN 1 ELSE ((100 + ISNULL(T_MWST.PROZENT,0))/100.00)END,2)),
                           (round(ISNULL(ADR_BEITRAEGE.MIN_BEITRAG,0) * CASE WHEN ISNULL(T_BEITRAGTYP.BRUTTO,0) = 1 THEN 1 ELSE ((100 + ISNULL(T_MWST.PROZENT,0))/100.00)END,2) )) as value(BEITRAG)),
                 		 BEMERKUNG = T_BEITRAGTYP.LANG + ' für das Jahr ' + cast(" & deMonthYear.DateTime.Year & " as nvarchar(4)),  
                         HEKTAR = ISNULL(ADR_WB.FLAECHE_WALD,0), 
                         MWST_PROZENT = ISNULL(T_MWST.PROZENT,0) 
                 	From WFP32_DOKUMENTE 
                      inner join  ADR on WFP32_DOKUMENTE.ID_ADR = ADR.ID
                      inner Join ADR_BEITRAEGE On ADR.ID = ADR_BEITRAEGE.ID_ADR  
                      inner join ADR_KAT On ADR_KAT.ID_ADR = ADR.ID And ADR_KAT.ID_T_KAT_ADRESS = (Select top 1 ID from T_KAT_ADRESS where IST_WALDBESITZER = 1 And UNZULASSIG = 0 And TYP = 'WALDB')
               		  inner Join T_BEITRAGTYP on T_BEITRAGTYP.ID = ADR_BEITRAEGE.ID_T_BEITRAGTYP And T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                        left join T_MWST on T_MWST.ID = T_BEITRAGTYP.ID_T_MWST 
                         left Join ADR_WB on ADR_WB.ID_ADR = ADR.ID 
                   where
                   WFP32_DOKUMENTE.ZAHLDATUM IS NULL --keine bezahlten Rechnungen   
                    AND T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART --in der Beitragsart
                   AND ADR.UNZULASSIG = 0 and ISNULL(ADR_WB.ID_ADR_WBFBG,0) <> ADR_WB.ID --Wenn WB = FBG dann nicht berechnen
                   AND isnull(ADR_WB.DATUM_AUSTRITT,convert(date,'31.12.2099',104)) >= convert(date,'31.12." & deMonthYear.DateTime.Year & "',104) --nicht ausgetreten  
                   AND WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "' --In diesem Jahr
                   AND WFP32_DOKUMENTE.ID = " & strID & "  --die selektierte ID"
            ReDim Preserve StrArray(UBound(StrArray) + 1)

            ' Batching works as in the delete, but each slot holds two UPDATEs, so one batch
            ' carries up to 202 statements.
            If intCheckBeitrag = al.Count - 1 OrElse UBound(StrArray) > 100 Then

                StrSQL = Join(StrArray, vbCrLf)

                ExecuteSQL(StrSQL)

                ReDim StrArray(0)

            End If

        Next

        MsgBox("Der Beitrag wurde erfolgreich neu berechnet.", vbOKOnly)

    End Sub

    ''' <summary>
    ''' Clears ZAHLDATUM on the selected documents of the chosen year, with the same ART and FBG
    ''' conditions as the delete. Cleared documents can then be recalculated by
    ''' RefreshBeitragInWFP32Table, which only touches rows whose ZAHLDATUM is NULL.
    ''' </summary>
    Private Sub RemoveBezahltInWFP32Table()

        Dim StrSQL As String = ""
        Dim al As New ArrayList

        Dim strID As String = ""
        Dim StrArray(0) As String
        Dim strFBGAdress As String = ""

        Try

            ' As in the other methods, no BMD selection leads to the filter value "0".
            strFBGAdress = gvBMD.GetRowCellValue(gvBMD.GetSelectedRows(0), "ID")

        Catch ex As Exception

            strFBGAdress = 0

        End Try


        For Each selection In gvJournal.GetSelectedRows

            al.Add(selection)

        Next

        If al.Count = 0 Then

            MsgBox("Um das Zahldatum zurückzusetzen müssen Sie erst die gewünschten Zeilen markiren.", MsgBoxStyle.Critical, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " Zahldatum zurücksetzen")

            Exit Sub
        End If

        Dim intMessageboxAnswer As Integer

        intMessageboxAnswer = MsgBox("Wollen Sie von " & al.Count & " markierte Beiträge das Zahldatum zurücksetzen?", MsgBoxStyle.YesNo, "Markierte Beiträge für Jahr " & deMonthYear.DateTime.Year & " Zahldatum zurücksetzen?")

        If intMessageboxAnswer <> MsgBoxResult.Yes Then

            Exit Sub

        End If

        For intCheckBeitrag As Integer = 0 To al.Count - 1


            strID = gvJournal.GetDataRow(al(intCheckBeitrag)).Item("ID").ToString

            ' Only ZAHLDATUM changes; the amount and the other columns keep their stored values
            ' until a recalculation.
            StrArray(UBound(StrArray)) = "update WFP32_DOKUMENTE  SET ZAHLDATUM = NULL from WFP32_DOKUMENTE 
                                inner join T_BEITRAGTYP on T_BEITRAGTYP.LANG = WFP32_DOKUMENTE.ART
                                    left join ADR_WB on ADR_WB.ID_ADR =  WFP32_DOKUMENTE.ID_ADR
                            where " & IIf(bolFBGZuordnungVorhanden, " ISNULL(ADR_WB.ID_ADR_WBFBG,0) =  " & strFBGAdress & " AND ", " ") & " 
                            WFP32_DOKUMENTE.BUCHUNGSJAHR = '" & deMonthYear.DateTime.Year & "' 
                            AND WFP32_DOKUMENTE.ID = " & strID
            ReDim Preserve StrArray(UBound(StrArray) + 1)

            ' Same batching as in the delete: one batch holds up to 101 statements, and the array
            ' is reset after each one is sent.
            If intCheckBeitrag = al.Count - 1 OrElse UBound(StrArray) > 100 Then

                StrSQL = Join(StrArray, vbCrLf)
                ExecuteSQL(StrSQL)
                ReDim StrArray(0)

            End If

        Next

        ' This message appears after all batches have run, even when some IDs matched no row.
        MsgBox("Das Zahldatum wurde erfolgreich zurückgesetzt.")

    End Sub

End Class
