Imports System
Imports DotNetNuke.Services.Localization
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Security
Imports DotNetNuke.Framework
Imports DotNetNuke.Common
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities


#Region " Menu Class "

''' <summary>
''' Builds the auction navigation menu for the current user's roles and redirects to the entry the
''' user picks.
''' </summary>
Public Class MenuClass

    Public Sub MenuRedirect(ByVal LinkURL As String)
        ' An empty link sends the user to the current page's navigate URL. By default
        ' Response.Redirect then ends the response.
        If LinkURL.Length = 0 Then LinkURL = DotNetNuke.Common.Globals.NavigateURL()
        HttpContext.Current.Response.Redirect(LinkURL)
    End Sub

    ''' <summary>
    ''' The menu must already have a first top-level item, and new entries go under it. The link is
    ''' kept in Value so it can later be passed to MenuRedirect.
    ''' </summary>
    Public Sub AddMenu(ByVal MenuS As Menu, ByVal TextString As String, ByVal LinkURL As String)
        Dim objMenuItem As New MenuItem()
        objMenuItem.Value = LinkURL
        ' Two non-breaking spaces indent the entry text.
        objMenuItem.Text = "&nbsp;&nbsp;" + TextString
        MenuS.Items(0).ChildItems.Add(objMenuItem)
    End Sub

    Public Function RemovePopup(ByVal EditURL As String) As String
        ' Strips the dnnModal JavaScript wrapper from an edit link to leave the bare page URL.
        ' Only these exact prefix and suffix texts are removed, so a link with other popup sizes
        ' passes through unchanged.
        EditURL = EditURL.Replace("?popUp=true',/*showReturn*/false,550,950,true,'')", "")
        EditURL = EditURL.Replace("javascript:dnnModal.show('", "")
        RemovePopup = EditURL
    End Function

    Public Sub ShowMenu(ByRef Menu As Menu, ByVal EditURL As String)
        ' Resource file path used for every label lookup below.
        Dim h As New ConnectDB
        Dim SharedResources As String = h.GetSharedResources()

        Dim userID As Integer
        userID = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.UserID
        Dim IsAdmin As Boolean
        IsAdmin = DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.IsSuperUser
        EditURL = RemovePopup(EditURL)
        ' Only a positive UserID gets menu entries. Any other user has the menu hidden.
        If userID > 0 Then
            ' Superusers skip both role-limited menus and get the full list in the Else branch. A
            ' user in both roles gets the buyer menu because that role is tested first. Entries
            ' appear in the order the calls are made.
            If DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.IsInRole("Auction Buyer Only") And Not IsAdmin = True Then
                '"BUYER MENU"
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("My Feedback", SharedResources), EditURL.Replace("/Edit/", "/AAPFeedback/"))
                ' Each entry swaps "/Edit/" for a page key, and list views also put p/N before
                ' Default.aspx. Here ".../Edit/.../Default.aspx" becomes
                ' ".../AAPAllBuying/.../p/3/Default.aspx". Buyer views use p/0 for Watching, p/1
                ' for Bidding, p/2 for Won and p/3 for Didn't Win.
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Items I Didn't Win", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllBuying/"), "Default.aspx", "p/3/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Items Won", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllBuying/"), "Default.aspx", "p/2/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Bidding", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllBuying/"), "Default.aspx", "p/1/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Watching", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllBuying/"), "Default.aspx", "p/0/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Ledger", SharedResources), EditURL.Replace("/Edit/", "/AAPLedger/"))
            ElseIf DotNetNuke.Entities.Users.UserController.GetCurrentUserInfo.IsInRole("Auction Seller Only") And Not IsAdmin = True Then
                '"SELLER MENU"
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("My Feedback", SharedResources), EditURL.Replace("/Edit/", "/AAPFeedback/"))
                ' Seller views follow the same pattern, with p/0 for Selling, p/1 for Sold and p/2
                ' for Unsold.
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Unsold", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllSelling/"), "Default.aspx", "p/2/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Sold", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllSelling/"), "Default.aspx", "p/1/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Selling", SharedResources), Replace(EditURL.Replace("/Edit/", "/AAPAllSelling/"), "Default.aspx", "p/0/Default.aspx"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Sell an Item", SharedResources), EditURL.Replace("/Edit/", "/AAPItemAddEdit/"))
            Else
                ' The full menu links to the list pages without any p/N segment.
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("My Feedback", SharedResources), EditURL.Replace("/Edit/", "/AAPFeedback/"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("All Selling", SharedResources), EditURL.Replace("/Edit/", "/AAPAllSelling/"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("All Buying", SharedResources), EditURL.Replace("/Edit/", "/AAPAllBuying/"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Sell an Item", SharedResources), EditURL.Replace("/Edit/", "/AAPItemAddEdit/"))
                AddMenu(Menu, DotNetNuke.Services.Localization.Localization.GetString("Ledger", SharedResources), EditURL.Replace("/Edit/", "/AAPLedger/"))
            End If
        Else
            Menu.Visible = False
            '"NO MENU"
        End If

    End Sub
End Class
#End Region
