Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Writes the XRechnung of one document: a UBL 2.1 invoice (CIUS XRechnung 3.0) from the three tables of
''' cust_wfp_SEPA_XRECHNUNG_SEL: 'Rechnungsdaten' (one row: invoice, seller, buyer, payment, totals),
''' 'Rechnungspositionen' (the lines) and 'RechnungsAbschlage' (instalments already paid).
''' </summary>
Public Class XRech

    ''' <summary>
    ''' The root element uses the Invoice namespace with prefix "ubl", and the cac and cbc prefixes
    ''' are declared as attributes on that root. All nested elements written through Cac and Cbc
    ''' therefore share these two declarations.
    ''' </summary>
    Private Const NS_INV As String = "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"
    Private Const NS_CAC As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
    Private Const NS_CBC As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
    Private Const CUSTOMIZATION_ID As String = "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0"
    Private Const PROFILE_ID As String = "urn:fdc:peppol.eu:2017:poacc:billing:01:1.0"

    ''' <summary>The message of the last failed GenXML (all missing or wrong values, one per line).</summary>
    Public errSepa As String = ""

    ''' <summary>
    ''' Fixed when the object is built and reused for every GenXML call. When it is empty,
    ''' BuyerReference falls back to KAEUFER_NUMMER of each document.
    ''' </summary>
    Private ReadOnly strLeitwegID As String

    ''' <summary>
    ''' Opened by SchreibeRechnung and closed in its Finally. The helpers Cac, Cbc, Geld,
    ''' Steuerkategorie and Anschrift write through it, so they may only be called while
    ''' SchreibeRechnung has it open.
    ''' </summary>
    Private wrt As XmlWriter
    ''' <summary>
    ''' Replaced only when a document has a non-empty WAEHRUNG. Geld writes it as currencyID on
    ''' every amount, and it also becomes DocumentCurrencyCode.
    ''' </summary>
    Private strWaehrung As String = "EUR"

    ''' <summary>
    ''' Mandant and user of the export (not part of the invoice); the Leitweg-ID is the buyer reference
    ''' (BT-10) and, when empty, the buyer's number stands in its place.
    ''' </summary>
    Public Sub New(mandant As String, benutzer As String, leitwegID As String)
        strLeitwegID = leitwegID
    End Sub

    ''' <summary>
    ''' Writes the invoice to strPathFile. Returns 1 on success; otherwise 0, with the reasons in arrErr and
    ''' errSepa. A due date missing in the data is the invoice date plus intZahlungszielTage days.
    ''' </summary>
    Public Function GenXML(dtKopf As DataTable, dtPos As DataTable, dtAbschlag As DataTable, strPathFile As String,
                           intZahlungszielTage As Integer, ByRef arrErr As ArrayList) As Integer
        ' A fresh list is handed back through ByRef and errSepa is cleared, so a message from an
        ' earlier failed call is never shown for this one.
        arrErr = New ArrayList
        errSepa = ""

        ' The checks run in order. A missing header hides the position check, and the four
        ' required fields are only checked when both tables have rows, in which case every missing
        ' field is reported together.
        If dtKopf Is Nothing OrElse dtKopf.Rows.Count = 0 Then
            arrErr.Add("Keine Rechnungsdaten gefunden.")
        ElseIf dtPos Is Nothing OrElse dtPos.Rows.Count = 0 Then
            arrErr.Add("Keine Rechnungspositionen gefunden.")
        Else
            Dim k As DataRow = dtKopf.Rows(0)
            ' Wert trims, so a value of only spaces counts as missing. These checks only test
            ' presence: a RECHNUNGSDATUM that is not a date passes here, fails in CDate and is
            ' reported through the Catch below.
            For Each pflicht In {"RECHNUNGSNUMMER", "RECHNUNGSDATUM", "VERKAEUFER_NAME", "KAEUFER_NAME"}
                If Wert(k, pflicht) = "" Then arrErr.Add("Pflichtangabe fehlt: " & pflicht)
            Next
        End If

        If arrErr.Count = 0 Then
            Try
                ' GetDirectoryName gives "" for a bare file name, and then no folder is created.
                ' CreateDirectory does nothing if the folder already exists.
                Dim dir As String = Path.GetDirectoryName(strPathFile)
                If dir <> "" Then Directory.CreateDirectory(dir)
                SchreibeRechnung(dtKopf.Rows(0), dtPos, dtAbschlag, strPathFile, intZahlungszielTage)
            Catch ex As Exception
                ' Any exception while writing, such as an unparsable date, a non-numeric amount or
                ' an IO error, becomes one line of the message. A file already opened by
                ' XmlWriter.Create may be left partly written.
                arrErr.Add(ex.Message)
            End Try
        End If

        If arrErr.Count > 0 Then
            ' Example: if only the date is missing, errSepa reads "XRechnung a.xml:", then
            ' "Pflichtangabe fehlt: RECHNUNGSDATUM" on the next line.
            errSepa = "XRechnung " & Path.GetFileName(strPathFile) & ":" & vbCrLf & String.Join(vbCrLf, arrErr.ToArray())
            Return 0
        End If
        Return 1
    End Function

    Private Sub SchreibeRechnung(k As DataRow, dtPos As DataTable, dtAbschlag As DataTable, strPathFile As String, intZahlungszielTage As Integer)
        If Wert(k, "WAEHRUNG") <> "" Then strWaehrung = Wert(k, "WAEHRUNG")

        ' Lines and VAT breakdown: net per VAT rate, tax per rate rounded to cents (EN 16931 BR-CO-17).
        Dim steuersaetze As New SortedDictionary(Of Decimal, Decimal)
        Dim summeNetto As Decimal = 0
        For Each p As DataRow In dtPos.Rows
            Dim netto As Decimal = Betrag(p, "NETTO")
            Dim satz As Decimal = Betrag(p, "MWST_PROZENT")
            If Not steuersaetze.ContainsKey(satz) Then steuersaetze(satz) = 0
            steuersaetze(satz) += netto
            summeNetto += netto
        Next
        Dim summeSteuer As Decimal = 0
        For Each satz In steuersaetze.Keys
            ' Tax is rounded once per rate group, not per line. Example: 150.50 × 19 / 100 =
            ' 28.595, rounded away from zero to 28.60. The 0 % group adds nothing, so summeSteuer
            ' = 28.60 and summeBrutto = 199.10.
            summeSteuer += Math.Round(steuersaetze(satz) * satz / 100, 2, MidpointRounding.AwayFromZero)
        Next
        Dim summeBrutto As Decimal = summeNetto + summeSteuer
        Dim summeAbschlag As Decimal = 0
        If dtAbschlag IsNot Nothing Then
            For Each a As DataRow In dtAbschlag.Rows
                ' Instalments are added as they come, and a blank BETRAG counts as 0.
                summeAbschlag += Betrag(a, "BETRAG")
            Next
        End If
        ' The document's own gross amount is what is collected; a cent from rounding goes into BT-114.
        Dim rundung As Decimal = If(Wert(k, "BRUTTO") = "", 0, Betrag(k, "BRUTTO") - summeBrutto)

        Dim datum As Date = CDate(k("RECHNUNGSDATUM"))
        ' The form passes 12, so a document without FAELLIGKEIT is due 12 days after its invoice
        ' date.
        Dim faellig As Date = If(Wert(k, "FAELLIGKEIT") = "", datum.AddDays(intZahlungszielTage), CDate(k("FAELLIGKEIT")))

        ' UTF8Encoding(False) writes the file without a byte order mark.
        Dim settings As New XmlWriterSettings With {.Indent = True, .Encoding = New UTF8Encoding(False)}
        wrt = XmlWriter.Create(strPathFile, settings)
        Try
            wrt.WriteStartDocument()
            ' UBL defines its elements as ordered sequences, so the calls below follow that order.
            ' Moving a block, for example putting InvoiceLine before LegalMonetaryTotal, would
            ' produce a document that does not validate against the schema.
            wrt.WriteStartElement("ubl", "Invoice", NS_INV)
            wrt.WriteAttributeString("xmlns", "cac", Nothing, NS_CAC)
            wrt.WriteAttributeString("xmlns", "cbc", Nothing, NS_CBC)
            Cbc("CustomizationID", CUSTOMIZATION_ID)
            Cbc("ProfileID", PROFILE_ID)
            Cbc("ID", Wert(k, "RECHNUNGSNUMMER"))
            Cbc("IssueDate", datum.ToString("yyyy-MM-dd"))
            Cbc("DueDate", faellig.ToString("yyyy-MM-dd"))
            ' 380 is the UNTDID 1001 code for a commercial invoice.
            Cbc("InvoiceTypeCode", "380")
            If Wert(k, "VERWENDUNGSZWECK") <> "" Then Cbc("Note", Wert(k, "VERWENDUNGSZWECK"))
            Cbc("DocumentCurrencyCode", strWaehrung)
            Cbc("BuyerReference", If(strLeitwegID <> "", strLeitwegID, Wert(k, "KAEUFER_NUMMER")))

            ' Seller: the forestry association, identified by its SEPA creditor id.
            Cac("AccountingSupplierParty")
            ' Each Cac opens an element that needs its own WriteEndElement. The two calls at the
            ' end of this block close Party and then AccountingSupplierParty.
            Cac("Party")
            If Wert(k, "VERKAEUFER_EMAIL") <> "" Then Cbc("EndpointID", Wert(k, "VERKAEUFER_EMAIL"), "schemeID", "EM")
            If Wert(k, "GLAUBIGER_ID") <> "" Then
                Cac("PartyIdentification") : Cbc("ID", Wert(k, "GLAUBIGER_ID"), "schemeID", "SEPA") : wrt.WriteEndElement()
            End If
            Anschrift(k, "VERKAEUFER_")
            If Wert(k, "VERKAEUFER_USTID") <> "" Then
                Cac("PartyTaxScheme") : Cbc("CompanyID", Wert(k, "VERKAEUFER_USTID"))
                ' The two end calls close TaxScheme and then PartyTaxScheme.
                Cac("TaxScheme") : Cbc("ID", "VAT") : wrt.WriteEndElement() : wrt.WriteEndElement()
            End If
            Cac("PartyLegalEntity") : Cbc("RegistrationName", Wert(k, "VERKAEUFER_NAME")) : wrt.WriteEndElement()
            Cac("Contact")
            Cbc("Name", Wert(k, "VERKAEUFER_NAME"))
            If Wert(k, "VERKAEUFER_TELEFON") <> "" Then Cbc("Telephone", Wert(k, "VERKAEUFER_TELEFON"))
            If Wert(k, "VERKAEUFER_EMAIL") <> "" Then Cbc("ElectronicMail", Wert(k, "VERKAEUFER_EMAIL"))
            wrt.WriteEndElement()
            wrt.WriteEndElement() : wrt.WriteEndElement()

            ' Buyer: the member.
            Cac("AccountingCustomerParty")
            Cac("Party")
            If Wert(k, "KAEUFER_EMAIL") <> "" Then Cbc("EndpointID", Wert(k, "KAEUFER_EMAIL"), "schemeID", "EM")
            If Wert(k, "KAEUFER_NUMMER") <> "" Then
                Cac("PartyIdentification") : Cbc("ID", Wert(k, "KAEUFER_NUMMER")) : wrt.WriteEndElement()
            End If
            Anschrift(k, "KAEUFER_")
            Cac("PartyLegalEntity") : Cbc("RegistrationName", Wert(k, "KAEUFER_NAME")) : wrt.WriteEndElement()
            wrt.WriteEndElement() : wrt.WriteEndElement()

            ' Payment: SEPA direct debit (59) with the member's mandate, else credit transfer (58) to the seller.
            Cac("PaymentMeans")
            ' Direct debit needs both the mandate and the buyer's IBAN. A mandate without an IBAN
            ' falls through to code 58.
            If Wert(k, "MANDAT_NR") <> "" AndAlso Wert(k, "KAEUFER_IBAN") <> "" Then
                Cbc("PaymentMeansCode", "59")
                Cbc("PaymentID", Wert(k, "RECHNUNGSNUMMER"))
                Cac("PaymentMandate")
                Cbc("ID", Wert(k, "MANDAT_NR"))
                Cac("PayerFinancialAccount") : Cbc("ID", Wert(k, "KAEUFER_IBAN")) : wrt.WriteEndElement()
                wrt.WriteEndElement()
            Else
                Cbc("PaymentMeansCode", "58")
                Cbc("PaymentID", Wert(k, "RECHNUNGSNUMMER"))
                ' Without a seller IBAN, code 58 is written with no payee account.
                If Wert(k, "VERKAEUFER_IBAN") <> "" Then
                    Cac("PayeeFinancialAccount")
                    Cbc("ID", Wert(k, "VERKAEUFER_IBAN"))
                    Cbc("Name", Wert(k, "VERKAEUFER_NAME"))
                    If Wert(k, "VERKAEUFER_BIC") <> "" Then
                        Cac("FinancialInstitutionBranch") : Cbc("ID", Wert(k, "VERKAEUFER_BIC")) : wrt.WriteEndElement()
                    End If
                    wrt.WriteEndElement()
                End If
            End If
            ' Closes PaymentMeans, which both branches leave open.
            wrt.WriteEndElement()

            Cac("TaxTotal")
            ' The total equals the sum of the subtotal TaxAmounts because both use the same
            ' rounded value per rate, here and in the subtotal loop below.
            Geld("TaxAmount", summeSteuer)
            For Each satz In steuersaetze.Keys
                Cac("TaxSubtotal")
                Geld("TaxableAmount", steuersaetze(satz))
                ' This must stay the same formula as the one used for summeSteuer, or the
                ' subtotals no longer add up to the total.
                Geld("TaxAmount", Math.Round(steuersaetze(satz) * satz / 100, 2, MidpointRounding.AwayFromZero))
                Steuerkategorie("TaxCategory", satz, True)
                wrt.WriteEndElement()
            Next
            wrt.WriteEndElement()

            Cac("LegalMonetaryTotal")
            Geld("LineExtensionAmount", summeNetto)
            Geld("TaxExclusiveAmount", summeNetto)
            Geld("TaxInclusiveAmount", summeBrutto)
            ' Omitted when it is zero, and PayableRoundingAmount likewise, so neither element
            ' appears without a value.
            If summeAbschlag <> 0 Then Geld("PrepaidAmount", summeAbschlag)
            If rundung <> 0 Then Geld("PayableRoundingAmount", rundung)
            ' Example: gross 199.10, instalments 50 and BRUTTO 199.11 give rundung 0.01 and
            ' PayableAmount 149.11.
            Geld("PayableAmount", summeBrutto - summeAbschlag + rundung)
            wrt.WriteEndElement()

            ' Lines follow the row order of dtPos and are written after the totals, as the
            ' sequence requires.
            For Each p As DataRow In dtPos.Rows
                Cac("InvoiceLine")
                Cbc("ID", Wert(p, "POSITION"))
                ' MENGE defaults to 1 and EINHEIT to C62, the UN/ECE Recommendation 20 code for
                ' "one". Zahl drops trailing zeros, so 2.5000 is written as 2.5.
                Cbc("InvoicedQuantity", Zahl(If(Wert(p, "MENGE") = "", 1D, Betrag(p, "MENGE"))), "unitCode",
                    If(Wert(p, "EINHEIT") = "", "C62", Wert(p, "EINHEIT")))
                Geld("LineExtensionAmount", Betrag(p, "NETTO"))
                Cac("Item")
                Cbc("Name", Wert(p, "BEZEICHNUNG"))
                Steuerkategorie("ClassifiedTaxCategory", Betrag(p, "MWST_PROZENT"), False)
                wrt.WriteEndElement()
                ' Without EINZELPREIS the price is the line net, which matches the line amount
                ' only when the quantity is 1.
                Cac("Price") : Geld("PriceAmount", If(Wert(p, "EINZELPREIS") = "", Betrag(p, "NETTO"), Betrag(p, "EINZELPREIS"))) : wrt.WriteEndElement()
                wrt.WriteEndElement()
            Next

            wrt.WriteEndElement()
            wrt.WriteEndDocument()
        Finally
            wrt.Close()
        End Try
    End Sub

    ''' <summary>VAT category: S (standard) with its rate, or O (not subject to VAT) for 0 %.</summary>
    Private Sub Steuerkategorie(element As String, satz As Decimal, mitGrund As Boolean)
        Cac(element)
        ' Every non-zero rate, for example 7 or 19, is category S. Only exactly 0 becomes O, and
        ' its exemption reason is written only in the tax breakdown (mitGrund True).
        If satz <> 0 Then
            Cbc("ID", "S")
            Cbc("Percent", Zahl(satz))
        Else
            Cbc("ID", "O")
            If mitGrund Then Cbc("TaxExemptionReason", "Nicht steuerbar")
        End If
        Cac("TaxScheme") : Cbc("ID", "VAT") : wrt.WriteEndElement()
        wrt.WriteEndElement()
    End Sub

    Private Sub Anschrift(k As DataRow, prefix As String)
        Cac("PostalAddress")
        If Wert(k, prefix & "STRASSE") <> "" Then Cbc("StreetName", Wert(k, prefix & "STRASSE"))
        If Wert(k, prefix & "ORT") <> "" Then Cbc("CityName", Wert(k, prefix & "ORT"))
        If Wert(k, prefix & "PLZ") <> "" Then Cbc("PostalZone", Wert(k, prefix & "PLZ"))
        ' Country defaults to DE when the LAND column is missing or empty.
        Cac("Country") : Cbc("IdentificationCode", If(Wert(k, prefix & "LAND") = "", "DE", Wert(k, prefix & "LAND"))) : wrt.WriteEndElement()
        wrt.WriteEndElement()
    End Sub

    Private Sub Cac(name As String)
        wrt.WriteStartElement("cac", name, NS_CAC)
    End Sub

    Private Sub Cbc(name As String, value As String, Optional attrName As String = Nothing, Optional attrValue As String = Nothing)
        wrt.WriteStartElement("cbc", name, NS_CBC)
        ' The attribute has no namespace, for example schemeID="EM" or currencyID="EUR".
        If attrName IsNot Nothing Then wrt.WriteAttributeString(attrName, attrValue)
        wrt.WriteString(value)
        wrt.WriteEndElement()
    End Sub

    Private Sub Geld(name As String, value As Decimal)
        ' Every amount is rounded to two places and printed with a decimal point whatever the
        ' current culture, so 28.595 becomes "28.60".
        Cbc(name, Math.Round(value, 2, MidpointRounding.AwayFromZero).ToString("0.00", CultureInfo.InvariantCulture), "currencyID", strWaehrung)
    End Sub

    Private Shared Function Zahl(value As Decimal) As String
        ' Up to four decimals, with no trailing zeros and an invariant decimal point: 19.00
        ' becomes "19".
        Return value.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A column's value as text; "" when the column is missing or NULL.</summary>
    Private Shared Function Wert(r As DataRow, spalte As String) As String
        If Not r.Table.Columns.Contains(spalte) OrElse IsDBNull(r(spalte)) Then Return ""
        Return Convert.ToString(r(spalte), CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function Betrag(r As DataRow, spalte As String) As Decimal
        ' A missing column, NULL or blank text gives 0. A value that cannot be converted throws,
        ' and GenXML reports that exception as a failure.
        If Wert(r, spalte) = "" Then Return 0
        Return Convert.ToDecimal(r(spalte), CultureInfo.InvariantCulture)
    End Function

End Class
