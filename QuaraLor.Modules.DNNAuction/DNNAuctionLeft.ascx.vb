' Builds a two-branch category menu in a TreeView, one branch for "Auction" listings and one for
' "Buy Now" listings. When the root node populates on demand, PopulateNode adds both branches and
' fills each through PopulateCategories, starting at parent ID 0. PopulateCategories reads the
' child categories of a given parent, adds each as a link labelled with its item count for that
' listing type, and recurses depth-first, so the whole tree is built in one pass.
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities

Imports System
Imports System.Web.UI.WebControls

Partial Public Class DNNAuctionMenu
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    Private itemId As Integer


    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            ' A new empty collection is returned on each call, so this module adds no entries to
            ' its action menu.
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection()
            Return Actions
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
        End If
    End Sub

    ''' <summary>
    ''' Only a depth-0 node gets children here. Every node created below has PopulateOnDemand set to
    ''' False, so none of them calls back into this handler.
    ''' </summary>
    Public Sub PopulateNode(ByVal sender As Object, ByVal e As TreeNodeEventArgs)
        Dim intDepth As Integer = e.Node.Depth

        If intDepth = 0 Then
            Dim NewNode As TreeNode
            NewNode = New TreeNode("Auction")
            NewNode.PopulateOnDemand = False
            NewNode.SelectAction = TreeNodeSelectAction.None
            e.Node.ChildNodes.Add(NewNode)
            ' Categories whose CategoryParent is 0 form the top level of each branch.
            PopulateCategories(NewNode, 0, "Auction")

            Dim NewNode2 As TreeNode
            NewNode2 = New TreeNode("Buy Now")
            NewNode2.PopulateOnDemand = False
            NewNode2.SelectAction = TreeNodeSelectAction.None
            e.Node.ChildNodes.Add(NewNode2)
            PopulateCategories(NewNode2, 0, "Buy Now")
        End If
    End Sub

    Public Sub PopulateCategories(ByVal node As TreeNode, ByVal CatID As Integer, ByVal AuctionType As String)
        Dim myReader As DataSet = New ConnectDB().SQLdataset("Select * from AAPCategories where CategoryParent=" & CatID)
        If myReader.Tables.Count > 0 Then
            For Each myData As DataRow In myReader.Tables(0).Rows
                Dim thisCat As AAPCategoriesDB.CategoryDetails = New AAPCategoriesDB().GetCategoryDetails(myData.Item("CategoryID"))
                ' The count is taken separately for each listing type, so the same category can
                ' show different counts in the two branches. For example, 5 gives "(5)", and 0
                ' adds no suffix.
                Dim intCatItemCount As Integer = New AAPCategoriesDB().CountItemsinCategory(myData.Item("CategoryID"), AuctionType)
                Dim strCatItemCount As String = ""
                If intCatItemCount > 0 Then
                    strCatItemCount = "(" & intCatItemCount.ToString() & ")"
                End If
                ' The node text is a raw HTML anchor. It carries the listing type as an
                ' AuctionType query parameter appended to the category URL.
                Dim NewNode As New TreeNode("<a href='" & New AAPCategoriesDB().NavigateCategoryURL(myData.Item("CategoryID")) & "&AuctionType=" & AuctionType & "'>" & Trim(thisCat.CategoryName) & strCatItemCount & "</a>")
                NewNode.PopulateOnDemand = False
                NewNode.SelectAction = TreeNodeSelectAction.None
                ' This later assignment replaces the None set just above, so the node can be
                ' selected and expanded.
                NewNode.SelectAction = TreeNodeSelectAction.SelectExpand
                node.ChildNodes.Add(NewNode)
                PopulateCategories(NewNode, myData.Item("CategoryID"), AuctionType)
            Next myData
        End If
    End Sub


#Region " Web Form Designer "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
