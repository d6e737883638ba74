Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities
Imports System.Web.UI.WebControls


''' <summary>
''' Shows the child categories of the category given by the CategoryID query string in a data grid,
''' under a breadcrumb label, and lets the user add a category below the current one or delete the
''' rows they tick. AAPCategoriesDB supplies the data, the breadcrumb, the deletes and the category
''' links. Page_Load binds only on the first request, and DeleteCategory_Click relies on the grid
''' rows surviving the postback so it can read each row's checkbox and ID label. The module menu
''' gets two actions that open the billing and ended-auction controls.
''' </summary>
Public Class AAPCategories
    Inherits Entities.Modules.PortalModuleBase
    Implements DotNetNuke.Entities.Modules.IActionable

#Region " Private Declarations "
    Dim itemId As Integer

#End Region
#Region " Optional Interfaces "
#Region " Module Action Handlers "


    Public ReadOnly Property ModuleActions() As Entities.Modules.Actions.ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions

        Get
            Dim Actions As New DotNetNuke.Entities.Modules.Actions.ModuleActionCollection

            ' Each action opens another control of this module through EditUrl with that control
            ' key, and its label comes from the local resource file.
            Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Generate Billing", LocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPBilling"), False, Security.SecurityAccessLevel.View, True, False)
            Actions.Add(GetNextActionID, DotNetNuke.Services.Localization.Localization.GetString("Process Auctions that Ended", LocalResourceFile), Entities.Modules.Actions.ModuleActionType.AddContent, "", "", EditUrl("AAPProcessAuctions"), False, Security.SecurityAccessLevel.View, True, False)
            Return Actions
        End Get
    End Property

#End Region
#End Region
#Region " Control declarations "

    Protected WithEvents Navigation As System.Web.UI.WebControls.Label
    Protected WithEvents Message As System.Web.UI.WebControls.Label
    Protected WithEvents DataGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents AddCategory As System.Web.UI.WebControls.Button
    Protected WithEvents DeleteCategory As System.Web.UI.WebControls.Button
    Protected WithEvents Recompute As System.Web.UI.WebControls.Button
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.Button


#End Region

#Region " Code "
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Initialize Variables
        Dim dsCategoryData As DataSet

        If Not IsPostBack Then

            ' An absent key gives Nothing, which equals "" in Visual Basic, so a missing or empty
            ' CategoryID both become "0" and the top level is listed.
            Dim CategoryID = Request.QueryString("CategoryID")
            If CategoryID = "" Then
                CategoryID = "0"
            End If


            Dim url As String = NavigateURL()


            'Bind Categories
            Dim myCategories As New AAPCategoriesDB
            ' The breadcrumb is built from the category id and the tab URL, with the localized
            ' "Main" text passed in.
            Navigation.Text = myCategories.GetCategoryName(CategoryID, url, False, Localization.GetString("Main", LocalResourceFile))
            dsCategoryData = myCategories.GetCategories(CategoryID)
            Localization.LocalizeDataGrid(DataGrid1, LocalResourceFile)
            ' An empty result hides the grid and shows the localized "No Categories" text instead
            ' of an empty table.
            If dsCategoryData.Tables(0).DefaultView.Count = 0 Then
                DataGrid1.Visible = False
                Message.Text = Localization.GetString("No Categories", LocalResourceFile)
            Else
                DataGrid1.DataSource = dsCategoryData.Tables(0).DefaultView
                DataGrid1.DataBind()
            End If

        End If

    End Sub

    Private Sub AddCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddCategory.Click
        ' The current CategoryID is passed under the key CategoryParent, so the new category goes
        ' under the one being viewed. With no CategoryID in the query string the value is empty,
        ' not "0".
        Response.Redirect(EditUrl("CategoryParent", Request.QueryString("CategoryID")))
    End Sub

    Private Sub DeleteCategory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteCategory.Click
        Dim objDataAccess As New AAPCategoriesDB

        Dim i As Integer
        ' Rows are matched by the template control IDs chkDelete and CategoryID. If either is
        ' renamed, FindControl returns Nothing and the loop fails.
        For i = 0 To DataGrid1.Items.Count - 1
            Dim chkDelete As CheckBox = CType(DataGrid1.Items(i).FindControl("chkDelete"), CheckBox)
            If chkDelete.Checked = True Then
                'get category id
                Dim CategoryID As Label = CType(DataGrid1.Items(i).FindControl("CategoryID"), Label)
                'delete category
                objDataAccess.DeleteCategory(CategoryID.Text)
            End If
        Next
        'redirect to parent page
        Response.Redirect(NavigateURL())
    End Sub
    ''' <summary>
    ''' A new AAPCategoriesDB is created on each call, and the link building is left to its
    ''' NavigateCategoryURL.
    ''' </summary>
    Public Function NavigateURLCategory(ByVal CategoryID As String) As String
        Dim myFunctions As New AAPCategoriesDB
        Return myFunctions.NavigateCategoryURL(CategoryID)

    End Function

#End Region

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

End Class
