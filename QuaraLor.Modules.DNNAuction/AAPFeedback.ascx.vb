' Shows a feedback profile for one user and lets the signed-in user rate the other users they have
' dealt with, as a module control of the hosting portal. Page_Load picks the profiled user from
' the query string, or else the signed-in user. On first load, PopulateList fills the summary
' labels and the DGRatings grid. LeaveFeedback switches to a second panel, where Dataload binds
' DGLeaveFeedback and the DataEdit/DataCancel/DataUpdate handlers edit and save one row at a time.
' All grid handlers reach the active grid through getdg, which chooses by whether pnlPostFeedback
' is visible, so the panel state that Dataload sets decides which grid they change.
Imports System.Web.UI.WebControls
Imports QuaraLor.Modules.DNNAuction.FeedbackInfo


Partial Public Class AAPFeedBack
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
    Implements DotNetNuke.Entities.Modules.IActionable
    ''' <summary>
    ''' Resource file shared across the module's controls, used for the action menu captions.
    ''' </summary>
    Dim CommonLocalResourceFile As String = New ConnectDB().GetSharedResources()
    Dim ItemId As Integer

    ''' <summary>
    ''' Id of the signed-in user; Dataload lists the feedback this user can still leave.
    ''' </summary>
    Dim LoginUserID As Integer
    ''' <summary>
    ''' Id of the user whose profile is shown; zero until Page_Load resolves it, and PopulateList
    ''' does nothing while it stays zero.
    ''' </summary>
    Dim cUserID As Integer = 0

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Builds the module action menu for signed-in users only (UserId &gt; 0), so anonymous
    ''' visitors get an empty collection. Superusers always fall into the last branch, even when
    ''' they hold one of the two named roles.
    ''' </summary>
    Public ReadOnly Property ModuleActions() As DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Implements DotNetNuke.Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New DotNetNuke.Entities.Modules.Actions.ModuleActionCollection
            If Me.UserId > 0 Then
                If UserInfo.IsInRole("Auction Buyer Only") And Not UserInfo.IsSuperUser Then
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("My Feedback", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPFeedback"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    ' The buying page gets a path segment by rewriting its URL, turning
                    ' "Default.aspx" into "p/3/Default.aspx". The four buying entries use p values
                    ' 3 down to 0.
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Items I Didn't Win", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/3/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Items Won", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/2/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Bidding", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/1/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Watching", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/0/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Ledger", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPLedger"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                ElseIf UserInfo.IsInRole("Auction Seller Only") And Not UserInfo.IsSuperUser Then
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("My Feedback", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPFeedback"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    ' Seller entries use the same rewrite on the selling page, with p values 2, 1
                    ' and 0.
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Unsold", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/2/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Sold", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/1/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Selling", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/0/Default.aspx"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Sell an Item", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPItemAddEdit"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                Else
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("My Feedback", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPFeedback"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("All Selling", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPAllSelling"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("All Buying", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPAllBuying"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Sell an Item", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPItemAddEdit"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                    Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Ledger", CommonLocalResourceFile), DotNetNuke.Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPLedger"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                End If
            End If
            Return Actions
        End Get
    End Property
    ''' <summary>
    ''' Puts the clicked row into edit mode; the key is read only for the trace. Dataload must
    ''' rebind afterwards so the grid renders the row with its edit template.
    ''' </summary>
    Sub DataEdit(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs)
        Dim dg As DataGrid = getdg()

        Trace.Warn("e.item.itemindex = ", E.Item.ItemIndex)
        dg.EditItemIndex = E.Item.ItemIndex
        Dim id As String = dg.DataKeys(E.Item.ItemIndex).ToString()
        Trace.Warn("page.aspx", "To Be Edited" & id)
        ' Edit mode changes which columns are visible; it must run before Dataload so the rebind
        ' uses the new layout.
        SetEditMode("on")
        Dataload()
    End Sub

    ''' <summary>
    ''' Leaves edit mode by setting the index to -1, then restores the normal columns and rebinds.
    ''' </summary>
    Sub DataCancel(ByVal Sender As Object, ByVal E As DataGridCommandEventArgs)
        Dim dg As DataGrid = getdg()

        dg.EditItemIndex = -1
        Trace.Warn("page.aspx", "edit was cancelled")

        SetEditMode("off")
        Dataload()
    End Sub
    ''' <summary>
    ''' Saves the rating chosen in the edited row and returns the grid to view mode. The grid's data
    ''' key for the row becomes the id passed to UserFeedback.Update.
    ''' </summary>
    Sub DataUpdate(ByVal source As Object, ByVal e As DataGridCommandEventArgs)
        Dim dg As DataGrid = getdg()

        Dim MaxCols As Integer = e.Item.Cells.Count
        Dim i As Integer = e.Item.DataSetIndex
        Dim CategoryID As String = dg.DataKeys(e.Item.ItemIndex).ToString()
        Dim Positive As Boolean = CType(e.Item.FindControl("Positive"), RadioButton).Checked
        Dim Neutral As Boolean = CType(e.Item.FindControl("Neutral"), RadioButton).Checked
        Dim Negative As Boolean = CType(e.Item.FindControl("Negative"), RadioButton).Checked
        Dim Comment As String = CType(e.Item.FindControl("Comments"), TextBox).Text

        Dim Feedback As Integer = 0
        Dim UserFeedback As New UserFeedback
        ' The radio buttons map to a score: Positive gives 1, Neutral gives 0, and anything else
        ' gives -1, including the case where none is checked.
        If Positive = True Then
            Feedback = 1
        ElseIf Neutral = True Then
            Feedback = 0
        Else
            Feedback = -1
        End If
        UserFeedback.Update(CInt(CategoryID), Feedback, Comment)

        dg.EditItemIndex = -1

        SetEditMode("off")
        Dataload()
    End Sub

    ''' <summary>
    ''' "on" hides column 0 and every column from index 3 onward, and shows column 2. Any other
    ''' value reverses this. Column 1 is left as it is in both modes.
    ''' </summary>
    Sub SetEditMode(ByVal state As String)
        Dim dg As DataGrid = getdg()

        Select Case state
            Case "on"
                dg.Columns(0).Visible = False
                dg.Columns(2).Visible = True
            Case Else
                dg.Columns(0).Visible = True
                dg.Columns(2).Visible = False
        End Select
        Dim i As Integer

        For i = 3 To dg.Columns.Count - 1
            dg.Columns(i).Visible = (state <> "on")
        Next i
    End Sub


    ''' <summary>
    ''' Resolves the ids on every request but fills the profile only on the first load. The bound
    ''' grid and labels carry over through view state.
    ''' </summary>
    Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        ' Load the Menu
        Dim MenuClass As New MenuClass
        ' The menu's items are kept in view state across postbacks.
        If Not Page.IsPostBack Then MenuClass.ShowMenu(Menu, EditUrl())

        If Not Request.Params("ItemID") Is Nothing Then ItemId = CInt(Request.Params("ItemID"))
        LoginUserID = Me.UserId
        If Not Request.Params("UserID") Is Nothing Then cUserID = CInt(Request.Params("UserID"))
        ' With no UserID in the query string, the profile shown is the signed-in user's own.
        If cUserID = 0 Then cUserID = UserId

        If Not Page.IsPostBack Then
            PopulateList()
        End If
        ' UserId -1 marks an anonymous visitor, so the button appears only to a signed-in user.
        LeaveFeedback.Visible = Not (UserId = -1) And UserId = LoginUserID
    End Sub

    ''' <summary>
    ''' Passes the clicked menu item's value to MenuClass, which performs the redirect.
    ''' </summary>
    Protected Sub Menu2_MenuItemClick(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MenuEventArgs) Handles Menu.MenuItemClick

        Dim MenuClass As New MenuClass
        MenuClass.MenuRedirect(e.Item.Value)
    End Sub


    ''' <summary>
    ''' Fills the profile labels from one summary row, then binds the individual ratings. Sort is
    ''' handed to GetUserFeedbacks unchanged. If the summary query returns no row, nothing is filled
    ''' and the grid keeps its previous contents.
    ''' </summary>
    Sub PopulateList(Optional ByVal Sort As String = "")
        If cUserID = 0 Then Return
        Dim Reader As System.Data.SqlClient.SqlDataReader

        Dim UserFeedback As New UserFeedback
        Reader = UserFeedback.GetUserFeedback(CStr(cUserID))
        If Reader.Read Then
            ' The rating is total positives minus total negatives: 12 positives and 3 negatives
            ' give 9. Neutrals do not count.
            Rating.Text = (CDbl(Reader("TotalPositives")) - CDbl(Reader("TotalNegatives"))).ToString
            UserName1.Text = Reader("UserName").ToString
            Dim myDate As Date = CDate(Reader("Created"))
            AccountCreated.Text = MonthName(Month(myDate), False) & " " & Year(myDate)
            Positives.Text = Reader("TotalPositives").ToString
            UniquePositives.Text = Reader("UniquePositives").ToString
            Negatives.Text = Reader("TotalNegatives").ToString
            UniqueNegatives.Text = Reader("UniqueNegatives").ToString
            Neutrals.Text = Reader("TotalNeutrals").ToString
            ' Windows start 7, 30 and 180 days back from the current server time. Each window
            ' counts ratings posted on or after its start date.
            Dim dStart7 As Date = DateAdd(DateInterval.Day, -7, Now())
            Dim dStart30 As Date = DateAdd(DateInterval.Day, -30, Now())
            Dim dStart180 As Date = DateAdd(DateInterval.Day, -180, Now())

            Past7Positive.Text = GetPNN(dStart7, 1)
            PastMonthPositive.Text = GetPNN(dStart30, 1)
            Past6MonthsPositive.Text = GetPNN(dStart180, 1)

            Past7Negative.Text = GetPNN(dStart7, -1)
            PastMonthNegative.Text = GetPNN(dStart30, -1)
            Past6MonthsNegative.Text = GetPNN(dStart180, -1)

            Past7Neutral.Text = GetPNN(dStart7, 0)
            PastMonthNeutral.Text = GetPNN(dStart30, 0)
            Past6MonthsNeutral.Text = GetPNN(dStart180, 0)

            ' Totals are summed from the label texts that GetPNN just set. For example, 2 neutral,
            ' 1 negative and 5 positive give 8.
            TPast7.Text = (Val(Past7Neutral.Text) + Val(Past7Negative.Text) + Val(Past7Positive.Text)).ToString
            TPastMonth.Text = (Val(PastMonthNeutral.Text) + Val(PastMonthNegative.Text) + Val(PastMonthPositive.Text)).ToString
            TPast6Months.Text = (Val(Past6MonthsNeutral.Text) + Val(Past6MonthsNegative.Text) + Val(Past6MonthsPositive.Text)).ToString

            Dim RatingsReader As System.Data.SqlClient.SqlDataReader
            RatingsReader = New UserFeedback().GetUserFeedbacks(cUserID.ToString, Sort)

            ' The grid is bound only when rows exist. With none, it keeps whatever it showed
            ' before.
            If RatingsReader.HasRows Then
                DGRatings.DataSource = RatingsReader
                DGRatings.DataBind()
            End If
            RatingsReader.Close()
        End If
        Reader.Close()

    End Sub


    ''' <summary>
    ''' Counts ratings of the profiled user with the given score (1, 0 or -1) posted on or after
    ''' dEnd, which serves as the window's start. Returns "0" when the query yields no row.
    ''' </summary>
    Function GetPNN(ByVal dEnd As Date, ByVal Score As Integer) As String
        ' The date is formatted by ConnectDB.ymd and quoted so it can be embedded as a literal in
        ' the query text.
        Dim strD As String = "'" & New ConnectDB().ymd(dEnd) & "'"
        Dim SQL As String = "select count(ItemID) from AAPRatings where RatedUserID=" & cUserID & " and Posted>=" & strD & " and Score=" & Score
        Dim dr As System.Data.SqlClient.SqlDataReader = New ConnectDB().SQLDataReader1(SQL)

        If dr.Read Then
            GetPNN = dr(0).ToString
        Else
            GetPNN = "0"

        End If

        dr.Close()
    End Function
    ''' <summary>
    ''' Switches the view to the leave-feedback panel.
    ''' </summary>
    Private Sub LeaveFeedback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeaveFeedback.Click
        Dataload()
    End Sub
    Public Sub Sort_Grid(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        Dim S As String = Trim(e.SortExpression.ToString)
        Dim sSort As String, I As Integer
        Dim DataGrid1 As DataGrid, NewSort As String = ""
        sSort = ""

        If Left(S, 1) = "@" Then
            sSort = Mid(S, 2) & " desc"
            NewSort = Mid(S, 2)
        Else
            sSort = S
            NewSort = "@" & S
        End If

        ' The list is repopulated with the new sort before the headers are updated, so the next
        ' click on a header sees the flipped expression.
        PopulateList(sSort)
        'Code to Update the Image in the Heading
        DataGrid1 = getdg()
        If S <> "" Then
            For I = 0 To DataGrid1.Columns.Count - 1
                If DataGrid1.Columns(I).SortExpression = S Then DataGrid1.Columns(I).SortExpression = NewSort
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns DGLeaveFeedback while pnlPostFeedback is shown and DGRatings otherwise. The edit and
    ''' sort handlers depend on this panel state being current.
    ''' </summary>
    Public Function getdg() As DataGrid
        If pnlPostFeedback.Visible = True Then
            getdg = DGLeaveFeedback
        Else
            getdg = DGRatings
        End If
    End Function
    ''' <summary>
    ''' Shows the leave-feedback panel and binds the feedback the signed-in user has yet to leave.
    ''' If there is none, it switches back to the content panel and shows a localized message, so
    ''' getdg then returns DGRatings. Sort is accepted but not used.
    ''' </summary>
    Sub Dataload(Optional ByVal Sort As String = "")
        pnlPostFeedback.Visible = True
        pnlContent.Visible = False
        Dim Reader As System.Data.SqlClient.SqlDataReader

        Dim UserFeedback As New UserFeedback
        Reader = UserFeedback.GetRateOthers(Str(LoginUserID))
        If Reader.HasRows Then
            DGLeaveFeedback.DataSource = Reader
            DGLeaveFeedback.DataBind()

        Else
            pnlContent.Visible = True
            pnlPostFeedback.Visible = False
            Message.Text = DotNetNuke.Services.Localization.Localization.GetString("No Feeback to Leave", LocalResourceFile)
        End If
        Reader.Close()

    End Sub
    ''' <summary>
    ''' Turns a score into localized text: 1 gives Praise, -1 gives Negative, and any other value, 0
    ''' included, gives Neutral.
    ''' </summary>
    Function GetRating(ByVal Rating As Integer) As String
        Select Case Rating
            Case 1
                GetRating = DotNetNuke.Services.Localization.Localization.GetString("Praise", LocalResourceFile)
            Case -1
                GetRating = DotNetNuke.Services.Localization.Localization.GetString("Negative", LocalResourceFile)
            Case Else
                GetRating = DotNetNuke.Services.Localization.Localization.GetString("Neutral", LocalResourceFile)
        End Select
    End Function


End Class
