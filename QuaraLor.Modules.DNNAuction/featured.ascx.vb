Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common
Imports QuaraLor.Modules.DNNAuction.ADBTools

Public Class Featured
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Bound in Page_Load to the items returned for the cookie's first category ID.
    ''' </summary>
    Protected WithEvents m As System.Web.UI.WebControls.Label
    Protected WithEvents DLItems As System.Web.UI.WebControls.DataList

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Exposes the action collection inherited from PortalModuleBase unchanged.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Return Actions
        End Get
    End Property
    ''' <summary>
    ''' Replace swaps every case-sensitive "Edit" in the item's edit URL for "AAPItemInfo", and the
    ''' result is then passed through MenuClass.RemovePopup.
    ''' </summary>
    Public Function ItemInfoURL(ByVal ItemID As Integer) As String
        Dim MN As New MenuClass
        Dim PU As String
        PU = Replace(EditUrl("ItemID", ItemID), "Edit", "AAPItemInfo")
        Return MN.RemovePopup(PU)
    End Function

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The list is queried and bound only on the first request, not on postbacks.
        If Not IsPostBack Then

            Dim CatID As String = "0"
            If Not Request.Cookies("CatID") Is Nothing Then
                CatID = Request.Cookies("CatID").Value
            End If
            ' An empty cookie falls back to category "0", the same as a missing cookie.
            If CatID = "" Then CatID = "0"
            Dim Var As Array
            'Cookie will hold a string of ID's so need to split them up into an array
            Var = Split(CatID, ",")
            ' Only the first ID in the cookie is used, so "12,7" gives "12".
            CatID = Var(0)
            Dim CatNum As Integer
            ' Non-numeric input such as "abc" becomes "0", and padded input such as " 5" is
            ' normalised to "5".
            If Integer.TryParse(CatID, CatNum) Then
                CatID = CatNum.ToString()
            Else
                CatID = "0"
            End If

            Dim DS As DataSet
            Dim DB As New ItemsDB
            DS = DB.GetItems(CatID, "endbid", "", True, "")
            DLItems.DataSource = DS
            DLItems.DataBind()

        End If

    End Sub
    Public Function ShowThumb(ByVal ID As String, ByVal ItemURL As String) As String
        ShowThumb = ""
        If IsDBNull(ItemURL) Then Exit Function
        If ItemURL = "" Then Exit Function
        Dim HTML As New HTMLEmail
        Dim Var As Array
        ' Only the first picture is used, so ID "5" with "car;rear" yields the URL ending
        ' "/AuctionPictures/5/carThumb.JPG".
        Var = Split(ItemURL, ";")

        Dim SiteURL As String = HTML.GetSiteURL("") & "/AuctionPictures/" & ID & "/"

        Return "<img src='" & SiteURL & Var(0) & "Thumb.JPG' border=0>"

    End Function
    
End Class
