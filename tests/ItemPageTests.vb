Imports Xunit

' Jobs 6 to 11: the item page (view, bid, Buy It Now, watch, ask the seller, bid history).
Public Class ItemPageTests

    ''' <summary>
    ''' Builds the item details address (control AAPItemInfo on tab 1, module 1) for an ItemID;
    ''' every test here opens items through it, so a change of route needs changing only here.
    ''' </summary>
    Private Shared Function ItemPage(ByVal ID As Integer) As String
        Return "/tabid/1/ctl/AAPItemInfo/mid/1/ItemID/" & ID & "/Default.aspx"
    End Function

    ' Places a maximum bid through Place a Bid, Review Bid and Submit Bid; returns the page text.
    Friend Shared Function Bid(ByVal Buyer As Browser, ByVal ID As Integer, ByVal Amount As String) As String
        Buyer.Open(ItemPage(ID))
        Buyer.Click("cmdPlaceaBid")
        Buyer.SetField("PBMaxBid", Amount)
        Buyer.Click("Submit1")
        ' Submit2 is clicked only when the page holds it, so a page that stops after Submit1, such
        ' as one showing a refusal, is returned unchanged for the caller to assert on.
        If Buyer.Page.Contains("Submit2") Then Buyer.Click("Submit2")
        Return Buyer.Text
    End Function

    <Fact>
    Public Sub ViewShowsTheItemItsSellerAndPicturesAndRemembersIt()
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Kettles")
        ' Two pictures of different sizes are uploaded so the test can later swap the top image by
        ' clicking the second one's link.
        Dim ID As Integer = SellingTests.Sell(New Browser("seller"), "Copper kettle", Cat, "5", Pictures:={SellingTests.Picture("kettle.png", 300, 300), SellingTests.Picture("lid.png", 30, 30)})
        ' The seller's feedback record, as the first rating of an ended auction makes it.
        Site.Rows("insert into AAPUsers (UserID,TotalPositives,TotalNegatives,TotalNeutrals,Balance,Created,UniquePositives,UniqueNegatives) select 2,0,0,0,0,'2026-01-01 00:00:00',0,0 where not exists (select 1 from AAPUsers where UserID=2)")
        Dim Buyer As New Browser("buyer")
        Buyer.Open(ItemPage(ID))
        Assert.Contains("Copper kettle", Buyer.Text)
        Assert.Contains("A fine Copper kettle", Buyer.Text)
        ' The seller link must lead to the feedback page of UserID 2, the account the "seller"
        ' browser signs in as, and be followed by its feedback score in brackets.
        Assert.Matches("<a id=""[^""]*SellerInfo"" href=""/tabid/1/ctl/AAPFeedback/mid/1/UserID/2/Default.aspx"">seller \(", Buyer.Page)
        ' A thumbnail is named after the uploaded file with "Thumb.JPG" appended, inside a folder
        ' named after the ItemID.
        Assert.Contains("/AuctionPictures/" & ID & "/kettle.pngThumb.JPG", Buyer.Page)
        Assert.Matches("ImageTop"" src=""[^""]*AuctionPictures/" & ID & "/kettle.png""", Buyer.Page)
        Buyer.ClickImage("Image2")
        Assert.Matches("ImageTop"" src=""[^""]*AuctionPictures/" & ID & "/lid.png""", Buyer.Page)
        ' Viewing records the item in the ItemIDs cookie as a comma list that must start with this
        ' ID; the cookie value is escaped, hence the unescaping.
        Assert.StartsWith(ID & ",", Uri.UnescapeDataString(Buyer.Cookie("ItemIDs")))
        ' An ItemID with no row must give the not-found message, not an error page.
        Buyer.Open("/tabid/1/ctl/AAPItemInfo/mid/1/ItemID/999999/Default.aspx")
        Assert.Contains("Item ID not found", Buyer.Text)
    End Sub

    <Fact>
    Public Sub BidMakesTheHighestBidderAndMailsSellerBidderAndTheOutbid()
        Dim ID As Integer = Site.NewItem(2, "Oak chest", StartPrice:=10, Increment:=1)
        ' Worked bids with start 10 and increment 1: buyer's maximum 20 leads, selleronly's 15 is
        ' outbid at once, then host's 30 beats 20, so CurrentBid becomes 20 + 1 = 21.
        Assert.Contains("Congratulations, you are the highest bidder.", Bid(New Browser("buyer"), ID, "20"))
        Assert.Contains("You have been outbid.", Bid(New Browser("selleronly"), ID, "15"))
        Assert.Contains("Congratulations, you are the highest bidder.", Bid(New Browser("host"), ID, "30"))
        Assert.Equal(21.0, CDbl(Site.Value("select CurrentBid from AAPItems where ItemID=@p0", ID)))
        ' The winning row belongs to UserID 1, the account of the "host" browser.
        Assert.Equal(1, CInt(Site.Value("select UserID from AAPItemBids where ItemID=@p0 and BidWinner=1", ID)))
        ' The seller, the new leader (shown their maximum with two decimals) and the outbid buyer
        ' each get a mail.
        Assert.NotEmpty(Site.Mails("seller@example.com", "Oak chest"))
        Assert.NotEmpty(Site.Mails("host@example.com", "Your maximum bid: 30.00"))
        Assert.NotEmpty(Site.Mails("buyer@example.com", "You have been outbid on item " & ID))
    End Sub

    <Fact>
    Public Sub BidRefusals()
        Dim ID As Integer = Site.NewItem(2, "Pine chest", StartPrice:=10, Increment:=5)
        Dim Buyer As New Browser("buyer")
        ' With start 10 and increment 5, a maximum of 12 is refused and must leave no row in
        ' AAPBids.
        Assert.Contains("Please enter an amount", Bid(Buyer, ID, "12"))
        Assert.Equal(0, CInt(Site.Value("select count(*) from AAPBids where ItemID=@p0", ID)))
        Assert.Contains("can't bid on an item you are selling", Bid(New Browser("seller"), ID, "20"))
        Bid(Buyer, ID, "20")
        ' The same buyer repeating the same maximum is refused as a duplicate.
        Assert.Contains("already placed a similar bid", Bid(Buyer, ID, "20"))
        ' A browser with no user is anonymous, so Place a Bid must not show the amount field.
        Dim Stranger As New Browser()
        Stranger.Open(ItemPage(ID))
        Stranger.Click("cmdPlaceaBid")
        Assert.DoesNotContain("PBMaxBid", Stranger.Page)
        ' A bid confirmed after the listing has ended is refused.
        Buyer.Open(ItemPage(ID))
        Buyer.Click("cmdPlaceaBid")
        Buyer.SetField("PBMaxBid", "30")
        Buyer.Click("Submit1")
        ' The listing is ended between review and confirmation, which proves the closing check
        ' runs again when Submit2 is pressed, not only when the form is shown.
        Site.Rows("update AAPItems set EndBid=@p0 where ItemID=@p1", Now.AddMinutes(-1).ToString("yyyy-MM-dd HH:mm:ss"), ID)
        Buyer.Click("Submit2")
        Assert.Contains("bidding for the item is closed", Buyer.Text)
    End Sub

    <Fact>
    Public Sub BuyItNowEndsTheItemAndMailsWinnerAndSeller()
        Dim ID As Integer = Site.NewItem(2, "Tin drum", StartPrice:=5, BuyItNow:=40)
        Dim Buyer As New Browser("buyer")
        Buyer.Open(ItemPage(ID))
        Buyer.Click("cmdBuyItNow")
        Buyer.Click("Submit2")
        Assert.Contains("Congratulations, you bought this item.", Buyer.Text)
        ' Buying ends the listing at once: EndBid becomes no later than now and CurrentBid the Buy
        ' It Now price.
        Assert.True(CDate(Site.Value("select EndBid from AAPItems where ItemID=@p0", ID)) <= Now)
        Assert.Equal(40.0, CDbl(Site.Value("select CurrentBid from AAPItems where ItemID=@p0", ID)))
        Assert.NotEmpty(Site.Mails("buyer@example.com", "Tin drum"))
        Assert.NotEmpty(Site.Mails("seller@example.com", "Tin drum"))
    End Sub

    <Fact>
    Public Sub WatchAddsToTheWatchListThenLeadsToIt()
        Dim ID As Integer = Site.NewItem(2, "Silver spoon")
        Dim Buyer As New Browser("buyer")
        Buyer.Open(ItemPage(ID))
        ' The first postback adds a watch row for UserID 3, the "buyer" account; the second, with
        ' the item already tracked, leads to the buying list instead.
        Buyer.PostBack("WatchthisItem")
        Assert.Contains("This item is being tracked", Buyer.Text)
        Assert.Equal(1, CInt(Site.Value("select count(*) from AAPWatchlists where ItemID=@p0 and UserID=3", ID)))
        Buyer.PostBack("WatchthisItem")
        Assert.Contains("/ctl/AAPAllBuying/", Buyer.Address.AbsolutePath)
    End Sub

    <Fact>
    Public Sub AskTheSellerMailsTheQuestionAndACopy()
        Dim ID As Integer = Site.NewItem(2, "Glass bowl")
        Dim Buyer As New Browser("buyer")
        Buyer.Open(ItemPage(ID))
        Buyer.PostBack("AskSeller")
        Buyer.SetField("lblmessage", "Is the bowl chipped?")
        ' Ticking the copy box makes the asker receive the question too, as the second mail check
        ' shows.
        Buyer.Check("chkSendCopyToEmail")
        Buyer.Click("cmdSend")
        Assert.Contains("Your question was sent to the Seller", Buyer.Text)
        Assert.NotEmpty(Site.Mails("seller@example.com", "Is the bowl chipped?"))
        Assert.NotEmpty(Site.Mails("buyer@example.com", "Is the bowl chipped?"))
        ' SendMail reads the request, so it is called inside the hosted site and must report
        ' success.
        Assert.True(Hosted.Start().SendMail("buyer@example.com", "Glass bowl", "Is the bowl cracked?"))
    End Sub

    <Fact>
    Public Sub AdministratorDeletesABidAndTheWinnerIsRecomputed()
        Dim ID As Integer = Site.NewItem(2, "Brass bell", StartPrice:=10, Increment:=1)
        Bid(New Browser("buyer"), ID, "20")
        ' With maximums 20 and 30, selleronly leads before the deletion.
        Bid(New Browser("selleronly"), ID, "30")
        Dim Host As New Browser("host")
        Host.Open(ItemPage(ID))
        Host.PostBack("BidHistory")
        Assert.Contains("selleronly", Host.Text)
        ' Ticks chkID in the history row showing selleronly, the current leader.
        Host.CheckRow("selleronly", "chkID")
        Host.Click("cmdDelete")
        ' Deleting the leading bid recomputes the winner from the bids left, so buyer (UserID 3)
        ' must lead again.
        Assert.Equal(3, CInt(Site.Value("select UserID from AAPItemBids where ItemID=@p0 and BidWinner=1", ID)))
    End Sub

End Class
