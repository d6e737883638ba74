Imports Xunit

' Library jobs 25 to 30, called as a caller would: ShowItem, InputFunctions, AAPRatingsDB, License,
' the ItemsDB and AAPCategoriesDB calls no screen uses, and HTMLEmail.loademailformatOld.
Public Class LibraryTests

    <Fact>
    Public Sub ShowItemMarksSearchWordsTitleBidsAndPrice()
        ' The ShowItem formatters are plain string builders, so they are called with no site or
        ' request.
        Dim Show As New ShowItem
        ' Matching ignores case, yet the text keeps its own casing inside the red font tag.
        Assert.Equal("Old <font color=Red>Camera</font> lens", Show.hilight("Old Camera lens", "camera"))
        Assert.Equal("<b>Lamp</b>", Show.ShowTitle("Lamp", True))
        Assert.Equal("Lamp", Show.ShowTitle("Lamp", False))
        ' A zero second argument shows the bid count; any other value replaces it with "Buy It
        ' Now".
        Assert.Equal("Bids 3", Show.ShowBids(3, 0))
        Assert.Equal("Buy It Now", Show.ShowBids(3, 12.5))
        ' The second argument is shown when nonzero, otherwise the first, always as USD with two
        ' decimals.
        Assert.Equal("USD 12.50", Show.ShowCurrentBid(4, 12.5))
        Assert.Equal("USD 4.00", Show.ShowCurrentBid(4, 0))
    End Sub

    <Fact>
    Public Sub HilightTakesEachWordOrAQuotedPhrase()
        Dim Show As New ShowItem
        ' Each search word is marked on its own, whatever its order in the search.
        Assert.Equal("<font color=Red>red</font> <font color=Red>bike</font>", Show.hilight("red bike", "bike red"))
        ' Text in double quotes is matched as one phrase and wrapped in a single tag.
        Assert.Equal("a <font color=Red>red bike</font>", Show.hilight("a red bike", """red bike"""))
        Assert.Equal("plain", Show.hilight("plain", "none"))
    End Sub

    <Fact>
    Public Sub GetArrayListSplitsACommaList()
        Dim List As ArrayList = New InputFunctions().GetArrayList("1,22,,3")
        ' Empty entries between adjacent commas are kept, so "1,22,,3" gives four strings.
        Assert.Equal(New Object() {"1", "22", "", "3"}, List.ToArray())
    End Sub

    <Fact>
    Public Sub ReviewsAreAddedSavedApprovedListedAndDeleted()
        Dim ItemID As Integer = Site.NewItem(2, "Reviewed radio")
        ' AddReview reads the request, so it runs hosted; the request's loopback address is the IP
        ' checked below.
        Hosted.Start().AddReview(ItemID, "Good radio", "Clear sound", "bob", 4)
        Dim ReviewID As Integer = CInt(Site.Value("select max(ReviewID) from Reviews where ItemID=@p0", ItemID))
        Dim Reviews As New AAPRatingsDB
        ' SaveReview rewrites title and rating; the False argument keeps the review unapproved, so
        ' it still waits for approval.
        Reviews.SaveReview(ReviewID, ItemID, "Great radio", "Clear sound", "bob", 5, False)
        Dim Pending As DataRow = Reviews.ReviewsForApproval().Tables(0).Select("ReviewID=" & ReviewID).Single()
        Assert.Equal("Reviewed radio", Pending("Itemname"))
        Assert.Equal("Great radio", Pending("ReviewTitle"))
        Assert.Equal("127.0.0.1", Pending("IP"))
        ' Approval updates the item's review count and rating: one review rated 5 gives Reviews 1
        ' and Rating 5.0.
        Reviews.ApproveReview(ReviewID)
        Assert.Equal(1, CInt(Site.Value("select Reviews from AAPItems where ItemID=@p0", ItemID)))
        Assert.Equal(5.0, CDbl(Site.Value("select Rating from AAPItems where ItemID=@p0", ItemID)))
        Assert.Equal(ReviewID, CInt(Reviews.GetApprovedReviews(ItemID).Tables(0).Rows.Cast(Of DataRow)().Single()("ReviewID")))
        ' Once approved, the review must leave the approval list.
        Assert.Empty(Reviews.ReviewsForApproval().Tables(0).Select("ReviewID=" & ReviewID))
        Reviews.Delete(ReviewID)
        Assert.Equal(0, CInt(Site.Value("select count(*) from Reviews where ReviewID=@p0", ReviewID)))
    End Sub

    <Fact>
    Public Sub LicenceWithoutAKeyIsRefused()
        ' A key of Nothing must be refused, not throw.
        Assert.False(New License().IsValid("Auction Site", Nothing))
    End Sub

    <Fact>
    Public Sub SearchFindsOpenItemsByWordsLeavingOutMinusWords()
        ' Of four "Brass search" items only the bell may be found: the lamp is excluded by
        ' "-lamp", the gong ended a day ago and the horn is listed by UserID 5 while the second
        ' argument is "2".
        Dim Bell As Integer = Site.NewItem(2, "Brass search bell")
        Site.NewItem(2, "Brass search lamp")
        Site.NewItem(2, "Brass search gong", EndBid:=Now.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss"))
        Site.NewItem(5, "Brass search horn")
        Dim Items As New ItemsDB
        Dim Found = Items.SearchItems("brass search -lamp", "2").Tables(0).Rows.Cast(Of DataRow)().Select(Function(R) CInt(R("ItemID"))).ToList()
        Assert.Equal({Bell}, Found)
        ' An empty search returns no rows rather than every item.
        Assert.Empty(Items.SearchItems("").Tables(0).Rows)
        Assert.Equal(3, Items.max(2, 3))
        Assert.Equal(2, Items.min(2, 3))
    End Sub

    <Fact>
    Public Sub ApprovingAnItemCountsItInItsCategoryAndItsParents()
        Dim Host As New Browser("host")
        Dim Top As Integer = CategoryTests.AddCategory(Host, "Approval top")
        Dim Child As Integer = CategoryTests.AddCategory(Host, "Approval child", Top)
        Dim ID As Integer = Site.NewItem(2, "Waiting wagon")
        ' The item is made to wait for approval in the child category directly in the database.
        Site.Rows("update AAPItems set Approved=0, CategoryID=@p0 where ItemID=@p1", Child, ID)
        Dim Items As New ItemsDB
        Assert.Equal("Approval child", Items.ItemsForApproval().Tables(0).Select("ItemID=" & ID).Single()("CategoryName"))
        Items.ApproveItem(ID)
        Assert.True(CBool(Site.Value("select Approved from AAPItems where ItemID=@p0", ID)))
        ' Approval counts the item both in its own category and in the parent above it.
        Assert.Equal(1, CInt(Site.Value("select ItemCtr from AAPCategories where CategoryID=@p0", Child)))
        Assert.Equal(1, CInt(Site.Value("select ItemCtr from AAPCategories where CategoryID=@p0", Top)))

        ' Both counters are set to 9 so that a correct result proves RecomputecategoryItemctr
        ' counts afresh rather than adjusting the stored values.
        Site.Rows("update AAPCategories set ItemCtr=9 where CategoryID in (@p0,@p1)", Top, Child)
        Dim Categories As New AAPCategoriesDB
        Categories.RecomputecategoryItemctr()
        Assert.Equal(1, CInt(Site.Value("select ItemCtr from AAPCategories where CategoryID=@p0", Child)))
        Assert.Equal(1, CInt(Site.Value("select ItemCtr from AAPCategories where CategoryID=@p0", Top)))
        Assert.Equal(Top & "," & Child & "," & Child, Items.GetCategoryChildrenID(Top))
        ' The child link carries its item count in brackets and the MenuUnselected class when it
        ' is not the selected one.
        Assert.Equal("<a class=MenuUnselected  href='Default.aspx?tabid=1&CategoryID=" & Child & "'>Approval child (1)</a>", Categories.GetCategoryChildren(Top, "Default.aspx?tabid=1", False))
    End Sub

    <Fact>
    Public Sub BuyItNowTakesQuantityUntilTheItemEnds()
        ' Two units at a Buy It Now price of 10, so the listing needs two purchases to end.
        Dim ID As Integer = Site.NewItem(2, "Twin candles", BuyItNow:=10, Quantity:=2)
        Dim Web As Hosted = Hosted.Start()
        ' After the first unit Informed stays False, as one unit remains.
        Assert.Equal("Buy It Now", Web.Submitbuyitnow(ID, 3, 1))
        Assert.False(CBool(Site.Value("select Informed from AAPItems where ItemID=@p0", ID)))
        ' The seller raises the price; the first buyer keeps the price paid.
        Site.Rows("update AAPItems set BuyItNow=12 where ItemID=@p0", ID)
        ' The second buyer takes the last unit at the raised price, yet the first buyer's row
        ' keeps 10.
        Assert.Equal("Buy It Now", Web.Submitbuyitnow(ID, 4, 1))
        Assert.Equal(10.0, CDbl(Site.Value("select Bid from AAPItemBids where ItemID=@p0 and UserID=3", ID)))
        ' With both units sold Informed turns True and TotalBids counts both purchases.
        Assert.True(CBool(Site.Value("select Informed from AAPItems where ItemID=@p0", ID)))
        Assert.Equal(2, CInt(Site.Value("select TotalBids from AAPItems where ItemID=@p0", ID)))
        ' A third purchase must be refused once the quantity is used up.
        Assert.Equal("Quantity is over the limit", Web.Submitbuyitnow(ID, 1, 1))
        ' An item with no Buy It Now price must be refused by its own message.
        Assert.Equal("Not a 'Buy It Now'", Web.Submitbuyitnow(Site.NewItem(2, "Plain candle"), 3, 1))
    End Sub

    <Fact>
    Public Sub OldMailFormatLoaderFetchesTheFormatByUrl()
        ' Inside the site, as module code runs: CreateObject finds the class only beside the module.
        Dim HTML As String = Hosted.Start().LoadEmailFormatOld(Browser.Site & "/DesktopModules/DNNAuction/EmailFormats/Winner.htm")
        ' Only the itemname placeholder is filled, so the <itemurl> placeholder around it stays as
        ' written.
        Assert.Contains("<a href=""<itemurl>"">Old kettle</a>", HTML)
    End Sub

End Class
