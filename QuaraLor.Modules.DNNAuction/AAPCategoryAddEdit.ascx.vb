#Region " Namespaces "

Imports System.Web.Mail
Imports System.Web.UI 
Imports System.Web.UI.WebControls 
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Modules 
Imports DotNetNuke.Entities.Modules.Actions 
Imports DotNetNuke.Services.Mail
#End Region
Public Class AAPCategoryAddEdit
    Inherits PortalModuleBase
    Implements IActionable

#Region " Private Members "

    Private itemId As Integer
    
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

#Region " Optional Interfaces "
    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements IActionable.ModuleActions
        Get
            ' No extra actions are added to the module menu.
            Dim Actions As New ModuleActionCollection
            Return Actions
        End Get
    End Property
#End Region

    Public Sub Index_Changed(ByVal sender As Object, ByVal e As EventArgs) 
        
        Dim Categories as New AAPCategoriesDB()
        ' The chosen item becomes the new parent, and the list is rebound around it so the user
        ' can move through the tree.
        CategoryParent.Text		= SubCategory.SelectedItem.Value
        Dim CategoryList As DataSet= Categories.GetParentCategory(CategoryParent.Text)
        SubCategory.DataSource = CategoryList.Tables(0).DefaultView
        SubCategory.DataBind()
        ' The choice posted from the old list is not carried onto the rebound one.
        SubCategory.ClearSelection()
        ' Assumes the rebound rows include the chosen value; FindByValue returns Nothing when the
        ' value is absent.
        SubCategory.Items.FindByValue(CategoryParent.Text).Selected = True

    End Sub

#Region " Public Methods "
    Public Sub Page_Load(ByVal Src As Object, ByVal E As EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        ' Do not repopulate the form if this is a postback from itself
        If Not Page.IsPostBack Then
            ' Only the first request fills the form, so a postback keeps typed values and the
            ' drop-down choice.
            PopulateList()
        End If
    End Sub

    Public Sub PopulateList()

        ' Obtain settings of category
        Dim rb As New AAPCategoriesDB 
        ' "0" means no category is being edited, so the form adds one.
        Dim catid As String = "0"
        If Not Request.QueryString("CategoryID") Is Nothing Then
            catid = Request.QueryString("CategoryID")
        End If

        ' Obtain link back to parent category
        Dim parent As String = NavigateURL()
        Navigation.Text = New AAPCategoriesDB().GetCategoryName(catid, parent, false, Localization.GetString("Main",LocalResourceFile))

        CategoryParent.Text = "0"
        If catid <> "0" Then
            With rb.GetCategoryDetails(catid)
                CategoryName.Text = .CategoryName
                CategoryDescription.Text = .CategoryDescription
                CategoryParent.Text = .CategoryParent
            End With

        Else
            If Not Request.QueryString("CategoryParent") Is Nothing Then
                ' Encoded because the value is shown in a label.
                CategoryParent.Text = Server.HtmlEncode(Request.QueryString("CategoryParent"))
            End If
            ' An empty CategoryParent parameter falls back to the top level.
            If CategoryParent.Text = "" Then
                CategoryParent.Text = "0"
            End If
        End If
        
        Dim parentcat As String = CategoryParent.Text
        If parentcat = "" Then
            parentcat = "0"
        End If
        ' Populate dropdown for parent categories
        SubCategory.DataSource 		= rb.GetParentCategory(parentcat).Tables(0).DefaultView
        SubCategory.DataBind()
        SubCategory.Items.FindByValue(CategoryParent.Text).Selected = True
        
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        Try
        

            ' Server-side check of the validators, including the required name.
            If Page.IsValid Then

                Dim rb As New AAPCategoriesDB 
                Dim catid As String = Request.QueryString("CategoryID")

                Dim parentlink As String = NavigateURL()
                ' A missing CategoryID gives Nothing, which VB compares equal to "", so a request
                ' without the parameter adds a new category.
                If catid <> "" Then
                    rb.SaveCategory(catid, CategoryName.Text, CategoryParent.Text, CategoryDescription.Text, "")
                    Message.Text = "Category updated. "
                Else
                    rb.AddCategory(CategoryName.Text, CategoryParent.Text, CategoryDescription.Text, "")
                    ' The name is encoded because it is written into the message label.
                    Message.Text = "Category '" + Server.HtmlEncode(Trim(CategoryName.Text)) + "' added. "
                    ' Clears the fields so another category can be added under the same parent.
                    CategoryName.Text = ""
                    CategoryDescription.Text = ""
                End If

                Dim parentcat As String = CategoryParent.Text
                If parentcat = "" Then
                    parentcat = "0"
                End If
                ' The breadcrumb is rebuilt from the parent, which may have changed through the
                ' drop-down.
                Navigation.Text = New AAPCategoriesDB().GetCategoryName(parentcat, parentlink, False, Localization.GetString("Main", LocalResourceFile))
                SubCategory.DataSource = rb.GetParentCategory(CategoryParent.Text).Tables(0).DefaultView
                SubCategory.DataBind()
                ' The choice posted from the old list is not carried onto the rebound one.
                SubCategory.ClearSelection()
                SubCategory.Items.FindByValue(CategoryParent.Text).Selected = True

            End If
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
    
    ' Returns to home page without saving
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            Response.Redirect(NavigateURL(), True)
        Catch ex As Exception
            ProcessModuleLoadException(Me, ex)
        End Try
    End Sub
#End Region
End Class
