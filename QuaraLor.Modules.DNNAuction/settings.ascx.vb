' Lets an administrator edit the auction fee settings. On the first display, LoadSettings copies
' the first row of AAPAuctionSettings into five text boxes. UpdateSettings turns each box into an
' invariant-culture number with ToSqlNumber, writes all five into one UPDATE statement, and
' redirects back to the page. Both methods pass any exception to ProcessModuleLoadException. The
' two methods share only the database table, not any field.
Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient

Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.UI

''' ----------------------------------------------------------------------------
''' <summary>
''' The Settings UserControl is used to manage Module Settings
''' </summary>
''' ----------------------------------------------------------------------------
Public Class Settings
    Inherits Entities.Modules.ModuleSettingsBase

    ''' <summary>
    ''' ASP.NET fills these protected fields with the markup controls that have the same IDs.
    ''' Renaming a field without renaming its control leaves the field Nothing.
    ''' </summary>
    Protected WithEvents Label1 As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtBoldFee As System.Web.UI.WebControls.TextBox
    Protected WithEvents Comparevalidator1 As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents plHighLightFee As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtHighLightFee As System.Web.UI.WebControls.TextBox
    Protected WithEvents valHLFee As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents Label2 As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtGalleryFee As System.Web.UI.WebControls.TextBox
    Protected WithEvents Comparevalidator2 As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents Label3 As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtListingFee As System.Web.UI.WebControls.TextBox
    Protected WithEvents Comparevalidator3 As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents Label4 As DotNetNuke.UI.UserControls.LabelControl
    Protected WithEvents txtWinningBidPer As System.Web.UI.WebControls.TextBox
    Protected WithEvents Comparevalidator4 As System.Web.UI.WebControls.CompareValidator
    Protected WithEvents txtLicensedTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLicenseKey As System.Web.UI.WebControls.TextBox

#Region " Base Method Implementations "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' LoadSettings loads the settings from the Database and displays them
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub LoadSettings()
        Try
            ' Loading only on the first request keeps the values the user posted back from being
            ' replaced with the stored ones.
            If Page.IsPostBack = False Then
                ' check for corresponding settings
                Dim strselect As String = "Select * from AAPAuctionSettings"
                Dim rsSelect As SqlDataReader = New ConnectDB().SQLDataReader1(strselect)

                ' Only the first row returned is used. If the table is empty, the boxes keep their
                ' markup defaults. A NULL column cannot be converted to Text, so the exception
                ' goes to the Catch block.
                If rsSelect.Read Then
                    ' get the corresponding settings
                    txtHighLightFee.Text = rsSelect("HighLightFee")
                    txtBoldFee.Text = rsSelect("BoldFee")
                    txtGalleryFee.Text = rsSelect("GalleryFee")
                    txtListingFee.Text = rsSelect("ListingFee")
                    txtWinningBidPer.Text = rsSelect("WinningBidPer")
                End If
                rsSelect.Close()
            End If
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' UpdateSettings saves the modified settings to the Database
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub UpdateSettings()
        Try
            ' update the settings
            Dim objModules As New Entities.Modules.ModuleController

            Dim objDB As New ConnectDB
            ' Every value is parsed before SQLExecute runs. An input such as "1,000" or an empty
            ' box throws a FormatException, so nothing is written and no redirect happens. The
            ' statement has no WHERE clause, so it sets the same values on every row.
            objDB.SQLExecute("update AAPAuctionSettings set HighLightFee=" & ToSqlNumber(txtHighLightFee.Text) & ",BoldFee=" & ToSqlNumber(txtBoldFee.Text) & ",GalleryFee=" & ToSqlNumber(txtGalleryFee.Text) & ",ListingFee=" & ToSqlNumber(txtListingFee.Text) & ",WinningBidPer=" & ToSqlNumber(txtWinningBidPer.Text))

            ' Passing True ends the response, so nothing after the redirect runs for this request.
            Response.Redirect(NavigateURL(), True)

        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>
    ''' NumberStyles.Float accepts a sign, a decimal point, an exponent and surrounding spaces, but
    ''' no thousands separators. For example, " 2.50 " parses to 2.50 and comes back as "2.50". The
    ''' invariant culture makes the output use "." whatever the server's locale is, so the result is
    ''' always a plain numeric literal.
    ''' </summary>
    Private Shared Function ToSqlNumber(ByVal value As String) As String
        Return Decimal.Parse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs on the control's Init event only to call the empty designer method.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
