Imports Xunit

' Rules the bidding and feedback jobs rest on, called as the item page and the feedback page call them.
Public Class RuleTests

    ''' <summary>
    ''' Reads the stored current bid, the price every rule here is checked against.
    ''' </summary>
    Private Shared Function CurrentBid(ByVal ItemID As Integer) As Double
        Return CDbl(Site.Value("select CurrentBid from AAPItems where ItemID=@p0", ItemID))
    End Function

    <Fact>
    Public Sub FirstBidStartsAtTheReserveTheStartPriceOrTheIncrement()
        Dim Items As New ItemsDB
        Dim Reserved As Integer = Site.NewItem(2, "Rule reserved", StartPrice:=10, ReservePrice:=50, Increment:=5)
        ' Reserve 50 and maximum 60: the reserve is met, so the current bid jumps straight to 50.
        Assert.Equal("Highest Bid", Items.submitbid(Reserved, "3", 60, 1))
        Assert.Equal(50.0, CurrentBid(Reserved))

        Dim NotMet As Integer = Site.NewItem(2, "Rule not met", StartPrice:=10, ReservePrice:=50, Increment:=5)
        ' Maximum 30 under reserve 50: the bid still leads, and the current bid shows the whole
        ' 30.
        Assert.Equal("Highest Bid", Items.submitbid(NotMet, "3", 30, 1))
        Assert.Equal(30.0, CurrentBid(NotMet))

        Dim Started As Integer = Site.NewItem(2, "Rule started", StartPrice:=10, Increment:=5)
        ' No reserve: a maximum of 40 opens at the start price, 10.
        Items.submitbid(Started, "3", 40, 1)
        Assert.Equal(10.0, CurrentBid(Started))

        Dim Free As Integer = Site.NewItem(2, "Rule free", Increment:=5)
        ' No start price: the opening bid is the increment, 5.
        Items.submitbid(Free, "3", 40, 1)
        Assert.Equal(5.0, CurrentBid(Free))
    End Sub

    <Fact>
    Public Sub LaterBidsOutbidOrLeadAtTheSecondMaximum()
        Dim Items As New ItemsDB
        Dim ID As Integer = Site.NewItem(2, "Rule duel", StartPrice:=10, Increment:=1)
        Items.submitbid(ID, "3", 20, 1)
        ' A lower maximum of 15 against 20 is outbid at once and lifts the current bid to 15.
        Assert.Equal("Outbidded", Items.submitbid(ID, "4", 15, 1))
        Assert.Equal(15.0, CurrentBid(ID))
        ' User 4 then bids 25 and leads at the old leader's maximum plus the increment, 20 + 1 =
        ' 21.
        Assert.Equal("Highest Bid", Items.submitbid(ID, "4", 25, 1))
        Assert.Equal(21.0, CurrentBid(ID))
        Assert.Equal(4, CInt(Site.Value("select UserID from AAPItemBids where ItemID=@p0 and BidWinner=1", ID)))
        ' TotalBids counts all three bids, the losing one included.
        Assert.Equal(3, CInt(Site.Value("select TotalBids from AAPItems where ItemID=@p0", ID)))
    End Sub

    <Fact>
    Public Sub BidsThatLeaveQuantityOverKeepTheCurrentBid()
        Dim Items As New ItemsDB
        Dim ID As Integer = Site.NewItem(2, "Rule dozen", StartPrice:=10, Increment:=1, Quantity:=3)
        Items.submitbid(ID, "3", 20, 1)
        ' With three units and two bidders every bidder still gets a unit, so both lead and the
        ' price stays at the start price, 10.
        Assert.Equal("Highest Bid", Items.submitbid(ID, "4", 15, 1))
        Assert.Equal(10.0, CurrentBid(ID))
    End Sub

    <Fact>
    Public Sub BidsAreRefusedOnAClosedItem()
        Dim Items As New ItemsDB
        Dim Closed As Integer = Site.NewItem(2, "Rule closed", EndBid:=Now.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss"))
        ' A listing ended a day ago gives the closed message and must write no row to AAPBids.
        Assert.Equal("Item ID not found or bidding for the item is closed.", Items.submitbid(Closed, "3", 20, 1))
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPBids where ItemID=@p0", Closed)))
    End Sub

    <Fact>
    Public Sub FeedbackTotalsCountPostedScoresAndUniqueRaters()
        Dim Item1 As Integer = Site.NewItem(4, "Rule rated 1")
        Dim Item2 As Integer = Site.NewItem(4, "Rule rated 2")
        Dim Item3 As Integer = Site.NewItem(4, "Rule rated 3")
        ' Clears feedback for UserID 4 and resets its totals so the counts below start from zero.
        Site.Rows("delete from AAPRatings where RatedUserID=4")
        Site.Rows("delete from AAPUsers where UserID=4")
        Site.Rows("insert into AAPUsers (UserID,TotalPositives,TotalNegatives,TotalNeutrals,Balance,Created,UniquePositives,UniqueNegatives) values (4,0,0,0,0,'2026-01-01 00:00:00',0,0)")
        ' Pairs of ItemID and rater: rater 3 on two items, then raters 5 and 1 on the third.
        For Each Rating In {New Object() {Item1, 3}, New Object() {Item2, 3}, New Object() {Item3, 5}, New Object() {Item3, 1}}
            Site.Rows("insert into AAPRatings (ItemID,RatedUserID,UserID) values (@p0,4,@p1)", Rating(0), Rating(1))
        Next
        Dim IDs = Site.Rows("select RatingID from AAPRatings where RatedUserID=4 order by RatingID").Rows.Cast(Of DataRow)().Select(Function(R) CInt(R(0))).ToList()
        Dim Feedback As New UserFeedback
        Feedback.Update(IDs(0), 1, "good")
        Feedback.Update(IDs(1), 1, "good again")
        Feedback.Update(IDs(2), -1, "late")
        Dim Totals As DataRow = Site.Rows("select * from AAPUsers where UserID=4").Rows(0)
        ' Two positives from the same rater count twice in TotalPositives but once in
        ' UniquePositives; the one negative counts once in each.
        Assert.Equal({2, 1, 0, 1, 1}, {CInt(Totals("TotalPositives")), CInt(Totals("UniquePositives")), CInt(Totals("TotalNeutrals")), CInt(Totals("TotalNegatives")), CInt(Totals("UniqueNegatives"))})
        ' Turning the negative into a neutral score must take it out of both negative totals while
        ' the positives stay.
        Feedback.Update(IDs(2), 0, "late but fine")
        Totals = Site.Rows("select * from AAPUsers where UserID=4").Rows(0)
        Assert.Equal({2, 1, 0, 0}, {CInt(Totals("TotalPositives")), CInt(Totals("TotalNeutrals")), CInt(Totals("TotalNegatives")), CInt(Totals("UniqueNegatives"))})
    End Sub

End Class
