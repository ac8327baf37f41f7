' The rules that the jobs rest on: colours, signs, dates, the feed gate and the mended slips.
<TestFixture>
Public Class RuleTests
    Inherits HostFixture

    ''' <summary>
    ''' Sends a trade for ALPHA-W1 at the given price and change, with 3.90 and 2.10 in the ceiling
    ''' and floor fields, and returns the colour of row 4.
    ''' </summary>
    Private Function Trade(ByVal strPrice As String, ByVal strChange As String) As Color
        H.Ctl.DataIn("LE|ALPHA-W1|11:00:00|" & strPrice & "|" & strChange & "|0|3.00|100|100|0|3.90|2.10|9")
        Return H.Ctl.gridlist.ForeColorMatrix(4, 2)
    End Function

    <Test>
    Public Sub LastPriceColourFollowsCeilingFloorAndChange()
        H.Load("ALPHA-W1;;;")
        ' A price equal to 3.90 takes CeilingColor in row 4 and in the symbol row; 2.10 takes
        ' FloorColor, and otherwise the sign of the change picks Up, Down or NoChg.
        Assert.AreEqual(H.Ctl.CeilingColor, Trade("3.90", "0.90"))
        Assert.AreEqual(H.Ctl.CeilingColor, H.Ctl.gridlist.ForeColorMatrix(1, 2))
        Assert.AreEqual(H.Ctl.FloorColor, Trade("2.10", "-0.90"))
        Assert.AreEqual(H.Ctl.UpColor, Trade("3.20", "0.20"))
        Assert.AreEqual(H.Ctl.DownColor, Trade("2.90", "-0.10"))
        Assert.AreEqual(H.Ctl.NoChgColor, Trade("3.00", "0"))
        ' An ALPHA trade at its own ceiling of 17.85 colours row 6 of the warrant column.
        H.Ctl.DataIn("LE|ALPHA|11:00:05|17.85|4.12|30.01|13.73|100|100|1|17.85|9.61|10")
        Assert.AreEqual(H.Ctl.CeilingColor, H.Ctl.gridlist.ForeColorMatrix(6, 2))
    End Sub

    <Test>
    Public Sub DiscountIsMarkedDAndPremiumP()
        H.Load("ALPHA-W1;BETA-P1;;")
        ' A premium is drawn in DownColor and a discount in UpColor.
        Assert.AreEqual("(P) 1.23", H.Cell(23, 2))
        Assert.AreEqual("(D) 5.18", H.Cell(23, 3))
        Assert.AreEqual(H.Ctl.DownColor, H.Ctl.gridlist.ForeColorMatrix(23, 2))
        Assert.AreEqual(H.Ctl.UpColor, H.Ctl.gridlist.ForeColorMatrix(23, 3))
    End Sub

    <Test>
    Public Sub ReplyDatesAreReadAsDayMonthYear()
        H.Load("ALPHA-W1;;;")
        ' The expiry is stored as year-month-day and shown as day/month/two-digit year.
        Assert.AreEqual("2028-06-30", H.Ctl.oPages.ActivePage.Warrants(0).ExpirationDate)
        Assert.AreEqual("30/06/28", H.Cell(7, 2))
        Assert.AreEqual("15/12/26 16:30:00", H.Cell(2, 2))
    End Sub

    <Test>
    Public Sub DateNowIsNormalisedBeforeThePeriodIsTaken()
        ' A year of 2569 is read back 543 lower, as 2026, so row 10 stays 563 / 365 = 1.54.
        H.Ctl.DateNow = "2569-12-15"
        H.Load("ALPHA-W1;;;")
        Assert.AreEqual("2026-12-15", H.Ctl.DateNow)
        Assert.AreEqual("1.54", H.Cell(10, 2))

        H.Ctl.DateNow = "2027-01-05 09:30:00"
        ' After a feed line, the new DateNow is kept without zero padding; from 5 January 2027
        ' there are 542 days to expiry, and 542 / 365 gives 1.48.
        H.Ctl.DataIn("LE|ALPHA-W1|11:00:00|3.20|0.20|6.67|3.00|100|100|0|3.90|2.10|9")
        Assert.AreEqual("2027-1-5", H.Ctl.DateNow)
        Assert.AreEqual("1.48", H.Cell(10, 2))

        ' With booBudistDate on, DateNow is kept exactly as given, and the period stays 1.48.
        H.Ctl.booBudistDate = True
        H.Ctl.DateNow = "2027-01-05 09:30:00"
        H.Ctl.DataIn("LE|ALPHA-W1|11:00:01|3.30|0.30|10.00|3.00|100|100|0|3.90|2.10|10")
        Assert.AreEqual("2027-01-05 09:30:00", H.Ctl.DateNow)
        Assert.AreEqual("1.48", H.Cell(10, 2))
    End Sub

    <Test>
    Public Sub FeedLinesOfOtherTypesOrDuringARequestAreIgnored()
        H.Load("ALPHA-W1;;;")
        ' A line not starting with LE leaves the price at 3.10.
        H.Ctl.DataIn("PD|ALPHA-W1|11:00:00|3.50|0.50|16.67|3.00|100|100|0|3.90|2.10|9")
        Assert.AreEqual("3.10", H.Cell(4, 2))

        H.Events.Clear()
        H.Ctl.LoadSymbolList("BETA-C1;;;", "253;;;", ";;;", "2.5;;;", 1)
        ' This trade arrives while the load of page 1 is still waiting for the service, and page 0
        ' afterwards still shows 3.10.
        H.Ctl.DataIn("LE|ALPHA-W1|11:00:00|3.50|0.50|16.67|3.00|100|100|0|3.90|2.10|9")
        H.WaitEvent("LoadComplete||")
        H.Ctl.SetPageIndex(0)
        Assert.AreEqual("3.10", H.Cell(4, 2))
    End Sub

    Private Function Flashes(ByVal strPrice As String) As Boolean
        H.Ctl.DataIn("LE|ALPHA-W1|11:00:00|" & strPrice & "|0.10|3.33|3.00|100|100|0|3.90|2.10|9")
        ' Polls row 4's background for up to 1.4 seconds, pumping so the flash can run.
        Dim dtEnd As Date = Now.AddMilliseconds(1400)
        Do While Now < dtEnd
            If H.Ctl.gridlist.BackColorMatrix(4, 2) = H.Ctl.FlashColor Then Return True
            Host.Pump(10)
        Loop
        Return False
    End Function

    <Test>
    Public Sub AChangedPriceFlashesOnlyWhenFlashIsOn()
        H.Load("ALPHA-W1;;;")
        H.Ctl.Flash = False
        Assert.IsFalse(Flashes("3.20"))
        H.Ctl.Flash = True
        Assert.IsTrue(Flashes("3.30"))

        ' An error while flashing (here the page is not set) stops the flash and is reported once.
        Host.WaitFor(Function() H.Ctl.gridlist.BackColorMatrix(4, 2) = H.Ctl.BgColor, "the flash to end")
        H.Ctl.DataIn("LE|ALPHA-W1|11:00:00|3.40|0.40|13.33|3.00|100|100|0|3.90|2.10|9")
        Dim oPage As ListOfWarrant = H.Ctl.oPages.ActivePage
        H.Events.Clear()
        H.Ctl.oPages.ActivePage = Nothing
        Host.WaitFor(Function() H.Events.Count > 0, "the flash error")
        ' The extra 1.2 seconds of pumping leave room for a repeated error to appear before the
        ' count is checked; the page is restored first.
        Host.Pump(1200)
        H.Ctl.oPages.ActivePage = oPage
        Assert.AreEqual(1, H.Events.Count)
        StringAssert.StartsWith("SendErrorMsg|prjWarrantMultiPage.clsFlashActive", H.Events(0))
    End Sub

    <Test>
    Public Sub EachLoadReportsItsOwnUnknownSlotsAndThoseOfAFailedLoad()
        ' Each load reports only its own unknown slot, here slot 2, and not slot 0 from the
        ' earlier load.
        H.Load("NOPE-A;ALPHA-W1;;")
        Assert.AreEqual("", H.ItemChanged(0, 0, "SymbolList"))
        H.Load(";;NOPE-B;ALPHA-W1")
        Assert.AreEqual("", H.ItemChanged(0, 2, "SymbolList"))
        Assert.IsNull(H.ItemChanged(0, 0, "SymbolList"))

        H.Ctl.URL = "http://127.0.0.1:" & ServiceFixture.FreePort() & "/"
        ' This load fails; the next successful load reports that failed load's unknown slot 0 as
        ' well as its own slot 1.
        H.Load("NOPE-C;;;")
        H.Ctl.URL = ServiceFixture.Url
        H.Load(";NOPE-D;;ALPHA-W1")
        Assert.AreEqual("", H.ItemChanged(0, 0, "SymbolList"))
        Assert.AreEqual("", H.ItemChanged(0, 1, "SymbolList"))
    End Sub

    <Test>
    Public Sub AWarrantWithZeroTurnoverKeepsRecalculating()
        H.Load("ALPHA-W2;;;")
        ' Row 21 is empty for ALPHA-W2, yet an underlying trade still updates row 6 without any
        ' SendErrorMsg.
        Assert.AreEqual("", H.Cell(21, 2))
        H.Ctl.DataIn("LE|ALPHA|11:00:05|14.50|0.77|5.61|13.73|1000|100|1|17.85|9.61|10")
        Assert.AreEqual("14.50", H.Cell(6, 2))
        Assert.IsFalse(H.Events.Any(Function(x) x.StartsWith("SendErrorMsg|")))
    End Sub
End Class
