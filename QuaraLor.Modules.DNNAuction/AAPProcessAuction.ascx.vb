' Lists auctions that have ended in a grid and lets an administrator tick rows, then either end
' the bidding on them through ProcessAuction or delete them through ItemsDB. Each action reloads
' the list afterwards through PopulateList. The grid is bound only on the first request, so the
' ticked checkboxes are still there when a button handler runs on postback. Sorting alternates
' between ascending and descending by adding or removing an "@" prefix on the clicked column's
' sort expression. ModuleActions adds menu links to the categories and billing controls.
Imports System.Web.UI.WebControls
Imports System.Data

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Security

Public Class AAPProcessAuction
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    Protected WithEvents Message As System.Web.UI.WebControls.Label
    Protected WithEvents DGWatching As System.Web.UI.WebControls.DataGrid
    Protected WithEvents chkBoxAll2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents cmdProcessAuction As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents panelControl As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Set from the ItemID request parameter in Page_Load; Int32.Parse throws if that parameter is
    ''' present but not numeric.
    ''' </summary>
    Dim ItemID As Integer = 0

#Region " Public Methods "

    Public Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load

        If Not Request.Params("ItemID") Is Nothing Then
            ItemID = Int32.Parse(Request.Params("ItemID"))
        End If
        ' Binding only on the first request matters: rebinding on every postback would rebuild the
        ' rows and clear the user's checkbox choices before the click handlers read them.
        If Page.IsPostBack = False Then
            PopulateList()
            If Not Request.UrlReferrer Is Nothing Then
                ' Kept in ViewState so the value survives postbacks; it is stored as an empty
                ' string when the browser sent no referrer.
                ViewState("UrlReferrer") = Request.UrlReferrer.ToString
            Else
                ViewState("UrlReferrer") = ""
            End If
        End If


    End Sub

    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            Actions.Add(GetNextActionID, Localization.GetString("Categories", LocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPCategories"), False, SecurityAccessLevel.View, True, False)
            Actions.Add(GetNextActionID, Localization.GetString("Generate Billing", LocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPBilling"), False, SecurityAccessLevel.View, True, False)
            Return Actions
        End Get
    End Property
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' SortO is passed unchanged to GetAuctionsThatEnded, for example "Title desc" from Sort_Grid,
    ''' or empty for the default order.
    ''' </summary>
    Public Sub PopulateList(Optional ByVal SortO As String = "")
        Dim items As New ProcessAuction
        Dim item As DataSet = items.GetAuctionsThatEnded(SortO)
        ' Only the first table's row count is checked; when it is zero, the grid and its command
        ' panel are hidden instead of binding an empty grid.
        If item.Tables(0).DefaultView.Count > 0 Then
            DGWatching.DataSource = item
            DGWatching.DataBind()
        Else
            panelControl.Visible = False
            DGWatching.Visible = False
            Message.Text = "No items to process."
        End If
    End Sub

    ''' <summary>
    ''' Hands the formatting to ItemsDB.Timeleft so the remaining-time text is built in one place.
    ''' </summary>
    Public Function Timeleft(ByVal DateVar As DateTime) As String
        Dim items As New ItemsDB
        Return items.Timeleft(DateVar)
    End Function
    Public Sub cmdProcessAuction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdProcessAuction.Click

        Dim i As Integer
        For i = 0 To DGWatching.Items.Count - 1
            Dim chkBoxField As System.Web.UI.WebControls.CheckBox = CType(DGWatching.Items(i).FindControl("chkID"), System.Web.UI.WebControls.CheckBox)

            If chkBoxField.Checked Then
                Dim Label As System.Web.UI.WebControls.Label = CType(DGWatching.Items(i).FindControl("ID"), System.Web.UI.WebControls.Label)
                ' Replace swaps every case-sensitive occurrence of "Edit" in the generated edit
                ' URL for "AAPItemInfo", so the link points at the item info control for this ID;
                ' any other "Edit" text in the URL would also change.
                Dim NavigateURL As String = Replace(Me.EditUrl("ItemID", Label.Text), "Edit", "AAPItemInfo")
                Dim item As New ProcessAuction
                ' CInt throws if the ID label holds non-numeric text, which stops the loop partway
                ' through the selected rows.
                item.endbidding(CInt(Label.Text), NavigateURL)

            End If
        Next i

        ' Reloads the list so the grid shows the data as it is after processing.
        PopulateList()


    End Sub

    ''' <summary>
    ''' Copies the header checkbox state to every row checkbox, so ticking it selects all rows and
    ''' unticking it clears them.
    ''' </summary>
    Private Sub chkBoxAll2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkBoxAll2.CheckedChanged
        Dim i As Integer
        For i = 0 To DGWatching.Items.Count - 1
            Dim chkBoxField As System.Web.UI.WebControls.CheckBox = CType(DGWatching.Items(i).FindControl("chkID"), System.Web.UI.WebControls.CheckBox)
            chkBoxField.Checked = chkBoxAll2.Checked
        Next i
    End Sub

    Sub Sort_Grid(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        Dim Col As Integer
        Dim s, sS, sL As String
        s = Trim(e.SortExpression.ToString)
        sS = ""
        sL = ""
        If Left(s, 1) = "@" Then
            sS = Mid(s, 2) & " desc"
            sL = Mid(s, 2)
        Else
            sS = s
            sL = "@" & s
        End If
        PopulateList(sS)
        With DGWatching
            ' An empty sort expression still reloads the list, but it leaves the columns
            ' unchanged.
            If s <> "" Then
                For Col = 0 To .Columns.Count - 1
                    If .Columns(Col).SortExpression = s Then
                        .Columns(Col).SortExpression = sL
                    End If
                Next
            End If
        End With
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Dim i As Integer
        For i = 0 To DGWatching.Items.Count - 1
            Dim chkBoxField As System.Web.UI.WebControls.CheckBox = CType(DGWatching.Items(i).FindControl("chkID"), System.Web.UI.WebControls.CheckBox)

            If chkBoxField.Checked Then
                Dim InfoCheck As System.Web.UI.WebControls.Label = CType(DGWatching.Items(i).FindControl("ID"), System.Web.UI.WebControls.Label)
                Dim item As New ItemsDB
                ' The ID goes to Delete as the label's raw text, not as a parsed integer.
                item.Delete(InfoCheck.Text)

            End If
        Next i

        PopulateList()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            ' NavigateURL() with no arguments returns to the page's default view of this module.
            Response.Redirect(NavigateURL(), True)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

#End Region

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
