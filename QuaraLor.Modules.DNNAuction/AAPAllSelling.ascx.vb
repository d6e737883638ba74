' Shows auction items in one of three lists (selling, sold or unsold), chosen by the "p" request
' value held in TabNo. Page_Load reads that value, rebuilds the navigation menu for signed-in
' users and, on first load only, shows the matching panel and title and calls PopulateList to bind
' its grid. Sorting, the select-all box and deletion run on postbacks and rebind through
' PopulateList, while getdg maps TabNo to the grid whose column headers Sort_Grid updates.
' ModuleActions and the menu offer the same links, built the same way.
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports System.Web.UI.WebControls


Partial Public Class AAPAllSelling
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    ''' <summary>
    ''' Shared resource file used for the menu and action labels, while panel titles and messages
    ''' come from the control's own LocalResourceFile.
    ''' </summary>
    Private CommonLocalResourceFile As String = New ConnectDB().GetSharedResources()

    Dim itemId As Integer
    ''' <summary>
    ''' Selects the list: 0 selling, 1 sold, 2 unsold. It is set from "p" on every request.
    ''' </summary>
    Dim TabNo As Integer = 0

#Region " Event Handlers "

    ''' <summary>
    ''' Anonymous users (UserId not above zero) get an empty action collection.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            If UserId > 0 Then
                Actions.Add(GetNextActionID, Localization.GetString("My Feedback", CommonLocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPFeedback"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                ' The empty Then branch keeps the All Buying link from non-superusers in the
                ' "Auction Seller Only" role.
                If (UserInfo.IsInRole("Auction Seller Only") And Not UserInfo.IsSuperUser) Then
                Else
                    Actions.Add(GetNextActionID, Localization.GetString("All Buying", CommonLocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPAllBuying"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                End If

                ' Inserting "p/2/" before Default.aspx puts a p segment into the friendly URL, so
                ' the page opens with p set to 2 and shows the unsold list; 1 and 0 below work the
                ' same way.
                Actions.Add(GetNextActionID, Localization.GetString("Unsold", CommonLocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/2/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)

                Actions.Add(GetNextActionID, Localization.GetString("Sold", CommonLocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/1/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Selling", CommonLocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/0/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Sell an Item", CommonLocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPItemAddEdit"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
            End If
            Return Actions
        End Get
    End Property

    Public Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        If Not Request.Params("ItemID") Is Nothing Then
            ' A non-numeric ItemID makes Int32.Parse throw.
            itemId = Int32.Parse(Request.Params("ItemID"))
        End If
        If UserId > 0 Then
            ' The items a postback restores from view state are built anew.
            Menu.Items(0).ChildItems.Clear()
            AddMenu(Localization.GetString("My Feedback", CommonLocalResourceFile), EditUrl("AAPFeedback"))

            If (UserInfo.IsInRole("Auction Seller Only") And Not UserInfo.IsSuperUser) Then
            Else
                AddMenu(Localization.GetString("All Buying", CommonLocalResourceFile), EditUrl("AAPAllBuying"))
            End If

            AddMenu(Localization.GetString("Unsold", CommonLocalResourceFile), Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/2/Default.aspx"))
            AddMenu(Localization.GetString("Sold", CommonLocalResourceFile), Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/1/Default.aspx"))
            AddMenu(Localization.GetString("Selling", CommonLocalResourceFile), Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/0/Default.aspx"))
            AddMenu(Localization.GetString("Sell an Item", CommonLocalResourceFile), EditUrl("AAPItemAddEdit"))
        Else
            Menu.Visible = False
        End If
        ' A missing "p" compares equal to "" in VB, so TabNo stays 0 and the selling list shows. A
        ' non-numeric value makes CInt throw. A number outside 0 to 2 shows no panel and binds
        ' nothing.
        If Request.Params("p") <> "" Then
            TabNo = CInt(Request.Params("p"))
        End If
        ' Grids are bound only on first load; on postbacks they come back from view state unless a
        ' handler calls PopulateList again.
        If Not Page.IsPostBack Then

            Select Case TabNo
                Case 0

                    Panel0.Visible = True
                    Title.Text = Localization.GetString("Selling", LocalResourceFile)
                Case 1
                    Panel1.Visible = True
                    Title.Text = Localization.GetString("Sold", LocalResourceFile)
                Case 2
                    Panel2.Visible = True
                    Title.Text = Localization.GetString("Unsold", LocalResourceFile)
            End Select
            PopulateList()

            If Not Request.UrlReferrer Is Nothing Then
                ' Kept in view state so it lasts across postbacks; an empty string stands in when
                ' the browser sent no referrer.
                ViewState("UrlReferrer") = Request.UrlReferrer.ToString()
            Else
                ViewState("UrlReferrer") = ""
            End If
        Else
            ' Cleared before the click handlers run, so a delete message shows only for the
            ' postback that produced it.
            Message.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' SortO is passed unchanged to AllSelling, for example "Title desc"; the empty default asks
    ''' for its own order. A list with no rows hides its panel instead of binding, which also
    ''' happens after a deletion removes the last item.
    ''' </summary>
    Sub PopulateList(Optional ByVal SortO As String = "")
        Select Case TabNo
            Case 0
                Dim BL As New AllSelling
                Dim DS As DataSet = BL.GetSelling(SortO)

                If DS.Tables(0).DefaultView.Count > 0 Then

                    DGSelling.DataSource = DS
                    DGSelling.DataBind()
                Else
                    Panel0.Visible = False
                End If
            Case 1
                Dim BL2 As New AllSelling
                Dim DS2 As DataSet = BL2.GetSold(SortO)
                If DS2.Tables(0).DefaultView.Count > 0 Then

                    DGSold.DataSource = DS2
                    DGSold.DataBind()
                Else
                    Panel1.Visible = False
                End If
            Case 2
                Dim BL3 As New AllSelling
                Dim DS3 As DataSet = BL3.GetUnSold(SortO)

                If DS3.Tables(0).DefaultView.Count > 0 Then

                    DGUnSold.DataSource = DS3
                    DGUnSold.DataBind()
                Else
                    Panel2.Visible = False
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Passes the date to ItemsDB.Timeleft and returns its text unchanged.
    ''' </summary>
    Function Timeleft(ByVal DateVar As DateTime) As String
        Dim TL As String
        Dim BL As New ItemsDB
        TL = BL.Timeleft(DateVar)

        Return TL
    End Function
    ''' <summary>
    ''' Walks only DGSelling, whatever TabNo is, and deletes each checked row by the text of its ID
    ''' label. Any number of failed deletes leaves the single "Bidding Started" message, and the
    ''' grid is rebound afterwards so deleted rows disappear.
    ''' </summary>
    Sub ClassAdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClassAdDelete.Click
        Dim i As Integer
        Dim chkDel As CheckBox
        Dim IDLbl As Label
        For i = 0 To DGSelling.Items.Count - 1
            chkDel = CType(DGSelling.Items(i).FindControl("chkID"), CheckBox)
            If chkDel.Checked Then
                IDLbl = CType(DGSelling.Items(i).FindControl("ID"), Label)
                If New AllSelling().DeleteItem(IDLbl.Text) = False Then
                    Message.Text = Localization.GetString("Bidding Started", LocalResourceFile)
                End If
            End If
        Next
        PopulateList()
    End Sub

    ''' <summary>
    ''' Copies the header box's state to the check box in every row of DGSelling.
    ''' </summary>
    Private Sub chkBoxAll2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkBoxAll2.CheckedChanged
        Dim i As Integer
        Dim chkDel As CheckBox
        For i = 0 To DGSelling.Items.Count - 1
            chkDel = CType(DGSelling.Items(i).FindControl("chkID"), CheckBox)
            chkDel.Checked = chkBoxAll2.Checked
        Next
    End Sub

    Sub Sort_Grid(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        Dim currentExpr As String = Trim(e.SortExpression.ToString)

        Dim newExpr As String = ""
        Dim SortLink As String = ""


        If Left(currentExpr, 1) = "@" Then
            newExpr = Mid(currentExpr, 2) + " desc"
            SortLink = Mid(currentExpr, 2)
        Else
            newExpr = currentExpr
            SortLink = "@" + currentExpr
        End If

        ' The data is rebound before the column is changed, so the sort asked for applies now and
        ' the new expression takes effect on the next click.
        PopulateList(newExpr)

        Dim dgg As System.Web.UI.WebControls.DataGrid
        dgg = Me.getdg()
        ' A blank expression leaves every column unchanged.
        If currentExpr <> "" Then
            Dim i As Integer
            For i = 0 To dgg.Columns.Count - 1
                If dgg.Columns(i).SortExpression = currentExpr Then
                    dgg.Columns(i).SortExpression = SortLink
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Any TabNo other than 0 or 1 falls to DGUnSold.
    ''' </summary>
    Public Function getdg() As System.Web.UI.WebControls.DataGrid
        Select Case TabNo
            Case 0
                Return DGSelling
            Case 1
                Return DGSold
            Case Else
                Return DGUnSold
        End Select
    End Function

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each menu item's Value holds the URL to open. An empty Value sends the user to the current
    ''' page's default URL.
    ''' </summary>
    Protected Sub Menu2_MenuItemClick(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs) Handles Menu.MenuItemClick

        Dim Value As String = e.Item.Value
        If Value.Length = 0 Then
            Value = Common.Globals.NavigateURL()
        End If

        Response.Redirect(Value)
    End Sub

    ''' <summary>
    ''' Adds the link under the first top-level menu item, which must already exist. Two
    ''' non-breaking spaces indent the label.
    ''' </summary>
    Sub AddMenu(ByVal TextString As String, ByVal LinkURL As String)
        Dim Item As New System.Web.UI.WebControls.MenuItem
        Item.Value = LinkURL
        Item.Text = "&nbsp;&nbsp;" + TextString
        Menu.Items(0).ChildItems.Add(Item)
    End Sub

#End Region

End Class
