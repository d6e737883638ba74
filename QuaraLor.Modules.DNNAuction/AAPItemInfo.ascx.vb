Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Services.Localization.Localization
Imports DotNetNuke.Entities
Partial Public Class AAPItemInfo
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Holds either an empty string or a plain integer produced by SafeItemID. Page fields are
    ''' rebuilt on every request, and Page_Load runs before any click handler. So each handler below
    ''' sees the ItemID taken from the current request's query or form.
    ''' </summary>
    Dim ItemID As String = ""
    ''' <summary>
    ''' Set by PopulateList and BidHistory_Click and read by the ShowBid(Double) function. In
    ''' Submit2_ServerClick a local variable of the same name shadows it, so the e-mails use the
    ''' freshly re-read database value instead.
    ''' </summary>
    Dim CurrentBidAmount As Double = 0
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    ''' <summary>
    ''' Builds a new, empty collection on every read, so the module adds no entries to the action
    ''' menu.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            Return Actions
        End Get
    End Property
    ''' <summary>
    ''' Runs on first load and on every postback, before the button handlers. That is why ItemID is
    ''' already filled when Submit2_ServerClick, WatchthisItem_Click and the others run.
    ''' </summary>
    Public Sub Page_Load(ByVal Src As System.Object, ByVal E As EventArgs) Handles MyBase.Load
        If Not Request.Params("ItemID") Is Nothing Then
            ItemID = SafeItemID(Request.Params("ItemID"))
            Dim ItemsIDs As String = ""
            ' The ItemIDs cookie keeps a comma-terminated list of viewed item ids, newest first.
            If Not Request.Cookies("ItemIDs") Is Nothing Then
                ItemsIDs = Request.Cookies("ItemIDs").Value
            End If
            ' Drops an earlier copy of this id and then puts it at the front. For example, a
            ' cookie of "7,12,3," viewed with ItemID 12 becomes "7,3," and then "12,7,3,".
            ItemsIDs = Replace(ItemsIDs, ItemID & ",", "")
            Response.Cookies("ItemIDs").Value = ItemID & "," & ItemsIDs
            ' The one-day expiry is pushed forward on every view of an item.
            Response.Cookies("ItemIDs").Expires = DateTime.Now.AddDays(1)
        End If

        ' The page is filled only on first load. Postbacks keep the label values in view state,
        ' and handlers that need fresh data call PopulateList themselves.
        If Not Page.IsPostBack Then
            PopulateList()
            If Not Request.UrlReferrer Is Nothing Then
                ViewState("UrlReferrer") = Request.UrlReferrer.ToString()
            Else
                ViewState("UrlReferrer") = ""
            End If

        End If
    End Sub
    ''' <summary>
    ''' Fills every label, image and button state of the item view from ItemsDB.GetItemDetails, the
    ''' seller's feedback row and the winning bid rows. It is called on first load, by
    ''' cmdPlaceaBid_Click, after a bid in Submit2_ServerClick and after bid deletion, so its button
    ''' visibility rules apply again each time.
    ''' </summary>
    Public Sub PopulateList()
        ' ItemID is read again from the request, not from the field, so this method does not
        ' depend on Page_Load having run first.
        ItemID = SafeItemID(Request.Params("ItemID"))
        If ItemID <> "" Then
            Dim I As New ItemsDB
            ' The button caption is also the watch state. WatchthisItem_Click compares its text
            ' with the same localized string, so the two resource keys must stay identical.
            If isWatched() Then
                WatchthisItem.Text = GetString("This item is being tracked", LocalResourceFile)
            Else
                WatchthisItem.Text = GetString("Add to Watchlist", LocalResourceFile)
            End If
            Dim Details As ItemsDB.ItemDetails
            Dim DR As SqlDataReader
            Dim PortArr As Array
            Dim j As Integer
            Dim Picture As Image
            Details = I.GetItemDetails(ItemID.ToString)
            With Details
                ' GetItemDetails reports an unknown item by returning ItemID "0". In that case the
                ' whole content panel is hidden.
                If .ItemID = "0" Then
                    pnlContent.Visible = False
                    Message.Text = "Item ID not found."
                Else
                    pnlContent.Visible = True
                    Message.Text = ""
                    ItemNo.Text = .ItemID
                    Title.Text = .ItemName
                    ' The description is stored encoded and is decoded here so that its markup
                    ' renders.
                    Description.Text = Me.Server.HtmlDecode(.ItemDescription)
                    CurrentBid.Text = New ConnectDB().formatcurrency(.CurrentBid, 2)
                    CurrentBidAmount = .CurrentBid
                    PBCurrentBid.Text = CurrentBid.Text
                    SBCurrentBid.Text = CurrentBid.Text
                    lblReservePrice.Text = ""
                    ' The reserve notice appears only after at least one bid. For example, a
                    ' current bid of 40 with a reserve of 50 shows it, while a current bid of 0
                    ' shows nothing.
                    If .CurrentBid > 0 And .CurrentBid < .ReservePrice Then lblReservePrice.Text = GetString("Reserve not met", LocalResourceFile)
                    ' The suggested maximum bid is the current bid plus one increment, for example
                    ' 40 + 5 = 45.
                    PBMaxBid.Text = (.CurrentBid + .IncrementBid).ToString
                    If .StartPrice > 0 Then
                        CurrentBid.Text = CurrentBid.Text & " <br/>(Starting Bid: " & FormatNumber(.StartPrice, 2) & ")"
                        PBMaxBid.Text = FormatNumber(.StartPrice)
                        CompareValidator1.ValueToCompare = FormatNumber(.StartPrice)
                    End If
                    If .CurrentBid > 0 Then CompareValidator1.ValueToCompare = FormatNumber(.CurrentBid + .IncrementBid)
                    ' The message always quotes current + increment, whichever value the validator
                    ' compares against.
                    CompareValidator1.Text = GetString("Please enter an amount greater or equal to", LocalResourceFile) & FormatNumber(.CurrentBid + .IncrementBid)
                    If .IncrementBid > 1 Then CompareValidator1.Text = CompareValidator1.Text & " " & GetString("in increments of", LocalResourceFile) & " " & FormatNumber(.IncrementBid)
                    ' Submit1_ServerClick reads this label back to check that the entered bid is
                    ' an exact multiple of the increment.
                    IncrementBid.Text = .IncrementBid
                    Timeleft.Text = I.Timeleft(.endbid)
                    Started.Text = .startbid.ToString
                    ListingEnds.Text = GetString("ListingEnds", LocalResourceFile) & .endbid.ToString
                    BidHistory.Text = .TotalBids.ToString
                    Location.Text = .Location
                    ShipTo.Text = .Delivery
                    PaymentMethod.Text = ""
                    ' The placeholder payment text "See Item Description," is not shown.
                    If .Payment <> "See Item Description," Then PaymentMethod.Text = .Payment
                    SignIn.Text = GetString("Please Login to bid", LocalResourceFile)
                    ' UserId is above 0 only for a signed-in user, so anonymous visitors see the
                    ' login prompt and a disabled bid button.
                    If UserId > 0 Then SignIn.Text = GetString("You are Signed-In", LocalResourceFile) & " as <b>" & DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.Username & "</b>"
                    cmdPlaceaBid.Enabled = UserId > 0

                    ' ItemURL is a semicolon-separated list of picture base names. Thumbnails live
                    ' under ~/AuctionPictures/<ItemID>/<name>Thumb.JPG.
                    Details.ItemURL = Trim(Details.ItemURL)
                    If Details.ItemURL <> "" Then
                        PortArr = Split(Details.ItemURL, ";")
                        Picture = Image1
                        ' The loop stops before the last Split element, so only names followed by
                        ' a ";" are shown. For example, "a;b;" splits into "a", "b", "" and shows
                        ' two thumbnails. Indexes above 4 keep reusing Image5.
                        For j = 0 To UBound(PortArr) - 1
                            Select Case j
                                Case Is = 0
                                    Picture = Image1
                                Case Is = 1
                                    Picture = Image2
                                Case Is = 2
                                    Picture = Image3
                                Case Is = 3
                                    Picture = Image4
                                Case Is = 4
                                    Picture = Image5
                            End Select
                            Picture.ImageUrl = "~/AuctionPictures/" & ItemID.ToString & "/" & CType(PortArr, Array)(j) & "Thumb.JPG"
                            Picture.Visible = True
                        Next
                        ' Removes the 9-character "Thumb.JPG" suffix to get the large image path.
                        ' For example, ~/AuctionPictures/12/aThumb.JPG becomes
                        ' ~/AuctionPictures/12/a. This needs Image1 to have been set by the loop.
                        ImageTop.ImageUrl = Mid(Image1.ImageUrl, 1, Len(Image1.ImageUrl) - 9)
                        ImageTop.Visible = True
                    End If
                    SellerID.Text = .UserID

                    ' Reads the seller's feedback totals. If no row comes back, the feedback
                    ' labels keep their previous values.
                    DR = (New UserFeedback).GetUserFeedback(.UserID)
                    Dim Total As Double
                    If DR.Read Then
                        Total = 0
                        Total = CInt(DR("TotalPositives")) + CInt(DR("TotalNegatives")) + CInt(DR("TotalNeutrals"))
                        FeedbackScore.Text = "0"
                        ' The percentage is computed only when there is feedback, which avoids a
                        ' division by zero. For example, 8 positives, 1 negative and 1 neutral
                        ' give 8 / 10 * 100 = "80 %". Because Total is a Double, the result is not
                        ' rounded.
                        If Total > 0 Then FeedbackScore.Text = (CInt(DR("TotalPositives")) / Total * 100).ToString & " %"
                        Dim Score As Double = 0
                        ' The score shown beside the name is positives minus negatives. For
                        ' example, 8 - 1 gives "name (7)".
                        Score = CInt(DR("TotalPositives")) - CInt(DR("TotalNegatives"))
                        SellerInfo.Text = DR("Username").ToString & " (" & Score.ToString & ")"
                        ' Builds an edit URL that carries UserID and swaps its "/Edit/" segment
                        ' for "/AAPFeedback/" to reach the feedback control. This depends on the
                        ' URL containing "/Edit/".
                        SellerInfo.NavigateUrl = Replace(EditUrl("UserID", .UserID), "/Edit/", "/AAPFeedback/")
                        lblTo.Text = DR("Username").ToString
                        lblSenttoUserName.Text = DR("Username").ToString

                        PositiveFeedback.Text = "0"
                        PositiveFeedback.Text = DR("TotalPositives").ToString

                        ' Shows the account creation date as "month / year".
                        MemberSince.Text = DatePart(DateInterval.Month, DR("Created")).ToString & " / " & DatePart(DateInterval.Year, DR("Created")).ToString()
                        ReadFeedback.NavigateUrl = SellerInfo.NavigateUrl
                    End If
                    DR.Close()

                    Dim ItemBids As String
                    ' Joins the winning bid rows with user names, ordered by highest bid and then
                    ' earliest posting. Only the first row is read, so the top winner is
                    ' displayed.
                    ItemBids = "select AAPItemBids.UserID,UserName from AAPItemBids, {ObjectQualifier}Users " & _
                                " where AAPItemBids.UserID= {ObjectQualifier}Users.UserID and ItemID=" & ItemID & " and BidWinner=1" & _
                                " order by Bid Desc,Posted"
                    DR = New ConnectDB().SQLDataReader1(ItemBids)

                    If DR.Read Then
                        Dim BidderID As String
                        Dim Score As Integer = 0
                        Dim DR1 As SqlDataReader
                        ' Looks up the high bidder's feedback totals. The score stays 0 when that
                        ' user has no AAPusers row.
                        DR1 = New ConnectDB().SQLDataReader1("select * from AAPusers where userid=" & DR("UserID"))
                        If DR1.Read Then Score = DR1("TotalPositives") - DR1("TotalNegatives")
                        BidderID = DR("UserID").ToString
                        HighBidder.Text = DR("Username").ToString & " (" & Score.ToString & ")"
                        lblHighBidder.Text = HighBidder.Text
                        HighBidder.NavigateUrl = Replace(EditUrl("UserID", BidderID), "/Edit/", "/AAPFeedback/")
                        DR1.Close()

                    End If
                    DR.Close()

                    ' A positive Buy It Now price turns the page into a fixed-price listing: the
                    ' bid button is hidden and the price replaces the current bid.
                    If .BuyItNow > 0 Then
                        cmdBuyItNow.Visible = True
                        cmdPlaceaBid.Visible = False
                        cmdBuyItNow.Text = GetString("Buy It Now", LocalResourceFile)
                        CurrentBid.Text = New ConnectDB().formatcurrency(.BuyItNow, 2)
                        lblCurrentBid.Text = GetString("Buy It Now", LocalResourceFile)
                    Else
                        lblCurrentBid.Text = GetString("Current Bid", LocalResourceFile)
                        SBCurrentBidText.Text = GetString("Current Bid", LocalResourceFile)
                        SBMaxBid.Text = GetString("Your Maximum Bid", LocalResourceFile)
                    End If

                    Quantity.Text = CType(.Quantity, String)
                    ' This check runs last, so an ended listing hides both buttons even after the
                    ' Buy It Now branch has made one visible.
                    If .endbid < Now() Then
                        Timeleft.Text = GetString("Bidding has Ended", LocalResourceFile)
                        cmdPlaceaBid.Visible = False
                        cmdBuyItNow.Visible = False
                    End If
                End If
            End With
        Else
            ' This branch is reached when the ItemID parameter is missing or not an integer,
            ' because SafeItemID then returns "".
            pnlContent.Visible = False
            Message.Text = GetString("Item ID not found", LocalResourceFile)
        End If
        ' Whenever a BidNow parameter is present, the content panel is hidden regardless of the
        ' item.
        If Not Request.Params("BidNow") Is Nothing Then
            pnlContent.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the integer in canonical form, or "" when parsing fails. For example, "0042" gives
    ''' "42", " 7 " gives "7" and "12abc" gives "". So ItemID is either empty or a plain integer
    ''' when it is pasted into the SQL strings in this class.
    ''' </summary>
    Private Function SafeItemID(ByVal Value As String) As String
        Dim Number As Integer
        If Integer.TryParse(Value, Number) Then Return Number.ToString
        Return ""
    End Function
    ''' <summary>
    ''' Returns True when any watchlist row pairs the current UserId with ItemID. For an anonymous
    ''' visitor, UserId is used exactly as it stands.
    ''' </summary>
    Function isWatched() As Boolean
        Dim I As New ItemsDB()
        Dim ds As DataSet
        Dim Sqlstring As String = "select * from aapwatchlists where UserID=" & UserId & " and ItemID=" & ItemID
        ds = New ConnectDB().SQLdataset(Sqlstring)
        Return ds.Tables(0).DefaultView.Count > 0
    End Function
    ''' <summary>
    ''' If the caption says the item is tracked, the user is sent to the AAPAllBuying control.
    ''' Otherwise a signed-in user gets a watchlist row, but only after a lookup confirms none
    ''' exists, so repeated clicks never insert duplicates. Anonymous clicks do nothing.
    ''' </summary>
    Private Sub WatchthisItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WatchthisItem.Click
        If WatchthisItem.Text = GetString("This item is being tracked", LocalResourceFile) Then
            Response.Redirect(EditUrl("AAPAllBuying"))
        ElseIf UserId > 0 Then
            Dim DR As SqlDataReader
            Dim SqlString As String
            SqlString = "select ItemID from aapWatchlists where ItemID=" & ItemID.ToString & " and UserID=" & UserId.ToString
            DR = New ConnectDB().SQLDataReader1(SqlString)
            If Not DR.Read Then
                SqlString = "insert into aapWatchlists (ItemID,UserID) values (" & ItemID & "," & UserId.ToString & ")"
                Call New ConnectDB().SQLExecute(SqlString)
                WatchthisItem.Text = GetString("This item is being tracked", LocalResourceFile)
            End If
            DR.Close()
        End If
    End Sub
    ''' <summary>
    ''' Shows or hides the confirmation row inside Table9. Submit1 and cmdBuyItNow show it, and
    ''' Submit2 hides it again.
    ''' </summary>
    Sub ShowConfirm(ByVal ShowIt As Boolean)
        Dim RowConfirm As TableRow = CType(Table9.FindControl("RowConfirm"), TableRow)
        RowConfirm.Visible = ShowIt
    End Sub
    ''' <summary>
    ''' Shows or hides the bid entry row inside Table9. This Boolean overload is distinct from the
    ''' ShowBid(Double) formatting function further down.
    ''' </summary>
    Sub ShowBid(ByVal ShowIt As Boolean)
        Dim rowBid As TableRow = CType(Table9.FindControl("rowBid"), TableRow)
        rowBid.Visible = ShowIt
    End Sub
    ''' <summary>
    ''' This is the first step of a two-step bid. It checks the amount and copies it into SBMaxBid,
    ''' which Submit2_ServerClick submits after the user confirms.
    ''' </summary>
    Private Sub Submit1_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Submit1.ServerClick
        If UserId > 0 Then
            ' Accepts only whole multiples of the increment. For example, 45 / 5 = 9 passes, but
            ' 47 / 5 = 9.4 shows the validator text instead.
            Dim temp As Double = CType(PBMaxBid.Text, Double) / CType(IncrementBid.Text, Double)
            If temp = Int(temp) Then
                lblUserName.Text = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.Username
                ShowBid(False)
                ShowConfirm(True)
                ' SBMaxBid carries the confirmed amount through view state to the next postback.
                SBMaxBid.Text = FormatNumber(PBMaxBid.Text, 2)
                Message.Text = ""
                Submit2.Value = "Submit Bid"
                SBMaxBidText.Text = "Your Maximum Bid: "
                SBCurrentBidText.Text = "Current Bid: "
            Else
                Message.Text = CompareValidator1.Text
            End If
        Else
            SignIn.Text = GetString("Please Sign in to Bid", LocalResourceFile)
            Message.Text = SignIn.Text
        End If
    End Sub
    ''' <summary>
    ''' This is the second step, shared by ordinary bids and Buy It Now confirmations, because
    ''' cmdBuyItNow_Click also fills SBMaxBid. It submits SBMaxBid and Quantity, refreshes the page,
    ''' maps the returned status to a message and then mails the seller, the winning bidders and the
    ''' other bidders.
    ''' </summary>
    Private Sub Submit2_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Submit2.ServerClick
        Dim AB As String = New ItemsDB().submitbid(ItemID, UserId, SBMaxBid.Text, Quantity.Text)
        ' The refresh runs before the message is set, so the message is not overwritten by
        ' PopulateList.
        PopulateList()
        If AB = "Buy It Now" Then
            Message.Text = GetString("Congratulations Buy It Now", LocalResourceFile)
            pnlContent.Visible = False
        Else
            ' "Highest Bid" and "Outbidded" map to localized texts. Any other status string from
            ' submitbid is shown as it is.
            Select Case AB
                Case Is = "Highest Bid"
                    Message.Text = GetString("Congratulations", LocalResourceFile)
                Case Is = "Outbidded"
                    Message.Text = GetString("Outbid", LocalResourceFile)
                Case Else
                    Message.Text = AB
            End Select
            ' Re-reads the item only while EndBid is not earlier than now, compared as text
            ' produced by ConnectDB.ymd.
            Dim Sql As String = "select StartPrice,MaximumBid,IncrementBid,ReservePrice,Quantity,TotalBids,FirstBid,CurrentBid,EndBid,SellType,ItemName,AAPItems.UserID from AAPItems where ItemID=" & ItemID & " and EndBid>='" & New ConnectDB().ymd(Now) & "'"
            Dim DR, DR1, DR2 As SqlDataReader
            DR = New ConnectDB().SQLDataReader1(Sql)
            ' No row once the listing has ended: the message above tells the bidder, and no one is mailed.
            If Not DR.Read() Then DR.Close() : ShowConfirm(False) : Exit Sub
            Dim MyHTML As HTMLEmail = New HTMLEmail
            Dim SiteURL As String = MyHTML.GetSiteURL("DesktopModules/DNNAuction/")
            Dim ItemName As String = DR("ItemName")
            Dim CurrentBidAmount As Double = DR("CurrentBid")
            ' Turns the edit URL into a link to the item view by replacing "Edit" with
            ' "AAPItemInfo".
            Dim ItemURL As String = Replace(EditUrl("ItemID", ItemID), "Edit", "AAPItemInfo")

            '--------------------------------------Alert Seller---------------------
            If MyHTML.loademailformat("AlertSeller.htm") Then

                ' Reads the seller's e-mail address and user name. These are reused for every mail
                ' in the loop below.
                Sql = "select Email,UserName from AAPItems, {ObjectQualifier}Users " & _
                            " where AAPItems.UserID= {ObjectQualifier}Users.UserID and ItemID=" & ItemID
                DR1 = New ConnectDB().SQLDataReader1(Sql)
                DR1.Read()

                Sql = "select Email,FirstName,LastName,ProxyBid, {ObjectQualifier}Users.UserID,UserName from AAPItembids, {ObjectQualifier}Users " & _
                            " where AAPItembids.UserID= {ObjectQualifier}Users.UserID and ItemID=" & ItemID & " and Bidwinner=1"
                DR2 = New ConnectDB().SQLDataReader1(Sql)
                ' The seller gets one mail for each winning bid row, so a multi-quantity listing
                ' with several winners produces several mails. Each mail names that winner.
                While DR2.Read()
                    Dim CurrentName As String = Trim(DR2("FirstName")) & " " & Trim(DR2("LastName"))
                    MyHTML.Email = DR1("Email")
                    MyHTML.SendTo = CurrentName
                    MyHTML.Subject = GetString("Seller Alert", LocalResourceFile) & ItemName
                    ' newHTML is called before the replacements on every pass, so placeholders are
                    ' filled in a fresh copy of the template for each recipient.
                    MyHTML.newHTML()
                    MyHTML.replacehtml("sellerusername", DR1("UserName"))
                    MyHTML.replacehtml("buyerusername", DR2("UserName"))
                    MyHTML.replacehtml("itemname", ItemName)
                    MyHTML.replacehtml("itemid", ItemID)
                    MyHTML.replacehtml("currentprice", FormatNumber(CurrentBidAmount, 2))
                    MyHTML.replacehtml("endbid", DR("endbid"))
                    MyHTML.replacehtml("itemurl", ItemURL)
                    MyHTML.send()
                End While
                DR2.Close()
                DR1.Close()
            End If
            '------------------------------------------------------------

            '-------------------- Highest Bidder--------------------------
            If MyHTML.loademailformat("HighestBidder.htm") Then
                Sql = "select Email,FirstName,LastName,ProxyBid, {ObjectQualifier}Users.UserID,UserName from AAPItembids, {ObjectQualifier}Users " & _
                            " where AAPItembids.UserID= {ObjectQualifier}Users.UserID and ItemID=" & ItemID & " and Bidwinner=1"
                DR2 = New ConnectDB().SQLDataReader1(Sql)
                While DR2.Read()
                    Dim CurrentName As String = Trim(DR2("FirstName")) & " " & Trim(DR2("LastName"))
                    MyHTML.Email = DR2("Email")
                    MyHTML.SendTo = CurrentName
                    MyHTML.Subject = GetString("Current High Bidder", LocalResourceFile) & ItemName
                    MyHTML.newHTML()
                    MyHTML.replacehtml("itemname", ItemName)
                    MyHTML.replacehtml("itemid", ItemID)
                    MyHTML.replacehtml("buyerusername", DR2("UserName"))
                    MyHTML.replacehtml("currentprice", FormatNumber(CurrentBidAmount, 2))
                    MyHTML.replacehtml("yourmaximumbid", FormatNumber(DR2("ProxyBid"), 2))
                    MyHTML.replacehtml("endbid", DR("endbid"))
                    MyHTML.replacehtml("itemurl", ItemURL)
                    MyHTML.send()
                End While
                DR2.Close()
            End If
            '---------------------------------------------------------------

            '--------------------- Send Alert -------------------------
            If MyHTML.loademailformat("Alert.htm") Then
                Sql = "select Email,FirstName,LastName,ProxyBid, {ObjectQualifier}Users.UserID,UserName from AAPItembids, {ObjectQualifier}Users " & _
                            " where AAPItembids.UserID= {ObjectQualifier}Users.UserID and ItemID=" & ItemID & " and Bidwinner=0"
                DR2 = New ConnectDB().SQLDataReader1(Sql)
                While DR2.Read()
                    Dim CurrentName As String = Trim(DR2("FirstName")) & " " & Trim(DR2("LastName"))
                    MyHTML.Email = DR2("Email")
                    MyHTML.SendTo = CurrentName
                    MyHTML.Subject = GetString("Alert New Top Bid", LocalResourceFile) & ItemName
                    MyHTML.newHTML()
                    MyHTML.replacehtml("itemname", ItemName)
                    MyHTML.replacehtml("itemid", ItemID)
                    MyHTML.replacehtml("BuyerUserName", DR2("UserName"))
                    MyHTML.replacehtml("currentprice", FormatNumber(CurrentBidAmount, 2))
                    MyHTML.replacehtml("yourmaximumbid", FormatNumber(DR2("ProxyBid"), 2))
                    MyHTML.replacehtml("endbid", DR("endbid"))
                    MyHTML.replacehtml("itemurl", ItemURL)
                    MyHTML.send()
                End While
                DR2.Close()
            End If
            '----------------------------------------------------------
            DR.Close()
            pnlContent.Visible = True

        End If
        ' Closes the confirmation row on every path that reaches this line. The early exit above
        ' hides it itself.
        ShowConfirm(False)
    End Sub

    ''' <summary>
    ''' Each thumbnail click shows its large picture by cutting the 9-character "Thumb.JPG" suffix
    ''' from the thumbnail URL. Image2 to Image5 below do the same for their own URLs.
    ''' </summary>
    Private Sub Image1_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Image1.Click
        ImageTop.ImageUrl = Mid(Image1.ImageUrl, 1, Len(Image1.ImageUrl) - 9)
    End Sub

    Private Sub Image2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Image2.Click
        ImageTop.ImageUrl = Mid(Image2.ImageUrl, 1, Len(Image2.ImageUrl) - 9)
    End Sub

    Private Sub Image3_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Image3.Click
        ImageTop.ImageUrl = Mid(Image3.ImageUrl, 1, Len(Image3.ImageUrl) - 9)
    End Sub

    Private Sub Image4_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Image4.Click
        ImageTop.ImageUrl = Mid(Image4.ImageUrl, 1, Len(Image4.ImageUrl) - 9)
    End Sub

    Private Sub Image5_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles Image5.Click
        ImageTop.ImageUrl = Mid(Image5.ImageUrl, 1, Len(Image5.ImageUrl) - 9)
    End Sub

    ''' <summary>
    ''' Hides the button before refreshing. PopulateList only ever hides this button, so it stays
    ''' hidden while the bid row is open.
    ''' </summary>
    Private Sub cmdPlaceaBid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlaceaBid.Click
        Message.Text = ""
        If UserId > 0 Then
            cmdPlaceaBid.Visible = False
            PopulateList()
            ShowBid(True)
        End If
    End Sub

    ''' <summary>
    ''' Opens the question panel and fills the sender label with the current user's name. The
    ''' message is sent by cmdSend_Click.
    ''' </summary>
    Private Sub AskSeller_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AskSeller.Click
        If UserId > 0 Then
            pnlAskSeller.Visible = True
            AskSeller.Visible = False
            Dim DR As SqlDataReader = New ProcessAuction().getuser(UserId)
            DR.Read()
            lblFrom.Text = DR("UserName")
            DR.Close()
        Else
            Message.Text = GetString("Please Sign-In to send a message", LocalResourceFile)
        End If
    End Sub

    ''' <summary>
    ''' The seller is found through the SellerID label that PopulateList filled. The mail goes from
    ''' the asker's address to the seller's address, with an optional copy to the asker. The return
    ''' values of both send calls are not checked.
    ''' </summary>
    Private Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        If UserId > 0 Then
            AskSeller.Visible = True
            Dim DR As SqlDataReader = New ProcessAuction().getuser(SellerID.Text)
            If DR.Read Then
                Dim result As String
                Dim DR1 As SqlDataReader = New ProcessAuction().getuser(UserId)
                DR1.Read()
                Dim temp As Boolean
                ' The subject is the chosen subject text, then the trimmed title, then the item
                ' number in brackets. For example, with item 12 it ends in "(12)".
                Dim Subject As String = lstSubject.SelectedItem.Text & Trim(Title.Text) & " (" & ItemNo.Text & ")"
                result = New SendMail().SendMailFromTo(DR1("Email"), DR("Email"), Subject, lblmessage.Text, False, "")
                If chkSendCopyToEmail.Checked Then temp = New SendMail().SendMail(DR1("Email"), Subject, lblmessage.Text, False, "")
                Message.Text = GetString("Your question was sent to the Seller", LocalResourceFile)
                DR1.Close()
            Else
                Message.Text = GetString("Seller Informmation not found", LocalResourceFile)
            End If
            DR.Close()
            pnlContent.Visible = True
            pnlAskSeller.Visible = False

        Else
            Message.Text = GetString("Please Sign-In to send a message", LocalResourceFile)
        End If
    End Sub


    ''' <summary>
    ''' Prepares the confirmation step for a Buy It Now purchase. The hidden SBMaxBid holds the Buy
    ''' It Now price, which Submit2_ServerClick then submits as the amount.
    ''' </summary>
    Protected Sub cmdBuyItNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBuyItNow.Click
        If UserId > 0 Then
            cmdBuyItNow.Enabled = True
            ShowConfirm(True)
            Dim Details As ItemsDB.ItemDetails
            Details = New ItemsDB().GetItemDetails(ItemID.ToString)
            SBMaxBid.Text = FormatNumber(Details.BuyItNow, 2)
            SBMaxBid.Visible = False
            Message.Text = ""
            lblUserName.Text = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.Username
            Submit2.Value = GetString("Confirm", LocalResourceFile)
            SBMaxBidText.Text = ""
            SBCurrentBidText.Text = ""
            SBCurrentBid.Text = ""
            cmdBuyItNow.Visible = False
        Else
            SignIn.Text = GetString("Please Sign In to Bid", LocalResourceFile)
        End If
    End Sub

    ''' <summary>
    ''' Sets CurrentBidAmount from the database before binding the grid, so the ShowBid(Double)
    ''' function has the real current bid during this request.
    ''' </summary>
    Protected Sub BidHistory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BidHistory.Click
        Dim Details As ItemsDB.ItemDetails
        Details = New ItemsDB().GetItemDetails(ItemID.ToString)
        CurrentBidAmount = Details.CurrentBid
        pnlBidHistory.Visible = True
        BidHistory.Visible = False

        ' Users who are neither superusers nor Administrators lose the delete button and grid
        ' columns 0 and 4.
        If Not (UserInfo.IsSuperUser Or UserInfo.IsInRole("Administrators")) Then cmdDelete.Visible = False : DGBidHistory.Columns(0).Visible = False : DGBidHistory.Columns(4).Visible = False

        DGBidHistory.DataSource = New ItemsDB().BidHistory(ItemID)
        DGBidHistory.DataBind()
    End Sub

    ''' <summary>
    ''' Closes the bid history panel and brings back its open link.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Message.Text = ""
        pnlBidHistory.Visible = False
        BidHistory.Visible = True
    End Sub
    ''' <summary>
    ''' Caps a displayed bid at the current bid and formats it to two decimals. For example, with a
    ''' current bid of 45, a bid of 60 shows "45.00" and a bid of 30 shows "30.00". If
    ''' CurrentBidAmount was not set in this request it is 0, and every positive bid shows "0.00".
    ''' </summary>
    Function ShowBid(ByVal Bid As Double) As String
        If (Bid > CurrentBidAmount) Then Return FormatNumber(CurrentBidAmount, 2) Else Return FormatNumber(Bid, 2)
    End Function


    Protected Sub ImageTop_Click1(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageTop.Click

    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        ' Only administrators delete bids, as only they are shown the button.
        If Not (UserInfo.IsSuperUser Or UserInfo.IsInRole("Administrators")) Then Exit Sub
        Dim I As Integer
        ' Deletes, by the id in each row's "ID" label, every grid row whose checkbox is ticked.
        For I = 0 To DGBidHistory.Items.Count - 1
            Dim chk As CheckBox = CType(DGBidHistory.Items(I).FindControl("chkID"), CheckBox)
            If chk.Checked = True Then
                Dim txt As Label = CType(DGBidHistory.Items(I).FindControl("ID"), Label)
                Call New BidsDB().Delete(CType(txt.Text, Integer))
            End If
        Next
        'delete the bid for the deleted ITEM

        Call New ItemsDB().markbidwinners(CInt(ItemID), -888, 0, 0, Quantity.Text, False, "Auction", "")

        ' Removes the AAPBids rows for user id -888, the same id passed to markbidwinners just
        ' above.
        Dim SQLstring As String = "delete from AAPBids where ItemID=" & ItemID & " and UserID=-888 "
        Call New ConnectDB().SQLExecute(SQLstring)

        Dim ds As DataSet
        ds = New ItemsDB().BidHistory(ItemID)
        DGBidHistory.DataSource = ds
        DGBidHistory.DataBind()
        Dim NewBid As Double = 0
        ' The new current bid is the first row of the reloaded history, or 0 when no bids remain.
        If ds.Tables(0).DefaultView.Count > 0 Then NewBid = ds.Tables(0).Rows(0)("Bid")
        ' Lowers any bid above the new current bid down to it. For example, with NewBid 45, a row
        ' holding Bid 60 gets Bid and ProxyBid set to 45.
        SQLstring = "update AAPItemBids set Bid=" & NewBid & ",ProxyBid=" & NewBid & " where ItemID=" & ItemID & " and Bid>" & NewBid
        Call New ConnectDB().SQLExecute(SQLstring)
        ' The item's current bid and bid count are reset from the reloaded history, and TotalBids
        ' becomes its row count.
        SQLstring = "update AAPItems set CurrentBid= " & NewBid & ", TotalBids=" & ds.Tables(0).DefaultView.Count & " where ItemID=" & ItemID
        Call New ConnectDB().SQLExecute(SQLstring)
        ' Refreshes the labels from the updated rows before the content panel is hidden.
        PopulateList()
        pnlContent.Visible = False
    End Sub

End Class
