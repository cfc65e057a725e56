' Builds a SEPA direct-debit XML file (pain.008.001.02) from the selected journal grid rows that
' are paid by bank collection, writes IBAN length problems to a log file, can set the payment date
' of the exported documents in the database, and then shows a protocol report.
' ExportBeitragSEPA_ALT makes two passes over the same filtered row list: the first sums the
' amounts, counts the transactions, finds the earliest due date and checks the IBANs, and the
' second writes one transaction block per row or per group of rows. Both passes must group rows
' the same way, because the header's NbOfTxs comes from the first pass and the blocks come from
' the second. WriteLog, ReplaceUmlaute and GetPathFromSetting are small helpers used by this and
' other exports.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports DevExpress.LookAndFeel

Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.UI

Imports MelriTo
Imports CalbeTra
Imports WfpCommGlDx
Imports WfpDAL
Imports ObtaTro
Imports WfpOpenXMLCore

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Writes one pain.008.001.02 direct-debit document for the selected grid rows whose
    ''' ZAHLART is BANKEINZUG. The file is opened for writing, so any content already at
    ''' strSEPAPathFile is replaced by this document.
    ''' </summary>
    Private Sub ExportBeitragSEPA_ALT(strSEPAPathFile As String)

        Dim dblZahlbetrag As Double
        Dim iTXCounter As Integer
        Dim iTXAnzahl As Integer
        Dim strZahlwegBez As String = ""
        Dim strIBAN As String = ""
        Dim strBIC As String = ""
        Dim strEmpfaenger As String = ""
        Dim strEndToEndID As String = ""


        Dim strOpenXMLEnd As String = ""
        Dim strOpenXMLTX As String = ""

        Dim strSummary As String = ""

        Dim blnMulti As Boolean = False
        Dim iGebuehren As Integer = 0


        Dim dblSumme As Double

        ' Despite its name, this counts the rows that fail the IBAN length check, and that count
        ' is shown in the summary log line.
        Dim intServiceCharges As Long

        Dim strUltimateDepID As String = ""
        Dim strVZWGZUS As String = ""

        ' Set by any failed IBAN check. The export still writes every row; this only changes the
        ' final message and opens the log afterwards.
        Dim booErrorExist As Boolean

        Dim strBeitragszweck As String = ""
        Dim strRECHNUNGSNR As String = ""
        Dim iDataRows As Integer
        Dim strBookingID As String = ""

        Dim blnZahldatumSetzen As Boolean

        Dim dtFaellig As DateTime

        ' A value of -1 turns on grouping: consecutive rows with the same NUMMER are merged into
        ' one transaction whose amount is their sum.
        iGebuehren = C_Optionen.GetNumber("SEPA_GEBUEHREN_ZUSAMMENFASSEN")

        Dim intStelleneingesetzt As Integer

        Dim strSEPAString As String = ""

        Dim strSQL As String = ""

        Dim dblBetragCheck As Double

        strZahlwegBez = ""
        dblZahlbetrag = 0.0
        dblSumme = 0.0
        intServiceCharges = 0

        strSEPAString = ""

        dblBetragCheck = 0.0
        intStelleneingesetzt = 0

        booErrorExist = False

        blnZahldatumSetzen = False


        Dim arlDataRows As ArrayList

        arlDataRows = New ArrayList

        iTXCounter = 0
        strIBAN = ""
        strBIC = ""

        ' GetSelectedRows returns grid row handles, and these are what arlDataRows stores. Only
        ' rows whose ZAHLART is exactly "BANKEINZUG" are kept, and the comparison is
        ' case-sensitive.
        For Each iDataRows In gvJournal.GetSelectedRows()
            If gvJournal.GetDataRow(iDataRows)("ZAHLART").ToString = "BANKEINZUG" Then
                arlDataRows.Add(iDataRows)
            End If
        Next
        ' If no selected row qualifies, only message FE-GL-01 is shown. No file is written and the
        ' database is not updated.
        If arlDataRows.Count = 0 Then
            C_MssgBox.Meldung("FE-GL-01", ucMssgBoxTyp.Critical, "", "")
        Else


            Dim intKMEUR As Integer
            For intKMEUR = 0 To arlDataRows.Count - 1
                dblZahlbetrag = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("ZAHLBETRAG")
                ' The control sum adds every qualifying row, including rows whose IBAN fails the
                ' check below.
                dblSumme = dblSumme + dblZahlbetrag

                iTXCounter = iTXCounter + 1
                ' This counts transactions the same way the second pass merges them. With grouping
                ' on, NUMMER A, A, B gives 2, because the second A matches its predecessor. With
                ' grouping off, the same rows give 3.
                If Not (iGebuehren = -1 AndAlso intKMEUR > 0 AndAlso gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER").ToString = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR - 1)))("NUMMER").ToString) Then iTXAnzahl = iTXAnzahl + 1
                ' The first row's NUMMER goes into strBookingID and each later row overwrites
                ' strRECHNUNGSNR. For rows 1001, 1002 and 1005 the MsgId becomes "10011005". With
                ' one row it is just "1001".
                If intKMEUR = 0 Then strBookingID = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER") Else strRECHNUNGSNR = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER")

                If intKMEUR = 0 Then ' Faelligkeitsdatum von der ersten Zeile 
                    dtFaellig = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("FAELLIG")
                End If
                ' This keeps the earliest FAELLIG of all rows, so due days 15 and 1 give day 1 as
                ' the requested collection date for the whole batch.
                If dtFaellig > gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("FAELLIG") Then
                    dtFaellig = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("FAELLIG")
                End If

                ' Creditor IBAN, BIC, name (cut to 70 characters) and creditor ID are read from
                ' the form only once, on the first row. Spaces are removed from IBAN and BIC.
                If iTXCounter <= 1 Then
                    strIBAN = Me.txtIBAN.Text.Replace(" ", "")
                    strBIC = Me.txtBIC.Text.Replace(" ", "")
                    strEmpfaenger = Strings.Left(Me.txtMandant.Text, 70)
                    strUltimateDepID = Me.txtGlaubID.Text
                End If
                ' And binds tighter than Or, so a row is flagged when a DE IBAN is not 22
                ' characters, an AT IBAN is not 20, a CH IBAN is not 21, or the IBAN is empty.
                ' Length is measured without spaces. IBANs from other countries are never flagged.
                If Not (gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString.Replace(" ", "").Length = 22) And Strings.Left(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString, 2) = "DE" Or Not (gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString.Replace(" ", "").Length = 20) And Strings.Left(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString, 2) = "AT" Or Not (gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString.Replace(" ", "").Length = 21) And Strings.Left(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString, 2) = "CH" Or gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString.Replace(" ", "").Length = 0 Then
                    WriteLog(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER").ToString & " " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NAME").ToString & " " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("VORNAME").ToString & " " & "IBAN hat nicht die erforderliche Länge. " + gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString.Replace(" ", ""))
                    intServiceCharges = intServiceCharges + 1
                    booErrorExist = True
                End If
            Next
            If booErrorExist Then
                ' The one summary line gives the number of failed rows, the total row count and
                ' the control sum.
                WriteLog("Es sind " & intServiceCharges & " Fehler von gesamt " & iTXCounter & " Buchungen aufgetreten. Kontrollsumme: EUR " & dblSumme)
            End If

            ' Passing False as the append flag replaces any existing file of this name.
            Dim file As StreamWriter = New StreamWriter(strSEPAPathFile, False, System.Text.Encoding.UTF8)

            ' The group header and the PmtInf header are built as one string and written in one
            ' call. Every line already ends in vbCrLf, so WriteLine adds one more blank line,
            ' which XML ignores.
            strOpenXMLEnd = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02 pain.008.001.02.xsd"">" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & " <CstmrDrctDbtInitn>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "     <GrpHdr>" & vbCrLf
            ' This is the same first-and-last NUMMER combination that PmtInfId uses below with the
            ' "LS00" prefix.
            strOpenXMLEnd = strOpenXMLEnd & "         <MsgId>" & strBookingID & strRECHNUNGSNR & "</MsgId>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <CreDtTm>" & DateTime.Now.ToString("yyyy-MM-dd") & "T" & DateTime.Now.ToString("HH:mm:ss") & "</CreDtTm>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <NbOfTxs>" & iTXAnzahl & "</NbOfTxs>" & vbCrLf
            ' The Double is formatted with the invariant culture and two decimals, giving
            ' the dot XML requires: 12,5 becomes "12.50".
            strOpenXMLEnd = strOpenXMLEnd & "         <CtrlSum>" & dblSumme.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & "</CtrlSum>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <InitgPty>" & vbCrLf
            ' The creditor name is escaped here and again in Cdtr, so characters such as & or < in
            ' the form's name field stay valid XML.
            strOpenXMLEnd = strOpenXMLEnd & "               <Nm>" & System.Security.SecurityElement.Escape(strEmpfaenger) & "</Nm>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         </InitgPty>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "     </GrpHdr>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "     <PmtInf>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <PmtInfId>LS00" & strBookingID & strRECHNUNGSNR & "</PmtInfId>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <PmtMtd>DD</PmtMtd>" & vbCrLf
            ' Every transaction goes out with batch booking, the CORE scheme and sequence type
            ' RCUR. No row decides this.
            strOpenXMLEnd = strOpenXMLEnd & "         <BtchBookg>true</BtchBookg>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <NbOfTxs>" & iTXAnzahl & "</NbOfTxs>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <CtrlSum>" & dblSumme.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & "</CtrlSum>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <PmtTpInf>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             <SvcLvl>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "                 <Cd>SEPA</Cd>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             </SvcLvl>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             <LclInstrm>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "                 <Cd>CORE</Cd>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             </LclInstrm>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             <SeqTp>RCUR</SeqTp>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         </PmtTpInf>" & vbCrLf
            ' This is the earliest due date found in the first pass, written as date only.
            strOpenXMLEnd = strOpenXMLEnd & "         <ReqdColltnDt>" & CDate(dtFaellig).ToString("yyyy-MM-dd") & "</ReqdColltnDt>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <Cdtr>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             <Nm>" & System.Security.SecurityElement.Escape(strEmpfaenger) & "</Nm>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         </Cdtr>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <CdtrAcct>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             <Id>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "                 <IBAN>" & strIBAN & "</IBAN>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             </Id>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         </CdtrAcct>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         <CdtrAgt>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             <FinInstnId>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "                 <BIC>" & strBIC & "</BIC>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "             </FinInstnId>" & vbCrLf
            strOpenXMLEnd = strOpenXMLEnd & "         </CdtrAgt>" & vbCrLf
            file.WriteLine(strOpenXMLEnd)

            For intKMEUR = 0 To arlDataRows.Count - 1

                ' The remittance text comes from the form's purpose field if it is filled. If it
                ' is empty, the text is "Beiträge" when grouping is on, because merged rows may
                ' have different BEMERKUNG values, or the row's own BEMERKUNG when grouping is
                ' off.
                strZahlwegBez = ""

                dblZahlbetrag = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("ZAHLBETRAG")

                If txtVerwendungszweck.Text = "" Then
                    If iGebuehren = -1 Then
                        strBeitragszweck = "Beiträge"
                    Else
                        strBeitragszweck = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("BEMERKUNG").ToString
                    End If
                Else
                    strBeitragszweck = txtVerwendungszweck.Text
                End If

                ' Example: purpose "Beiträge", HEKTAR 2.5 and NUMMER 1001 give "Beitraege 2.5ha
                ' MandatNr.: 1001". When HEKTAR is empty it gives "Beitraege  MandatNr.: 1001".
                ' Only the purpose part is transliterated.
                strSummary = ReplaceUmlaute(strBeitragszweck) & " " & IIf(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("HEKTAR").ToString <> "", gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("HEKTAR").ToString & "ha ", "") & " MandatNr.: " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER").ToString

                ' The text is capped at 140 characters, the length allowed for unstructured
                ' remittance information.
                strSummary = Strings.Left(strSummary, 140)
                ' The debtor name is built as "Name Vorname, PLZ Ort, Strasse" and cut to 70
                ' characters.
                strEmpfaenger = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NAME").ToString & " " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("VORNAME").ToString & ", " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("PLZ").ToString & " " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("ORT").ToString & ", " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("STRASSE").ToString
                strEmpfaenger = Strings.Left(strEmpfaenger, 70)
                ' The & is replaced because this name is written into <Nm> below without
                ' SecurityElement.Escape.
                strEmpfaenger = strEmpfaenger.Replace("&", " ")
                strSummary = strSummary & strVZWGZUS & ""
                strSummary = Strings.Left(strSummary, 140)

                ' This advances the For loop's own counter over the following rows with the same
                ' NUMMER and adds their amounts. The For then resumes after the last merged row.
                ' Amounts 10, 5 and 20 with NUMMER A, A, B give blocks of 15.00 and 20.00.
                If iGebuehren = -1 Then
                    blnMulti = True
                    Do While blnMulti = True
                        If intKMEUR < arlDataRows.Count - 1 Then
                            If gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER").ToString = gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR + 1)))("NUMMER").ToString Then
                                intKMEUR = intKMEUR + 1
                                dblZahlbetrag = dblZahlbetrag + gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("ZAHLBETRAG")
                            Else
                                blnMulti = False
                            End If
                        Else
                            blnMulti = False
                        End If
                    Loop
                End If
                strSEPAString = "         <DrctDbtTxInf>" & vbCrLf
                strSEPAString = strSEPAString & "                           <PmtId>" & vbCrLf
                ' After a merge, intKMEUR points at the last row of the group. Its NUMMER is the
                ' same as the first row's, and its BIC and IBAN are the ones written.
                strSEPAString = strSEPAString & "                                <EndToEndId>" & Strings.Left(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER").ToString, 35) & "</EndToEndId>" & vbCrLf
                strSEPAString = strSEPAString & "                            </PmtId>" & vbCrLf
                ' The invariant culture always gives a dot as decimal separator, so 15,5 is
                ' written as "15.50".
                strSEPAString = strSEPAString & "                            <InstdAmt Ccy=""EUR"">" & dblZahlbetrag.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & "</InstdAmt>" & vbCrLf
                strSEPAString = strSEPAString & "                            <DrctDbtTx>" & vbCrLf
                strSEPAString = strSEPAString & "                                <MndtRltdInf>" & vbCrLf
                strSEPAString = strSEPAString & "                                    <MndtId>" & Strings.Left(gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("NUMMER").ToString, 35) & "</MndtId>" & vbCrLf
                ' The mandate signature date is set to the export day for every transaction.
                strSEPAString = strSEPAString & "                                    <DtOfSgntr>" & DateTime.Now.ToString("yyyy-MM-dd") & "</DtOfSgntr>" & vbCrLf
                strSEPAString = strSEPAString & "                                </MndtRltdInf>" & vbCrLf
                strSEPAString = strSEPAString & "                                <CdtrSchmeId>" & vbCrLf
                strSEPAString = strSEPAString & "                                    <Id>" & vbCrLf
                strSEPAString = strSEPAString & "                                        <PrvtId>" & vbCrLf
                strSEPAString = strSEPAString & "                                            <Othr>" & vbCrLf
                ' This is the creditor ID taken from txtGlaubID on the first row, repeated in
                ' every transaction.
                strSEPAString = strSEPAString & "                                                <Id>" & strUltimateDepID & "</Id>" & vbCrLf
                strSEPAString = strSEPAString & "                                                <SchmeNm>" & vbCrLf
                strSEPAString = strSEPAString & "                                                     <Prtry>SEPA</Prtry>" & vbCrLf
                strSEPAString = strSEPAString & "                                                </SchmeNm>" & vbCrLf
                strSEPAString = strSEPAString & "                                            </Othr>" & vbCrLf
                strSEPAString = strSEPAString & "                                        </PrvtId>" & vbCrLf
                strSEPAString = strSEPAString & "                                    </Id>" & vbCrLf
                strSEPAString = strSEPAString & "                                </CdtrSchmeId>" & vbCrLf
                strSEPAString = strSEPAString & "                            </DrctDbtTx>" & vbCrLf
                strSEPAString = strSEPAString & "                            <DbtrAgt>" & vbCrLf
                strSEPAString = strSEPAString & "                                <FinInstnId>" & vbCrLf
                strSEPAString = strSEPAString & "                                    <BIC>" & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("BIC").ToString.Replace(" ", "") & "</BIC>" & vbCrLf
                strSEPAString = strSEPAString & "                                </FinInstnId>" & vbCrLf
                strSEPAString = strSEPAString & "                            </DbtrAgt>" & vbCrLf
                strSEPAString = strSEPAString & "                            <Dbtr>" & vbCrLf
                strSEPAString = strSEPAString & "                                <Nm>" & strEmpfaenger & "</Nm>" & vbCrLf
                strSEPAString = strSEPAString & "                            </Dbtr>" & vbCrLf
                strSEPAString = strSEPAString & "                            <DbtrAcct>" & vbCrLf
                strSEPAString = strSEPAString & "                                <Id>" & vbCrLf
                strSEPAString = strSEPAString & "                                    <IBAN>" & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("IBAN").ToString.Replace(" ", "") & "</IBAN>" & vbCrLf
                strSEPAString = strSEPAString & "                                </Id>" & vbCrLf
                strSEPAString = strSEPAString & "                            </DbtrAcct>" & vbCrLf
                strSEPAString = strSEPAString & "                            <RmtInf>" & vbCrLf
                strSEPAString = strSEPAString & "                                <Ustrd>" & System.Security.SecurityElement.Escape(strSummary) & "</Ustrd>" & vbCrLf
                strSEPAString = strSEPAString & "                            </RmtInf>" & vbCrLf
                strSEPAString = strSEPAString & "         </DrctDbtTxInf>" & vbCrLf

                ' This counts the transaction blocks actually written. It is lower than the row
                ' count whenever rows were merged.
                intStelleneingesetzt = intStelleneingesetzt + 1
                file.WriteLine(strSEPAString)

            Next

            ' These closing tags end the PmtInf, CstmrDrctDbtInitn and Document elements opened in
            ' the header.
            strOpenXMLTX = "        " & "</PmtInf>" & vbCrLf
            strOpenXMLTX = strOpenXMLTX & " " & "</CstmrDrctDbtInitn>" & vbCrLf
            strOpenXMLTX = strOpenXMLTX & "" & "</Document>" & vbCrLf
            file.WriteLine(strOpenXMLTX)

            ' Closing flushes the writer and releases the file before it is opened for logging or
            ' reporting.
            file.Close()

            If booErrorExist = True Then
                MsgBox("Es sind beim Export fehler aufgetreten. Bitte kontrollieren Sie die Log-Datei. Sie wurde um die aktuellen Fehler ergänzt." & Chr(13) & "Zur Info: " & Chr(13) & "Sie können die Logdatei " &
                       "komplett löschen oder leeren und speichern. Sie wird beim Auftreten des nächsten Fehlers wieder erzeugt und ergänzt.")

                ' The log file is opened with the program Windows has registered for its type.
                System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(strPathLogFile) With {.UseShellExecute = True})
            Else
                MsgBox("Export der SEPA Datei " & strSEPAPathFile & " erfolgreich!")
            End If

            ' Every exported row is updated, including each row of a merged group and rows that
            ' failed the IBAN check.
            If MsgBox("Wollen Sie das Zahldatum der Exportierten Beiträge setzen?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton1, "SEPA Zahldatum") = MsgBoxResult.Yes Then
                ' The array starts with one empty slot. Each row fills the last slot and then
                ' grows the array by one, so a trailing empty slot is always there when Join runs.
                Dim stdStrings As String() = New String(0) {}
                For intKMEUR = 0 To arlDataRows.Count - 1
                    ' A row is matched by ID, BEMERKUNG and BUCHUNGSJAHR (from the JAHR column).
                    ' Single quotes in the text values are doubled so they stay inside the SQL
                    ' string literals.
                    stdStrings(UBound(stdStrings)) = "UPDATE WFP32_DOKUMENTE set ZAHLDATUM = getdate() " & vbCrLf &
                                        "                                            where ID = " & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("ID").ToString &
                                        " " & vbCrLf &
                                        "                                            AND BEMERKUNG = '" & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("BEMERKUNG").ToString.Replace("'", "''") & "' " & vbCrLf &
                                        "                                            AND BUCHUNGSJAHR = '" & gvJournal.GetDataRow(CInt(arlDataRows(intKMEUR)))("JAHR").ToString.Replace("'", "''") & "' "
                    ReDim Preserve stdStrings(UBound(stdStrings) + 1)

                    ' After k statements UBound is k, so a batch runs once 101 statements have
                    ' gathered, or at the last row. The array is then reset for the next batch.
                    If intKMEUR = arlDataRows.Count - 1 OrElse UBound(stdStrings) > 100 Then
                        strSQL = Join(stdStrings, vbCrLf)
                        C_Data.ExecuteSQL(strSQL)
                        stdStrings = New String(0) {}
                    End If
                Next
            End If

            ' Report Erzeugen
            Dim strReportFile As String = Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")
            Dim myReport As New XtraReport
            myReport = CreateReport(strReportFile)


            If Not myReport Is Nothing Then

                ' Passing False does not create a document when the tool is built, and the preview
                ' dialog below builds it when shown.
                Dim _printTool As New ReportPrintTool(myReport, False)

                ' --- Add a new page group with a new Edit button.
                Dim rpgEdit As New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
                rpgEdit.Name = "rpgEdit"
                rpgEdit.Text = "Editieren"
                Dim advancedButton As New BarButtonItem()
                advancedButton.Name = "bbiEdit"
                advancedButton.Caption = "Report Editor"
                rpgEdit.ItemLinks.Add(advancedButton)
                ' --- Insert the group to the Report page.
                _printTool.PreviewRibbonForm.Ribbon.Pages(0).
                    Groups.Insert(_printTool.PreviewRibbonForm.Ribbon.Pages(0).Groups.Count - 1, rpgEdit)

                ' The preview is modal, so the export method returns only after the user closes
                ' it.
                _printTool.ShowRibbonPreviewDialog()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The log file is opened, appended to and closed on every call. If it is missing, it is
    ''' created again. "HH" is the 24-hour clock, so 14:05:09 is logged as 140509.
    ''' </summary>
    Private Sub WriteLog(strText As String)
        ' Passing True as the append flag keeps earlier entries, and each line is written as
        ' "yyyyMMdd_HHmmss;text".
        Dim file As StreamWriter = New StreamWriter(strPathLogFile, True, System.Text.Encoding.UTF8)
        file.WriteLine(DateTime.Now.ToString("yyyyMMdd_HHmmss") & ";" & strText)
        file.Close()

    End Sub

    ''' <summary>
    ''' Replaces German umlauts and ß with two-letter forms and removes acute and grave accents from
    ''' vowels and from Ý/ý, so "Müßig" becomes "Muessig". Replace compares case-sensitively, so
    ''' each case is listed on its own. Other accented characters, such as those with a circumflex,
    ''' are left as they are.
    ''' </summary>
    Private Function ReplaceUmlaute(strString As String) As String

        Dim strSentence As String = strString

        strSentence = Replace(strSentence, "Ä", "AE")
        strSentence = Replace(strSentence, "Ö", "OE")
        strSentence = Replace(strSentence, "Ü", "UE")
        strSentence = Replace(strSentence, "ä", "ae")
        strSentence = Replace(strSentence, "ö", "oe")
        strSentence = Replace(strSentence, "ü", "ue")
        strSentence = Replace(strSentence, "ß", "ss")

        strSentence = Replace(strSentence, "Á", "A")
        strSentence = Replace(strSentence, "À", "A")
        strSentence = Replace(strSentence, "á", "a")
        strSentence = Replace(strSentence, "à", "a")

        strSentence = Replace(strSentence, "É", "E")
        strSentence = Replace(strSentence, "È", "E")
        strSentence = Replace(strSentence, "é", "e")
        strSentence = Replace(strSentence, "è", "e")

        strSentence = Replace(strSentence, "Í", "I")
        strSentence = Replace(strSentence, "Ì", "I")
        strSentence = Replace(strSentence, "í", "i")
        strSentence = Replace(strSentence, "ì", "i")

        strSentence = Replace(strSentence, "Ó", "O")
        strSentence = Replace(strSentence, "Ò", "O")
        strSentence = Replace(strSentence, "ó", "o")
        strSentence = Replace(strSentence, "ò", "o")

        strSentence = Replace(strSentence, "Ú", "U")
        strSentence = Replace(strSentence, "Ù", "U")
        strSentence = Replace(strSentence, "ú", "u")
        strSentence = Replace(strSentence, "ù", "u")

        strSentence = Replace(strSentence, "Ý", "Y")
        strSentence = Replace(strSentence, "ý", "y")
        ReplaceUmlaute = strSentence

    End Function

    ''' <summary>
    ''' Reads a folder path from the named option and shows an error message if it is empty or the
    ''' folder does not exist. The value is still returned in both cases. A non-empty path always
    ''' gets a trailing backslash, so "D:\SEPA" becomes "D:\SEPA\", and an empty setting returns "".
    ''' </summary>
    Private Function GetPathFromSetting(strSetting As String) As String

        Dim xPath As String = ""

        xPath = C_Optionen.GetText(strSetting)

        'als Option definiertr Pfad muß existieren 
        If xPath = "" Then
            ' An empty setting gets a plain message naming the setting, and a missing folder gets
            ' message FE-GL-58 with the path.
            C_MssgBox.Meldung("Pfad nicht eingestellt: " & strSetting, ucMssgBoxTyp.Critical, "", "")
        ElseIf Not IO.Directory.Exists(xPath) Then
            C_MssgBox.Meldung("FE-GL-58{" & xPath & "}", ucMssgBoxTyp.Critical, "", "")
        End If

        If xPath <> "" Then
            ' The backslash is added only when the path does not already end with one, so callers
            ' can append a file name directly.
            If Strings.Right(xPath, 1) <> "\" Then xPath = xPath & "\"
        End If


        GetPathFromSetting = xPath

    End Function

End Class
