' One test a job of the control, driven as a host and a user drive it, against the stand-in data
' service. Slot i of a page is grid column i + 2.
<TestFixture>
Public Class JobTests
    Inherits HostFixture

    <Test>
    Public Sub LoadControlBuildsTwentyFiveLabelledRowsWithEnterHeaders()
        ' LoadControl with no symbols loaded still builds the full grid, with labels in column 1
        ' and "Enter" in each empty slot.
        H.Ctl.LoadControl()
        Assert.AreEqual(25, H.Ctl.gridlist.Rows)
        Assert.AreEqual("Symbol", H.Cell(1, 1))
        Assert.AreEqual("In/Out Money", H.Cell(25, 1))
        For nCol As Integer = 2 To 5
            Assert.AreEqual("Enter", H.Cell(1, nCol))
        Next
    End Sub

    <Test>
    Public Sub LoadSymbolListFillsThePageAndReportsUnknownSymbols()
        H.Load("ALPHA-W1;;NOPE-W9;BETA-C1")
        ' Both the blank slot and the unknown NOPE-W9 are sent to the service as ";;", so the
        ' request carries only the two listed symbols, each with its 253 days.
        StringAssert.EndsWith(vbTab & "param=ALPHA-W1;253;|;;|;;|BETA-C1;253;", ServiceFixture.LastLine())
        Assert.AreEqual("ALPHA-W1", H.Cell(1, 2))
        Assert.AreEqual("BETA-C1", H.Cell(1, 5))
        Assert.AreEqual("3.10", H.Cell(4, 2))
        Assert.AreEqual("Enter", H.Cell(1, 3))
        Assert.AreEqual("Enter", H.Cell(1, 4))
        ' The unknown symbol in slot 2 is reported cleared with an empty SymbolList, while the
        ' slot that was already blank gets no event at all.
        Assert.AreEqual("", H.ItemChanged(0, 2, "SymbolList"))
        Assert.IsNull(H.ItemChanged(0, 1, "SymbolList"))
    End Sub

    <Test>
    Public Sub LoadedWarrantIsPricedByTheFormulas()
        H.Load("ALPHA-W1;;;")
        ' S 13.87, K 12, r 2.5%, q 3.0%, volatility 30.67%, T = 563 / 365, 500M warrants on 2,000M
        ' shares, ratio 1, last 3.10: worked by hand.
        Dim arrExpected() As String = {"1.54", "3.00", "2.50", "253", "30.67%", "2.2711", "8.87", "36.50", "4.47", "0.6769", "3.0287"}
        ' Rows 10 to 20 are checked in order, with the row's label from column 1 as the failure
        ' message. Row 10 is the period in years: 563 / 365 = 1.54.
        For i As Integer = 0 To arrExpected.Length - 1
            Assert.AreEqual(arrExpected(i), H.Cell(10 + i, 2), H.Cell(10 + i, 1))
        Next
        ' Row 23 carries a "(P)" prefix here; rows 24 and 25 are further values worked from the
        ' same inputs.
        Assert.AreEqual("(P) 1.23", H.Cell(23, 2))
        Assert.AreEqual("39.68", H.Cell(24, 2))
        Assert.AreEqual("1.87", H.Cell(25, 2))
    End Sub

    <Test>
    Public Sub SymbolBoxLoadsOneColumnAndEmptyTextClearsIt()
        H.Load("ALPHA-W1;;;")
        Dim oBox As ComboBox = H.Ctl.Combobox
        ' A click on the symbol row of grid column 3 (slot 1) places the symbol box over that
        ' cell.
        H.Click(1, 3)
        Assert.IsTrue(oBox.Visible)
        Assert.AreEqual(H.Ctl.gridlist.GetCellLeft(1, 3), oBox.Left)
        ' The symbol is typed in lower case and shown in upper case, and this load ends with
        ' LoadComplete naming the symbol and "SET".
        H.Enter(oBox, "beta-p1")
        H.WaitEvent("LoadComplete|BETA-P1|SET")
        Assert.AreEqual("BETA-P1", H.Cell(1, 3))
        Assert.AreEqual("BETA-P1", H.ItemChanged(0, 1, "SymbolList"))
        ' The slot reports 2.5 as its Dividend, although Load passed an empty dividend for every
        ' slot.
        Assert.AreEqual("2.5", H.ItemChanged(0, 1, "Dividend"))
        Assert.AreEqual("2.5", H.ItemChanged(0, 1, "Riskfreerate"))
        Assert.AreEqual("253", H.ItemChanged(0, 1, "Tradingday"))

        H.Click(1, 3)
        ' Empty text clears the slot: its header returns to "Enter", its price row blanks, and
        ' SymbolList is reported as "".
        H.Enter(oBox, "")
        Assert.AreEqual("Enter", H.Cell(1, 3))
        Assert.AreEqual("", H.Cell(4, 3))
        Assert.AreEqual("", H.ItemChanged(0, 1, "SymbolList"))
    End Sub

    <Test>
    Public Sub DividendAndRiskFreeEditsRecalculateTheColumn()
        H.Load("ALPHA-W1;;;")
        ' Row 15 is read before and after each edit; it must change when row 11 (dividend) and
        ' then row 12 (rate) are edited.
        Dim strBS As String = H.Cell(15, 2)
        H.Click(11, 2)
        Dim oDividend As Control = H.Child("TextBox_Dividend")
        Assert.IsTrue(oDividend.Visible)
        ' The entry "5" is shown with two decimals as "5.00".
        H.Enter(oDividend, "5")
        Assert.AreEqual("5.00", H.Cell(11, 2))
        Assert.AreNotEqual(strBS, H.Cell(15, 2))

        strBS = H.Cell(15, 2)
        H.Click(12, 2)
        H.Enter(H.Child("TextBox_RiskFreeRate"), "4")
        Assert.AreEqual("4.00", H.Cell(12, 2))
        Assert.AreNotEqual(strBS, H.Cell(15, 2))
    End Sub

    <Test>
    Public Sub OtherTradingDaysAskTheServiceAgainForTheVolatility()
        H.Load("ALPHA-W1;;;")
        Dim strVolatility As String = H.Cell(14, 2)
        H.Click(13, 2)
        Dim oTrading As Control = H.Child("ComboBox1")
        Assert.IsTrue(oTrading.Visible)
        ' The trading-day box takes its value when its drop-down closes, not on Enter.
        oTrading.Text = "30"
        Host.Fire(oTrading, "OnDropDownClosed", EventArgs.Empty)
        H.WaitEvent("LoadComplete|ALPHA-W1|SET")
        ' The new request carries 30 days where the first one carried 253.
        StringAssert.EndsWith("param=ALPHA-W1;30;3.0", ServiceFixture.LastLine())
        Assert.AreEqual("30", H.Cell(13, 2))
        Assert.AreNotEqual(strVolatility, H.Cell(14, 2))
    End Sub

    <Test>
    Public Sub FeedLinesUpdateWarrantsUnderlyingsAndIndexesAndHiddenPagesOnShow()
        H.Load("ALPHA-W1;;S50-C1;")
        ' In this trade line, the field after the time fills row 4, the third field after it fills
        ' row 5, and the time goes to row 2 with the current date.
        H.Ctl.DataIn("LE|ALPHA-W1|10:15:00|3.30|0.30|10.00|3.00|5000|100|0|3.90|2.10|1")
        Assert.AreEqual("3.30", H.Cell(4, 2))
        Assert.AreEqual("10.00", H.Cell(5, 2))
        Assert.AreEqual("15/12/26 10:15:00", H.Cell(2, 2))
        ' A line for ALPHA updates row 6 of the ALPHA-W1 column.
        H.Ctl.DataIn("LE|ALPHA|10:15:02|14.50|0.77|5.61|13.73|1000|100|1|17.85|9.61|2")
        Assert.AreEqual("14.50", H.Cell(6, 2))
        ' An index line for SET50 updates row 6 of the S50-C1 column (grid column 4), shown with a
        ' thousands separator.
        H.Ctl.DataIn("IS|SET50|A|95|1170.50|21.88")
        Assert.AreEqual("1,170.50", H.Cell(6, 4))

        ' Page 1 is loaded and page 0 is then shown; the trade for BETA-C1 leaves the visible page
        ' unchanged and appears only once page 1 is shown.
        H.Load("BETA-C1;;;", 1)
        H.Ctl.SetPageIndex(0)
        H.Ctl.DataIn("LE|BETA-C1|10:20:00|2.90|0.42|16.94|2.48|100|100|0|3.36|1.74|3")
        Assert.AreEqual("3.30", H.Cell(4, 2))
        H.Ctl.SetPageIndex(1)
        Assert.AreEqual("BETA-C1", H.Cell(1, 2))
        Assert.AreEqual("2.90", H.Cell(4, 2))
    End Sub

    <Test>
    Public Sub PagesAreAddedRemovedAndChosen()
        H.Ctl.LoadControl()
        ' The new third page gets 4 slots like the others; removing page 0 leaves 2 pages, and
        ' choosing index 1 makes the second list active.
        H.Ctl.AddPage()
        Assert.AreEqual(3, H.Ctl.oPages.ListOfWarrants.Count)
        Assert.AreEqual(4, H.Ctl.oPages.ListOfWarrants(2).Warrants.Count)
        H.Ctl.RemovePage(0)
        Assert.AreEqual(2, H.Ctl.oPages.ListOfWarrants.Count)
        H.Ctl.SetNewPageIndex(1)
        Assert.AreSame(H.Ctl.oPages.ListOfWarrants(1), H.Ctl.oPages.ActivePage)
    End Sub

    <Test>
    Public Sub ClearAllGridListBlanksCellsAndClearListOfSymbolResetsThePage()
        H.Load("ALPHA-W1;BETA-C1;;")
        ' ClearAllGridList blanks only the grid; showing page 0 again redraws its symbol from the
        ' page data.
        H.Ctl.ClearAllGridList()
        Assert.AreEqual("Enter", H.Cell(1, 2))
        Assert.AreEqual("", H.Cell(4, 3))
        H.Ctl.SetPageIndex(0)
        Assert.AreEqual("ALPHA-W1", H.Cell(1, 2))

        ' ClearListOfSymbol clears the page data itself and reports the cleared values, such as an
        ' empty Tradingday for slot 3.
        H.Ctl.ClearListOfSymbol()
        Assert.AreEqual("Enter", H.Cell(1, 2))
        Assert.AreEqual("", H.Ctl.oPages.ActivePage.Warrants(1).Share)
        Assert.AreEqual("", H.ItemChanged(0, 1, "SymbolList"))
        Assert.AreEqual("", H.ItemChanged(0, 3, "Tradingday"))
    End Sub

    <Test>
    Public Sub AppearanceSetAfterLoadReachesTheGrid()
        H.Load("ALPHA-W1;;;")
        ' Colour and font changes reach cells that are already drawn, without a new load.
        H.Ctl.UpColor = Color.Blue
        Assert.AreEqual(Color.Blue, H.Ctl.gridlist.ForeColorMatrix(4, 2))
        H.Ctl.FontSize = 12
        Assert.AreEqual(12, H.Ctl.gridlist.FontSize)
        Assert.AreEqual("1,250,000", H.Cell(21, 2))
        H.Ctl.DisplayVolume = False
        ' Turning DisplayVolume off shows row 21 as a value 100 times larger: 1,250,000 becomes
        ' 125,000,000.
        Assert.AreEqual("125,000,000", H.Cell(21, 2))
    End Sub

    <Test>
    Public Sub SpaceBarMovesTheSymbolBoxAcrossColumnsAndEscHidesIt()
        H.Ctl.LoadControl()
        Dim oBox As ComboBox = H.Ctl.Combobox
        ' The first call places the box on column 2, each further call moves it one column right,
        ' and after column 5 it wraps back to column 2.
        For Each nCol As Integer In {2, 3, 4, 5, 2}
            H.Ctl.OnSpaceBar()
            Assert.IsTrue(oBox.Visible)
            Assert.AreEqual(H.Ctl.gridlist.GetCellLeft(1, nCol), oBox.Left)
        Next
        H.Ctl.OnEsc()
        Assert.IsFalse(oBox.Visible)
    End Sub

    <Test>
    Public Sub MouseRaisesItsEventsAndLoadsASymbolDraggedIn()
        H.Load("ALPHA-W1;;;")
        H.Mouse("OnMouseDown", 1, 2)
        ' A single press on the symbol cell raises Activated, OpenWith and Drag.
        CollectionAssert.IsSubsetOf({"Activated", "OpenWith|ALPHA-W1", "Drag|ALPHA-W1|Green"}, H.Events)
        H.Mouse("OnMouseDoubleClick", 4, 2, 2)
        CollectionAssert.Contains(H.Events, "DoubleClickColumn|ALPHA-W1|4|2")
        ' Moving over row 3 of the label column reports "Prev"; moving over a price cell turns the
        ' cursor into a hand.
        H.Mouse("OnMouseMove", 3, 1)
        CollectionAssert.Contains(H.Events, "MouseOverColumn|Prev")
        H.Mouse("OnMouseMove", 4, 2)
        Assert.AreEqual(Cursors.Hand, H.Ctl.PictureBox.Cursor)

        ' A symbol set in SymbolList is loaded into the column the mouse then moves over, and
        ' SymbolList is emptied afterwards.
        H.Ctl.SymbolList = "BETA-C1"
        H.Mouse("OnMouseMove", 5, 3)
        H.WaitEvent("LoadComplete|BETA-C1|SET")
        Assert.AreEqual("BETA-C1", H.Cell(1, 3))
        Assert.AreEqual("", H.Ctl.SymbolList)
    End Sub

    <Test>
    Public Sub ServiceSettingsReachTheRequestAndADownServiceLetsTheNextOneThrough()
        ' Nothing listens on this fresh port, so the load raises SendErrorMsg and the slot stays
        ' at "Enter".
        H.Ctl.URL = "http://127.0.0.1:" & ServiceFixture.FreePort() & "/"
        H.Load("BETA-C1;;;")
        Assert.IsTrue(H.Events.Any(Function(x) x.StartsWith("SendErrorMsg|")))
        Assert.AreEqual("Enter", H.Cell(1, 2))

        H.Ctl.URL = ServiceFixture.Url
        H.Ctl.Keyauth = "OTHER-KEY"
        H.Ctl.SetMySoapVersion = Web.Services.Protocols.SoapProtocolVersion.Soap12
        H.Load("BETA-C1;;;")
        ' The service logs the SOAP version, the key, the code and the slot list, separated by
        ' tabs.
        Assert.AreEqual("soap=1.2" & vbTab & "keyauth=OTHER-KEY" & vbTab & "code=032" & vbTab & "param=BETA-C1;253;|;;|;;|;;", ServiceFixture.LastLine())
        Assert.AreEqual("BETA-C1", H.Cell(1, 2))
    End Sub
End Class
