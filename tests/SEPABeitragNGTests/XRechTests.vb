Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' The XRechnung export (bbiExportXRech, hidden in the ribbon): one UBL invoice per selected document of
''' a member who receives XRechnungen, its file name written back to the document.
''' </summary>
Public Class XRechTests

    ''' <summary>
    ''' UBL elements are looked up as namespace plus local name; a lookup by local name alone would
    ''' find nothing.
    ''' </summary>
    Private Shared ReadOnly Cbc As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
    Private Shared ReadOnly Cac As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"

    <Fact>
    Public Sub ExportWritesUblInvoiceWithPartiesLinesAndTotalsAndStoresItsFileName()
        Using p As New RunningProgram("SEPABeitragNG_XRech")
            ' The amounts 119 and 19 lead to the net 100.00, tax 19.00 and total 119.00 checked
            ' below (119 − 19 = 100).
            Dim doc = p.AddDocument("1003", "B-301", pdf:=False, gross:=119D, vat:=19D)
            p.ShowJournalAndSelect(doc)

            p.Click("bbiExportXRech")

            Dim year = Date.Today.Year
            ' The expected name joins the current year, 9001, the member number prefixed with M
            ' and the document number, so it follows the clock like the dates below.
            Dim file = Path.Combine(p.Folder, "xrech", "XRech_" & year & "_9001_M1003_B-301.xml")
            ' The program's messages are the failure text, so a missing file shows what the export
            ' reported.
            Assert.True(IO.File.Exists(file), String.Join(Environment.NewLine, p.Messages))
            Dim x = XDocument.Load(file).Root
            Assert.Equal("Invoice", x.Name.LocalName)
            Assert.Equal("urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0", x.Element(Cbc + "CustomizationID").Value)
            Assert.Equal("B-301", x.Element(Cbc + "ID").Value)
            ' Only the year follows the clock; month and day are expected fixed, 1 and 15 March.
            Assert.Equal(year & "-03-01", x.Element(Cbc + "IssueDate").Value)
            Assert.Equal(year & "-03-15", x.Element(Cbc + "DueDate").Value)
            Dim seller = x.Element(Cac + "AccountingSupplierParty").Element(Cac + "Party")
            Assert.Equal("Forstbetriebsgemeinschaft Oberland w.V.", seller.Element(Cac + "PartyLegalEntity").Element(Cbc + "RegistrationName").Value)
            Assert.Equal("DE98ZZZ09999999999", seller.Element(Cac + "PartyIdentification").Element(Cbc + "ID").Value)
            Dim buyer = x.Element(Cac + "AccountingCustomerParty").Element(Cac + "Party")
            Assert.Equal("Gut Lindenhof GbR", buyer.Element(Cac + "PartyLegalEntity").Element(Cbc + "RegistrationName").Value)
            Assert.Equal("rechnung@lindenhof.example", buyer.Element(Cbc + "EndpointID").Value)
            ' Lindenhof pays by invoice: credit transfer to the FBG's account.
            Assert.Equal("58", x.Element(Cac + "PaymentMeans").Element(Cbc + "PaymentMeansCode").Value)
            Assert.Equal("DE89370400440532013000", x.Element(Cac + "PaymentMeans").Element(Cac + "PayeeFinancialAccount").Element(Cbc + "ID").Value)
            ' Assert.Single fails unless there is exactly one invoice line, and returns it for the
            ' checks that follow.
            Dim line = Assert.Single(x.Elements(Cac + "InvoiceLine"))
            Assert.Equal("Mitgliedsbeitrag", line.Element(Cac + "Item").Element(Cbc + "Name").Value)
            ' Amounts are expected with a decimal point and two decimals whatever the culture,
            ' while the tax percent below has no decimals.
            Assert.Equal("100.00", line.Element(Cbc + "LineExtensionAmount").Value)
            Assert.Equal("19", line.Element(Cac + "Item").Element(Cac + "ClassifiedTaxCategory").Element(Cbc + "Percent").Value)
            Assert.Equal("19.00", x.Element(Cac + "TaxTotal").Element(Cbc + "TaxAmount").Value)
            Dim totals = x.Element(Cac + "LegalMonetaryTotal")
            Assert.Equal("100.00", totals.Element(Cbc + "TaxExclusiveAmount").Value)
            Assert.Equal("119.00", totals.Element(Cbc + "TaxInclusiveAmount").Value)
            Assert.Equal("119.00", totals.Element(Cbc + "PayableAmount").Value)
            ' The mail job attaches the file from these two columns.
            Assert.Equal(Path.GetFileName(file), p.Scalar("SELECT XRECH_FILENAME FROM WFP32_DOKUMENTE WHERE ID = " & doc))
            ' The message counts successes over selected documents, here one of one.
            Assert.Contains(p.Messages, Function(m) m.Contains("1/1 erfolgreich exportiert"))
        End Using
    End Sub

    <Fact>
    Public Sub MemberWithoutXRechnungGetsNoFileAndCountsAsFailure()
        Using p As New RunningProgram("SEPABeitragNG_XRechOff")
            ' Member 1001 receives no XRechnungen, so the same export path has to skip the
            ' document.
            Dim doc = p.AddDocument("1001", "B-401", pdf:=False)
            p.ShowJournalAndSelect(doc)

            p.Click("bbiExportXRech")

            ' Directory.GetFiles throws on a missing folder, so this also requires the xrech
            ' folder to exist when nothing is exported.
            Assert.Empty(Directory.GetFiles(Path.Combine(p.Folder, "xrech")))
            ' The column must stay NULL, which reads back as DBNull rather than an empty string.
            Assert.IsType(Of DBNull)(p.Scalar("SELECT XRECH_FILENAME FROM WFP32_DOKUMENTE WHERE ID = " & doc))
            Assert.Contains(p.Messages, Function(m) m.Contains("0/1 erfolgreich exportiert"))
        End Using
    End Sub

End Class
