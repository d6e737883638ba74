' Shows, one at a time, the auction items whose IDs are stored comma-separated in the "ItemIDs"
' cookie, with Previous and Next image buttons to step through them. Page_Load sets the 1-based
' position in the Counter label and the last position in LastCount, and those labels carry the
' position across postbacks. Each button handler moves the position, toggles the buttons'
' visibility and then calls ShowItem. ShowItem splits the cookie again on every call and loads the
' item's name, current bid and thumbnail. Clicking the thumbnail redirects to the item's info
' view.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Services.Modules

Public Class LastVisited
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    Protected WithEvents btnPrev As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ImageTop As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ItemID As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the 1-based position of the displayed item; ShowItem indexes the split cookie with
    ''' this value minus one.
    ''' </summary>
    Protected WithEvents Counter As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Holds the upper bound of the split cookie array, the position at which Next is hidden.
    ''' </summary>
    Protected WithEvents LastCount As System.Web.UI.WebControls.Label
    Protected WithEvents btnNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents Title As System.Web.UI.WebControls.Label
    Protected WithEvents CurrentBid As System.Web.UI.WebControls.Label
    Protected WithEvents table1 As System.Web.UI.WebControls.Table

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Protected ReadOnly Property Profile() As Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Return Actions
        End Get
    End Property

    Public Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If Page.IsPostBack = False Then
            If Not (Request.Cookies("ItemIDs") Is Nothing) Then
                Counter.Text = "1"
                Dim aSplit As Array
                ' Appending "0" shapes the split, for example "12,15," becomes "12,15,0",
                ' splitting into three elements with UBound 2, so LastCount is 2.
                Dim newstring As String = Request.Cookies("ItemIDs").Value & "0"
                aSplit = Split(newstring, ",")
                ' The ID is HTML-encoded for display; ImageTop_Click decodes it back to the raw
                ' value.
                ItemID.Text = HttpUtility.HtmlEncode(CStr(aSplit(CInt(Counter.Text) - 1)))
                btnPrev.Visible = False
                btnNext.Visible = False
                LastCount.Text = UBound(aSplit)
                ' Next is offered only when the upper bound exceeds 1, meaning there is more than
                ' one position to visit.
                If UBound(aSplit) > 1 Then
                    btnNext.Visible = True
                End If
                ShowItem()
            End If
        End If
    End Sub

    Public Sub ShowItem()
        Dim aSplit As Array
        ' The cookie is read on every call, including postbacks, so it must still be present when
        ' a button is clicked.
        Dim newstring As String = Request.Cookies("ItemIDs").Value & "0"
        aSplit = Split(newstring, ",")
        Dim currentID As String = CStr(aSplit(CInt(Counter.Text) - 1))
        ItemID.Text = HttpUtility.HtmlEncode(currentID)
        Dim AuctionBo As New ItemsDB
        Dim ItemDetails As ItemsDB.ItemDetails = AuctionBo.GetItemDetails(currentID)
        ' The thumbnail URL is built from the same ID used to fetch the details.
        ImageTop.ImageUrl = ShowThumb(currentID, ItemDetails.ItemURL)
        ImageTop.Visible = True
        Title.Text = ItemDetails.ItemName
        Dim Connect As New ConnectDB()
        CurrentBid.Text = Connect.formatcurrency(ItemDetails.CurrentBid, 2)
    End Sub

    Public Function ShowThumb(ByVal ID As String, ByVal ItemURL As String) As String
        Dim URLThumb As String = ""
        ' A blank ItemURL leaves URLThumb empty, so the image gets an empty URL.
        If IsDBNull(ItemURL) = False Then
            If ItemURL <> "" Then
                Dim ItemURLArray As Array
                ItemURLArray = Split(ItemURL, ";")
                ' Only the first of the semicolon-separated file names is used, placed under
                ' AuctionPictures in a folder named after the item ID.
                URLThumb = New HTMLEmail().GetSiteURL("") & "/AuctionPictures/" & ID & "/" & ItemURLArray(0)
            End If
        End If
        Return URLThumb
    End Function

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

#Region " Event Handlers "

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()

    End Sub

#End Region

    Protected Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrev.Click
        Counter.Text = CInt(Counter.Text) - 1
        btnNext.Visible = True
        ' Counter.Text was just reassigned from an Integer, so comparing it with "1" detects the
        ' first position.
        If Counter.Text = "1" Then
            btnPrev.Visible = False
        End If
        ShowItem()
    End Sub
    Protected Sub btnNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNext.Click
        Counter.Text = CInt(Counter.Text) + 1
        btnPrev.Visible = True
        ' This compares strings, for example with LastCount "2", moving from 1 to 2 gives "2" =
        ' "2" and Next is hidden.
        If Counter.Text = LastCount.Text Then
            btnNext.Visible = False
        End If
        ShowItem()
    End Sub

    Protected Sub ImageTop_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageTop.Click
        ' The edit URL is generated with the decoded ItemID, then "Edit" in it is replaced with
        ' "AAPItemInfo" so the link opens that view.
        Response.Redirect(Replace(EditUrl("ItemID", HttpUtility.HtmlDecode(ItemID.Text)), "Edit", "AAPItemInfo"))
    End Sub
End Class
