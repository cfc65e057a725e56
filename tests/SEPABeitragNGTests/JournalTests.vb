Imports System.Data.SqlClient
Imports System.Reflection
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList

''' <summary>
''' The fee journal's jobs as a user runs them in the main window (ribbon buttons, the FBG grid, the
''' fee-type tree, the year), against the SQL Server stand-in and a catalog of the tests' own.
''' </summary>
Public Class JournalTests

    ''' <summary>
    ''' Every test gets its connection string from this call; each `Doc`, `Execute` and `Query` here
    ''' and every `MainWindow` they open use it.
    ''' </summary>
    Private ReadOnly connStr As String = TestCatalog.Create("SEPABeitragNG_Journal")

    <Fact>
    Public Sub BrowseFiltersByYearFeeTypesAndFbgWithFooterSumAndDetailRows()
        ' The window opens before the documents are inserted, so the journal shows them only when
        ' a later step reloads it.
        Using w As New MainWindow(connStr)
            ' Member 1001 gets two 2030 documents, 1002 one for 2029 and 1004 one for 2030. Each
            ' `BEMERKUNG` reads "fee type für year", which `Rows` returns after the member's name.
            Doc("1001", "Mitgliedsbeitrag", 2030, 25D, "B0001")
            Doc("1001", "Flächenbeitrag", 2030, 29.5D, "B0001")
            Doc("1002", "Mitgliedsbeitrag", 2029, 24D, "B0007")
            Doc("1004", "Mitgliedsbeitrag", 2030, 20D, "B0002")

            ' The year is set only after the tick, so it is the tick's reload and then the year's
            ' that bring the journal to 2030.
            Check(w, "Mitgliedsbeitrag")
            SetYear(w, 2030)
            ' Member 1004 also has a 2030 Mitgliedsbeitrag but is not listed. The journal is
            ' limited to the FBG focused in the FBG grid, and 1004 shows up only once FBG
            ' Unterland is chosen below.
            Assert.Equal({"Huber Josef|Mitgliedsbeitrag für 2030"}, Rows(w))
            Check(w, "Flächenbeitrag")
            ' Row order is not part of the check. Sorting descending puts "Mitgliedsbeitrag" ('M')
            ' before "Flächenbeitrag" ('F'), so the comparison holds in whatever order the grid
            ' lists the rows.
            Assert.Equal({"Huber Josef|Mitgliedsbeitrag für 2030", "Huber Josef|Flächenbeitrag für 2030"}, Rows(w).OrderByDescending(Function(r) r))
            ' The footer sums ZAHLBETRAG.
            Assert.Equal("Sum Summe {0:n2}", w.OnUi(Function() Journal(w).Columns("ZAHLBETRAG").SummaryItem.SummaryType.ToString & " " & Journal(w).Columns("ZAHLBETRAG").SummaryItem.DisplayFormat))
            ' Switching to 2029 leaves only member 1002's document, even though both fee types are
            ' still ticked.
            SetYear(w, 2029)
            Assert.Equal({"Maier Anna|Mitgliedsbeitrag für 2029"}, Rows(w))

            SetYear(w, 2030)
            ' The year is back at 2030 and the Unterland FBG is focused, so only member 1004's
            ' document remains.
            SelectFbg(w, "FBG Unterland")
            Assert.Equal({"Schmid Georg|Mitgliedsbeitrag für 2030"}, Rows(w))
            ' Choosing an FBG also fills the client field with that FBG's full name.
            Assert.Equal("Forstbetriebsgemeinschaft Unterland w.V.", w.OnUi(Function() CType(w.Member("txtMandant"), Control).Text))

            ' The "+" of a row shows its booking line: document number, account (member number), amount.
            w.OnUi(Sub()
                       ' The detail column belongs to a plain WinForms `DataGridView` that sits
                       ' inside the journal's grid control. Here the first one is taken.
                       Dim grid = CType(w.Member("gcJournal"), GridControl).Controls.OfType(Of DataGridView)().First()
                       ' `OnCellMouseClick` is protected, so it is invoked through reflection.
                       ' This raises the left click on the `__Detail` cell of row 0 without any
                       ' real mouse input.
                       GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid,
                           {New DataGridViewCellMouseEventArgs(grid.Columns("__Detail").Index, 0, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))})
                   End Sub)
            ' The booking lines are read in a separate `OnUi` call, after the click's call has
            ' returned.
            Dim lines = w.OnUi(Function()
                                   ' `DoEvents` first handles the window messages still queued, so
                                   ' the detail grid the click opened exists before it is searched
                                   ' for.
                                   Application.DoEvents()
                                   ' The detail grid is found as a `DataGridView` inside a `Panel`
                                   ' within the journal's grid control. This is a different grid
                                   ' from the one that was clicked.
                                   Dim dg = CType(w.Member("gcJournal"), GridControl).Controls.OfType(Of Panel)().SelectMany(Function(p) p.Controls.OfType(Of DataGridView)()).First()
                                   ' Each detail row becomes its formatted cell texts joined with
                                   ' "|". Only the single line's content is checked below.
                                   Return dg.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.FormattedValue)))).ToList()
                               End Function)
            ' Row 0 is member 1004's only document, so exactly one booking line is expected: its
            ' document number and its member number as the account.
            Assert.Equal(1, lines.Count)
            Assert.Contains("B0002", lines(0))
            Assert.Contains("1004", lines(0))
        End Using
    End Sub

    <Fact>
    Public Sub SelectAllSelectsEveryRowOfTheJournal()
        Using w As New MainWindow(connStr)
            ' Both documents belong to members of the FBG focused at start, so after `Show` the
            ' journal has two rows.
            Doc("1001", "Mitgliedsbeitrag", 2030, 25D, "B0001")
            Doc("1002", "Mitgliedsbeitrag", 2030, 25D, "B0002")
            Show(w, 2030, "Mitgliedsbeitrag")

            ' `OnUiAnswering` returns the texts of the message boxes the click opened. Selecting
            ' all reports its count in one box.
            Assert.Equal({"Es wurden 2 Datensätze ausgewählt."}, w.OnUiAnswering(Sub() ClickItem(w, "bbiAuswahl")))
            ' Row handles 0 and 1, so every row of the two-row journal is selected.
            Assert.Equal({0, 1}, w.OnUi(Function() Journal(w).GetSelectedRows()))
        End Using
    End Sub

    <Fact>
    Public Sub CreateMakesOneNumberedDocumentPerMemberAndFeeTypeOnceAndRefusesMissingFields()
        Using w As New MainWindow(connStr)
            ' Both fee types are ticked, so one run of "create" handles two fee types.
            Show(w, 2030, "Mitgliedsbeitrag", "Flächenbeitrag")
            ' Only members paying by direct debit (`BANKEINZUG`) are included. The prefix, start
            ' number and both dates below are needed too, or the click is refused, as shown at the
            ' end.
            SetBar(w, "beiErstellenFuerZahlart", "BANKEINZUG")
            SetBar(w, "bePraefix", "B-")
            SetBar(w, "beBelegnummerStart", "0001")
            SetBar(w, "deBelegdatum", New Date(2030, 12, 15))
            SetBar(w, "deFaelligkeit", New Date(2031, 1, 15))

            ' There are two success messages, matching the two ticked fee types.
            Dim done = "Der Beitrag wurde in den Belegen erfolgreich hinterlegt."
            Assert.Equal({done, done}, w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen")))
            ' Members of the selected FBG paying by direct debit: Huber (12.5 ha) and Maier (3.2 ha); one
            ' number per member in the order of their numbers.
            Dim expected = {"1001|Flächenbeitrag|29.50|B-0001|Flächenbeitrag für das Jahr 2030|2030|15.12.2030|15.01.2031|12.5000|0.00",
                            "1001|Mitgliedsbeitrag|25.00|B-0001|Mitgliedsbeitrag für das Jahr 2030|2030|15.12.2030|15.01.2031|12.5000|0.00",
                            "1002|Flächenbeitrag|10.00|B-0002|Flächenbeitrag für das Jahr 2030|2030|15.12.2030|15.01.2031|3.2000|0.00",
                            "1002|Mitgliedsbeitrag|25.00|B-0002|Mitgliedsbeitrag für das Jahr 2030|2030|15.12.2030|15.01.2031|3.2000|0.00"}
            ' The query is ordered by member number and then fee type, so a member's
            ' Flächenbeitrag comes before its Mitgliedsbeitrag. Style 104 formats the dates as
            ' dd.mm.yyyy, matching `expected`.
            Dim docs = "SELECT A.NUMMER, D.ART, D.ZAHLBETRAG, D.DOC_NUMMER, D.BEMERKUNG, D.BUCHUNGSJAHR, CONVERT(varchar(10), D.DATUM, 104), " &
                       "CONVERT(varchar(10), D.DATUM_FALLIG, 104), D.HEKTAR, D.MWST_PROZENT FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1, 2"
            ' Both documents of one member share a number (B-0001 for 1001, B-0002 for 1002), and
            ' numbers count up from the start 0001 in member-number order.
            Assert.Equal(expected, Query(docs))
            ' The journal reloads after creating and shows all four new documents.
            Assert.Equal(4, w.OnUi(Function() Journal(w).RowCount))

            ' A second run finds every document there and adds none.
            Assert.Equal({done, done}, w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen")))
            ' The rows are unchanged, so the existing documents were neither duplicated nor
            ' renumbered, even though the messages repeat.
            Assert.Equal(expected, Query(docs))

            ' Clearing only the due date is enough for the click to be refused with a single
            ' message.
            SetBar(w, "deFaelligkeit", Nothing)
            Assert.StartsWith("Eine Startnummer für Belegnummer, das Belegdatum und das Fälligkeitsdatum muss eingegeben werden.",
                              w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen")).Single())
            ' With the payment type also cleared, a different message comes first. This shows the
            ' payment-type check runs before the field check.
            SetBar(w, "beiErstellenFuerZahlart", Nothing)
            Assert.StartsWith("Sie müssen erst auswählen, für welche Zahlart",
                              w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen")).Single())
            ' Neither refused click wrote anything. The four documents from before remain.
            Assert.Equal(4, Query(docs).Count)
        End Using
    End Sub

    <Fact>
    Public Sub NewNumbersContinueAfterTheHighestNumberWithThePrefix()
        Using w As New MainWindow(connStr)
            ' Member 1003 already holds B-0007 under the prefix B- and X-0050 under a different
            ' prefix.
            Doc("1003", "Mitgliedsbeitrag", 2030, 25D, "B-0007")
            Doc("1003", "Flächenbeitrag", 2030, 83.5D, "X-0050")
            Show(w, 2030, "Mitgliedsbeitrag", "Flächenbeitrag")
            SetBar(w, "beiErstellenFuerZahlart", "BANKEINZUG")
            SetBar(w, "bePraefix", "B-")
            SetBar(w, "beBelegnummerStart", "0001")
            SetBar(w, "deBelegdatum", New Date(2030, 12, 15))
            SetBar(w, "deFaelligkeit", New Date(2031, 1, 15))
            w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen"))

            ' New numbers start after B-0007, the highest number with prefix B-, so the start 0001
            ' is not used. X-0050 is ignored because its prefix differs. 1001 gets B-0008 and 1002
            ' gets B-0009, while 1003's documents are unchanged.
            Assert.Equal({"1001|Flächenbeitrag|B-0008", "1001|Mitgliedsbeitrag|B-0008", "1002|Flächenbeitrag|B-0009", "1002|Mitgliedsbeitrag|B-0009",
                          "1003|Flächenbeitrag|X-0050", "1003|Mitgliedsbeitrag|B-0007"},
                         Query("SELECT A.NUMMER, D.ART, D.DOC_NUMMER FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1, 2"))
        End Using
    End Sub

    <Fact>
    Public Sub AmountIsFixedPlusAreaPartWithVatUnlessGrossAndAtLeastTheMinimum()
        ' Two fee types of their own: "Wegebeitrag" net plus 19 % VAT, "Pflegebeitrag" gross (19 % not added).
        Execute(connStr, "INSERT INTO T_BEITRAGTYP (NUMMER, LANG, LDNR) VALUES ('WB', 'Wegebeitrag', 4), ('PB', 'Pflegebeitrag', 5)")
        ' Each VALUES row sets fixed part, area limit (`FLACHE`), rate per hectare up to the
        ' limit, rate per further hectare, whether started hectares are rounded up, and the
        ' minimum. A member's area in hectares (12.5, 3.2, 48.75, by the worked sums) is read from
        ' ADR.
        Execute(connStr, "INSERT INTO ADR_BEITRAEGE (ID_ADR, ID_T_BEITRAGTYP, FIXBEITRAG, FLACHE, FLACHENBEIRTRAG, WEITERE, ANGEFANGENE, MIN_BEITRAG) " &
            "SELECT A.ID, T.ID, V.FIX, V.FLACHE, V.PRO_HA, V.WEITERE, V.ANGEFANGENE, V.MINIMUM FROM (VALUES " &
            "('1001', 'WB', 10, 10, 2, 1, true, 0), " &      ' above FLACHE, started hectares count: 10 + 3 * 1 + 10 * 2 = 33
            "('1002', 'WB', 10, 10, 2, 1, false, 0), " &     ' within FLACHE: 10 + 3.2 * 2 = 16.40
            "('1003', 'WB', 0, 40, 1, 0.5, false, 0), " &    ' above FLACHE: 8.75 * 0.5 + 40 * 1 = 44.375 -> 44.38
            "('1002', 'PB', 0, 10, 1.5, 0, true, 0), " &     ' within FLACHE, started hectares: 4 * 1.5 = 6
            "('1003', 'PB', 5, NULL, 0, 0, false, 20)" &     ' below the minimum of 20
            ") V (NUMMER, TYP, FIX, FLACHE, PRO_HA, WEITERE, ANGEFANGENE, MINIMUM) " &
            "INNER JOIN ADR A ON A.NUMMER = V.NUMMER INNER JOIN T_BEITRAGTYP T ON T.NUMMER = V.TYP")
        Using w As New MainWindow(connStr)
            ' The VAT rate and gross flag are set after the window is opened, and `Show` reloads
            ' before "create" runs. Only PB is marked gross.
            Execute(connStr, "UPDATE T_BEITRAGTYP SET ID_T_MWST = (SELECT ID FROM T_MWST WHERE NUMMER = '19'), BRUTTO = CASE WHEN NUMMER = 'PB' THEN 1 ELSE 0 END WHERE NUMMER IN ('WB', 'PB')")
            Show(w, 2030, "Wegebeitrag", "Pflegebeitrag")
            ' `ALLE` takes every payment type, so all three members get documents. No prefix is
            ' set here.
            SetBar(w, "beiErstellenFuerZahlart", "ALLE")
            SetBar(w, "beBelegnummerStart", "1")
            SetBar(w, "deBelegdatum", New Date(2030, 12, 15))
            SetBar(w, "deFaelligkeit", New Date(2031, 1, 15))
            w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen"))

            ' Net amounts get 19 % added: 33 × 1.19 = 39.27, 16.40 × 1.19 = 19.516 → 19.52, and
            ' 44.38 × 1.19 = 52.81. The gross PB amounts stay at 6.00, and 1003's PB stays at its
            ' minimum of 20.00, yet `MWST_PROZENT` still records 19.00.
            Assert.Equal({"1001|Wegebeitrag|39.27|19.00", "1002|Pflegebeitrag|6.00|19.00", "1002|Wegebeitrag|19.52|19.00",
                          "1003|Pflegebeitrag|20.00|19.00", "1003|Wegebeitrag|52.81|19.00"},
                         Query("SELECT A.NUMMER, D.ART, D.ZAHLBETRAG, D.MWST_PROZENT FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1, 2"))
        End Using
    End Sub

    <Fact>
    Public Sub RecalculateSetsTheSelectedUnpaidDocumentsFromTheFees()
        Using w As New MainWindow(connStr)
            ' All three documents start at 1.00 with a "für 2030" remark. Only 1002's document
            ' carries a payment date.
            Doc("1001", "Flächenbeitrag", 2030, 1D, "B0001")
            Doc("1002", "Flächenbeitrag", 2030, 1D, "B0002", New Date(2030, 11, 1))
            Doc("1003", "Flächenbeitrag", 2030, 1D, "B0003")
            Show(w, 2030, "Flächenbeitrag")
            ' Member 1001 (unpaid) and member 1002 (paid) are selected. The paid one must not
            ' change.
            SelectRows(w, "Huber Josef", "Maier Anna")

            ' `DialogResult.Yes` answers the confirmation question, so the recalculation goes
            ' ahead and its success message follows as the second text.
            Dim texts = w.OnUiAnswering(Sub() ClickItem(w, "bbiAktualisieren"), DialogResult.Yes)
            Assert.StartsWith("Wollen Sie die 2 markierten gespeicherten Beiträge wirklich neu berechnen?", texts(0))
            Assert.Equal("Der Beitrag wurde erfolgreich neu berechnet.", texts(1))
            ' Huber: 10 ha * 2.50 + 3 started hectares * 1.50; Maier is paid, Lindenhof not selected.
            Assert.Equal({"1001|29.50|Flächenbeitrag für das Jahr 2030|12.5000|0.00", "1002|1.00|Flächenbeitrag für 2030||", "1003|1.00|Flächenbeitrag für 2030||"},
                         Query("SELECT A.NUMMER, D.ZAHLBETRAG, D.BEMERKUNG, D.HEKTAR, D.MWST_PROZENT FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedDocumentsOnly()
        Using w As New MainWindow(connStr)
            Doc("1001", "Mitgliedsbeitrag", 2030, 25D, "B0001")
            Doc("1002", "Mitgliedsbeitrag", 2030, 25D, "B0002")
            Show(w, 2030, "Mitgliedsbeitrag")

            ' With nothing selected, clicking delete shows only a warning and removes nothing.
            Assert.Equal({"Achtung! Es sind keine Beiträge zum Löschen markiert."}, w.OnUiAnswering(Sub() ClickItem(w, "bbiLöschen")))
            SelectRows(w, "Maier Anna")
            ' The count in the question is the number of selected rows. Answering Yes deletes
            ' them.
            Assert.Equal({"Wollen Sie die 1 markierten gespeicherten Beiträge wirklich löschen?", "Der Beitrag wurde erfolgreich gelöscht."},
                         w.OnUiAnswering(Sub() ClickItem(w, "bbiLöschen"), DialogResult.Yes))
            Assert.Equal({"1001"}, Query("SELECT A.NUMMER FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR"))
            ' The journal reloads after deleting, so the grid agrees with the table.
            Assert.Equal({"Huber Josef|Mitgliedsbeitrag für 2030"}, Rows(w))
        End Using
    End Sub

    <Fact>
    Public Sub RenumberGivesTheSelectedDocumentsPrefixAndNumbersFromTheStartPerMember()
        Using w As New MainWindow(connStr)
            Doc("1001", "Mitgliedsbeitrag", 2030, 25D, "X1")
            Doc("1001", "Flächenbeitrag", 2030, 29.5D, "X2")
            Doc("1002", "Mitgliedsbeitrag", 2030, 25D, "X3")
            Doc("1003", "Mitgliedsbeitrag", 2030, 25D, "X4")
            Show(w, 2030, "Mitgliedsbeitrag", "Flächenbeitrag")
            ' Selecting by name ticks both of member 1001's rows and the row of member 1003, so
            ' three documents are renumbered.
            SelectRows(w, "Huber Josef", "Gut Lindenhof")
            SetBar(w, "bePraefix", "R")
            ' The start is text. Its leading zeros carry over into the new numbers (0099, 0100).
            SetBar(w, "beBelegnummerStart", "0099")

            ' After the warning is confirmed, nothing else is shown, hence `Single`.
            Assert.StartsWith("ACHTUNG: Für alle markierten Belege wird die Belegnummer neu gereiht.",
                              w.OnUiAnswering(Sub() ClickItem(w, "btnBelegNummerNeuVergeben"), DialogResult.Yes).Single())
            ' The number goes up per member, not per document: both of 1001's documents get R0099
            ' and 1003 gets R0100. Member 1002 was not selected and keeps X3.
            Assert.Equal({"1001|Flächenbeitrag|R0099", "1001|Mitgliedsbeitrag|R0099", "1002|Mitgliedsbeitrag|X3", "1003|Mitgliedsbeitrag|R0100"},
                         Query("SELECT A.NUMMER, D.ART, D.DOC_NUMMER FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1, 2"))
        End Using
    End Sub

    <Fact>
    Public Sub MarkPaidSetsThePaymentDateOfTheSelectedDocuments()
        Using w As New MainWindow(connStr)
            Doc("1001", "Mitgliedsbeitrag", 2030, 25D, "B0001")
            Doc("1002", "Mitgliedsbeitrag", 2030, 25D, "B0002")
            Show(w, 2030, "Mitgliedsbeitrag")
            ' The payment date is taken from this bar field for every selected document.
            SetBar(w, "dtZahldatum", New Date(2031, 1, 20))

            ' With nothing selected, only a hint is shown and no date is written.
            Assert.Equal({"Sie haben keine Belege markiert."}, w.OnUiAnswering(Sub() ClickItem(w, "bbiZahldatumSetzen")))
            SelectRows(w, "Huber Josef")
            Assert.Equal({"Wollen Sie 1 markierte Beiträge als bezahlt markieren?", "Das Zahldatum wurde erfolgreich gesetzt."},
                         w.OnUiAnswering(Sub() ClickItem(w, "bbiZahldatumSetzen"), DialogResult.Yes))
            ' Only 1001 got the date. `Query` shows 1002's NULL `ZAHLDATUM` as an empty string.
            Assert.Equal({"1001|20.01.2031", "1002|"}, Query(Paid))
            ' Row 0 is member 1001 here, so the grid has been refreshed with the stored date
            ' without another manual reload.
            Assert.Equal(New Date(2031, 1, 20), w.OnUi(Function() CDate(Journal(w).GetRowCellValue(0, "ZAHLDATUM"))))
        End Using
    End Sub

    <Fact>
    Public Sub ResetPaidClearsThePaymentDateOfTheSelectedDocuments()
        Using w As New MainWindow(connStr)
            ' Both documents start out paid on the same date.
            Doc("1001", "Mitgliedsbeitrag", 2030, 25D, "B0001", New Date(2031, 1, 20))
            Doc("1002", "Mitgliedsbeitrag", 2030, 25D, "B0002", New Date(2031, 1, 20))
            Show(w, 2030, "Mitgliedsbeitrag")

            ' Without a selection the reset is refused with this text.
            Assert.Equal({"Um das Zahldatum zurückzusetzen müssen Sie erst die gewünschten Zeilen markiren."}, w.OnUiAnswering(Sub() ClickItem(w, "bbiBezahltZuruecksetzen")))
            SelectRows(w, "Maier Anna")
            Assert.Equal({"Wollen Sie von 1 markierte Beiträge das Zahldatum zurücksetzen?", "Das Zahldatum wurde erfolgreich zurückgesetzt."},
                         w.OnUiAnswering(Sub() ClickItem(w, "bbiBezahltZuruecksetzen"), DialogResult.Yes))
            ' Only the selected document 1002 lost its payment date. 1001 keeps it.
            Assert.Equal({"1001|20.01.2031", "1002|"}, Query(Paid))
        End Using
    End Sub

    <Fact>
    Public Sub EditPurposeTextSavesItForTheAclAndItIsThereAfterARestart()
        ' This row for ACL 1 supplies the purpose text the window shows at start.
        Execute(connStr, "INSERT INTO CUST_SEPA_MGBEITRAG (ID_ACL, SEPA_FBG_ZUORDNUNG_VORHANDEN, SEPA_MGBEITRAG_VERWENDUNGSZWECK) VALUES (1, 1, 'Beitrag %BEMERKUNG%')")
        Using w As New MainWindow(connStr)
            ' The tuple is info-group enabled, Save enabled, Edit enabled, read again after each
            ' step.
            Dim state = Function() w.OnUi(Function() $"{CType(w.Member("grpMandantInfo"), Control).Enabled},{CType(w.Member("bbiSpeichern"), BarItem).Enabled},{CType(w.Member("bbiBearbeiten"), BarItem).Enabled}")
            ' The window starts read-only: only Edit can be clicked.
            Assert.Equal("False,False,True", state())

            ClickItemOnUi(w, "bbiBearbeiten")
            ' Edit unlocks the group and Save, disables Edit, and makes the FBG grid editable.
            Assert.Equal("True,True,False", state())
            Assert.True(w.OnUi(Function() CType(w.Member("gvBMD"), GridView).OptionsBehavior.Editable))
            w.OnUi(Sub()
                       CType(w.Member("txtVerwendungszweck"), DevExpress.XtraEditors.TextEdit).EditValue = "Mitgliedsbeitrag 2030"
                       ' Both the purpose text and an FBG grid cell are changed, so that Cancel
                       ' can be shown to undo both.
                       CType(w.Member("gvBMD"), GridView).SetRowCellValue(0, "KURZBEZEICHNUNG", "geändert")
                   End Sub)
            ClickItemOnUi(w, "bbiAbbrechen")
            Assert.Equal("False,False,True", state())
            ' The FBG grid is loaded again; the text is stored only by Speichern.
            Assert.Equal("FBG Oberland", w.OnUi(Function() CType(w.Member("gvBMD"), GridView).GetRowCellValue(0, "KURZBEZEICHNUNG")))
            ' Cancel wrote nothing. The stored text is still the seeded one.
            Assert.Equal({"Beitrag %BEMERKUNG%"}, Query("SELECT SEPA_MGBEITRAG_VERWENDUNGSZWECK FROM CUST_SEPA_MGBEITRAG"))

            ClickItemOnUi(w, "bbiBearbeiten")
            ' The new value contains a single quote, so saving must store it unchanged, as checked
            ' below.
            w.OnUi(Sub() CType(w.Member("txtVerwendungszweck"), DevExpress.XtraEditors.TextEdit).EditValue = "Beitrag 2030 d'Ammer")
            ClickItemOnUi(w, "bbiSpeichern")
            Assert.Equal("False,False,True", state())
            Assert.Equal({"Beitrag 2030 d'Ammer"}, Query("SELECT SEPA_MGBEITRAG_VERWENDUNGSZWECK FROM CUST_SEPA_MGBEITRAG"))
        End Using
        ' A fresh window reads the saved text back from the table.
        Using w As New MainWindow(connStr)
            Assert.Equal("Beitrag 2030 d'Ammer", w.OnUi(Function() CType(w.Member("txtVerwendungszweck"), Control).Text))
        End Using
    End Sub

    <Fact>
    Public Sub AclFilterLeavesOutMembersOfAnOrganisationTheUsersAclDoesNotList()
        ' ACL 7 is a new organisation. Moving member 1002 into it takes that member out of the
        ' journal this user sees.
        Execute(connStr, "INSERT INTO ACL (ID, BEZEICHNUNG, ID_ACL_0) VALUES (7, 'Nachbarverband', 7)")
        Execute(connStr, "UPDATE ADR SET ID_ACL_ORG = 7 WHERE NUMMER = '1002'")
        Using w As New MainWindow(connStr)
            Doc("1002", "Mitgliedsbeitrag", 2030, 25D, "B0002")
            Show(w, 2030, "Mitgliedsbeitrag")
            ' The only document belongs to member 1002, which is filtered out, so the journal is
            ' empty.
            Assert.Empty(Rows(w))

            SetBar(w, "beiErstellenFuerZahlart", "ALLE")
            SetBar(w, "beBelegnummerStart", "1")
            SetBar(w, "deBelegdatum", New Date(2030, 12, 15))
            SetBar(w, "deFaelligkeit", New Date(2031, 1, 15))
            w.OnUiAnswering(Sub() ClickItem(w, "bbiErstellen"))
            ' Create makes documents for 1001 and 1003. Member 1002 appears once, with the
            ' document seeded above.
            Assert.Equal({"1001", "1002", "1003"}, Query("SELECT A.NUMMER FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1"))
            ' After the reload the journal lists 1001 and 1003 but still not 1002.
            Assert.Equal({"Huber Josef", "Gut Lindenhof"}, Rows(w).Select(Function(r) r.Split("|"c)(0)))
        End Using
    End Sub

    ' ---- the user's steps ----

    Private Shared Function Journal(w As MainWindow) As GridView
        ' The journal grid is read and changed only inside `OnUi` or `OnUiAnswering` calls.
        Return CType(w.Member("gvJournal"), GridView)
    End Function

    ''' <summary>Ticks a fee type in the tree and clicks the tree, which reloads the journal.</summary>
    Private Shared Sub Check(w As MainWindow, feeType As String, Optional value As Boolean = True)
        w.OnUi(Sub()
                   Dim tree = CType(w.Member("tlRechJournal"), TreeList)
                   ' Only the children of the tree's first root node are searched, matching on the
                   ' text in column 0. An unknown name ticks nothing, but the click below still
                   ' reloads.
                   For Each n As Nodes.TreeListNode In tree.Nodes(0).Nodes
                       If n(0).ToString = feeType Then n.Checked = value
                   Next
                   ' `Click` raises the tree's Click event, which is the step that reloads the
                   ' journal. Ticking alone does not reload it.
                   Click(tree)
               End Sub)
    End Sub

    ''' <summary>The year and the ticked fee types, as a user sets them before a job.</summary>
    Private Shared Sub Show(w As MainWindow, year As Integer, ParamArray feeTypes() As String)
        ' The year is set before the fee types, so each tick's reload already uses the right year.
        SetYear(w, year)
        For Each t In feeTypes
            Check(w, t)
        Next
    End Sub

    Private Shared Sub SetBar(w As MainWindow, item As String, value As Object)
        ' Passing `Nothing` clears the field, which is how the tests trigger the missing-field
        ' messages.
        w.OnUi(Sub() CType(w.Member(item), BarEditItem).EditValue = value)
    End Sub

    Private Shared Sub ClickItem(w As MainWindow, item As String)
        ' This runs on the calling thread, so callers wrap it in `OnUi` or `OnUiAnswering`.
        CType(w.Member(item), BarItem).PerformClick()
    End Sub

    Private Shared Sub ClickItemOnUi(w As MainWindow, item As String)
        w.OnUi(Sub() ClickItem(w, item))
    End Sub

    ''' <summary>Ticks the check boxes of the journal rows of these members (and only those).</summary>
    Private Shared Sub SelectRows(w As MainWindow, ParamArray members() As String)
        w.OnUi(Sub()
                   Dim gv = Journal(w)
                   ' The old selection is cleared first, so only the named members end up
                   ' selected, even if an earlier step selected other rows.
                   gv.ClearSelection()
                   For i = 0 To gv.RowCount - 1
                       ' Matching is by member name, so every row of a named member is selected,
                       ' for example both of 1001's documents in the renumber test.
                       If members.Contains(gv.GetRowCellValue(i, "KURZBEZEICHNUNG").ToString) Then gv.SelectRow(i)
                   Next
               End Sub)
    End Sub

    Private Shared Sub SetYear(w As MainWindow, year As Integer)
        ' The date editor takes a full date. 1 June of the year is passed.
        w.OnUi(Sub() CType(w.Member("deMonthYear"), DevExpress.XtraEditors.DateEdit).EditValue = New Date(year, 6, 1))
    End Sub

    ''' <summary>Clicks the FBG's row in the FBG grid.</summary>
    Private Shared Sub SelectFbg(w As MainWindow, name As String)
        w.OnUi(Sub()
                   Dim gv = CType(w.Member("gvBMD"), GridView)
                   For i = 0 To gv.RowCount - 1
                       ' The loop does not stop at the first match, so if a name occurred twice
                       ' the last row with it would be focused.
                       If gv.GetRowCellValue(i, "KURZBEZEICHNUNG").ToString = name Then gv.FocusedRowHandle = i
                   Next
                   ' Focusing the row is not enough. The grid control's Click event is what
                   ' applies the FBG.
                   Click(CType(w.Member("gcBMD"), Control))
               End Sub)
    End Sub

    Private Shared Sub Click(c As Control)
        ' `OnClick` is protected, so reflection is used to raise the Click event without mouse
        ' input.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>The journal's rows as "member|fee type für year".</summary>
    Private Shared Function Rows(w As MainWindow) As String()
        Return w.OnUi(Function()
                          Dim gv = Journal(w)
                          ' Rows are read in the grid's current row order. Callers that do not
                          ' care about order sort the result first.
                          Return Enumerable.Range(0, gv.RowCount).Select(Function(i) gv.GetRowCellValue(i, "KURZBEZEICHNUNG").ToString & "|" &
                                                                               gv.GetRowCellValue(i, "BEMERKUNG").ToString).ToArray()
                      End Function)
    End Function

    ' ---- data ----

    ''' <summary>A fee document of the member with this number (the columns the start adds exist by now).</summary>
    Private Sub Doc(nummer As String, art As String, year As Integer, betrag As Decimal, belegNr As String, Optional paid As Date? = Nothing)
        ' `INSERT … SELECT FROM ADR` takes the member's ID by number. An unknown number inserts
        ' nothing. The document date is 1 December of the year, and no due date, area or VAT is
        ' set.
        Execute(connStr, "INSERT INTO WFP32_DOKUMENTE (ID_ADR, ART, ZAHLBETRAG, DOC_NUMMER, BEMERKUNG, BUCHUNGSJAHR, DATUM, ZAHLDATUM) " &
            "SELECT ID, @ART, @BETRAG, @NR, @BEM, @JAHR, @DATUM, @PAID FROM ADR WHERE NUMMER = @NUMMER",
            New SqlParameter("@PAID", If(paid.HasValue, CObj(paid.Value), DBNull.Value)),
            New SqlParameter("@ART", art), New SqlParameter("@BETRAG", betrag), New SqlParameter("@NR", belegNr), New SqlParameter("@BEM", art & " für " & year),
            New SqlParameter("@JAHR", year), New SqlParameter("@DATUM", New Date(year, 12, 1)), New SqlParameter("@NUMMER", nummer))
    End Sub

    ''' <summary>
    ''' Style 104 gives dd.mm.yyyy, and a NULL payment date shows as an empty field.
    ''' </summary>
    Private Const Paid = "SELECT A.NUMMER, CONVERT(varchar(10), D.ZAHLDATUM, 104) FROM WFP32_DOKUMENTE D INNER JOIN ADR A ON A.ID = D.ID_ADR ORDER BY 1"

    Private Function Query(statement As String) As List(Of String)
        Dim result As New List(Of String)
        ' Each call opens its own connection, so it sees what the window has committed, apart from
        ' the window.
        Using cn As New SqlConnection(connStr), cmd As New SqlCommand(statement, cn)
            cn.Open()
            Using r = cmd.ExecuteReader()
                Do While r.Read()
                    ' With the invariant culture, decimals read like "29.50", and `DBNull` becomes
                    ' an empty string, so NULL columns show as nothing between the "|" separators.
                    result.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r(i), Globalization.CultureInfo.InvariantCulture))))
                Loop
            End Using
        End Using
        Return result
    End Function
End Class
