' Exports the grid's selected bank-collection journal rows as a SEPA pain.008.001.02 direct-debit
' XML file, then optionally stamps a payment date on those rows in the database and shows a
' protocol report preview. A first pass over the filtered rows checks IBAN lengths into the log,
' totals the control sum, and picks the message ID, creditor data and earliest due date. A second
' pass builds one transaction block per row, or one per run of adjacent rows with the same NUMMER
' when the merge option is -1. The header is assembled after the transaction text so that it can
' carry the counts and sums from both passes. IBAN errors are logged but do not stop the file from
' being written.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Ribbon.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports CalbeTra.C_Global
Imports MelriTo.C_Optionen
Imports MelriTo

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Writes to strSEPAPathFile and works only on the rows currently selected in gvJournal; the
    ''' creditor's data comes from the form's text boxes, not from the rows.
    ''' </summary>
    Private Sub ExportBeitragSEPA(strSEPAPathFile As String)
        Dim strIBANTo As String = ""
        Dim strBICTo As String = ""
        Dim strNameVon As String = ""
        Dim strNameAn As String = ""
        Dim strVerwendungszweck As String = ""
        Dim strNachricht As String = ""
        Dim strFile As String = ""
        Dim strHeader As String = ""
        Dim strFooter As String = ""
        ' An option value of -1 turns on both the fixed default purpose text and the merging of
        ' adjacent rows with the same NUMMER. Any other value keeps each row's BEMERKUNG and
        ' writes one block per row.
        Dim TAG_AltGebuehrenZusammenfassen As Integer = C_Optionen.GetNumber("SEPA_GEBUEHREN_ZUSAMMENFASSEN")
        Dim dblSumBetrag As Double = 0
        Dim dblBetrag As Double = 0
        Dim intCountTxs As Integer = 0
        Dim strBuchungsNr As String = ""
        Dim bolEndeBemerkung As Boolean = False
        Dim intCountPmtInf As Integer = 0

        Dim strBankverbindung As String = ""
        Dim dlbKontrollSumme As Double = 0
        Dim intRow As Integer = 0
        Dim bolFehler As Boolean = False
        Dim intCountFehler As Long = 0
        Dim strFeedback As String = ""
        Dim strBIC As String = ""

        Dim bolEndOfName As Boolean = False
        Dim strMessageID As String = ""
        Dim strMessageID1 As String = ""
        Dim datFaellig As Date
        Dim bolAggregationActive As Boolean = False
        Dim strSumSQL As String = ""
        Dim COLclm As New ArrayList


        ' COLclm holds grid row handles in GetSelectedRows order. Every later pass, including the
        ' database update, iterates this list, so selected rows with another ZAHLART are never
        ' exported or updated.
        For Each rowHandle As Integer In gvJournal.GetSelectedRows
            'Filter
            If gvJournal.GetDataRow(rowHandle).Item("ZAHLART").ToString = "BANKEINZUG" Then
                COLclm.Add(rowHandle)
            End If
        Next

        '20.11.2024 leeren sepafiles ausschließen 
        If COLclm.Count = 0 Then
            ' With no bank-collection row selected, the method returns before any file is opened,
            ' so an existing file is left untouched.
            C_MssgBox.Meldung("FE-GL-01",,,)
            Exit Sub
        End If

        ' First pass: collects totals, IDs, the due date and IBAN errors without writing anything.
        For intRow = 0 To COLclm.Count - 1
            dblBetrag = CDbl(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("ZAHLBETRAG"))
            ' Each amount and the running total are rounded to cents at every step, matching the
            ' per-block rounding of the second pass. For example, three amounts of 0.333 give 0.33
            ' each and a total of 0.99, not the 1.00 that rounding the raw sum would give.
            dlbKontrollSumme = Math.Round(dlbKontrollSumme, 2) + Math.Round(dblBetrag, 2)
            intCountTxs = intCountTxs + 1
            If intRow = 0 Then
                ' The message ID is the first row's NUMMER followed by the last row's NUMMER,
                ' because strMessageID1 is overwritten by every later row. Rows 100, 101 and 105
                ' give "100105"; a single row gives just "100".
                strMessageID = CStr(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER"))
            Else
                strMessageID1 = CStr(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER"))
            End If

            If intRow = 0 Then
                datFaellig = CDate(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("FAELLIG"))

            End If
            ' Keeps the earliest FAELLIG of all rows. That one date becomes the collection date
            ' for the whole batch.
            If datFaellig > gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("FAELLIG") Then
                datFaellig = CDate(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("FAELLIG"))

            End If

            ' The creditor's IBAN, BIC, name (cut to 70 characters) and creditor ID are read once,
            ' on the first row.
            If intCountTxs <= 1 Then
                strIBANTo = txtIBAN.Text.Replace(" ", "")
                strBIC = txtBIC.Text.Replace(" ", "")
                strNameVon = Microsoft.VisualBasic.Left(txtMandant.Text, 70)

                strBankverbindung = txtGlaubID.Text
            End If
            ' Only DE (22), AT (20) and CH (21) IBANs are length-checked after spaces are removed,
            ' and an empty IBAN also counts as an error. Other country prefixes pass unchecked.
            ' "DE12 3456" becomes length 8 and is logged. Failing rows are still written to the
            ' file below.
            If (gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", "").Length <> 22 And Microsoft.VisualBasic.Left(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", ""), 2) = "DE") Or (gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", "").Length <> 20 And Microsoft.VisualBasic.Left(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", ""), 2) = "AT") Or (gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", "").Length <> 21 And Microsoft.VisualBasic.Left(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", ""), 2) = "CH") Or gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", "").Length = 0 Then
                ' ZH Bankeinzug  
                WriteLog(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER").ToString & " " & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NAME").ToString & " " & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("VORNAME").ToString & " IBAN hat nicht die erforderliche Länge. " & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", ""))
                intCountFehler = intCountFehler + 1
                bolFehler = True
            End If


        Next

        If bolFehler Then

            ' The summary compares the failing rows with all filtered rows, not with the number of
            ' written blocks.
            WriteLog("Es sind " & intCountFehler & " Fehler von gesamt " & intCountTxs & " Buchungen aufgetreten. Kontrollsumme: EUR " & Math.Round(dlbKontrollSumme, 2))
        End If

        ' Second pass: builds the transaction XML. Merging can advance intRow inside the body, and
        ' the For loop continues from that changed value, so merged rows are not visited again.
        For intRow = 0 To COLclm.Count - 1
            strNachricht = ""
            dblBetrag = Math.Round(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("ZAHLBETRAG"), 2)
            ' Purpose text precedence: the form's text box if it is filled, otherwise "Beiträge"
            ' when merging, otherwise the row's BEMERKUNG.
            If txtVerwendungszweck.Text = "" Then
                If TAG_AltGebuehrenZusammenfassen = -1 Then
                    strVerwendungszweck = "Beiträge"
                Else
                    strVerwendungszweck = gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("BEMERKUNG").ToString
                End If
            Else
                strVerwendungszweck = txtVerwendungszweck.Text
            End If

            ' ersetzen von %---% 
            ' ersetzen von %---% 
            Dim ErsetzungGestartet As Boolean = False
            Dim ersetzunsBegriff As String = ""
            Dim ersetzungStr As String = strVerwendungszweck
            ' Text between a pair of % signs is taken as a column name of the current row, and
            ' %NAME% is replaced with that column's value. "Mitglied %NUMMER%" with NUMMER 4711
            ' becomes "Mitglied 4711". The scan reads the original text while the replacements go
            ' into ersetzungStr. An unpaired trailing % leaves the rest of the text unchanged.
            If Strings.InStr(strVerwendungszweck, "%") > 0 Then
                For Strgrou As Int16 = 0 To Len(strVerwendungszweck) - 1
                    If strVerwendungszweck.Chars(Strgrou) = "%" Then
                        If ErsetzungGestartet = False Then
                            ErsetzungGestartet = True
                            ersetzunsBegriff = ""
                        Else
                            ErsetzungGestartet = False
                            Try
                                ' An unknown column name throws, and the exception is swallowed,
                                ' so the %...% text stays in the output unchanged.
                                ersetzungStr = Replace(ersetzungStr, "%" & ersetzunsBegriff & "%", gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))(ersetzunsBegriff).ToString)
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    ' Characters are collected only while inside an open % pair; the % signs
                    ' themselves are never part of the name.
                    If ErsetzungGestartet = True And strVerwendungszweck.Chars(Strgrou) <> "%" Then
                        ersetzunsBegriff = ersetzunsBegriff & strVerwendungszweck.Chars(Strgrou)
                    End If
                Next
            End If
            ' WPF Verwendungszweck 
            strVerwendungszweck = ReplaceUmlaute(ersetzungStr) & "  MandatNr.: " & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER").ToString
            ' The mandate suffix is appended before the cut to 140 characters, so a long purpose
            ' text can lose part or all of the suffix.
            strVerwendungszweck = Microsoft.VisualBasic.Left(strVerwendungszweck, 140)

            ' The debtor name comes from KONTOINHABER and is cut to 70 characters. & is then
            ' replaced by a space before the later XML escaping.
            strNameAn = gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("KONTOINHABER").ToString
            strNameAn = Microsoft.VisualBasic.Left(strNameAn, 70)
            ' Neu
            strNameAn = strNameAn.Replace("&", " ")
            strVerwendungszweck = strVerwendungszweck & strNachricht

            strVerwendungszweck = Microsoft.VisualBasic.Left(strVerwendungszweck, 140)
            ' Neu
            If TAG_AltGebuehrenZusammenfassen = -1 Then
                ' Only adjacent rows are merged, in selection order. A(10), A(5), B(7), A(3) gives
                ' the blocks A 15, B 7 and A 3. The purpose text and debtor name come from the
                ' first row of a run. EndToEndId, MndtId, BIC and IBAN come from the last row of
                ' the run, because intRow has moved on by then.
                bolAggregationActive = True

                While bolAggregationActive
                    If intRow < COLclm.Count - 1 Then

                        If gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER").ToString = gvJournal.GetDataRow(CInt(COLclm.Item(intRow + 1)))("NUMMER").ToString Then
                            intRow = intRow + 1
                            dblBetrag = dblBetrag + Math.Round(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("ZAHLBETRAG"), 2)
                        Else
                            bolAggregationActive = False
                        End If
                    Else
                        bolAggregationActive = False
                    End If
                End While
            End If

            ' One DrctDbtTxInf block per written transaction, appended to strFile. The header and
            ' footer are added around it only when writing.
            strFile = strFile & "         <DrctDbtTxInf>" & vbCrLf
            strFile = strFile & "                           <PmtId>" & vbCrLf
            strFile = strFile & "                                <EndToEndId>" & Microsoft.VisualBasic.Left(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER").ToString, 35) & "</EndToEndId>" & vbCrLf
            strFile = strFile & "                            </PmtId>" & vbCrLf
            ' The rounded Double is converted to a string in the current culture, and any comma is
            ' replaced with the dot XML needs. 12.5 under a comma-decimal culture becomes "12,5"
            ' and then "12.5"; no trailing zero is added.
            strFile = strFile & "                            <InstdAmt Ccy=""EUR"">" & Replace(Math.Round(dblBetrag, 2), ",", ".") & "</InstdAmt>" & vbCrLf
            strFile = strFile & "                            <DrctDbtTx>" & vbCrLf
            strFile = strFile & "                                <MndtRltdInf>" & vbCrLf
            strFile = strFile & "                                    <MndtId>" & Microsoft.VisualBasic.Left(gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("NUMMER").ToString, 35) & "</MndtId>" & vbCrLf
            ' The mandate signature date is always the export date, not a stored value.
            strFile = strFile & "                                    <DtOfSgntr>" & Date.Now.ToString("yyyy-MM-dd") & "</DtOfSgntr>" & vbCrLf
            strFile = strFile & "                                </MndtRltdInf>" & vbCrLf
            strFile = strFile & "                                <CdtrSchmeId>" & vbCrLf
            strFile = strFile & "                                    <Id>" & vbCrLf
            strFile = strFile & "                                        <PrvtId>" & vbCrLf
            strFile = strFile & "                                            <Othr>" & vbCrLf
            ' Every transaction carries the same creditor ID, read from txtGlaubID on the first
            ' row.
            strFile = strFile & "                                                <Id>" & strBankverbindung & "</Id>" & vbCrLf
            strFile = strFile & "                                                <SchmeNm>" & vbCrLf
            strFile = strFile & "                                                     <Prtry>SEPA</Prtry>" & vbCrLf
            strFile = strFile & "                                                </SchmeNm>" & vbCrLf
            strFile = strFile & "                                            </Othr>" & vbCrLf
            strFile = strFile & "                                        </PrvtId>" & vbCrLf
            strFile = strFile & "                                    </Id>" & vbCrLf
            strFile = strFile & "                                </CdtrSchmeId>" & vbCrLf
            strFile = strFile & "                            </DrctDbtTx>" & vbCrLf
            strFile = strFile & "                            <DbtrAgt>" & vbCrLf
            strFile = strFile & "                                <FinInstnId>" & vbCrLf
            strFile = strFile & "                                    <BIC>" & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("BIC").ToString.Replace(" ", "") & "</BIC>" & vbCrLf
            strFile = strFile & "                                </FinInstnId>" & vbCrLf
            strFile = strFile & "                            </DbtrAgt>" & vbCrLf
            strFile = strFile & "                            <Dbtr>" & vbCrLf
            ' Names and purpose text are XML-escaped; IBAN and BIC go in as they are after spaces
            ' are removed.
            strFile = strFile & "                                <Nm>" & System.Security.SecurityElement.Escape(strNameAn) & "</Nm>" & vbCrLf
            strFile = strFile & "                            </Dbtr>" & vbCrLf
            strFile = strFile & "                            <DbtrAcct>" & vbCrLf
            strFile = strFile & "                                <Id>" & vbCrLf
            strFile = strFile & "                                    <IBAN>" & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("IBAN").ToString.Replace(" ", "") & "</IBAN>" & vbCrLf
            strFile = strFile & "                                </Id>" & vbCrLf
            strFile = strFile & "                            </DbtrAcct>" & vbCrLf
            strFile = strFile & "                            <RmtInf>" & vbCrLf
            strFile = strFile & "                                <Ustrd>" & System.Security.SecurityElement.Escape(strVerwendungszweck) & "</Ustrd>" & vbCrLf
            strFile = strFile & "                            </RmtInf>" & vbCrLf
            strFile = strFile & "         </DrctDbtTxInf>" & vbCrLf

            ' Counts written blocks. With merging this is lower than intCountTxs, which counts
            ' rows, while CtrlSum still totals every row's amount.
            intCountPmtInf = intCountPmtInf + 1
        Next

        Dim objStreamWriter As StreamWriter
        Try
            ' Opens in overwrite mode. An existing file at this path is replaced, not extended. If
            ' opening fails, the method returns before any payment date is set.
            objStreamWriter = New StreamWriter(strSEPAPathFile, False, Encoding.UTF8)
        Catch ex As Exception
            MsgBox("Fehler beim Export: " & ex.Message)
            Exit Sub
        End Try


        ' The header is built only now so that it can use the transaction count, control sum,
        ' earliest due date and creditor data gathered above.
        strHeader = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
        strHeader = strHeader & "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02 pain.008.001.02.xsd"">" & vbCrLf
        strHeader = strHeader & " <CstmrDrctDbtInitn>" & vbCrLf
        strHeader = strHeader & "     <GrpHdr>" & vbCrLf
        strHeader = strHeader & "         <MsgId>" & strMessageID & strMessageID1 & "</MsgId>" & vbCrLf
        strHeader = strHeader & "         <CreDtTm>" & Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss") & "</CreDtTm>" & vbCrLf
        strHeader = strHeader & "         <NbOfTxs>" & intCountPmtInf & "</NbOfTxs>" & vbCrLf
        strHeader = strHeader & "         <CtrlSum>" & Replace(Math.Round(dlbKontrollSumme, 2), ",", ".") & "</CtrlSum>" & vbCrLf
        strHeader = strHeader & "         <InitgPty>" & vbCrLf
        strHeader = strHeader & "               <Nm>" & System.Security.SecurityElement.Escape(strNameVon) & "</Nm>" & vbCrLf
        strHeader = strHeader & "         </InitgPty>" & vbCrLf
        strHeader = strHeader & "     </GrpHdr>" & vbCrLf
        strHeader = strHeader & "     <PmtInf>" & vbCrLf
        ' The payment block ID reuses the message ID with an "LS00" prefix.
        strHeader = strHeader & "         <PmtInfId>LS00" & strMessageID & strMessageID1 & "</PmtInfId>" & vbCrLf
        strHeader = strHeader & "         <PmtMtd>DD</PmtMtd>" & vbCrLf
        ' All transactions share one PmtInf: batch booking, CORE scheme and RCUR sequence type
        ' apply to every debit in the file.
        strHeader = strHeader & "         <BtchBookg>true</BtchBookg>" & vbCrLf

        ' This counts written transactions, the same count as the GrpHdr NbOfTxs. CtrlSum is
        ' the same sum in both places.
        strHeader = strHeader & "         <NbOfTxs>" & intCountPmtInf & "</NbOfTxs>" & vbCrLf
        strHeader = strHeader & "         <CtrlSum>" & Replace(Math.Round(dlbKontrollSumme, 2), ",", ".") & "</CtrlSum>" & vbCrLf
        strHeader = strHeader & "         <PmtTpInf>" & vbCrLf
        strHeader = strHeader & "             <SvcLvl>" & vbCrLf
        strHeader = strHeader & "                 <Cd>SEPA</Cd>" & vbCrLf
        strHeader = strHeader & "             </SvcLvl>" & vbCrLf
        strHeader = strHeader & "             <LclInstrm>" & vbCrLf
        strHeader = strHeader & "                 <Cd>CORE</Cd>" & vbCrLf
        strHeader = strHeader & "             </LclInstrm>" & vbCrLf
        strHeader = strHeader & "             <SeqTp>RCUR</SeqTp>" & vbCrLf
        strHeader = strHeader & "         </PmtTpInf>" & vbCrLf
        ' The earliest due date found in the first pass is the requested collection date for all
        ' transactions.
        strHeader = strHeader & "         <ReqdColltnDt>" & datFaellig.ToString("yyyy-MM-dd") & "</ReqdColltnDt>" & vbCrLf
        strHeader = strHeader & "         <Cdtr>" & vbCrLf
        strHeader = strHeader & "             <Nm>" & System.Security.SecurityElement.Escape(strNameVon) & "</Nm>" & vbCrLf
        strHeader = strHeader & "         </Cdtr>" & vbCrLf
        strHeader = strHeader & "         <CdtrAcct>" & vbCrLf
        strHeader = strHeader & "             <Id>" & vbCrLf
        strHeader = strHeader & "                 <IBAN>" & strIBANTo & "</IBAN>" & vbCrLf
        strHeader = strHeader & "             </Id>" & vbCrLf
        strHeader = strHeader & "         </CdtrAcct>" & vbCrLf
        strHeader = strHeader & "         <CdtrAgt>" & vbCrLf
        strHeader = strHeader & "             <FinInstnId>" & vbCrLf
        strHeader = strHeader & "                 <BIC>" & strBIC & "</BIC>" & vbCrLf
        strHeader = strHeader & "             </FinInstnId>" & vbCrLf
        strHeader = strHeader & "         </CdtrAgt>" & vbCrLf

        ' WriteLine adds another line break after each part, which already ends in vbCrLf, so
        ' blank lines appear between the header, transactions and footer.
        objStreamWriter.WriteLine(strHeader)
        objStreamWriter.WriteLine(strFile)
        strFooter = "        </PmtInf>" & vbCrLf
        strFooter = strFooter & " </CstmrDrctDbtInitn>" & vbCrLf
        strFooter = strFooter & "</Document>" & vbCrLf
        objStreamWriter.WriteLine(strFooter)
        objStreamWriter.Close()

        ' The outcome message depends only on the IBAN check; the file has been written in either
        ' case.
        If bolFehler Then
            MsgBox("Es sind beim Export Fehler aufgetreten. Bitte kontrollieren Sie die Log-Datei. Sie wurde um die aktuellen Fehler ergänzt." & vbCr & "Zur Info: " & vbCr & "Sie können die Logdatei komplett löschen oder leeren und speichern. Sie wird beim Auftreten des nächsten Fehlers wieder erzeugt und ergänzt.")
            ' Opens the log file with the system's default handler so the user can see the logged
            ' errors.
            Process.Start(strPathLogFile)
        Else
            MsgBox("Export der SEPA Datei " & strSEPAPathFile & " erfolgreich!")
        End If

        ' The payment-date update is offered whether or not IBAN errors occurred.
        If MsgBox("Wollen Sie das Zahldatum der Exportierten Beiträge setzen?", MsgBoxStyle.YesNo, "SEPA Zahldatum") = vbYes Then
            Dim strSQL(0) As String
            ' Runs over every filtered row, including merged rows and rows whose IBAN failed the
            ' check.
            For intRow = 0 To COLclm.Count - 1
                ' Each row is matched by ID, BEMERKUNG and its JAHR value against BUCHUNGSJAHR,
                ' with single quotes doubled. getdate() sets the database server's current time.
                strSQL(UBound(strSQL)) = "UPDATE WFP32_DOKUMENTE set ZAHLDATUM = getdate() 
                                            where ID = '" & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("ID").ToString.Replace("'", "''") & "' 
                                            AND BEMERKUNG = '" & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("BEMERKUNG").ToString.Replace("'", "''") & "' 
                                            AND BUCHUNGSJAHR = '" & gvJournal.GetDataRow(CInt(COLclm.Item(intRow)))("JAHR").ToString.Replace("'", "''") & "' "
                ' After filling slot k, the array grows to k+2 slots. The last slot is always
                ' empty, so each joined batch ends with an empty line.
                ReDim Preserve strSQL(UBound(strSQL) + 1)

                ' After k statements UBound equals k, so a batch is sent at 101 statements or at
                ' the last row, and the array is then reset to one slot.
                If intRow = COLclm.Count - 1 OrElse UBound(strSQL) > 100 Then
                    strSumSQL = Join(strSQL, vbCrLf)
                    WfpDAL.C_Data.ExecuteSQL(strSumSQL)
                    ReDim strSQL(0)
                End If
            Next
        End If

        ' The report layout is loaded from SEPAExport_Protokoll.repx in the application's start
        ' folder.
        Dim rptFile As String = Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")
        Dim xtraRpt As New XtraReport()
        xtraRpt = CreateReport(rptFile)

        ' If CreateReport returns Nothing, no preview is shown and the export is still complete.
        If xtraRpt IsNot Nothing Then
            Dim printTool As New ReportPrintTool(xtraRpt, False)
            Dim rpg As New RibbonPageGroup() With {.Name = "rpgEdit", .Text = "Editieren"}
            Dim bbi As New BarButtonItem() With {.Name = "bbiEdit", .Caption = "Report Editor"}

            Dim rDesigner As New ReportDesignTool(xtraRpt)
            Dim rDesignerController As DevExpress.XtraReports.UserDesigner.XRDesignMdiController = rDesigner.DesignRibbonForm.DesignMdiController

            ' The button opens the ribbon designer for the same report instance that is shown in
            ' the preview.
            AddHandler bbi.ItemClick, Sub()
                                          rDesigner.ShowRibbonDesignerDialog()
                                      End Sub

            rpg.ItemLinks.Add(bbi)


            ' The edit group is inserted before the last group of the first ribbon page. Its
            ' button opens the designer for this report.
            printTool.PreviewRibbonForm.Ribbon.Pages(0).Groups.Insert(printTool.PreviewRibbonForm.Ribbon.Pages(0).Groups.Count - 1, rpg)

            ' Shows the preview as a modal dialog; the method ends when the user closes it.
            printTool.ShowRibbonPreviewDialog()
        End If

    End Sub

End Class
