' Shows the signed-in user's buying activity as one of four lists: watched items, items being bid
' on, items won and items not won. Page_Load reads the "p" request value into TabNo, builds the
' navigation menu, shows the matching panel and calls PopulateList. PopulateList loads a DataSet
' from AllBuying for that tab, then either binds it to the tab's grid or hides the panel.
' Sort_Grid reloads the same tab with a sort order, using getdg to find the grid whose column sort
' expressions act as the ascending/descending toggle. ModuleActions offers the same links as the
' menu, and checked watch entries can be deleted before the page reloads itself.
Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Security
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI
Imports System.Web.Profile

Partial Public Class AAPAllBuying
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    ''' <summary>
    ''' The shared resource file supplies the menu and action labels, while the page titles in
    ''' PopulateList come from the module's own LocalResourceFile.
    ''' </summary>
    Private CommonLocalResourceFile As String = New ConnectDB().GetSharedResources()

    Dim ItemID As String = ""
    ''' <summary>
    ''' Tab index 0-3 for watched, bidding, won and didn't win; set from the "p" request value on
    ''' every request.
    ''' </summary>
    Dim TabNo As Integer = 0

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the same link set as the Page_Load menu; anonymous users (UserId not above zero) get
    ''' an empty collection.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            If UserId > 0 Then
                Actions.Add(GetNextActionID, Localization.GetString("My Feedback", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPFeedback"), False, SecurityAccessLevel.View, True, False)
                ' "All Selling" is withheld only from users in the "Auction Buyer Only" role who
                ' are not superusers.
                If Not (UserInfo.IsInRole("Auction Buyer Only") And UserInfo.IsSuperUser = False) Then
                    Actions.Add(GetNextActionID, Localization.GetString("All Selling", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPAllSelling"), False, SecurityAccessLevel.View, True, False)
                End If
                ' Tab links insert "p/N/" before "Default.aspx" in the edit URL, so the friendly
                ' URL carries p=N back to Page_Load; for example "p/3/" opens the didn't-win list.
                Actions.Add(GetNextActionID, Localization.GetString("Items I Didn't Win", CommonLocalResourceFile), "AddContent.Action", "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/3/Default.aspx"), False, SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Items Won", CommonLocalResourceFile), "AddContent.Action", "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/2/Default.aspx"), False, SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Bidding", CommonLocalResourceFile), "AddContent.Action", "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/1/Default.aspx"), False, SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Watching", CommonLocalResourceFile), "AddContent.Action", "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/0/Default.aspx"), False, SecurityAccessLevel.View, True, False)
            End If
            Return Actions
        End Get
    End Property

    Public Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        ' Entry point to the page
        If Request.Params("p") <> "" Then
            TabNo = CInt(Request.Params("p"))
        End If
        ' The menu, panel choice and first binding happen only on the initial GET; on postbacks
        ' the grids keep their rows from view state unless Sort_Grid rebinds them.
        If Not Page.IsPostBack Then

            'Menu1, New menu Style 2006
            'Menu
            Dim objmenu As New MenuClass
            If UserId > 0 Then
                objmenu.AddMenu(Menu, Localization.GetString("My Feedback", CommonLocalResourceFile), EditUrl("AAPFeedback"))
                If Not (UserInfo.IsInRole("Auction Buyer Only") And UserInfo.IsSuperUser = False) Then
                    objmenu.AddMenu(Menu, Localization.GetString("All Selling", CommonLocalResourceFile), EditUrl("AAPAllSelling"))
                End If
                objmenu.AddMenu(Menu, Localization.GetString("Items I Didn't Win", CommonLocalResourceFile), Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/3/Default.aspx"))
                objmenu.AddMenu(Menu, Localization.GetString("Items Won", CommonLocalResourceFile), Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/2/Default.aspx"))
                objmenu.AddMenu(Menu, Localization.GetString("Bidding", CommonLocalResourceFile), Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/1/Default.aspx"))
                objmenu.AddMenu(Menu, Localization.GetString("Watching", CommonLocalResourceFile), Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/0/Default.aspx"))
            End If

            ' Any value other than 1 to 3 shows the watch panel; PopulateList may hide the chosen
            ' panel again when its list is empty.
            Select Case TabNo
                Case 1
                    Panel1.Visible = True
                Case 2
                    Panel2.Visible = True
                Case 3
                    Panel3.Visible = True
                Case Else
                    Panel0.Visible = True
            End Select

            ' Called with no sort expression, so AllBuying returns its default order.
            PopulateList()

            ' An empty string is stored when the browser sent no referrer, so the view state key
            ' always exists after the first load.
            If Not Request.UrlReferrer Is Nothing Then ViewState.Add("UrlReferrer", Request.UrlReferrer.ToString) Else ViewState.Add("UrlReferrer", "")

        End If
    End Sub
    ''' <summary>
    ''' Passes the clicked item's Value to MenuClass.MenuRedirect.
    ''' </summary>
    Protected Sub Menu2_MenuItemClick(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs) Handles Menu.MenuItemClick
        'Menu1, New menu Style 2006
        'Menu
        Dim objmenu As New MenuClass
        objmenu.MenuRedirect(e.Item.Value)
    End Sub


    ''' <summary>
    ''' SortO is passed unchanged to the AllBuying query for the current tab, for example "Title
    ''' desc" from Sort_Grid. An empty first table hides that tab's panel instead of binding an
    ''' empty grid. Other TabNo values bind nothing and leave the title unchanged.
    ''' </summary>
    Sub PopulateList(Optional ByVal SortO As String = "")

        Select Case TabNo
            Case 0
                Dim Entries As DataSet = New AllBuying().GetWatchList(SortO)
                If Entries.Tables(0).DefaultView.Count > 0 Then
                    DGWatching.DataSource = Entries
                    DGWatching.DataBind()
                Else
                    Panel0.Visible = False
                End If
                Title.Text = Localization.GetString("Watching", LocalResourceFile)
            Case 1
                Dim Entries As DataSet = New AllBuying().GetBidding(SortO)
                If Entries.Tables(0).DefaultView.Count > 0 Then
                    DGBidding.DataSource = Entries
                    DGBidding.DataBind()
                Else
                    Panel1.Visible = False
                End If
                Title.Text = Localization.GetString("Bidding", LocalResourceFile)
            Case 2
                Dim Entries As DataSet = New AllBuying().GetItemsWon(SortO)
                If Entries.Tables(0).DefaultView.Count > 0 Then
                    DGItemsWon.DataSource = Entries
                    DGItemsWon.DataBind()
                Else
                    Panel2.Visible = False
                End If
                Title.Text = Localization.GetString("Items Won", LocalResourceFile)
            Case 3
                Dim Entries As DataSet = New AllBuying().GetItemsIDidnotWin(SortO)
                If Entries.Tables(0).DefaultView.Count > 0 Then
                    DGItemsDidnotWin.DataSource = Entries
                    DGItemsDidnotWin.DataBind()
                Else
                    Panel3.Visible = False
                End If
                Title.Text = Localization.GetString("Items I Didn't Win", LocalResourceFile)
        End Select

    End Sub

    ''' <summary>
    ''' Passes the date to ItemsDB.Timeleft and returns its text as is.
    ''' </summary>
    Function Timeleft(ByVal DateVar As Date) As String
        Return New ItemsDB().Timeleft(DateVar)
    End Function

    ''' <summary>
    ''' Each row must contain a "chkID" check box and an "ID" label, otherwise FindControl returns
    ''' Nothing and the access throws. Every checked row's ID is passed to DeleteWatchList, and the
    ''' Boolean result is not acted on.
    ''' </summary>
    Sub ClassAdDelete_Click(sender As Object, e As EventArgs) Handles ClassAdDelete.Click
        For I As Integer = 0 To DGWatching.Items.Count - 1
            Dim chkID As System.Web.UI.WebControls.CheckBox
            chkID = DGWatching.Items(I).FindControl("chkID")
            If chkID.Checked = True Then
                Dim ID As Label = DGWatching.Items(I).FindControl("ID")
                Dim rv As Boolean = New AllBuying().DeleteWatchList(ID.Text)
            End If
        Next

        ' Reloading the raw URL keeps "p" in the address and runs the first-load path again, so
        ' the watch list is rebuilt without the deleted entries.
        Response.Redirect(Request.RawUrl)


    End Sub

    ''' <summary>
    ''' Copies the select-all box's state to every row's "chkID" box, covering only the rows
    ''' currently in the watch grid.
    ''' </summary>
    Private Sub chkBoxAll2_CheckedChanged(sender As Object, e As EventArgs) Handles chkBoxAll2.CheckedChanged
        Dim chkID As System.Web.UI.WebControls.CheckBox

        For i As Integer = 0 To DGWatching.Items.Count - 1
            chkID = DGWatching.Items(i).FindControl("chkID")
            chkID.Checked = chkBoxAll2.Checked
        Next
    End Sub


    Public Sub Sort_Grid(sender As Object, e As DataGridSortCommandEventArgs)
        Dim dg As DataGrid
        Dim col As Integer

        Dim trimmedSortExp As String = Trim(e.SortExpression.ToString())
        Dim newSort As String
        Dim newExp As String = ""
        newSort = ""


        ' Example: "@Price" gives newSort "Price desc" and newExp "Price"; "Price" gives newSort
        ' "Price" and newExp "@Price".
        If Left(trimmedSortExp, 1) = "@" Then
            ' remove "@" sign
            newSort = Mid(trimmedSortExp, 2) & " desc"
            newExp = Mid(trimmedSortExp, 2)
        Else
            newSort = trimmedSortExp
            newExp = "@" & trimmedSortExp
        End If

        ' The grid is rebound before its columns change, and TabNo from "p" decides which query
        ' runs.
        PopulateList(newSort)

        dg = getdg()

        ' A column with an empty sort expression is re-sorted but its expression is not toggled.
        If trimmedSortExp <> "" Then
            For col = 0 To dg.Columns.Count - 1
                If dg.Columns(col).SortExpression = trimmedSortExp Then
                    dg.Columns(col).SortExpression = newExp
                End If
            Next
        End If


    End Sub
    ''' <summary>
    ''' Any TabNo other than 0 to 2 maps to the didn't-win grid.
    ''' </summary>
    Public Function getdg() As DataGrid
        Select Case TabNo
            Case 0
                Return DGWatching
            Case 1
                Return DGBidding
            Case 2
                Return DGItemsWon
            Case Else
                Return DGItemsDidnotWin
        End Select
    End Function


    ''' <summary>
    ''' Goes to the page's default view, and any exception is handed to the DNN module exception
    ''' handler.
    ''' </summary>
    Private Sub cmdReturn_Click(sender As Object, e As EventArgs) Handles cmdReturn.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub


End Class
