' Builds custom add-on reports and writes the older SEPA direct-debit export for the main form.
' CustomReportAddOn takes a header id and a template path, then calls the Get_R_CustAddon
' overloads. Every overload ends in the five-argument one, which copies user, ACL and language
' into C_RepSharedData before it constructs the report. ExportBeitragSEPA_ALT reads the selected
' journal grid rows twice. The first pass totals the amounts, counts transactions, finds the
' earliest due date and logs bad IBANs; the second writes one pain.008.001.02 transaction per row
' or per merged run of rows. It can then stamp ZAHLDATUM on those rows in the database, using
' WriteLog for errors and XmlText to escape values put into the XML.
Option Strict Off
Option Explicit On

Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.XtraReports.UI
Imports DevExpress.Utils.DirectXPaint.Svg
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Diagnostics


Imports ObtaTro.R_CustAddon
Imports MelriTo.C_MssgBox
Imports MelriTo
Imports ObtaTro

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns the finished report for an add-on, or Nothing after a message when the template
    ''' can't be used or loading fails. Only the first id in the comma-separated IdsRecord is used
    ''' as the header id.
    ''' </summary>
    Private Shared Function CustomReportAddOn(IdAddon As Integer, IdsRecord As String, strReportTemplate As String) As DevExpress.XtraReports.UI.XtraReport
        Dim KopfIdss() As String = Split(IdsRecord, ",")
        ' Prefixing "0" turns an empty first id into 0 instead of failing and leaves numbers
        ' unchanged: "57" becomes "057", which converts to 57. A non-numeric id still throws on
        ' the implicit conversion.
        Dim Id_Kopf As Integer = "0" & KopfIdss(0)
        ' An add-on id of 0 means a missing template is tolerated, and the report built without a
        ' template path is kept.
        Dim blnCheckReportAddon As Boolean = IdAddon = 0

        ' The report is first built with an empty template path, so there is something to return
        ' when the template is missing and IdAddon is 0. It is replaced below when the template
        ' file exists.
        Dim CustReport As XtraReport = Get_R_CustAddon("", Id_Kopf, IdAddon)

        If strReportTemplate = "" Or (Not File.Exists(strReportTemplate)) Then
            ' With a non-zero IdAddon, an empty or missing template path shows FE-GL-47 with the
            ' path and returns Nothing.
            If Not blnCheckReportAddon Then
                Meldung("FE-GL-47{" & strReportTemplate & "}", ucMssgBoxTyp.OK, "", "")
                Return Nothing
            End If
        Else
            ' The report storage root is set on the shared Settings.Default instance to the
            ' template's folder before loading. It stays in effect for later report loads.
            DevExpress.XtraReports.Configuration.Settings.Default.StorageOptions.RootDirectory = Path.GetDirectoryName(strReportTemplate)
            Try
                CustReport = Get_R_CustAddon(strReportTemplate, Id_Kopf, IdAddon)
                CustReport.DisplayName = Path.GetFileName(strReportTemplate)
            Catch ex As Exception
                ' A load error shows the full exception text and returns Nothing instead of
                ' propagating.
                ucMssgBox("Fehler: Load Custom Reports AddOn Id [" & IdAddon & "]" & vbCrLf & vbCrLf & ex.ToString, ucMssgBoxTyp.OK, "", "")
                Return Nothing
            End Try
        End If
        ' The overloads used above pass no item ids and no parameters, so Get_R_CustAddon never
        ' creates the document for them. It is created here.
        CustReport.CreateDocument()
        Return CustReport
    End Function

    ''' <summary>
    ''' Shorthand overload: it passes an empty item-id list and an empty parameter dictionary, so
    ''' the full overload returns the report without creating its document.
    ''' </summary>
    Public Shared Function Get_R_CustAddon(PathReportTemplate As String, ID_Kopf As String, ID_AddOn As Integer) As XtraReport
        Return Get_R_CustAddon(PathReportTemplate, ID_Kopf, ID_AddOn, "", New Dictionary(Of String, Object)())
    End Function

    ''' <summary>
    ''' Same as above, but with item ids; a non-empty list makes the full overload create the
    ''' document.
    ''' </summary>
    Public Shared Function Get_R_CustAddon(PathReportTemplate As String, ID_Kopf As String, ID_AddOn As Integer, Ids_Items As String) As XtraReport
        Return Get_R_CustAddon(PathReportTemplate, ID_Kopf, ID_AddOn, Ids_Items, New Dictionary(Of String, Object)())
    End Function

    ''' <summary>
    ''' Builds a report for a header id and an add-on id, optionally limited to selected item ids
    ''' and given custom parameters. The document is created here only when item ids or parameters
    ''' were applied; otherwise the caller must call CreateDocument.
    ''' </summary>
    Public Shared Function Get_R_CustAddon(PathReportTemplate As String, ID_Kopf As String, ID_AddOn As Integer, Ids_Items As String, colParametrs As Dictionary(Of String, Object)) As XtraReport
        ' Runs before the report is constructed, so C_RepSharedData already holds the current
        ' user, ACL and language when R_CustAddon is created.
        FillReportVaribles()
        Dim CustReport As New ObtaTro.R_CustAddon(PathReportTemplate, ID_Kopf, ID_AddOn, False)
        Dim CreateDocument As Boolean = False

        If Not Ids_Items = "" Then
            CustReport.FillAddOnSelIds(Ids_Items)
            CreateDocument = True
        End If

        If colParametrs.Count > 0 Then
            CustReport.FillAddCustomParameters(colParametrs)
            CreateDocument = True
        End If

        Dim intNr As Integer

        For intNr = 0 To CustReport.Parameters.Count - 1
            Dim pa As DevExpress.XtraReports.Parameters.Parameter = CustReport.Parameters(intNr)
        Next

        If CreateDocument Then
            CustReport.CreateDocument()
        End If

        Return CustReport
    End Function

    ''' <summary>
    ''' Copies the current user id, ACL id and UI language from the application's shared state into
    ''' the report shared state.
    ''' </summary>
    Private Shared Sub FillReportVaribles()
        C_RepSharedData.ID_USER = C_SharedData.ID_User
        C_RepSharedData.ID_ACL = C_SharedData.ID_ACL
        C_RepSharedData.Language = WfpLoc.C_Loc.Language
    End Sub

    ''' <summary>
    ''' Writes the selected bank-debit bookings of gvJournal to strSEPAPathFile, overwriting it, as
    ''' one SEPA CORE recurring direct-debit batch. Rows with a bad IBAN are logged but still
    ''' written. Afterwards the user may set ZAHLDATUM for all exported rows.
    ''' </summary>
    Private Sub ExportBeitragSEPA_ALT(strSEPAPathFile As String)
        Dim decBetragAufBuchung As Decimal
        Dim intBuchcount As Integer
        Dim intZaehler As Integer = 0
        Dim strIBAN As String = ""
        Dim strMandantBIC As String = ""
        Dim strMandantName As String = ""
        Dim strFileZeile1 As String = ""
        Dim strFileZeile = ""
        Dim strFileZeile4 = ""
        Dim strFileZeileEnd = ""
        Dim strHeaderVZW As String = ""
        Dim strGlaeubigerId As String = ""
        Dim strMandantNameKtoInhaber As String = ""
        Dim strGWZusatzInfo As String = ""
        Dim decGesamtsumme As Decimal
        Dim boolPaymentError As Boolean = False
        ' The setting is read late-bound. When it compares equal to True, consecutive rows with
        ' the same NUMMER are treated as one transaction in both passes.
        Dim blnCZusammenfassen As Object = GetSetting("SEPA_GEBUEHREN_ZUSAMMENFASSEN", "NUMBER")

        Dim lngPaymentErrorCount As Long = 0

        decBetragAufBuchung = 0
        intBuchcount = 0

        intZaehler = 0

        strIBAN = ""

        strMandantBIC = ""

        strMandantName = ""
        strFileZeile1 = ""
        strFileZeile = ""
        strFileZeile4 = ""
        strFileZeileEnd = ""
        decGesamtsumme = 0
        intBuchcount = 0
        Dim strBuchungsnummer As String = ""

        Dim arIdsToWrite As New ArrayList

        Dim Zeile As Integer
        ' Only selected rows whose ZAHLART is BANKEINZUG are exported. Their row handles are kept
        ' in selection order, and the counting and merging below depend on that order.
        For Each GridRowIndex As Integer In gvJournal.GetSelectedRows
            If gvJournal.GetDataRow(GridRowIndex)("ZAHLART").ToString = "BANKEINZUG" Then
                arIdsToWrite.Add(GridRowIndex)
            End If
        Next

        ' With nothing to export, FE-GL-01 is shown and no file is written.
        If arIdsToWrite.Count = 0 Then
            Meldung("FE-GL-01", ucMssgBoxTyp.OK, "", "")
            Exit Sub
        End If
        Dim strMandantNr As String = ""

        Dim dat As Date
        dat = Nothing

        ' First pass: totals, transaction count, collection date, creditor data and IBAN check;
        ' nothing is written to the file yet.
        For Zeile = 0 To arIdsToWrite.Count - 1

            decBetragAufBuchung = gvJournal.GetDataRow(arIdsToWrite(Zeile))("ZAHLBETRAG")
            ' CtrlSum is the total of every row, merged or not, so it equals the sum of the
            ' InstdAmt values written later.
            decGesamtsumme = decGesamtsumme + decBetragAufBuchung
            ' Counts transactions the same way the second pass writes them: a new one on the first
            ' row, on every row when not merging, or whenever NUMMER changes from the previous
            ' row. Example with merging: NUMMER A, A, B gives 2; without merging it gives 3.
            If Zeile = 0 OrElse Not (blnCZusammenfassen = True) OrElse gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER").ToString <> gvJournal.GetDataRow(arIdsToWrite(Zeile - 1))("NUMMER").ToString Then intBuchcount = intBuchcount + 1

            ' strBuchungsnummer keeps the first row's NUMMER, and strMandantNr ends as the last
            ' row's NUMMER (empty when there is only one row). Both together form MsgId and
            ' PmtInfId.
            If Zeile = 0 Then strBuchungsnummer = gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER") Else strMandantNr = gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER")


            ' dat ends as the earliest FAELLIG of all rows and becomes the single ReqdColltnDt for
            ' the whole batch.
            If Zeile = 0 Then
                dat = gvJournal.GetDataRow(arIdsToWrite(Zeile))("FAELLIG")
            End If
            If dat > gvJournal.GetDataRow(arIdsToWrite(Zeile))("FAELLIG") Then
                dat = gvJournal.GetDataRow(arIdsToWrite(Zeile))("FAELLIG")
            End If


            ' Creditor IBAN, BIC, name and creditor id are read from the form while the first
            ' transaction is counted. Spaces are removed and the name is cut to 70 characters.
            If intBuchcount <= 1 Then
                strIBAN = txtIBAN.Text().Replace(" ", "")
                strMandantBIC = txtBIC.Text.Replace(" ", "")
                strMandantName = Strings.Left(txtMandant.Text, 70)
                strGlaeubigerId = txtGlaubID.Text
            End If

            'kontrolle ob IBAN in Ordnung ist
            If ((Not gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", "").Length = 22) And Strings.Left(gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", ""), 2) = "DE") Or
                ((Not gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", "").Length = 20) And Strings.Left(gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", ""), 2) = "AT") Or
                ((Not gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", "").Length = 21) And Strings.Left(gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", ""), 2) = "CH") Or
                gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", "").Length = 0 Then
                ' Spaces are removed before the check. Only DE (22), AT (20) and CH (21) IBANs are
                ' length-checked, so other country prefixes pass, and an empty IBAN always counts
                ' as an error. The row stays in the export; only the log and the final message
                ' reflect it.
                WriteLog(gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER").ToString & " " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("NAME").ToString & " " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("VORNAME").ToString & " IBAN hat nicht die erforderliche Länge. " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString().Replace(" ", ""))
                lngPaymentErrorCount = lngPaymentErrorCount + 1
                boolPaymentError = True
            End If
        Next

        If boolPaymentError Then
            ' One summary line follows the per-row entries, with the error count, the transaction
            ' count and the total.
            WriteLog("Es sind " & lngPaymentErrorCount & " Fehler von gesamt " & intBuchcount & " Buchungen aufgetreten. Kontrollsumme: EUR " & decGesamtsumme)
        End If


        ' UTF8Encoding(True) writes a byte-order mark, and append False replaces any existing
        ' file.
        Dim unicodingEncoding As System.Text.Encoding = New UTF8Encoding(True)
        Dim strWriter As StreamWriter = New StreamWriter(strSEPAPathFile, False, unicodingEncoding)
        ' Header schreiben
        strFileZeile1 = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf

        strFileZeile1 = strFileZeile1 & "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02 pain.008.001.02.xsd"">" & vbCrLf
        strFileZeile1 = strFileZeile1 & " <CstmrDrctDbtInitn>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "     <GrpHdr>" & vbCrLf
        ' MsgId joins the first and last NUMMER; with one row it is just that NUMMER.
        strFileZeile1 = strFileZeile1 & "         <MsgId>" & XmlText(strBuchungsnummer & strMandantNr) & "</MsgId>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <CreDtTm>" & Date.Now.ToString("yyyy-MM-dd") & "T" & Date.Now.ToString("HH:mm:ss") & "</CreDtTm>" & vbCrLf
        ' NbOfTxs comes from the first-pass count, so it agrees with the number of DrctDbtTxInf
        ' blocks the second pass writes.
        strFileZeile1 = strFileZeile1 & "         <NbOfTxs>" & intBuchcount & "</NbOfTxs>" & vbCrLf
        ' The amount is converted with the current culture, so a decimal comma becomes the point
        ' XML expects. For example, 1234,5 becomes "1234.5".
        strFileZeile1 = strFileZeile1 & "         <CtrlSum>" & Replace(decGesamtsumme, ",", ".") & "</CtrlSum>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <InitgPty>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "               <Nm>" & XmlText(strMandantName) & "</Nm>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         </InitgPty>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "     </GrpHdr>" & vbCrLf

        strFileZeile1 = strFileZeile1 & "     <PmtInf>" & vbCrLf
        ' PmtInfId is the MsgId value with the prefix "LS00".
        strFileZeile1 = strFileZeile1 & "         <PmtInfId>" & XmlText("LS00" & strBuchungsnummer & strMandantNr) & "</PmtInfId>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <PmtMtd>DD</PmtMtd>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <BtchBookg>true</BtchBookg>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <NbOfTxs>" & intBuchcount & "</NbOfTxs>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <CtrlSum>" & Replace(decGesamtsumme, ",", ".") & "</CtrlSum>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <PmtTpInf>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             <SvcLvl>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "                 <Cd>SEPA</Cd>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             </SvcLvl>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             <LclInstrm>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "                 <Cd>CORE</Cd>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             </LclInstrm>" & vbCrLf
        ' Every transaction in the file goes out as CORE with sequence type RCUR and batch
        ' booking; these values are fixed and not taken from the rows.
        strFileZeile1 = strFileZeile1 & "             <SeqTp>RCUR</SeqTp>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         </PmtTpInf>" & vbCrLf
        ' The earliest due date of all selected rows is the collection date for the whole batch.
        strFileZeile1 = strFileZeile1 & "         <ReqdColltnDt>" & dat.ToString("yyyy-MM-dd") & "</ReqdColltnDt>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <Cdtr>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             <Nm>" & XmlText(strMandantName) & "</Nm>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         </Cdtr>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <CdtrAcct>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             <Id>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "                 <IBAN>" & XmlText(strIBAN) & "</IBAN>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             </Id>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         </CdtrAcct>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         <CdtrAgt>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             <FinInstnId>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "                 <BIC>" & XmlText(strMandantBIC) & "</BIC>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "             </FinInstnId>" & vbCrLf
        strFileZeile1 = strFileZeile1 & "         </CdtrAgt>" & vbCrLf

        ' The header leaves PmtInf open. The transaction blocks and then the footer are written
        ' after it, so these three writes must stay in this order.
        strWriter.WriteLine(strFileZeile1)

        'Datei zu laufen
        For Zeile = 0 To arIdsToWrite.Count - 1
            ' Second pass: one DrctDbtTxInf per row or per merged run, starting with this row's
            ' amount.
            decBetragAufBuchung = gvJournal.GetDataRow(arIdsToWrite(Zeile))("ZAHLBETRAG")

            ' A purpose typed on the form wins. Otherwise merged exports use "Beiträge", and
            ' unmerged ones use the row's BEMERKUNG.
            If txtVerwendungszweck.Text = "" Then
                If (blnCZusammenfassen = True) Then
                    strHeaderVZW = "Beiträge"
                Else
                    strHeaderVZW = gvJournal.GetDataRow(arIdsToWrite(Zeile))("BEMERKUNG").ToString
                End If
            Else
                strHeaderVZW = txtVerwendungszweck.Text
            End If

            ' Remittance text is the purpose after ReplaceUmlaute, then the optional hectare
            ' value, then the mandate number, cut to 140 characters. For purpose T, HEKTAR 12 and
            ' NUMMER 4711 this gives "T 12ha  MandatNr.: 4711"; with an empty HEKTAR it gives "T
            ' MandatNr.: 4711".
            strFileZeile4 = ReplaceUmlaute(strHeaderVZW) & " " & IIf(gvJournal.GetDataRow(arIdsToWrite(Zeile))("HEKTAR").ToString <> "", gvJournal.GetDataRow(arIdsToWrite(Zeile))("HEKTAR").ToString & "ha ", "") & " MandatNr.: " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER").ToString
            strFileZeile4 = Strings.Left(strFileZeile4, 140)
            ' Debtor name is "NAME VORNAME, PLZ ORT, STRASSE", cut to 70 characters, with each &
            ' replaced by a space.
            strMandantNameKtoInhaber = gvJournal.GetDataRow(arIdsToWrite(Zeile))("NAME").ToString & " " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("VORNAME").ToString & ", " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("PLZ").ToString & " " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("ORT").ToString & ", " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("STRASSE").ToString
            strMandantNameKtoInhaber = Strings.Left(strMandantNameKtoInhaber, 70)
            strMandantNameKtoInhaber = strMandantNameKtoInhaber.Replace("&", " ")
            strFileZeile4 = strFileZeile4 & strGWZusatzInfo & ""
            strFileZeile4 = Strings.Left(strFileZeile4, 140)
            Dim blnZ As Boolean = False

            ' Advances Zeile over the following rows with the same NUMMER and adds their amounts.
            ' Zeile is the For variable, so Next carries on after the run. Example: A 10, A 5, B 7
            ' gives A 15 and B 7. The remittance text and debtor name come from the run's first
            ' row, but the ids, BIC and IBAN written below come from its last row.
            If blnCZusammenfassen = True Then
                blnZ = True
                Do While blnZ
                    If Zeile < arIdsToWrite.Count - 1 Then
                        'If falls ein Benutzer 2 buchungen hat muss als Verwendungszweck 2 geschrieben werden
                        If gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER").ToString = gvJournal.GetDataRow(arIdsToWrite(Zeile + 1))("NUMMER").ToString Then
                            Zeile = Zeile + 1
                            decBetragAufBuchung = decBetragAufBuchung + gvJournal.GetDataRow(arIdsToWrite(Zeile))("ZAHLBETRAG")
                        Else
                            blnZ = False
                        End If
                    Else
                        blnZ = False
                    End If
                Loop
            End If

            strFileZeile = "         <DrctDbtTxInf>" & vbCrLf
            strFileZeile = strFileZeile & "                           <PmtId>" & vbCrLf
            ' EndToEndId and MndtId are both the row's NUMMER cut to 35 characters.
            strFileZeile = strFileZeile & "                                <EndToEndId>" & XmlText(Strings.Left(gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER").ToString, 35)) & "</EndToEndId>" & vbCrLf
            strFileZeile = strFileZeile & "                            </PmtId>" & vbCrLf
            strFileZeile = strFileZeile & "                            <InstdAmt Ccy=""EUR"">" & Replace(decBetragAufBuchung, ",", ".") & "</InstdAmt>" & vbCrLf
            strFileZeile = strFileZeile & "                            <DrctDbtTx>" & vbCrLf
            strFileZeile = strFileZeile & "                                <MndtRltdInf>" & vbCrLf
            strFileZeile = strFileZeile & "                                    <MndtId>" & XmlText(Strings.Left(gvJournal.GetDataRow(arIdsToWrite(Zeile))("NUMMER").ToString, 35)) & "</MndtId>" & vbCrLf
            ' The signature date written is the export date.
            strFileZeile = strFileZeile & "                                    <DtOfSgntr>" & Date.Now.ToString("yyyy-MM-dd") & "</DtOfSgntr>" & vbCrLf
            strFileZeile = strFileZeile & "                                </MndtRltdInf>" & vbCrLf
            strFileZeile = strFileZeile & "                                <CdtrSchmeId>" & vbCrLf
            strFileZeile = strFileZeile & "                                    <Id>" & vbCrLf
            strFileZeile = strFileZeile & "                                        <PrvtId>" & vbCrLf
            strFileZeile = strFileZeile & "                                            <Othr>" & vbCrLf
            ' The creditor id is the value read from the form in the first pass, the same for
            ' every transaction.
            strFileZeile = strFileZeile & "                                                <Id>" & XmlText(strGlaeubigerId) & "</Id>" & vbCrLf
            strFileZeile = strFileZeile & "                                                <SchmeNm>" & vbCrLf
            strFileZeile = strFileZeile & "                                                     <Prtry>SEPA</Prtry>" & vbCrLf
            strFileZeile = strFileZeile & "                                                </SchmeNm>" & vbCrLf
            strFileZeile = strFileZeile & "                                            </Othr>" & vbCrLf
            strFileZeile = strFileZeile & "                                        </PrvtId>" & vbCrLf
            strFileZeile = strFileZeile & "                                    </Id>" & vbCrLf
            strFileZeile = strFileZeile & "                                </CdtrSchmeId>" & vbCrLf
            strFileZeile = strFileZeile & "                            </DrctDbtTx>" & vbCrLf
            strFileZeile = strFileZeile & "                            <DbtrAgt>" & vbCrLf
            strFileZeile = strFileZeile & "                                <FinInstnId>" & vbCrLf
            ' Spaces are removed from the debtor BIC and IBAN before escaping.
            strFileZeile = strFileZeile & "                                    <BIC>" & XmlText(gvJournal.GetDataRow(arIdsToWrite(Zeile))("BIC").ToString.Replace(" ", "")) & "</BIC>" & vbCrLf
            strFileZeile = strFileZeile & "                                </FinInstnId>" & vbCrLf
            strFileZeile = strFileZeile & "                            </DbtrAgt>" & vbCrLf
            strFileZeile = strFileZeile & "                            <Dbtr>" & vbCrLf
            strFileZeile = strFileZeile & "                                <Nm>" & XmlText(strMandantNameKtoInhaber) & "</Nm>" & vbCrLf
            strFileZeile = strFileZeile & "                            </Dbtr>" & vbCrLf
            strFileZeile = strFileZeile & "                            <DbtrAcct>" & vbCrLf
            strFileZeile = strFileZeile & "                                <Id>" & vbCrLf
            strFileZeile = strFileZeile & "                                    <IBAN>" & XmlText(gvJournal.GetDataRow(arIdsToWrite(Zeile))("IBAN").ToString.Replace(" ", "")) & "</IBAN>" & vbCrLf
            strFileZeile = strFileZeile & "                                </Id>" & vbCrLf
            strFileZeile = strFileZeile & "                            </DbtrAcct>" & vbCrLf
            strFileZeile = strFileZeile & "                            <RmtInf>" & vbCrLf
            strFileZeile = strFileZeile & "                                <Ustrd>" & XmlText(strFileZeile4) & "</Ustrd>" & vbCrLf
            strFileZeile = strFileZeile & "                            </RmtInf>" & vbCrLf
            strFileZeile = strFileZeile & "         </DrctDbtTxInf>" & vbCrLf
            intZaehler = intZaehler + 1
            strWriter.WriteLine(strFileZeile)

        Next Zeile

        ' Footer schreiben
        strFileZeileEnd = "        </PmtInf>" & vbCrLf
        strFileZeileEnd = strFileZeileEnd & " </CstmrDrctDbtInitn>" & vbCrLf
        strFileZeileEnd = strFileZeileEnd & "</Document>" & vbCrLf
        ' The footer closes PmtInf, CstmrDrctDbtInitn and Document, which the header opened.
        strWriter.WriteLine(strFileZeileEnd)

        ' Closing flushes the file before the result message is shown.
        strWriter.Close()

        If boolPaymentError Then
            MsgBox("Es sind beim Export fehler aufgetreten. Bitte kontrollieren Sie die Log-Datei. Sie wurde um die aktuellen Fehler ergänzt." & vbCr &
                   "Zur Info: " & vbCr &
                   "Sie können die Logdatei komplett löschen oder leeren und speichern. Sie wird beim Auftreten des nächsten Fehlers wieder erzeugt und ergänzt.")
            ' Opens the log file in its associated application through the shell.
            Process.Start(New ProcessStartInfo(strPathLogFile) With {.UseShellExecute = True})
        Else
            MsgBox("Export der SEPA Datei " & strSEPAPathFile & " erfolgreich!")
        End If

        Dim msg = MsgBox("Wollen Sie das Zahldatum der Exportierten Beiträge setzen?", MsgBoxStyle.YesNo, "SEPA Zahldatum")
        If msg = MsgBoxResult.Yes Then
            Dim strSQL(0) As String

            For Zeile = 0 To arIdsToWrite.Count - 1

                ' One UPDATE per exported row, including every row merged into a transaction and
                ' rows with IBAN errors. ID, BEMERKUNG and JAHR must all match, and single quotes
                ' are doubled in the text values.
                strSQL(UBound(strSQL)) = "UPDATE MIDETOR32_DOKUMENTE set ZAHLDATUM = getdate() 
                                            where ID = " & gvJournal.GetDataRow(arIdsToWrite(Zeile))("ID").ToString & " 
                                            AND BEMERKUNG = '" & gvJournal.GetDataRow(arIdsToWrite(Zeile))("BEMERKUNG").ToString.Replace("'", "''") & "' 
                                            AND BUCHUNGSJAHR = '" & gvJournal.GetDataRow(arIdsToWrite(Zeile))("JAHR").ToString.Replace("'", "''") & "' "

                ' The array grows by one slot after each statement, so after k statements UBound
                ' is k and the last slot is empty.
                ReDim Preserve strSQL(UBound(strSQL) + 1)

                ' Statements are sent in batches joined by line breaks, once 101 have gathered
                ' (UBound 101 > 100) or at the last row, and the array is then reset to one empty
                ' slot. Example: 250 rows run as batches of 101, 101 and 48.
                If Zeile = arIdsToWrite.Count - 1 OrElse UBound(strSQL) > 100 Then
                    WfpDAL.C_Data.ExecuteSQL(Join(strSQL, vbCrLf))
                    ReDim strSQL(0)
                End If

            Next Zeile

        End If

        Dim strPathXrep As String = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "SEPAExport_Protokoll.repx")

    End Sub

    ''' <summary>
    ''' This appends to the log, creating it if missing. Each line is prefixed with
    ''' "yyyyMMdd_HHmmss;".
    ''' </summary>
    Private Sub WriteLog(strText As String)
        ' A writer is opened and closed on every call, so each entry is on disk before the export
        ' later opens the log in the shell.
        Dim strWriter As StreamWriter = New StreamWriter(strPathLogFile, True, System.Text.Encoding.UTF8)
        strWriter.WriteLine(Date.Now.ToString("yyyyMMdd_HHmmss") & ";" & strText)
        strWriter.Close()
    End Sub

    ''' <summary>
    ''' Escapes &lt;, &gt;, &amp;, " and ' as XML entities; for example "A&amp;B" becomes
    ''' "A&amp;amp;B". Escape returns Nothing for Nothing, and that becomes an empty string.
    ''' </summary>
    Private Shared Function XmlText(strValue As String) As String
        Return If(System.Security.SecurityElement.Escape(strValue), "")
    End Function


End Class
