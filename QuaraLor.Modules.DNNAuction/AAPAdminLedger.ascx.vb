Imports DotNetNuke
Imports DotNetNuke.Services.Localization
Imports System.Web.UI.WebControls

Public Class AAPAdminLedger
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable

    Protected WithEvents Message As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DGLedger As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents btnAdd As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pnlList As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtReference As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pnlEntry As Global.System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Running total that getbalance adds to. It starts at zero for each new page instance, so the
    ''' total builds up only over the calls made while that instance serves one request.
    ''' </summary>
    Dim Balance As Double = 0
    Private designerPlaceholderDeclaration As System.Object

    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            ' The three menu actions are offered only when UserId is above zero. Otherwise the
            ' collection is returned empty.
            If Me.UserId > 0 Then
                Actions.Add(GetNextActionID, Localization.GetString("Categories", LocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPCategories"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
                Actions.Add(GetNextActionID, Localization.GetString("Generate Billing", LocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPBilling"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)

                Actions.Add(GetNextActionID, Localization.GetString("Process Auctions that Ended", LocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPProcessAuctions"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
            End If
            Return Actions
        End Get
    End Property

    Public Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        ' The grid is bound only on the first load. On postbacks, the sort and update handlers
        ' rebind it themselves.
        If Page.IsPostBack = False Then
            PopulateList()
        End If
    End Sub
    Public Sub PopulateList(Optional ByVal SortO As String = "")
        ' The ledger to show is chosen by the UserID query value. If that value is absent or
        ' empty, the method returns before the grid is bound.
        Dim auctionid As String = Request.QueryString("UserID")
        If auctionid = "" Then Exit Sub

        Dim auctions As DataSet
        Dim AuctionController As New Billing
        ' SortO is passed through as the sort clause. An empty string is the default used on first
        ' load and after an update.
        auctions = AuctionController.getledger(auctionid, SortO)
        DGLedger.DataSource = auctions
        DGLedger.DataBind()
    End Sub

    Public Sub Sort_Grid(ByVal sender As Object, ByVal e As DataGridSortCommandEventArgs)
        Dim s As String = Trim(e.SortExpression.ToString)
        Dim SortO As Object
        Dim SortN As String = ""
        If Left(s, 1) = "@" Then
            SortO = Mid(s, 2) & " desc"
            SortN = Mid(s, 2)
        Else
            SortO = s
            SortN = "@" + s
        End If
        ' The grid is rebound with the new order before the column expressions are renamed. Each
        ' later header click is then read from the renamed expression.
        PopulateList(CStr(SortO))
        With DGLedger
            If s <> "" Then
                Dim i As Object
                For i = 0 To .Columns.Count - 1
                    If .Columns(CInt(i)).SortExpression = s Then
                        .Columns(CInt(i)).SortExpression = SortN
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds Debit and subtracts Credit from the shared Balance, then returns the new total, so
    ''' results depend on call order. For example, calls with (10, 3) and then (0, 5) return 7 and
    ''' then 2.
    ''' </summary>
    Public Function getbalance(ByVal Debit As Double, ByVal Credit As Double) As Object
        Balance = Balance + Debit - Credit
        Return Balance
    End Function

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Switches from the list panel to the entry panel. The fields are prefilled so an empty form
    ''' still parses on Update.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        pnlEntry.Visible = True
        pnlList.Visible = False
        txtAmount.Text = "0.00"
        ' In the site's own date format, which CDate reads back on Update.
        txtDate.Text = Now.ToShortDateString()
        txtReference.Text = ""
    End Sub
    Protected Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Try
            Dim userid As String = Request.QueryString("UserID")
            Dim AuctionController As New ProcessAuction
            ' CDbl and CDate throw on text they cannot read. In that case the panels are not
            ' swapped back and no ledger line is added.
            AuctionController.addledger(userid, CStr(0), txtReference.Text, 0, CDbl(txtAmount.Text), CDate(txtDate.Text))
            ' The list panel is shown again only after addledger returns. It is then rebound with
            ' the default order.
            pnlList.Visible = True
            pnlEntry.Visible = False
            PopulateList()
        Catch exc As Exception    ' An amount or a date that cannot be read
            DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException(Me, exc)
        End Try
    End Sub
End Class
