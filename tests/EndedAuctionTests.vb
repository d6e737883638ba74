Imports Xunit

' Job 22 (processing ended auctions) and the jobs that read what it leaves: my selling (14),
' my buying (15), the feedback profile (16) and leaving feedback (17).
Public Class EndedAuctionTests

    ' Ends the items now and processes them through the superuser's screen.
    Friend Shared Sub EndAndProcess(ParamArray Names As String())
        For Each Name As String In Names
            ' Every item with that name ends a minute ago, so the process screen lists it as
            ' ended.
            Site.Rows("update AAPItems set EndBid=@p0 where ItemName=@p1", Now.AddMinutes(-1).ToString("yyyy-MM-dd HH:mm:ss"), Name)
        Next
        Dim Host As New Browser("host")
        Host.Open("/tabid/1/ctl/AAPProcessAuctions/mid/1/Default.aspx")
        For Each Name As String In Names
            ' ">Name<" matches a whole cell, so one name cannot tick a row whose title merely
            ' contains it.
            Host.CheckRow(">" & Name & "<", "chkID")
        Next
        Host.PostBack("cmdProcessAuction")
        For Each Name As String In Names
            ' A processed item drops off the screen, which shows processing ran for each one.
            Assert.DoesNotContain(">" & Name & "<", Host.Page)
        Next
    End Sub

    ''' <summary>
    ''' The fee rates are set on the parent Pianos, and the item listed under Uprights is stored
    ''' under Pianos. Buyer bids 20 and selleronly 15, so the winning bid is 15 and the fee is 10%
    ''' of 15 plus the flat 1 = 2.5, debited in the ledger and added to user 2's balance.
    ''' </summary>
    <Fact>
    Public Sub ProcessingMailsWinnerLoserAndSellerChargesFeesAndMakesRatings()
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Pianos")
        Dim Uprights As Integer = CategoryTests.AddCategory(New Browser("host"), "Uprights", Cat)
        Site.Rows("update AAPCategories set WinningBidFeePer=10, WinningBidFlatFee=1 where CategoryID=@p0", Cat)
        Dim ID As Integer = SellingTests.Sell(New Browser("seller"), "Upright piano", Uprights, "10", Parent:=Cat)
        Assert.Equal(Cat, CInt(Site.Value("select CategoryID from AAPItems where ItemID=@p0", ID)))
        ItemPageTests.Bid(New Browser("buyer"), ID, "20")
        ItemPageTests.Bid(New Browser("selleronly"), ID, "15")
        ' A user without a balance row reads as 0 so the later sum still works.
        Dim Before As Double = CDbl(If(Site.Value("select Balance from AAPUsers where UserID=2"), 0.0))
        EndAndProcess("Upright piano")

        Assert.NotEmpty(Site.Mails("buyer@example.com", "Congratulations you won the bidding for Upright piano"))
        Assert.NotEmpty(Site.Mails("selleronly@example.com", "Sorry you lost the bidding for item Upright piano"))
        Dim SellerMail As String = Site.Mails("seller@example.com", "End of Auction Upright piano").Last()
        Assert.Contains("buyer@example.com", SellerMail)
        Assert.Contains("Winning Bid is 15.00", SellerMail)
        Assert.Contains("Total fees: 2.5", SellerMail)
        ' Processing makes two ratings, one each way between the seller (user 2) and the winner
        ' (user 3).
        Assert.Equal(2, CInt(Site.Value("select count(*) from AAPRatings where ItemID=@p0 and ((RatedUserID=2 and UserID=3) or (RatedUserID=3 and UserID=2))", ID)))
        Assert.Equal(2.5, CDbl(Site.Value("select Debit from AAPLedgers where ItemID=@p0 and UserID=2", ID)), 6)
        Assert.Equal(Before + 2.5, CDbl(Site.Value("select Balance from AAPUsers where UserID=2")), 6)
        Assert.True(CBool(Site.Value("select Informed from AAPItems where ItemID=@p0", ID)))
    End Sub

    ''' <summary>
    ''' The Plain item uses the settings: listing 1 + bold 0.5 + highlight 0.25 + gallery 0.1 + 5%
    ''' of 20 = 2.85. The item in Harps totals 2.0, the category's 10% of 20, without the settings'
    ''' fees added.
    ''' </summary>
    <Fact>
    Public Sub FeesAreTheSettingsUnlessTheCategoryHasItsOwn()
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Harps")
        Site.Rows("update AAPCategories set ListingFee=3, WinningBidFeePer=10 where CategoryID=@p0", Cat)
        Dim Plain As Integer = Site.NewItem(2, "Fee lute")
        Dim Own As Integer = Site.NewItem(2, "Fee harp")
        Site.Rows("update AAPItems set Bold=1, Highlight=1, Gallery=1, CurrentBid=20 where ItemID=@p0", Plain)
        Site.Rows("update AAPItems set CategoryID=@p0, CurrentBid=20 where ItemID=@p1", Cat, Own)
        Site.Rows("update AAPAuctionSettings set ListingFee=1, BoldFee=0.5, HighLightFee=0.25, GalleryFee=0.1, WinningBidPer=5")
        Try
            EndAndProcess("Fee lute", "Fee harp")
        Finally
            Site.Rows("update AAPAuctionSettings set ListingFee=0, BoldFee=0, HighLightFee=0, GalleryFee=0, WinningBidPer=0")
        End Try
        Assert.Equal(2.85, CDbl(Site.Value("select TotalFees from AAPItems where ItemID=@p0", Plain)), 6)
        Assert.Equal(2.0, CDbl(Site.Value("select TotalFees from AAPItems where ItemID=@p0", Own)), 6)
    End Sub

    <Fact>
    Public Sub ProcessScreenDeletesCheckedEndedItems()
        Site.NewItem(2, "Broken radio", EndBid:=Now.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss"))
        Dim Host As New Browser("host")
        Host.Open("/tabid/1/ctl/AAPProcessAuctions/mid/1/Default.aspx")
        Host.CheckRow(">Broken radio<", "chkID")
        Host.PostBack("cmdDelete")
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPItems where ItemName='Broken radio'")))
    End Sub

    ''' <summary>
    ''' The sold and unsold items are processed first. Aardvark's end time is then moved two days
    ''' back so the two unsold items end at different times.
    ''' </summary>
    <Fact>
    Public Sub MySellingListsSellingSoldAndUnsoldAndKeepsItemsWithBids()
        Dim Sold As Integer = Site.NewItem(5, "Sold sofa")
        Site.NewItem(5, "Unsold stool")
        Site.NewItem(5, "Aardvark unsold")
        ItemPageTests.Bid(New Browser("buyer"), Sold, "5")
        EndAndProcess("Sold sofa", "Unsold stool", "Aardvark unsold")
        Site.Rows("update AAPItems set EndBid=@p0 where ItemName='Aardvark unsold'", Now.AddDays(-2).ToString("yyyy-MM-dd HH:mm:ss"))
        Dim Bidden As Integer = Site.NewItem(5, "Bidden bench", EndBid:=Now.AddDays(3).ToString("yyyy-MM-dd HH:mm:ss"))
        Site.NewItem(5, "Idle ironing board", EndBid:=Now.AddDays(2).ToString("yyyy-MM-dd HH:mm:ss"))
        Site.NewItem(5, "Another armchair", EndBid:=Now.AddDays(1).ToString("yyyy-MM-dd HH:mm:ss"))
        ItemPageTests.Bid(New Browser("buyer"), Bidden, "5")

        Dim Seller As New Browser("selleronly")
        Seller.Open("/tabid/1/ctl/AAPAllSelling/mid/1/Default.aspx")
        ' In the default order, the item ending in two days comes before the one ending in one
        ' day.
        Assert.True(Seller.Text.IndexOf("Idle ironing board") < Seller.Text.IndexOf("Another armchair"))
        ' Sorting by the Item header puts titles in alphabetical order: Another, Bidden, Idle.
        Seller.PostBackLink("Item")
        Assert.True(Seller.Text.IndexOf("Another armchair") < Seller.Text.IndexOf("Bidden bench"))
        ' Exactly one "My Feedback" menu entry must be rendered after the sort postback.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(Seller.Page, "&nbsp;&nbsp;My Feedback").Count)
        Assert.True(Seller.Text.IndexOf("Bidden bench") < Seller.Text.IndexOf("Idle ironing board"))
        Seller.CheckRow("Bidden bench", "chkID")
        Seller.CheckRow("Idle ironing board", "chkID")
        ' Deleting both checked items removes only the one without bids; the bench has a bid, so
        ' it stays with a "Bidding Started" notice.
        Seller.Click("ClassAdDelete")
        Assert.Contains("Bidding Started", Seller.Text)
        Assert.Contains("Bidden bench", Seller.Text)
        Assert.DoesNotContain("Idle ironing board", Seller.Text)

        ' Page p/1 lists sold items and p/2 unsold ones, and unsold items offer a relist link.
        Seller.Open("/tabid/1/ctl/AAPAllSelling/mid/1/p/1/Default.aspx")
        Assert.Contains("Sold sofa", Seller.Text)
        Assert.DoesNotContain("Unsold stool", Seller.Text)
        Seller.Open("/tabid/1/ctl/AAPAllSelling/mid/1/p/2/Default.aspx")
        Assert.True(Seller.Text.IndexOf("Unsold stool") < Seller.Text.IndexOf("Aardvark unsold"))
        Assert.Contains("/ctl/AAPItemAddEdit/mid/1/RelistID/", Seller.Page)
        Seller.PostBackLink("Item")
        Assert.True(Seller.Text.IndexOf("Aardvark unsold") < Seller.Text.IndexOf("Unsold stool"))
    End Sub

    <Fact>
    Public Sub MyBuyingListsWatchingBiddingWonAndLostAndRemovesWatchedItems()
        ' The buyer wins two items and loses the lantern, 3 against 8. The organ is left open, bid
        ' on and watched. The accordion's end is moved two days back so the two won items end at
        ' different times.
        Dim Won As Integer = Site.NewItem(2, "Won whistle", Increment:=1)
        Dim Lost As Integer = Site.NewItem(2, "Lost lantern", Increment:=1)
        Dim Open As Integer = Site.NewItem(2, "Open organ", Increment:=1)
        Dim AlsoWon As Integer = Site.NewItem(2, "Also won accordion", Increment:=1)
        Dim Buyer As New Browser("buyeronly")
        ItemPageTests.Bid(Buyer, Won, "9")
        ItemPageTests.Bid(Buyer, AlsoWon, "9")
        ItemPageTests.Bid(Buyer, Lost, "3")
        ItemPageTests.Bid(New Browser("buyer"), Lost, "8")
        ItemPageTests.Bid(Buyer, Open, "4")
        EndAndProcess("Won whistle", "Lost lantern", "Also won accordion")
        Site.Rows("update AAPItems set EndBid=@p0 where ItemID=@p1", Now.AddDays(-2).ToString("yyyy-MM-dd HH:mm:ss"), AlsoWon)
        Buyer.Open("/tabid/1/ctl/AAPItemInfo/mid/1/ItemID/" & Open & "/Default.aspx")
        Buyer.PostBack("WatchthisItem")

        ' Page p/1 lists items still being bid on, p/2 won items, p/3 lost items and p/0 watched
        ' items.
        Buyer.Open("/tabid/1/ctl/AAPAllBuying/mid/1/p/1/Default.aspx")
        Assert.Contains("Open organ", Buyer.Text)
        Assert.DoesNotContain("Won whistle", Buyer.Text)
        Buyer.Open("/tabid/1/ctl/AAPAllBuying/mid/1/p/2/Default.aspx")
        Assert.True(Buyer.Text.IndexOf("Won whistle") < Buyer.Text.IndexOf("Also won accordion"))
        Assert.DoesNotContain("Lost lantern", Buyer.Text)
        Buyer.PostBackLink("Item")
        Assert.True(Buyer.Text.IndexOf("Also won accordion") < Buyer.Text.IndexOf("Won whistle"))
        Buyer.Open("/tabid/1/ctl/AAPAllBuying/mid/1/p/3/Default.aspx")
        Assert.Contains("Lost lantern", Buyer.Text)
        Buyer.Open("/tabid/1/ctl/AAPAllBuying/mid/1/p/0/Default.aspx")
        Assert.Contains("Open organ", Buyer.Text)
        Buyer.CheckRow("Open organ", "chkID")
        ' Removing the checked watched item deletes its AAPWatchlists row.
        Buyer.Click("ClassAdDelete")
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPWatchlists where ItemID=@p0", Open)))
    End Sub

    <Fact>
    Public Sub LeavingFeedbackChangesTheRatedUsersProfile()
        Dim ID As Integer = Site.NewItem(5, "Feedback fiddle")
        ItemPageTests.Bid(New Browser("buyer"), ID, "5")
        EndAndProcess("Feedback fiddle")
        ' The count is read after processing because processing itself adds ratings; leaving
        ' positive feedback must raise it by one.
        Dim Positives As Integer = CInt(Site.Value("select TotalPositives from AAPUsers where UserID=5"))

        Dim Buyer As New Browser("buyer")
        Buyer.Open("/tabid/1/ctl/AAPFeedback/mid/1/Default.aspx")
        Buyer.Click("LeaveFeedback")
        Assert.Contains(ID & " Feedback fiddle: selleronly", Buyer.Text)
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(Buyer.Page, "&nbsp;&nbsp;My Feedback").Count)
        ' The row is cut from <tr to the row holding the item, so the first postback inside it is
        ' that row's own feedback link.
        Dim Row As String = Text.RegularExpressions.Regex.Match(Buyer.Page, "<tr\b(?:(?!</tr>).)*Feedback fiddle: selleronly.*?</tr>", Text.RegularExpressions.RegexOptions.Singleline).Value
        Buyer.Raise(Text.RegularExpressions.Regex.Match(Row, "__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value, "")
        Buyer.SetField("Comments", "Quick and friendly")
        Buyer.PostBackLink("Update")
        ' Once feedback is left, the item no longer waits in the buyer's list.
        Assert.DoesNotContain("Feedback fiddle", Buyer.Text)

        Dim Visitor As New Browser("host")
        Visitor.Open("/tabid/1/ctl/AAPFeedback/mid/1/UserID/5/Default.aspx")
        Assert.Contains("selleronly (" & (Positives + 1), Visitor.Text)
        Assert.Contains("Positives: " & (Positives + 1), Visitor.Text)
        Assert.Contains("Quick and friendly", Visitor.Text)
        ' The profile's summary table shows the new positive count in three columns.
        Assert.Matches("Positive " & (Positives + 1) & " " & (Positives + 1) & " " & (Positives + 1), Visitor.Text)
        ' An older rating comes first once the Date column is sorted.
        Site.Rows("insert into AAPRatings (ItemID,RatedUserID,UserID,Score,Comments,Posted) values (@p0,5,1,1,'Early praise','2025-01-01 00:00:00')", ID)
        ' The inserted rating is dated earlier than the one just left, so sorting by Date must put
        ' it first.
        Visitor.PostBackLink("Date")
        Assert.InRange(Visitor.Text.IndexOf("Early praise"), 0, Visitor.Text.IndexOf("Quick and friendly"))
    End Sub

End Class
