' Stands in for DotNetNuke's part at run time: friendly URLs, the host page that loads the module's
' controls from its manifest (DNNAuction.dnn), and the sign-in page. Not DotNetNuke's code.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Namespace DotNetNuke.HttpModules
    ''' <summary>Rewrites /a/1/b/2/Page.aspx?x=3 to /Page.aspx?a=1&amp;b=2&amp;x=3 for paths that start at /tabid/.</summary>
    Public Class UrlRewriteModule
        Implements IHttpModule

        Public Sub Init(ByVal Application As HttpApplication) Implements IHttpModule.Init
            AddHandler Application.BeginRequest, AddressOf Rewrite
            AddHandler Application.PostAuthenticateRequest, AddressOf ClearUser
        End Sub

        Private Sub Rewrite(ByVal sender As Object, ByVal e As EventArgs)
            Dim Context As HttpContext = CType(sender, HttpApplication).Context
            Dim Friendly As Match = Regex.Match(Context.Request.Path, "^" & Common.Globals.ApplicationPath & "/(tabid/.+)/([^/]+\.aspx)$", RegexOptions.IgnoreCase)
            If Not Friendly.Success Then Return
            ' Path segments pair up as name and value, so a last segment with no partner is
            ' dropped. The request's own query string is appended after the pairs.
            Dim Parts As String() = Friendly.Groups(1).Value.Split("/"c)
            Dim Query As New List(Of String)
            For i As Integer = 0 To Parts.Length - 2 Step 2
                Query.Add(Parts(i) & "=" & Parts(i + 1))
            Next
            If Context.Request.QueryString.Count > 0 Then Query.Add(Context.Request.QueryString.ToString())
            Context.RewritePath(Common.Globals.ApplicationPath & "/" & Friendly.Groups(2).Value, "", String.Join("&", Query))
        End Sub

        Private Sub ClearUser(ByVal sender As Object, ByVal e As EventArgs)
            CType(sender, HttpApplication).Context.Items.Remove("DNNUserInfo")
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.Framework
    ''' <summary>DNN's Default.aspx: every module's view when no ctl is given, else control ctl of module mid.</summary>
    Public Class DefaultPage
        Inherits PageBase

        Private Class ModuleControl
            Public ModuleId As Integer
            Public Title As String
            Public Key As String
            Public Src As String
        End Class

        Private SettingsControl As Entities.Modules.ModuleSettingsBase

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Dim Holder As Control = Form
            Holder.Controls.Add(New LiteralControl(SignInLink()))
            Dim Controls As List(Of ModuleControl) = ReadManifest()
            Dim Ctl As String = Request.QueryString("ctl")
            ' DNN gives a module's settings screen to its editors only: anyone else gets the main view.
            If String.Equals(Ctl, "Settings", StringComparison.OrdinalIgnoreCase) AndAlso Not Entities.Users.UserController.GetCurrentUserInfo().IsSuperUser Then Ctl = ""
            If String.IsNullOrEmpty(Ctl) Then
                For Each M As ModuleControl In Controls.Where(Function(c) c.Key = "")
                    AddModule(Holder, M)
                Next
            Else
                Dim ModuleId As Integer = If(IsNumeric(Request.QueryString("mid")), CInt(Request.QueryString("mid")), 1)
                Dim M As ModuleControl = Controls.FirstOrDefault(Function(c) c.ModuleId = ModuleId AndAlso String.Equals(c.Key, Ctl, StringComparison.OrdinalIgnoreCase))
                If M Is Nothing Then
                    Holder.Controls.Add(New LiteralControl("<p>Control not found: " & HttpUtility.HtmlEncode(Ctl) & "</p>"))
                Else
                    AddModule(Holder, M)
                End If
            End If
        End Sub

        Private Sub AddModule(ByVal Holder As Control, ByVal M As ModuleControl)
            Dim Container As New Panel With {.CssClass = "Module"}
            Container.Controls.Add(New LiteralControl("<h2>" & HttpUtility.HtmlEncode(M.Title) & "</h2>"))
            Dim Ctrl As Control = LoadControl("~/DesktopModules/DNNAuction/" & M.Src)
            Dim ModuleBase As Entities.Modules.PortalModuleBase = TryCast(Ctrl, Entities.Modules.PortalModuleBase)
            If ModuleBase IsNot Nothing Then ModuleBase.ModuleId = M.ModuleId
            SettingsControl = If(TryCast(Ctrl, Entities.Modules.ModuleSettingsBase), SettingsControl)
            Dim Actions As New PlaceHolder
            Container.Controls.Add(Actions)
            Container.Controls.Add(Ctrl)
            If SettingsControl IsNot Nothing Then
                Dim Update As New LinkButton With {.ID = "cmdUpdate", .Text = "Update"}
                AddHandler Update.Click, Sub() SettingsControl.UpdateSettings()
                Container.Controls.Add(Update)
            End If
            Holder.Controls.Add(Container)
            ' The actions are read once the control is loaded, as DNN does before rendering.
            AddHandler Me.PreRender, Sub() RenderActions(Actions, Ctrl, M)
        End Sub

        Private Sub RenderActions(ByVal Actions As PlaceHolder, ByVal Ctrl As Control, ByVal M As ModuleControl)
            Dim Links As New List(Of String)
            Dim Actionable As Entities.Modules.IActionable = TryCast(Ctrl, Entities.Modules.IActionable)
            If Actionable IsNot Nothing Then
                For Each Action As Entities.Modules.Actions.ModuleAction In Actionable.ModuleActions
                    If Action.Visible Then Links.Add("<a class=""Action"" href=""" & HttpUtility.HtmlAttributeEncode(Action.Url) & """>" & HttpUtility.HtmlEncode(Action.Title) & "</a>")
                Next
            End If
            ' Only module 1's main view gets the Settings link, and only for a superuser, to match
            ' the check in OnInit.
            If M.ModuleId = 1 AndAlso M.Key = "" AndAlso Entities.Users.UserController.GetCurrentUserInfo().IsSuperUser Then
                Links.Add("<a class=""Action"" href=""" & Common.Globals.ApplicationPath & "/tabid/" & Common.Globals.TabId & "/ctl/Settings/mid/1/Default.aspx"">Settings</a>")
            End If
            Actions.Controls.Add(New LiteralControl("<div class=""Actions"">" & String.Join(" | ", Links) & "</div>"))
        End Sub

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If SettingsControl IsNot Nothing AndAlso Not IsPostBack Then SettingsControl.LoadSettings()
        End Sub

        Private Function SignInLink() As String
            Dim User As Entities.Users.UserInfo = Entities.Users.UserController.GetCurrentUserInfo()
            If User.UserID = -1 Then Return "<p class=""SignIn""><a href=""" & Common.Globals.ApplicationPath & "/Login.aspx?ReturnURL=" & HttpUtility.UrlEncode(Request.RawUrl) & """>Sign in</a></p>"
            Return "<p class=""SignIn"">Signed in as " & HttpUtility.HtmlEncode(User.Username) & " | <a href=""" & Common.Globals.ApplicationPath & "/Login.aspx?signout=1"">Sign out</a></p>"
        End Function

        ''' <summary>Module ids 1, 2, 3... in manifest order.</summary>
        Private Function ReadManifest() As List(Of ModuleControl)
            Dim Doc As New XmlDocument
            Doc.Load(Server.MapPath("~/DesktopModules/DNNAuction/DNNAuction.dnn"))
            Dim List As New List(Of ModuleControl)
            Dim ModuleId As Integer = 0
            For Each ModuleNode As XmlElement In Doc.SelectNodes("//module")
                ' Module ids here are only positions in the manifest, counted from 1, whereas
                ' DotNetNuke takes module ids from its database. A control's key is "" when the
                ' manifest gives none, which makes it the module's main view.
                ModuleId += 1
                For Each ControlNode As XmlElement In ModuleNode.SelectNodes("controls/control")
                    List.Add(New ModuleControl With {.ModuleId = ModuleId, .Title = ModuleNode.SelectSingleNode("friendlyname").InnerText,
                        .Key = If(ControlNode.SelectSingleNode("key")?.InnerText, ""), .Src = ControlNode.SelectSingleNode("src").InnerText})
                Next
            Next
            Return List
        End Function
    End Class

    ''' <summary>Stands in for DNN's sign-in: pick a user of the Users table (no password); ?signout=1 signs out.</summary>
    Public Class LoginPage
        Inherits Page

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Dim ReturnURL As String = Request.QueryString("ReturnURL")
            If String.IsNullOrEmpty(ReturnURL) OrElse Not ReturnURL.StartsWith("/") Then ReturnURL = Common.Globals.NavigateURL()
            If Request.QueryString("signout") = "1" Then
                FormsAuthentication.SignOut()
                Response.Redirect(Common.Globals.NavigateURL(), True)
            End If
            Dim Username As String = Request.Form("username")
            ' No password is checked, so any name found in the Users table signs in.
            If Request.HttpMethod = "POST" AndAlso Entities.Users.UserController.GetUserByName(Username).UserID <> -1 Then
                FormsAuthentication.SetAuthCookie(Username, False)
                Response.Redirect(ReturnURL, True)
            End If
            Dim Html As New Text.StringBuilder("<html><body><h1>Sign in</h1><form method=""post""><select name=""username"">")
            Dim Qualifier As String = If(ConfigurationManager.AppSettings("objectQualifier"), "")
            Using Con As New SqlConnection(ConfigurationManager.AppSettings("SiteSqlServer"))
                Con.Open()
                Using Reader As SqlDataReader = New SqlCommand("select Username from " & Qualifier & "Users order by UserID", Con).ExecuteReader()
                    While Reader.Read()
                        Dim Name As String = HttpUtility.HtmlAttributeEncode(CStr(Reader("Username")))
                        Html.Append("<option value=""" & Name & """>" & Name & "</option>")
                    End While
                End Using
            End Using
            Html.Append("</select> <input type=""submit"" value=""Sign in""></form></body></html>")
            Response.Write(Html.ToString())
        End Sub
    End Class
End Namespace
