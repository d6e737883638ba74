Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Security
Imports System

Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls

Partial Public Class AAPBilling
        Inherits Entities.Modules.PortalModuleBase
        Implements Entities.Modules.IActionable

        Dim ItemID As String = ""
        Dim cUserID As String = ""

    Public Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        ' Bind only on first load; sorting rebinds on postback.
        If Not Page.IsPostBack Then
          PopulateList()
            If Request.UrlReferrer IsNot Nothing Then
                ViewState("UrlReferrer") = Request.UrlReferrer.ToString()
            Else
                ' Stores an empty string when there is no referrer, so this entry always holds a
                ' string.
                ViewState("UrlReferrer") = ""
            End If
        End If
    End Sub
    Public Sub PopulateList(Optional ByVal SortO As String = "")
        Dim dr As SqlClient.SqlDataReader
        dr = New Billing().getusers(SortO)
        ' A data reader can be read only once, so binding must finish before it is closed.
        Try
            DGWatching.DataSource = dr
            DGWatching.DataBind()
        Finally
            dr.Close()
        End Try
    End Sub
    Public Sub Sort_Grid(sender As Object, e As DataGridSortCommandEventArgs)
        Dim sortexpression As String
        Dim temp As String
        Dim newSortExpr As String = ""
        Dim iCtr As Integer

        temp = Trim(e.SortExpression.ToString())

        ' A leading "@" marks the column as last sorted ascending, so this click sorts it
        ' descending. For example, "Price" sorts by Price and is stored as "@Price"; the next
        ' click sends "@Price", sorts by "Price desc" and restores "Price".
        If Microsoft.VisualBasic.Left(temp, 1) = "@" Then     'if the column clicked is already the sorted column then reverse the order
            sortexpression = Mid(temp, 2) & " desc"
            newSortExpr = Mid(temp, 2)
        Else
            sortexpression = temp
            newSortExpr = "@" & temp    'insert the @ into the sort expression to indicate that the column has been already sorted
        End If

     PopulateList(sortexpression)

        With DGWatching
            ' Skipped when empty, which would otherwise match and mark columns that have no sort
            ' expression.
            If temp <> "" Then
                For iCtr = 0 To .Columns.Count - 1
                    ' Only the clicked column's expression is rewritten, so every other column
                    ' starts ascending on its first click. The grid keeps its columns in view
                    ' state, so the next click reports the rewritten expression.
                    If .Columns(iCtr).SortExpression = temp Then .Columns(iCtr).SortExpression = newSortExpr
                Next
            End If
        End With
    End Sub
    Private Sub cmdSend_Click(sender As Object, e As EventArgs) Handles cmdSend.Click
        Dim I, A As String
        I = New Billing().SendPaymentNotice
        Message.Text = Localization.GetString("Payment Notices sent", Me.LocalResourceFile)

    End Sub

    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection _
            Implements Entities.Modules.IActionable.ModuleActions
        Get
            Dim Actions As New Entities.Modules.Actions.ModuleActionCollection
            Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Categories", Me.LocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPCategories"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
            Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Process Auctions that Ended", Me.LocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPProcessAuctions"), False, DotNetNuke.Security.SecurityAccessLevel.View, True, False)
            Return Actions
        End Get
    End Property

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
        'This call is required by the Web Form Designer.
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


End Class
