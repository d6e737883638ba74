Option Strict On
Option Explicit On


	
Partial Class AAPCategoryAddEdit
	
	'''<summary>
	'''Navigation control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Navigation As Global.System.Web.UI.WebControls.Label
	
	'''<summary>
	'''Message control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Message As Global.System.Web.UI.WebControls.Label
	
	'''<summary>
	'''plCategoryParent control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents plCategoryParent As Global.DotNetNuke.UI.UserControls.LabelControl
	
	'''<summary>
	'''CategoryParent control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents CategoryParent As Global.System.Web.UI.WebControls.Label
	
	'''<summary>
	'''SubCategory control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents SubCategory As Global.System.Web.UI.WebControls.DropDownList
	
	'''<summary>
	'''SubCategoryPanel control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents SubCategoryPanel As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''plCategoryName control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents plCategoryName As Global.DotNetNuke.UI.UserControls.LabelControl
	
	'''<summary>
	'''CategoryName control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents CategoryName As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''Requiredfieldvalidator2 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Requiredfieldvalidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
	
	'''<summary>
	'''plDescription control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents plDescription As Global.DotNetNuke.UI.UserControls.LabelControl
	
	'''<summary>
	'''CategoryDescription control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents CategoryDescription As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''cmdUpdate control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.Button
	
	'''<summary>
	'''cmdCancel control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.Button
	
	'''<summary>
	'''Categoryinfo control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Categoryinfo As Global.System.Web.UI.WebControls.Panel
	
	'''<summary>
	'''Imagebutton1 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Imagebutton1 As Global.System.Web.UI.WebControls.ImageButton
End Class
