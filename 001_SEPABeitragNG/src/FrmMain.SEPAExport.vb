Imports System.IO
Imports System.Xml
Imports DevExpress.DataAccess.Native.Sql
Imports DevExpress.Utils.Serializing
Imports DevExpress.XtraReports.UI
Imports MelriTo
Imports WfpCommGlDx
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraReports.UI.PivotGrid
Imports DevExpress.XtraSplashScreen
Imports WfpDAL
Imports WfpLoc
Imports ObtaTro
Imports WfpOpenXMLCore
Imports CylaRa
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports System.Text
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Net.Http.Json
Imports Newtonsoft.Json
Imports System.Text.Json
Imports System.Net.NetworkInformation

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Export SEPA "
    ''' <summary>
    ''' Writes the file at strSEPAPathFile and replaces any existing file there. It needs a
    ''' selection in gvJournal. The form fields txtIBAN, txtBIC, txtMandant, txtGlaubID and
    ''' txtVerwendungszweck supply the creditor side and the optional remittance text.
    ''' </summary>
    Private Sub ExportBeitragSEPA(strSEPAPathFile As String)
        Dim strCreditorIBAN As String = ""
        Dim strCreditorBIC As String = ""
        Dim strCreditor As String = ""
        Dim strReportData As String = ""
        Dim strXMLHeader As String = ""
        Dim strXMLData As String = ""
        Dim strXMLFooter As String = ""
        Dim strGlaubiger As String = ""
        Dim i As Integer
        Dim wrt As StreamWriter
        Dim dtmFaellig As DateTime
        Dim dblZahlBetrag As Double
        Dim intZaehlerBuchungen As Integer
        Dim intZaehlerReport As Integer
        Dim strCreditorSatzID As String = ""
        Dim dblCtrlSum As Double
        Dim strE2E As String = ""
        Dim strMsgID As String = ""
        Dim blnErr As Boolean
        Dim lngErr As Long

        Dim blnZahlBetragEbenfalls As Boolean = False
        Dim strSetZahlungsEinzug As Object
        Dim strDebName As String
        Dim strVerwendungszweck As String = ""

        ' The setting is kept as Object and later compared with True. When it is true, adjacent
        ' rows with the same NUMMER are merged into one transaction, and the default remittance
        ' text becomes "Beiträge".
        strSetZahlungsEinzug = GetSetting("SEPA_GEBUEHREN_ZUSAMMENFASSEN", "NUMBER")
        dblZahlBetrag = 0.00
        intZaehlerBuchungen = 0
        intZaehlerReport = 0
        strCreditorIBAN = ""
        strCreditorBIC = ""
        dblCtrlSum = 0.00
        strXMLData = ""
        blnErr = False
        lngErr = 0
        strDebName = ""

        Cursor = Cursors.WaitCursor

        ' arlExportRows holds grid row handles in selection order. Only rows whose ZAHLART is
        ' exactly "BANKEINZUG" are kept, and both passes and the later SQL update use this list.
        Dim arlExportRows As New ArrayList
        Dim ArrList = gvJournal.GetSelectedRows
        For Each Row In ArrList
            If gvJournal.GetDataRow(Row)("ZAHLART").ToString = "BANKEINZUG" Then arlExportRows.Add(Row)
        Next

        ' With no bank-collection rows the user gets a message and the cursor is reset. No file is
        ' created.
        If arlExportRows.Count = 0 Then
            Cursor = Cursors.Default
            C_MssgBox.Meldung("FE-GL-01", ucMssgBoxTyp.Exclamation, "", "")
            Exit Sub
        End If
        prgBar.Visible = True
        lblStatus.Visible = True
        lblStatus.Text = "SEPA Export"
        prgBar.Refresh()
        lblStatus.Refresh()

        ' First pass over all rows: it validates them and gathers the totals. No XML is written
        ' here.
        For i = 0 To arlExportRows.Count - 1
            dblZahlBetrag = gvJournal.GetDataRow(arlExportRows.Item(i))("ZAHLBETRAG")
            ' Each amount is rounded before it is added, e.g. 12.50 + 7.25 gives 19.75. The merged
            ' amounts in the second pass are built from the same rounded values, so CtrlSum equals
            ' the sum of the written InstdAmt values.
            dblCtrlSum = Math.Round(dblCtrlSum, 2) + Math.Round(dblZahlBetrag, 2)
            intZaehlerBuchungen = intZaehlerBuchungen + 1
            ' The first row's NUMMER goes to strE2E, and each later row overwrites strMsgID, so it
            ' ends with the last row's NUMMER. For rows 1001, 1005 and 1009 the pair becomes
            ' "1001" and "1009", which gives MsgId "10011009".
            If i = 0 Then
                strE2E = gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER")
            Else
                strMsgID = gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER")
            End If
            ' dtmFaellig ends as the earliest FAELLIG of all rows, e.g. due dates on the 15th and
            ' the 3rd give the 3rd. This single date becomes ReqdColltnDt for the whole batch.
            If i = 0 Then dtmFaellig = gvJournal.GetDataRow(arlExportRows.Item(i))("FAELLIG")
            If dtmFaellig > gvJournal.GetDataRow(arlExportRows.Item(i))("FAELLIG") Then
                dtmFaellig = gvJournal.GetDataRow(arlExportRows.Item(i))("FAELLIG")
            End If
            ' Kreditor
            If intZaehlerBuchungen <= 1 Then
                ' Creditor data is read from the form only once, on the first row. Spaces are
                ' stripped from IBAN and BIC, and the creditor name is cut to 70 characters before
                ' it is passed through XmlText.
                strCreditorIBAN = txtIBAN.Text.Replace(" ", "")
                strCreditorBIC = txtBIC.Text.Replace(" ", "")
                strCreditor = XmlText(Strings.Left(txtMandant.Text, 70))
                strCreditorSatzID = txtGlaubID.Text
            End If

            '==================================================================================================================================
            '=============================================== DE 22 // AT 20 // CH 21 Stellen ==================================================
            If (gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString.Replace(" ", "").Length <> 22 And Strings.Left(gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString, 2) = "DE") Or
               (gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString.Replace(" ", "").Length <> 20 And Strings.Left(gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString, 2) = "AT") Or
               (gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString.Replace(" ", "").Length <> 21 And Strings.Left(gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString, 2) = "CH") Or
               gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString.Replace(" ", "").Length = 0 Then
                ' A row is flagged when its spaceless IBAN is empty, or when it starts with DE and
                ' is not 22 characters long, AT and not 20, or CH and not 21. Other country
                ' prefixes pass at any non-zero length. Flagged rows are only logged and counted,
                ' and they are still written in the second pass.
                WriteLog(gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER").ToString & " " & gvJournal.GetDataRow(arlExportRows.Item(i))("NAME").ToString & " " & gvJournal.GetDataRow(arlExportRows.Item(i))("VORNAME").ToString & " IBAN hat nicht die erforderliche Länge. " & gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString.Replace(" ", ""))
                lngErr = lngErr + 1
                blnErr = True
            End If
        Next i
        If blnErr = True Then
            ' The summary log line reports the error count, the total row count and the rounded
            ' control sum.
            WriteLog("Es sind " & lngErr & " Fehler von gesamt " & intZaehlerBuchungen & " Buchungen aufgetreten. Kontrollsumme: EUR " & Math.Round(dblCtrlSum, 2))
        End If

        ' Second pass: it builds the XML transaction blocks. The progress percentage is based on
        ' written transactions, e.g. the 3rd of 4 rows gives (3/4)*100 = 75.
        For i = 0 To arlExportRows.Count - 1
            prgBar.Position = ((intZaehlerReport + 1) / intZaehlerBuchungen) * 100
            lblStatus.Text = "Exportiere: " & (intZaehlerReport + 1).ToString & "/" & intZaehlerBuchungen.ToString
            lblStatus.Refresh()
            prgBar.Refresh()

            dblZahlBetrag = Math.Round(gvJournal.GetDataRow(arlExportRows.Item(i))("ZAHLBETRAG"), 2)

            ' The remittance text comes from the form field if it is filled. Otherwise it is
            ' "Beiträge" when merging is on, or else the row's own BEMERKUNG.
            If txtVerwendungszweck.Text = "" Then
                If strSetZahlungsEinzug = True Then
                    strVerwendungszweck = "Beiträge"
                Else
                    strVerwendungszweck = gvJournal.GetDataRow(arlExportRows.Item(i))("BEMERKUNG").ToString
                End If
            Else
                strVerwendungszweck = txtVerwendungszweck.Text
            End If

            ' Bemerkungsfelder setzen
            Dim blnBereich As Boolean = False
            Dim strFeldname As String = ""
            Dim strNeuerText As String
            strNeuerText = strVerwendungszweck
            ' Each %FIELD% placeholder is replaced by that column's value from the current row,
            ' e.g. "Beitrag %ORT%" with ORT = "Bonn" gives "Beitrag Bonn". The scan runs over the
            ' original text while replacements go into strNeuerText, so substituting does not
            ' shift the scan positions.
            If InStr(strVerwendungszweck, "%") > 0 Then
                For intI As Int16 = 0 To Len(strVerwendungszweck) - 1 Step 1
                    ' A % opens a field name when none is open and closes it otherwise. With an
                    ' odd number of % signs the last segment is left as it is.
                    If strVerwendungszweck(intI) = "%" Then
                        If blnBereich = False Then
                            blnBereich = True
                            strFeldname = "" '..erster Buchstabe nach %
                        Else
                            blnBereich = False
                            ' If the column does not exist the lookup throws. The exception is
                            ' swallowed, and the placeholder stays in the text unchanged.
                            Try
                                strNeuerText = Replace(strNeuerText, "%" + strFeldname & "%", gvJournal.GetDataRow(arlExportRows.Item(i))(strFeldname).ToString)
                            Catch exb As Exception

                            End Try
                        End If
                    End If
                    ' Characters between an opening and a closing % are collected as the column
                    ' name. The % signs themselves are never added.
                    If blnBereich = True And strVerwendungszweck(intI) <> "%" Then strFeldname = strFeldname & strVerwendungszweck(intI) '..FELDNAME absammeln
                Next
            End If

            ' The mandate number is appended to the remittance text, and the result is cut to 140
            ' characters, the length of the SEPA unstructured remittance field.
            strReportData = ReplaceUmlaute(strNeuerText) & "  MandatNr.: " & gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER").ToString
            strReportData = Strings.Left(strReportData, 140)
            ' The debtor name comes from KONTOINHABER. It is cut to 70 characters, and "&" is
            ' turned into a space before XmlText is applied when the name is written.
            strDebName = gvJournal.GetDataRow(arlExportRows.Item(i))("KONTOINHABER").ToString
            strDebName = Strings.Left(strDebName, 70)
            strDebName = strDebName.Replace("&", " ")
            strReportData = strReportData & strGlaubiger
            strReportData = Strings.Left(strReportData, 140)

            ' Beträge gleicher Mandate zusammenfassen
            If strSetZahlungsEinzug = True Then
                ' While the next selected row has the same NUMMER, i is advanced and that row's
                ' rounded amount is added. Because the For variable moves inside the body, Next
                ' skips the absorbed rows. Only adjacent rows merge: for A 10.00, A 5.50, B 3.00
                ' the result is A 15.50 and B 3.00, two transactions with CtrlSum 18.50. BIC and
                ' IBAN are then taken from the last merged row.
                blnZahlBetragEbenfalls = True
                Do While blnZahlBetragEbenfalls
                    If i < arlExportRows.Count - 1 Then
                        If gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER").ToString = gvJournal.GetDataRow(arlExportRows.Item(i + 1))("NUMMER").ToString Then
                            i = i + 1
                            dblZahlBetrag = dblZahlBetrag + Math.Round(gvJournal.GetDataRow(arlExportRows.Item(i))("ZAHLBETRAG"), 2)
                        Else
                            blnZahlBetragEbenfalls = False
                        End If
                    Else
                        blnZahlBetragEbenfalls = False
                    End If
                Loop
            End If

            ' One DrctDbtTxInf block per transaction. EndToEndId and MndtId both use NUMMER cut to
            ' 35 characters, the ISO 20022 Max35Text length.
            strXMLData = strXMLData & "         <DrctDbtTxInf>" & vbNewLine
            strXMLData = strXMLData & "                           <PmtId>" & vbNewLine
            strXMLData = strXMLData & "                                <EndToEndId>" & Strings.Left(gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER").ToString, 35) & "</EndToEndId>" & vbNewLine
            strXMLData = strXMLData & "                            </PmtId>" & vbNewLine
            ' The rounded amount is turned into a string in the current culture, and a comma is
            ' replaced by a dot. A German "15,5" becomes "15.5".
            strXMLData = strXMLData & "                            <InstdAmt Ccy=""EUR"">" & Replace(Math.Round(dblZahlBetrag, 2), ",", ".") & "</InstdAmt>" & vbNewLine
            strXMLData = strXMLData & "                            <DrctDbtTx>" & vbNewLine
            strXMLData = strXMLData & "                                <MndtRltdInf>" & vbNewLine
            strXMLData = strXMLData & "                                    <MndtId>" & Strings.Left(gvJournal.GetDataRow(arlExportRows.Item(i))("NUMMER").ToString, 35) & "</MndtId>" & vbNewLine
            ' The export date is written as the mandate signature date, so every transaction in a
            ' file carries the same DtOfSgntr.
            strXMLData = strXMLData & "                                    <DtOfSgntr>" & DateTime.Now.ToString("yyyy-MM-dd") & "</DtOfSgntr>" & vbNewLine
            strXMLData = strXMLData & "                                </MndtRltdInf>" & vbNewLine
            strXMLData = strXMLData & "                                <CdtrSchmeId>" & vbNewLine
            strXMLData = strXMLData & "                                    <Id>" & vbNewLine
            strXMLData = strXMLData & "                                        <PrvtId>" & vbNewLine
            strXMLData = strXMLData & "                                            <Othr>" & vbNewLine
            ' The same creditor identifier from txtGlaubID is repeated in every transaction.
            strXMLData = strXMLData & "                                                <Id>" & strCreditorSatzID & "</Id>" & vbNewLine 'Gläubiger-ID
            strXMLData = strXMLData & "                                                <SchmeNm>" & vbNewLine
            strXMLData = strXMLData & "                                                     <Prtry>SEPA</Prtry>" & vbNewLine
            strXMLData = strXMLData & "                                                </SchmeNm>" & vbNewLine
            strXMLData = strXMLData & "                                            </Othr>" & vbNewLine
            strXMLData = strXMLData & "                                        </PrvtId>" & vbNewLine

            strXMLData = strXMLData & "                                    </Id>" & vbNewLine
            strXMLData = strXMLData & "                                </CdtrSchmeId>" & vbNewLine
            strXMLData = strXMLData & "                            </DrctDbtTx>" & vbNewLine

            'Mandat ID muss vom Gläubiger zugeordnet werden
            strXMLData = strXMLData & "                            <DbtrAgt>" & vbNewLine
            strXMLData = strXMLData & "                                <FinInstnId>" & vbNewLine
            ' The debtor's BIC and IBAN come from the row with spaces removed. Neither value is
            ' checked further here.
            strXMLData = strXMLData & "                                    <BIC>" & gvJournal.GetDataRow(arlExportRows.Item(i))("BIC").ToString.Replace(" ", "") & "</BIC>" & vbNewLine
            strXMLData = strXMLData & "                                </FinInstnId>" & vbNewLine
            strXMLData = strXMLData & "                            </DbtrAgt>" & vbNewLine
            strXMLData = strXMLData & "                            <Dbtr>" & vbNewLine
            strXMLData = strXMLData & "                                <Nm>" & XmlText(strDebName) & "</Nm>" & vbNewLine
            strXMLData = strXMLData & "                            </Dbtr>" & vbNewLine

            strXMLData = strXMLData & "                            <DbtrAcct>" & vbNewLine
            strXMLData = strXMLData & "                                <Id>" & vbNewLine
            strXMLData = strXMLData & "                                    <IBAN>" & gvJournal.GetDataRow(arlExportRows.Item(i))("IBAN").ToString.Replace(" ", "") & "</IBAN>" & vbNewLine
            strXMLData = strXMLData & "                                </Id>" & vbNewLine
            strXMLData = strXMLData & "                            </DbtrAcct>" & vbNewLine
            strXMLData = strXMLData & "                            <RmtInf>" & vbNewLine
            strXMLData = strXMLData & "                                <Ustrd>" & XmlText(strReportData) & "</Ustrd>" & vbNewLine
            strXMLData = strXMLData & "                            </RmtInf>" & vbNewLine
            strXMLData = strXMLData & "         </DrctDbtTxInf>" & vbNewLine
            ' Counts written transactions, so merged runs count once. This value becomes NbOfTxs.
            intZaehlerReport = intZaehlerReport + 1
        Next i

        ' Dateikopfdaten erstellen
        Dim objEncoding As Encoding
        Dim strEncodingName As String
        Try
            ' The encoding setting picks UTF-8 without BOM, UTF-8 with BOM or UTF-16
            ' little-endian. Any other value, including no value, falls back to UTF-8 with BOM.
            Select Case GetSetting("SEPA_MGBEITRAG_ENCODING", "TEXT")
                Case "UTF-8"
                    objEncoding = New UTF8Encoding(False)   'UTF-8 -ohne BOM
                Case "UTF-8 mit BOM"
                    objEncoding = New UTF8Encoding(True)    'UTF-8 mit BOM
                Case "UTF-16"
                    objEncoding = Encoding.Unicode          'UTF-16
                Case Else
                    objEncoding = New UTF8Encoding(True)    'Default = UTF-8 mit BOM
            End Select

            ' The encoding name in the XML declaration is taken from the code page, 1200 giving
            ' "UTF-16" and 65001 giving "UTF-8". This keeps the declaration in line with the bytes
            ' actually written.
            Select Case objEncoding.CodePage
                Case 1200  ' UTF-16
                    strEncodingName = "UTF-16"
                Case 65001 ' UTF-8
                    strEncodingName = "UTF-8"
                Case Else
                    strEncodingName = objEncoding.WebName
            End Select

            ' Opening the writer with append False overwrites the file. If this fails, for example
            ' on a bad path or a locked file, a message is shown, the progress UI is reset and the
            ' method returns before anything is written or updated.
            wrt = New StreamWriter(strSEPAPathFile, False, objEncoding)
        Catch ex As Exception
            MsgBox("Fehler beim Export: " & ex.Message)
            prgBar.Position = 0
            lblStatus.Text = ""
            Cursor = Cursors.Default
            prgBar.Visible = False
            lblStatus.Visible = False
            Exit Sub
        End Try

        ' The header is assembled only now because it needs intZaehlerReport, dblCtrlSum,
        ' dtmFaellig and the creditor fields from the two passes.
        strXMLHeader = "<?xml version=""1.0"" encoding=""" & strEncodingName & """?>" & vbNewLine
        strXMLHeader = strXMLHeader & "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02 pain.008.001.02.xsd"">" & vbNewLine
        strXMLHeader = strXMLHeader & " <CstmrDrctDbtInitn>" & vbNewLine

        strXMLHeader = strXMLHeader & "     <GrpHdr>" & vbNewLine
        strXMLHeader = strXMLHeader & "         <MsgId>" & strE2E & strMsgID & "</MsgId>" & vbNewLine                  ' MsgId
        ' The creation timestamp is the local time in ISO form with no offset.
        strXMLHeader = strXMLHeader & "         <CreDtTm>" & DateTime.Now.ToString("yyyy-MM-dd") & "T" & DateTime.Now.ToString("HH:mm:ss") & "</CreDtTm>" & vbNewLine
        strXMLHeader = strXMLHeader & "         <NbOfTxs>" & intZaehlerReport & "</NbOfTxs>" & vbNewLine                 ' Anzahl Buchungseinträge
        strXMLHeader = strXMLHeader & "         <CtrlSum>" & Replace(Math.Round(dblCtrlSum, 2), ",", ".") & "</CtrlSum>" & vbNewLine       ' Summe der Beträge
        strXMLHeader = strXMLHeader & "         <InitgPty>" & vbNewLine
        strXMLHeader = strXMLHeader & "               <Nm>" & strCreditor & "</Nm>" & vbNewLine
        strXMLHeader = strXMLHeader & "         </InitgPty>" & vbNewLine
        strXMLHeader = strXMLHeader & "     </GrpHdr>" & vbNewLine
        strXMLHeader = strXMLHeader & "     <PmtInf>" & vbNewLine

        ' PmtInfId is "LS00" followed by the same numbers as MsgId.
        strXMLHeader = strXMLHeader & "         <PmtInfId>" & "LS00" & strE2E & strMsgID & "</PmtInfId>" & vbNewLine
        strXMLHeader = strXMLHeader & "         <PmtMtd>DD</PmtMtd>" & vbNewLine                                           ' CreditTransfer = Creditor ueberweist   und  Direct-Debit Debitor wird lastgeschrieben
        ' BtchBookg true asks the bank for one booking over the whole batch instead of one per
        ' transaction.
        strXMLHeader = strXMLHeader & "         <BtchBookg>true</BtchBookg>" & vbNewLine
        ' This count holds the written transactions, as does the GrpHdr count. CtrlSum is the
        ' same in both because merging keeps the total.
        strXMLHeader = strXMLHeader & "         <NbOfTxs>" & intZaehlerReport & "</NbOfTxs>" & vbNewLine                    ' Anzahl exportierter Buchungseinträge
        strXMLHeader = strXMLHeader & "         <CtrlSum>" & Replace(Math.Round(dblCtrlSum, 2), ",", ".") & "</CtrlSum>" & vbNewLine

        strXMLHeader = strXMLHeader & "         <PmtTpInf>" & vbNewLine
        strXMLHeader = strXMLHeader & "             <SvcLvl>" & vbNewLine
        strXMLHeader = strXMLHeader & "                 <Cd>SEPA</Cd>" & vbNewLine
        strXMLHeader = strXMLHeader & "             </SvcLvl>" & vbNewLine
        strXMLHeader = strXMLHeader & "             <LclInstrm>" & vbNewLine
        strXMLHeader = strXMLHeader & "                 <Cd>CORE</Cd>" & vbNewLine
        strXMLHeader = strXMLHeader & "             </LclInstrm>" & vbNewLine

        ' The whole batch is declared as CORE recurring collections (RCUR). No row-level sequence
        ' type is written.
        strXMLHeader = strXMLHeader & "             <SeqTp>RCUR</SeqTp>" & vbNewLine
        strXMLHeader = strXMLHeader & "         </PmtTpInf>" & vbNewLine
        ' The earliest due date from the first pass is the requested collection date for all
        ' transactions.
        strXMLHeader = strXMLHeader & "         <ReqdColltnDt>" & dtmFaellig.ToString("yyyy-MM-dd") & "</ReqdColltnDt>" & vbNewLine

        strXMLHeader = strXMLHeader & "         <Cdtr>" & vbNewLine
        strXMLHeader = strXMLHeader & "             <Nm>" & strCreditor & "</Nm>" & vbNewLine
        strXMLHeader = strXMLHeader & "         </Cdtr>" & vbNewLine
        strXMLHeader = strXMLHeader & "         <CdtrAcct>" & vbNewLine
        strXMLHeader = strXMLHeader & "             <Id>" & vbNewLine
        strXMLHeader = strXMLHeader & "                 <IBAN>" & strCreditorIBAN & "</IBAN>" & vbNewLine
        strXMLHeader = strXMLHeader & "             </Id>" & vbNewLine
        strXMLHeader = strXMLHeader & "         </CdtrAcct>" & vbNewLine
        strXMLHeader = strXMLHeader & "         <CdtrAgt>" & vbNewLine
        strXMLHeader = strXMLHeader & "             <FinInstnId>" & vbNewLine
        strXMLHeader = strXMLHeader & "                 <BIC>" & strCreditorBIC & "</BIC>" & vbNewLine
        strXMLHeader = strXMLHeader & "             </FinInstnId>" & vbNewLine
        strXMLHeader = strXMLHeader & "         </CdtrAgt>" & vbNewLine

        ' Header, transactions and footer are written in this order. WriteLine adds one extra line
        ' break after each part.
        wrt.WriteLine(strXMLHeader)
        wrt.WriteLine(strXMLData)

        strXMLFooter = "        </PmtInf>" & vbNewLine
        strXMLFooter = strXMLFooter & " </CstmrDrctDbtInitn>" & vbNewLine
        strXMLFooter = strXMLFooter & "</Document>" & vbNewLine

        wrt.WriteLine(strXMLFooter)
        ' Closing flushes the buffered text to disk. The messages below are shown only after the
        ' file is complete.
        wrt.Close()
        If blnErr = True Then
            MsgBox("Es sind beim Export Fehler aufgetreten. Bitte kontrollieren Sie die Log-Datei. Sie wurde um die aktuellen Fehler ergänzt." & vbCr & "Zur Info: " & vbCr & "Sie können die Logdatei komplett löschen oder leeren und speichern. Sie wird beim Auftreten des nächsten Fehlers wieder erzeugt und ergänzt.")
            ' The log is opened with its associated application. Without one, a message says so and the export goes on.
            Try
                Process.Start(New ProcessStartInfo With {.FileName = strPathLogFile, .UseShellExecute = True})
            Catch ex As Exception
                MsgBox("Die Log-Datei " & strPathLogFile & " konnte nicht geöffnet werden! " & ex.Message)
            End Try

        Else
            MsgBox("Export der SEPA Datei " & strSEPAPathFile & " erfolgreich!")
        End If

        ' Optionally stamps ZAHLDATUM on every exported row, including merged rows and rows
        ' flagged with IBAN errors. The SQL Server expression uses DATUM_FALLIG, or the server's
        ' current date when that is null. The update matches ID, BEMERKUNG and BUCHUNGSJAHR, the
        ' last taken from the grid column JAHR, and single quotes in text values are doubled.
        If MsgBox("Wollen Sie das Zahldatum der Exportierten Beiträge setzen?", MsgBoxStyle.YesNo, "SEPA Zahldatum") = MsgBoxResult.Yes Then
            Dim strSQLZahlDatum(0) As String
            For i = 0 To arlExportRows.Count - 1
                ' The statement goes into the last array slot, and the array then grows by one so
                ' the next statement gets a fresh slot.
                strSQLZahlDatum(UBound(strSQLZahlDatum)) = "UPDATE WFP32_DOKUMENTE set ZAHLDATUM = ISNULL(DATUM_FALLIG,getdate())
                                            where ID = " & gvJournal.GetDataRow(arlExportRows.Item(i))("ID").ToString & " 
                                            AND BEMERKUNG = '" & gvJournal.GetDataRow(arlExportRows.Item(i))("BEMERKUNG").ToString.Replace("'", "''") & "' 
                                            AND BUCHUNGSJAHR = '" & gvJournal.GetDataRow(arlExportRows.Item(i))("JAHR").ToString.Replace("'", "''") & "' "
                ReDim Preserve strSQLZahlDatum(UBound(strSQLZahlDatum) + 1)
                ' After k statements the upper bound is k, so a batch is sent after 101 statements
                ' or at the last row. The batch is joined with line breaks and runs as one call,
                ' and the array is then reset to a single slot. For 250 rows the batches hold 101,
                ' 101 and 48 statements.
                If i = arlExportRows.Count - 1 OrElse UBound(strSQLZahlDatum) > 100 Then
                    C_Data.ExecuteSQL(Join(strSQLZahlDatum, vbNewLine))
                    ReDim strSQLZahlDatum(0)
                End If
            Next
        End If

        ' The progress UI is reset only after the file is written and the optional update has
        ' finished.
        prgBar.Position = 0
        lblStatus.Text = ""
        Cursor = Cursors.Default
        prgBar.Visible = False
        lblStatus.Visible = False


        ' The protocol is created unless the setting is true. Its template
        ' SEPAExport_Protokoll.repx is loaded from the application's startup folder.
        If GetSetting("SEPA_EXPORT_PROTOKOLL_DEAKTIVIEREN", "NUMBER") <> True Then
            'Protokoll erstellen:
            Dim strReportPath = Path.Combine(Application.StartupPath, "SEPAExport_Protokoll.repx")

            Try
                ' SplashScreen anzeigen

                SplashScreenManager.ShowDefaultWaitForm("Bitte warten", "Das Export-Protokoll wird erstellt...")

                ' Report laden:
                Dim objXtraReporting As XtraReport = CreateReport(strReportPath, False)

                ' Dateiname bestimmen:
                Dim saveFileDialog As New SaveFileDialog()
                saveFileDialog.Filter = "PDF Datei (*.pdf)|*.pdf"
                saveFileDialog.FilterIndex = 1
                ' The dialog is never shown and only composes the path: the configured folder plus
                ' a yyyyMMdd_HHmmss timestamp and the fixed suffix. The PDF goes straight there.
                saveFileDialog.InitialDirectory = GetPathFromSetting("SEPA_MGBEITRAG_PDF_EXPORT_PFAD")
                saveFileDialog.FileName = Path.Combine(saveFileDialog.InitialDirectory, DateTime.Now.ToString("yyyyMMdd_HHmmss") & "_SEPAExport_Protokoll.pdf")

                ' Exportieren:
                objXtraReporting.ExportToPdf(saveFileDialog.FileName, Nothing)

                'PDF anzeigen:
                Dim processStartInfo As New ProcessStartInfo With {
                    .FileName = saveFileDialog.FileName,
                    .UseShellExecute = True
                }
                ' The PDF is opened with the application the shell associates with it.
                Process.Start(processStartInfo)

            Catch ex As Exception
                ' Any failure while loading the report, exporting it or opening the PDF ends in
                ' this message. The SEPA file and any payment-date update are already done at that
                ' point.
                C_MssgBox.ucMssgBox("Fehler beim Laden des Export-Protokolls! " & ex.Message, ucMssgBoxTyp.Exclamation, "Export-Protokoll", "")
            Finally
                ' SplashScreen schließen
                If DevExpress.XtraSplashScreen.SplashScreenManager.Default IsNot Nothing Then
                    ' The wait form is closed only if a default splash screen manager exists, so a
                    ' failure before it was shown does not throw here.
                    DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                End If
            End Try
        End If

    End Sub
#End Region

#Region "CustomReportAddOn"
    ''' <summary>
    ''' Builds a report through CustomReportAddOn. If that returns Nothing, nothing is shown.
    ''' Otherwise the report is loaded into a modal print form flagged as a custom report, and the
    ''' form is disposed once the user closes it.
    ''' </summary>
    Public Shared Sub PrintCustomReportAddOn(IdAddon As Integer, IdsRecord As String, strReportTemplate As String)
        Dim objCustomReport As XtraReport
        objCustomReport = CustomReportAddOn(IdAddon, IdsRecord, strReportTemplate)
        If Not (objCustomReport Is Nothing) Then
            Dim objFRPrint = New F_R_PrintRibb With {.IsCustomReport = True}
            objFRPrint.PrintReport(objCustomReport)
            objFRPrint.ShowDialog()
            objFRPrint.Dispose()
        End If
    End Sub
#End Region

End Class
