Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Security
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Web.Mail
''' <summary>
''' Seller-side page for listing, relisting, editing and deleting an auction item, with its
''' categories, pictures, payment methods and delivery options; the form's state between postbacks
''' lives in its labels and list boxes rather than in fields.
''' </summary>
Public Class AAPItemAddEdit
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    Protected WithEvents Message As Global.System.Web.UI.WebControls.Label
    Protected WithEvents YourItemisListed As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents plLotNo As Global.DotNetNuke.UI.UserControls.LabelControl
    ''' <summary>
    ''' Holds the ID of the item being edited, or 0 for a new listing; cmdUpdate_Click and
    ''' cmdDelete_Click read it on postback instead of the query string.
    ''' </summary>
    Protected WithEvents lblItemID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents plTitle As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Approved As Global.System.Web.UI.WebControls.Label
    Protected WithEvents AccountID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ItemName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Requiredfieldvalidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents plCategory As Global.DotNetNuke.UI.UserControls.LabelControl
    ''' <summary>
    ''' Category names chosen for the item, kept index for index with ItemCatIDs so the name at
    ''' position n and the ID at position n describe the same category.
    ''' </summary>
    Protected WithEvents ItemCats As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents cmdCorrectDelete As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ItemCatIDs As Global.System.Web.UI.WebControls.ListBox
    ''' <summary>
    ''' Current category level of the drill-down; SubCategory and lstSubCat are rebound from this
    ''' value, and its text is saved as the item's category.
    ''' </summary>
    Protected WithEvents CategoryID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents SubCategory As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCategoryName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstSubCat As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents cmdAddCat As Global.System.Web.UI.WebControls.Button
    Protected WithEvents plDescription As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents ItemDescription As Global.DotNetNuke.UI.UserControls.TextEditor
    Protected WithEvents plPictures As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Image3 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Image4 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Image5 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents table2 As Global.System.Web.UI.WebControls.Table
    Protected WithEvents File1 As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File2 As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File3 As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File4 As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File5 As Global.System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents plQuantity As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Quantity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RangeValidator1 As Global.System.Web.UI.WebControls.RangeValidator
    Protected WithEvents plDuration As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Days As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ClosingDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents rowDuration As Global.System.Web.UI.WebControls.TableRow
    Protected WithEvents plStart As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents LblStart As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rowStartEnd As Global.System.Web.UI.WebControls.TableRow
    Protected WithEvents plEnd As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents lblEnd As Global.System.Web.UI.WebControls.Label
    Protected WithEvents plStartingPrice As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents StartPrice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents plReservePrice As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents ReservePrice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents CompareValidator2 As Global.System.Web.UI.WebControls.CompareValidator
    Protected WithEvents plIncrementBid As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents IncrementBid As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RangeValidator2 As Global.System.Web.UI.WebControls.RangeValidator
    Protected WithEvents plBuyItNowPrice As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents BuyItNow As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents plLocation As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Location As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents plPaymentMethod As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents PaymentMethod1 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents PaymentMethod2 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents PaymentMethod3 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents PaymentMethod4 As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents tblPayment As Global.System.Web.UI.WebControls.Table
    Protected WithEvents plWherewillyouDeliver As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Delivery As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents plDeliveryFee As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents DeliveryFee As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents plSpecialListingOptions As Global.DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents Featured As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Bold As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Highlight As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Gallery As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.Button
    Protected WithEvents table1 As Global.System.Web.UI.WebControls.Table
    Protected WithEvents pnlContent As Global.System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Both IDs start at 0 on every request, since a new page instance is built each time;
    ''' Page_Load sets them from the query string.
    ''' </summary>
    Dim ItemID As Integer = 0
    Dim RelistID As Integer = 0
    ''' <summary>
    ''' Builds four menu entries (feedback, selling, buying, new item), each added only when UserId
    ''' is above 0, so a visitor who is not logged in gets an empty collection.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            If Me.UserId > 0 Then
                Actions.Add(GetNextActionID, Localization.GetString("My Feedback", LocalResourceFile), ModuleActionType.AddContent, "", "", EditUrl("AAPFeedback"), False, Security.SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("All Selling", LocalResourceFile), ModuleActionType.AddContent, "", "", EditUrl("AAPAllSelling"), False, Security.SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("All Buying", LocalResourceFile), ModuleActionType.AddContent, "", "", EditUrl("AAPAllBuying"), False, Security.SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Sell an Item", LocalResourceFile), ModuleActionType.AddContent, "", "", EditUrl("AAPItemAddEdit"), False, Security.SecurityAccessLevel.View, True, False)
            End If
            Return Actions
        End Get
    End Property
    ''' <summary>
    ''' Query string IDs are parsed on every request, postbacks included; a non-numeric value makes
    ''' Integer.Parse throw.
    ''' </summary>
    Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        If Not Request.Params("RelistID") Is Nothing Then
            RelistID = Integer.Parse(Request.Params("RelistID"))
        End If
        If Not Request.Params("ItemID") Is Nothing Then
            ItemID = Integer.Parse(Request.Params("ItemID"))
        End If
        'Put user code to initialize the page here
        If Page.IsPostBack = False Then
            PopulateList()
            If Not Request.UrlReferrer Is Nothing Then
                ViewState("UrlReferrer") = Request.UrlReferrer.ToString()
            Else
                ViewState("UrlReferrer") = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the top-level files of sourcePath into DestinationPath, overwriting same-named files;
    ''' subfolders are not copied and a missing source does nothing.
    ''' </summary>
    Sub CopyFiles(ByVal sourcePath As String, ByVal DestinationPath As String)
        If Directory.Exists(sourcePath) = True Then
            If Directory.Exists(DestinationPath) = False Then
                Directory.CreateDirectory(DestinationPath)
            End If
            Dim sourceFile As String
            For Each sourceFile In Directory.GetFiles(sourcePath)
                If File.Exists(sourceFile) = True Then
                    Dim filename As String = String.Empty
                    filename = Path.GetFileName(sourceFile)
                    Dim strnewFile As String = String.Empty
                    ' Plain concatenation with no separator added, so DestinationPath must end
                    ' with a slash: "…/12/" plus "a.jpg" gives "…/12/a.jpg".
                    strnewFile = DestinationPath + filename
                    File.Copy(sourceFile, strnewFile, True)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Fills the form in one of three ways: relisting copies an owned item into a new one and
    ''' redirects, an owned ItemID loads that item for editing, and anything else prepares a blank
    ''' new listing; then the category lists are bound.
    ''' </summary>
    Sub PopulateList()
        Dim objCat As New AAPCategoriesDB
        Dim Ds As DataSet
        Dim Catid As Integer
        Dim i As Integer
        Dim strSQL As String
        ' Read again from the query string; a missing value converts to 0.
        ItemID = Request.Params("ItemID")
        Dim myDetails As ItemsDB.ItemDetails
        ' Only the user's own item is relisted.
        If RelistID > 0 AndAlso New ItemsDB().GetItemDetails(RelistID).UserID = CStr(UserId) Then
            myDetails = New ItemsDB().GetItemDetails(RelistID)
            With myDetails
                ' The copy gets the old item's fields and duration but a new ID, which AddItem2
                ' returns and the picture copy below depends on.
                ItemID = New ItemsDB().AddItem2(.CategoryID, .ItemName, .ItemDescription, True, .Quantity, .Days, .StartPrice, .ReservePrice, .IncrementBid, .BuyItNow, .Location, .Payment, .Delivery, .DeliveryFee, .Featured, .Bold, .Highlight, .Gallery, .ItemURL)

            End With
            ' Pictures are kept in a folder named after the item ID, so the relisted item's folder
            ' is filled from the old one.
            CopyFiles(Server.MapPath("AuctionPictures") & "/" & RelistID.ToString & "/", Server.MapPath("AuctionPictures") & "/" & ItemID.ToString & "/")
            ' The new item is edited at its own address, so a refresh does not relist again.
            Response.Redirect(EditUrl("ItemID", ItemID.ToString, "AAPItemAddEdit"), True)
        End If
        ' Another user's item is not loaded: the form lists a new item instead.
        If ItemID <> 0 AndAlso New ItemsDB().GetItemDetails(ItemID).UserID <> CStr(UserId) Then ItemID = 0

        ' Written after the ownership check, so a foreign ItemID is kept as 0 and later saves
        ' create a new item.
        lblItemID.Text = ItemID

        If ItemID <> 0 Then
            Dim dbItems As New ItemsDB
            Dim Items As ItemsDB.ItemDetails
            Dim ItemURLs() As String
            Items = dbItems.GetItemDetails(ItemID)
            With Items
                ItemName.Text = .ItemName
                ItemDescription.Text = .ItemDescription
                AccountID.Text = .UserID
                Approved.Text = .Approved
                CategoryID.Text = .CategoryID
                Quantity.Text = .Quantity
                ' FormatNumber with 2 gives two decimals and group separators, e.g. 1234.5 shows
                ' as "1,234.50" under an en-US culture.
                StartPrice.Text = FormatNumber(.StartPrice, 2)
                ReservePrice.Text = FormatNumber(.ReservePrice, 2)
                IncrementBid.Text = .IncrementBid
                BuyItNow.Text = .BuyItNow
                Location.Text = .Location

                ' The stored payment string is the comma-joined list built in cmdUpdate_Click; a
                ' box is ticked when its label text occurs anywhere in that string.
                If InStr(.Payment, PaymentMethod1.Text) > 0 Then PaymentMethod1.Checked = True
                If InStr(.Payment, PaymentMethod2.Text) > 0 Then PaymentMethod2.Checked = True
                If InStr(.Payment, PaymentMethod3.Text) > 0 Then PaymentMethod3.Checked = True
                If InStr(.Payment, PaymentMethod4.Text) > 0 Then PaymentMethod4.Checked = True
                LblStart.Text = .startbid
                lblEnd.Text = .endbid

                Featured.Checked = .Featured
                Bold.Checked = .Bold
                Highlight.Checked = .Highlight
                Gallery.Checked = .Gallery

                ' Loads the item's existing category rows into the two parallel list boxes, name
                ' in ItemCats and ID in ItemCatIDs.
                strSQL = "Select * from aapItemCats where ItemID=" & ItemID
                Ds = New ConnectDB().SQLdataset(strSQL)
                ' Bounded by the default view's count but indexed through Rows; with no filter on
                ' the view the two counts are equal.
                For i = 0 To Ds.Tables(0).DefaultView.Count - 1
                    Catid = Ds.Tables(0).Rows(i).Item("CategoryID")
                    ItemCats.Items.Add(New AAPCategoriesDB().GetFullCategoryName(Catid))
                    ItemCatIDs.Items.Add(Catid)
                Next
            End With

            Items.ItemURL = Trim(Items.ItemURL)
            If Items.ItemURL <> "" Then
                ' The URL field holds picture names separated by ";", and the final segment is
                ' left out: "a;b;" splits into three parts, UBound is 2, so i2 runs 0 to 1 and
                ' shows a and b.
                ItemURLs = Split(Items.ItemURL, ";")
                Dim imgItem As Image = Image1
                Dim i2 As Integer
                ' Five image controls take entries 0 to 4; from a sixth entry on no Case matches,
                ' imgItem keeps pointing at Image5 and is overwritten.
                For i2 = 0 To UBound(ItemURLs) - 1
                    Select Case i2
                        Case 0 : imgItem = Image1
                        Case 1 : imgItem = Image2
                        Case 2 : imgItem = Image3
                        Case 3 : imgItem = Image4
                        Case 4 : imgItem = Image5

                    End Select

                    ' Each picture is shown by its thumbnail, named after the entry with
                    ' "Thumb.JPG" appended, in the item's own folder.
                    imgItem.ImageUrl = "~/AuctionPictures/" & ItemID.ToString & "/" & ItemURLs(i2) & "Thumb.JPG"
                    imgItem.Visible = True
                Next
            End If

            ' Existing items show their start and end times; the duration row is left as it is, so
            ' length is not edited here.
            Dim rowStartEnd As TableRow = table1.FindControl("rowStartEnd")
            rowStartEnd.Visible = True
        Else
            ' A new listing belongs to the current user and starts at the top category level, "0".
            AccountID.Text = UserId
            CategoryID.Text = "0"
            ' Only new listings show the duration row, whose Days or ClosingDate value
            ' cmdUpdate_Click reads.
            Dim rowDuration As TableRow = table1.FindControl("rowDuration")
            rowDuration.Visible = True
        End If
        ' SubCategory lists the categories on the same level as the current one, and lstSubCat the
        ' children of it.
        SubCategory.DataSource = objCat.GetParentCategory(CategoryID.Text).Tables(0).DefaultView
        SubCategory.DataBind()
        ' FindByValue returns Nothing when the current CategoryID is not in the bound list, and
        ' setting Selected then throws.
        SubCategory.Items.FindByValue(CategoryID.Text).Selected = True
        lstSubCat.DataSource = objCat.GetCategories(CategoryID.Text).Tables(0).DefaultView
        lstSubCat.DataBind()

        If Not Request.UrlReferrer Is Nothing Then
            ViewState("UrlReferrer") = Request.UrlReferrer.ToString()
        Else
            ViewState("UrlReferrer") = ""
        End If
    End Sub
    ''' <summary>
    ''' Moves the drill-down to the category picked in SubCategory: that category becomes current,
    ''' its level is rebound in SubCategory and its children fill lstSubCat.
    ''' </summary>
    Sub Index_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles SubCategory.SelectedIndexChanged
        Dim objCat As New AAPCategoriesDB
        CategoryID.Text = SubCategory.SelectedItem.Value
        SubCategory.DataSource = objCat.GetParentCategory(CategoryID.Text).Tables(0).DefaultView
        SubCategory.DataBind()
        ' The choice posted from the old list is not carried onto the rebound one.
        SubCategory.ClearSelection()
        SubCategory.Items.FindByValue(CategoryID.Text).Selected = True
        lstSubCat.DataSource = objCat.GetCategories(CategoryID.Text).Tables(0).DefaultView
        lstSubCat.DataBind()
    End Sub
    ''' <summary>
    ''' Saves the form: validators and at least one category must pass, then an existing item is
    ''' updated or a new one added, the category links are rewritten, and the form is replaced by a
    ''' link to the item's page.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Try
            If Page.IsValid = False Then Exit Sub
            Dim _dbItems As ItemsDB = New ItemsDB
            Dim strEditURL As String
            If ItemCats.Items.Count = 0 Then
                Message.Text = Localization.GetString("Please select a category", LocalResourceFile)
                Exit Sub
            End If
            ' Each ticked box adds its trimmed label and a comma, e.g. boxes 1 and 3 ticked with
            ' labels A and C give "A,C,"; nothing ticked gives "".
            Dim Payements As String = IIf(PaymentMethod1.Checked, Trim(PaymentMethod1.Text) & ",", "") & IIf(PaymentMethod2.Checked, Trim(PaymentMethod2.Text) & ",", "") & IIf(PaymentMethod3.Checked, Trim(PaymentMethod3.Text) & ",", "") & IIf(PaymentMethod4.Checked, Trim(PaymentMethod4.Text) & ",", "")
            ' Taken from the label, not the query string, so the ownership check made when the
            ' page loaded still applies.
            ItemID = lblItemID.Text
            strEditURL = EditUrl("ItemID", ItemID.ToString, "AAPItemInfo")
            ' A non-zero ID updates that item; its duration is not changed, so Days and
            ' ClosingDate are not read here.
            If ItemID <> 0 Then
                _dbItems.SaveItem(ItemID, CategoryID.Text, ItemName.Text, ItemDescription.Text, True, Quantity.Text, StartPrice.Text, ReservePrice.Text, IncrementBid.Text, BuyItNow.Text, Location.Text, Payements, Delivery.SelectedItem.Value, DeliveryFee.SelectedItem.Value, Featured.Checked, Bold.Checked, Highlight.Checked, Gallery.Checked, File1, File2, File3, File4, File5)
                YourItemisListed.Visible = True
                YourItemisListed.NavigateUrl = strEditURL
                pnlContent.Visible = False
                Savecatids(ItemID)
            Else
                Dim strError As String = ""
                Dim strDays As String = "0"
                ' For a new item either the Days list gives the duration, or, when it is hidden,
                ' ClosingDate must parse as a date later than now and strDays stays "0".
                If [Days].Visible = True Then
                    strDays = [Days].SelectedItem.Value
                Else
                    If IsDate(ClosingDate.Text) = True Then
                        ' A closing date equal to the current moment is rejected too.
                        If CDate(ClosingDate.Text) <= Now Then
                            strError = Localization.GetString("Please enter a valid Closing Date", LocalResourceFile)
                        End If
                    Else
                        strError = Localization.GetString("Please enter a valid Closing Date", LocalResourceFile)
                    End If
                End If
                If strError.Length = 0 Then
                    ' AddItem returns the new item's ID, which the link and the category rows
                    ' below need.
                    ItemID = _dbItems.AddItem(CategoryID.Text, ItemName.Text, ItemDescription.Text, True, Quantity.Text, strDays, StartPrice.Text, ReservePrice.Text, IncrementBid.Text, BuyItNow.Text, Location.Text, Payements, Delivery.SelectedItem.Value, DeliveryFee.SelectedItem.Value, Featured.Checked, Bold.Checked, Highlight.Checked, Gallery.Checked, File1, File2, File3, File4, File5, ClosingDate.Text)
                    ' Rebuilt because the URL made before the branch still carried ID 0.
                    strEditURL = EditUrl("ItemID", ItemID.ToString, "AAPItemInfo")
                    YourItemisListed.Visible = True
                    YourItemisListed.NavigateUrl = strEditURL
                    pnlContent.Visible = False
                    ' Runs after AddItem so the category rows get the real item ID.
                    Savecatids(ItemID)
                Else
                    Message.Text = strError
                End If
            End If
        Catch exc As Exception    ' Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the item's category links with the IDs in ItemCatIDs: all old rows are deleted,
    ''' then each non-empty ID is inserted once.
    ''' </summary>
    Sub Savecatids(ByVal ItemID As Integer)
        Dim Ds As DataSet
        Dim Catid As Integer
        Dim i As Integer
        Dim strSQL As String
        Call New ConnectDB().SQLExecute("delete from aapItemCats where ItemID=" & ItemID)
        ' Counts ItemCats but reads ItemCatIDs, so the two lists must stay the same length.
        For i = 0 To ItemCats.Items.Count - 1
            If ItemCatIDs.Items.Item(i).Text <> "" Then
                Catid = ItemCatIDs.Items.Item(i).Text
                strSQL = "Select * from aapItemCats where ItemID=" & ItemID & " and CategoryID=" & Catid
                Ds = New ConnectDB().SQLdataset(strSQL)
                ' Skips an ID already inserted in this pass, so a category added twice to the
                ' lists gets one row, e.g. IDs 5, 7, 5 give rows 5 and 7.
                If Ds.Tables(0).DefaultView.Count = 0 Then
                    Call New ConnectDB().SQLExecute("Insert into aapItemCats (ItemID,CategoryID) values (" & ItemID & "," & Catid & ")")
                End If
            End If
        Next
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Passing True ends the response at once, so nothing after the redirect runs.
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception    ' Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim _dbItems As ItemsDB = New ItemsDB
            ' The item the page loaded, which is 0 unless it is the user's own.
            _dbItems.Delete(lblItemID.Text)
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception    ' Module failed to load
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Appends every selected child category to both parallel lists, name and ID; duplicates are
    ''' allowed here and removed by Savecatids.
    ''' </summary>
    Protected Sub cmdAddCat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddCat.Click
        For Each lstItem In lstSubCat.Items
            If lstItem.Selected = True Then
                ItemCats.Items.Add(New AAPCategoriesDB().GetFullCategoryName(lstItem.value))
                ItemCatIDs.Items.Add(lstItem.value)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes the selected category from both lists at the same index so names and IDs stay
    ''' paired; SelectedIndex is -1 when nothing is selected, and then nothing is removed.
    ''' </summary>
    Protected Sub cmdCorrectDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCorrectDelete.Click
        Dim SelectIndex = ItemCats.SelectedIndex
        If SelectIndex >= 0 Then
            ItemCats.Items.RemoveAt(SelectIndex)
            ItemCatIDs.Items.RemoveAt(SelectIndex)
        End If
    End Sub
End Class
