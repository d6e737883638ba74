Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Xunit

' Jobs 1 to 5: the main view, both category trees, featured and last-visited items.
Public Class BrowseTests

    <Fact>
    Public Sub BrowseListsACategorysItemsFilteredSortedAndAsAGallery()
        ' The parent category gets a child so the main view shows both. The seller then lists a
        ' featured gallery item with a 60 by 40 picture, and a Buy Now item.
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Bikes" & Site.Run)
        CategoryTests.AddCategory(New Browser("host"), "Racing bikes", Cat)
        Dim Seller As New Browser("seller")
        Dim Racer As Integer = SellingTests.Sell(Seller, "Red racer", Cat, "30", Featured:=True, Gallery:=True, Pictures:={SellingTests.Picture("racer.png", 60, 40)})
        SellingTests.Sell(Seller, "Blue tourer", Cat, BuyItNow:="50")

        Dim Buyer As New Browser("buyer")
        Buyer.Open("/tabid/1/Default.aspx")
        ' The number in brackets after the category name is its item count.
        Assert.Contains("Bikes" & Site.Run & "(2)", Buyer.Text)
        Assert.Contains("Racing bikes", Buyer.Text)
        Assert.Contains("/tabid/1/ctl/AAPItemAddEdit/mid/1/Default.aspx", Buyer.Page)
        Buyer.PostBackLink("Bikes" & Site.Run)
        Assert.Contains("Items found: 2", Buyer.Text)
        Assert.Matches("background-color:#FFFFCC;"">[^<]*<img src='[^']*/AuctionPictures/" & Racer & "/racer.pngThumb.JPG'", Buyer.Page)
        ' The chosen category is kept in the CatID cookie, which Browser stores by hand.
        Assert.Equal(CStr(Cat), Buyer.Cookie("CatID"))

        ' The host bids so the two items differ before sorting by option 3. InRange from 0 to the
        ' tourer's index checks both that the racer is shown and that it comes first.
        ItemPageTests.Bid(New Browser("host"), Racer, "30")
        Buyer.SetField("lstSort", "3")
        Buyer.PostBack("lstSort")
        Assert.InRange(Buyer.Text.IndexOf("Red racer"), 0, Buyer.Text.IndexOf("Blue tourer"))
        Buyer.SetField("txtSearch", "racer")
        ' The search matches titles, so only one of the two items is left.
        Buyer.PostBack("cmdGoPPC")
        Assert.Contains("Items found: 1", Buyer.Text)
        Assert.DoesNotContain("Blue tourer", Buyer.Text)
        ' Clearing the search box first keeps "racer" from filtering the Buy Now list, which then
        ' shows only the tourer. The Auction link brings back the auction items.
        Buyer.SetField("txtSearch", "")
        Buyer.PostBackLink("Buy Now")
        Assert.Contains("Blue tourer", Buyer.Text)
        Assert.DoesNotContain("Red racer", Buyer.Text)
        Buyer.PostBackLink("Auction")
        Buyer.SetField("lstView", "1")
        ' The event target is the list's name with $1 added, naming its item at index 1, the way
        ' one option of an auto-postback list raises the event; the gallery view then links the
        ' thumbnail to the item page.
        Buyer.Raise(Buyer.FieldName("lstView") & "$1", "")
        Assert.Matches("<a href='[^']*/ItemID/" & Racer & "/Default.aspx'><img src='[^']*racer.pngThumb.JPG", Buyer.Page)

        ' Category and auction type can also come from the query string; the breadcrumb links Main
        ' to the category, and the header row follows the count.
        Buyer.Open("/tabid/1/Default.aspx?CategoryID=" & Cat & "&AuctionType=Buy Now")
        Assert.Matches(">Main</a> &gt<a [^>]*>Bikes" & Site.Run & "<", Buyer.Page)
        Assert.Contains("Items found: 1 Item Title Price Bids Time Left", Buyer.Text)
        Assert.Contains("Blue tourer", Buyer.Text)
        ' A category picked from the menu stays picked when the sort changes.
        Buyer.PostBackLink("Racing bikes")
        ' Sorting posts back again, and the child category picked from the menu must still be the
        ' one shown, so the parent's Buy Now item stays hidden.
        Buyer.SetField("lstSort", "1")
        Buyer.PostBack("lstSort")
        Assert.Contains(">Racing bikes<", Buyer.Page)
        Assert.DoesNotContain("Blue tourer", Buyer.Text)
    End Sub

    <Fact>
    Public Sub BuyerOnlyAndSellerOnlyUsersGetTheirOwnMenus()
        Dim Buyer As New Browser("buyeronly")
        Buyer.Open("/tabid/1/Default.aspx")
        Buyer.PostBackLink("Items Won")
        Assert.Equal("/tabid/1/ctl/AAPAllBuying/mid/1/p/2/Default.aspx", Buyer.Address.AbsolutePath)
        Buyer.Open("/tabid/1/Default.aspx")
        Buyer.PostBackLink("My Feedback")
        Assert.Equal("/tabid/1/ctl/AAPFeedback/mid/1/Default.aspx", Buyer.Address.AbsolutePath)
        Dim Seller As New Browser("selleronly")
        Seller.Open("/tabid/1/Default.aspx")
        Seller.PostBackLink("Unsold")
        Assert.Equal("/tabid/1/ctl/AAPAllSelling/mid/1/p/2/Default.aspx", Seller.Address.AbsolutePath)
    End Sub

    ' Expands a tree's root on the main page as its expand link does: a callback with the node's
    ' path and value (TreeView_PopulateNode). Returns the answer, the rendered child nodes.
    Private Shared Function Expand(ByVal Buyer As Browser, ByVal Tree As Integer, ByVal Path As String, ByVal Value As String) As String
        ' Opening the page first gives a fresh form whose hidden fields the callback must carry.
        Buyer.Open("/tabid/1/Default.aspx")
        ' Each tree has a hidden field such as ctl12_LinksTreeView_ExpandStates. Ordering by the
        ' number after "ctl" as an integer puts ctl9 before ctl10, and index Tree picks the first
        ' or the second tree.
        Dim Target As String = Text.RegularExpressions.Regex.Matches(Buyer.Page, "name=""(ctl\d+)_LinksTreeView_ExpandStates""").Cast(Of Text.RegularExpressions.Match)().
            Select(Function(M) M.Groups(1).Value).OrderBy(Function(Ctl) CInt(Ctl.Substring(3))).ElementAt(Tree)
        ' Fields.Add is used instead of SetField because these callback fields are not inputs on
        ' the page, so FieldName would throw.
        Buyer.Fields.Add(New KeyValuePair(Of String, String)("__CALLBACKID", Target & "$LinksTreeView"))
        Buyer.Fields.Add(New KeyValuePair(Of String, String)("__CALLBACKPARAM", Path & "|" & Value & "|||"))
        ' Submit posts the whole form, so Page becomes the callback answer and the caller matches
        ' links in it.
        Return Buyer.Submit()
    End Function

    ' Expands a root of the C# tree as its image (ec|path) or its text (sel|path) does: a postback
    ' that fills it on the server (Mono's callback answer would number the second root's nodes as
    ' the first's).
    Private Shared Sub ExpandByPostBack(ByVal Buyer As Browser, ByVal Argument As String)
        Buyer.Open("/tabid/1/Default.aspx")
        ' The postback sits in an HTML attribute, so its quotes appear as &#39;. Regex.Escape
        ' keeps the "|" in arguments such as ec|0 literal.
        Dim Link As Match = Regex.Match(Buyer.Page, "__doPostBack\(&#39;(ctl\d+\$LinksTreeView)&#39;,&#39;(" & Regex.Escape(Argument) & ")&#39;\)")
        Buyer.Raise(Link.Groups(1).Value, Link.Groups(2).Value)
    End Sub

    <Fact>
    Public Sub TreesShowAuctionAndBuyNowBranchesWithCountsAndLinks()
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Stamps")
        SellingTests.Sell(New Browser("seller"), "Penny black", Cat, BuyItNow:="90")
        Dim Buyer As New Browser("buyer")
        Expand(Buyer, 0, "0", "Categories")
        Assert.Contains("<a href='/tabid/1/Default.aspx?CategoryID=" & Cat & "&AuctionType=Auction'>Stamps</a>", Buyer.Page)
        Assert.Contains("<a href='/tabid/1/Default.aspx?CategoryID=" & Cat & "&AuctionType=Buy Now'>Stamps(1)</a>", Buyer.Page)

        ' The node ids carry the root's number, 0 for the first root and 1 for the second, so each
        ' pattern checks that Stamps was placed under the right root.
        ExpandByPostBack(Buyer, "ec|0")
        Assert.Matches("_LinksTreeView_0_\d+_txt""[^>]*><a href='/tabid/1/Default.aspx\?CategoryID=" & Cat & "&AuctionType=Auction'>Stamps<", Buyer.Page)
        ExpandByPostBack(Buyer, "sel|1")
        Assert.Matches("_LinksTreeView_1_\d+_txt""[^>]*><a href='/tabid/1/Default.aspx\?CategoryID=" & Cat & "&AuctionType=Buy Now'>Stamps\(1\)<", Buyer.Page)

        ' The trees' start-up script runs after the menus': Mono's List-mode menu script keeps one
        ' table of item paths for the whole page, so a second such menu throws and stops it.
        Buyer.Open("/tabid/1/Default.aspx")
        ' At most one menu script may be created on the page, or the trees' start-up script would
        ' not run.
        Assert.True(Text.RegularExpressions.Regex.Matches(Buyer.Page, "new Sys.WebForms.Menu\b").Count <= 1)
    End Sub

    <Fact>
    Public Sub FeaturedShowsTheFeaturedItemsOfTheLastCategory()
        Dim Cat As Integer = CategoryTests.AddCategory(New Browser("host"), "Coins" & Site.Run)
        Dim Seller As New Browser("seller")
        Dim Crown As Integer = SellingTests.Sell(Seller, "Gold crown", Cat, Featured:=True, Pictures:={SellingTests.Picture("crown.png", 20, 20)})
        SellingTests.Sell(Seller, "Copper cent", Cat)
        Dim Buyer As New Browser("buyer")
        Buyer.Open("/tabid/1/Default.aspx")
        Buyer.PostBackLink("Coins" & Site.Run)
        Buyer.Open("/tabid/1/Default.aspx")
        ' Cutting the page at the featured module's marker keeps the asserts from matching the
        ' same item elsewhere on the page.
        Dim Featured As String = Buyer.Page.Substring(Buyer.Page.IndexOf("DNNAuction Featured"))
        ' The "/+" in the pattern allows one or more slashes between the host and AuctionPictures.
        Assert.Matches("/ctl/AAPItemInfo/mid/4/ItemID/" & Crown & "/Default.aspx'><img src='http://127.0.0.1/+AuctionPictures/" & Crown & "/crown.pngThumb.JPG' border=0><br />Gold crown", Featured)
        Assert.DoesNotContain("Copper cent", Featured)
        Buyer.Open("/tabid/1/ctl/AAPItemInfo/mid/4/ItemID/" & Crown & "/Default.aspx")
        Assert.Contains("Gold crown", Buyer.Text)
    End Sub

    <Fact>
    Public Sub LastVisitedStepsThroughTheVisitedItemsAndOpensOne()
        Dim First As Integer = Site.NewItem(2, "Wooden horse")
        Dim Second As Integer = Site.NewItem(2, "Rocking chair")
        Dim Buyer As New Browser("buyer")
        Buyer.Open("/tabid/1/ctl/AAPItemInfo/mid/1/ItemID/" & First & "/Default.aspx")
        Buyer.Open("/tabid/1/ctl/AAPItemInfo/mid/1/ItemID/" & Second & "/Default.aspx")
        Buyer.Open("/tabid/1/Default.aspx")
        ' The most recently visited item is shown first, so Second is 1 of 2.
        Assert.Contains("Item " & Second & " (1 of 2)", Buyer.Text)
        Assert.Contains("Rocking chair", Buyer.Text)
        Buyer.ClickImage("btnNext")
        Assert.Contains("Item " & First & " (2 of 2)", Buyer.Text)
        ' The top image links to the item shown, First after Next, so the browser must land on
        ' First's page.
        Buyer.ClickImage("ImageTop")
        Assert.Contains("/ItemID/" & First & "/", Buyer.Address.ToString())
        Assert.Contains("Wooden horse", Buyer.Text)
    End Sub

End Class
