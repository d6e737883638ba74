' Stands in for DotNetNuke: users and roles (from the Users and UserRoles tables), localization
' (.resx files), exceptions, the event log and mail (a mail-drop folder). Not DotNetNuke's code.
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Namespace DotNetNuke.Entities.Users
    Public Class UserInfo
        Public UserID As Integer = -1
        Public Username As String = ""
        Public FirstName As String = ""
        Public LastName As String = ""
        Public Email As String = ""
        Public IsSuperUser As Boolean = False
        Public Roles As New List(Of String)

        Public Function IsInRole(ByVal Role As String) As Boolean
            Return Roles.Contains(Role)
        End Function
    End Class

    Public Class UserController
        ''' <summary>The signed-in user (the forms cookie holds the Username), or UserID -1.</summary>
        Public Shared Function GetCurrentUserInfo() As UserInfo
            Dim Context As HttpContext = HttpContext.Current
            If Context Is Nothing OrElse Context.User Is Nothing OrElse Not Context.User.Identity.IsAuthenticated Then Return New UserInfo
            Dim User As UserInfo = TryCast(Context.Items("DNNUserInfo"), UserInfo)
            If User Is Nothing Then
                User = GetUserByName(Context.User.Identity.Name)
                Context.Items("DNNUserInfo") = User
            End If
            Return User
        End Function

        Public Shared Function GetUserByName(ByVal Username As String) As UserInfo
            Dim User As New UserInfo
            Dim Qualifier As String = If(ConfigurationManager.AppSettings("objectQualifier"), "")
            Using Con As New SqlConnection(ConfigurationManager.AppSettings("SiteSqlServer"))
                Con.Open()
                Dim Cmd As New SqlCommand("select UserID,Username,FirstName,LastName,Email,IsSuperUser from " & Qualifier & "Users where Username=@Username", Con)
                Cmd.Parameters.AddWithValue("@Username", Username)
                Using Reader As SqlDataReader = Cmd.ExecuteReader()
                    If Not Reader.Read() Then Return User
                    User.UserID = CInt(Reader("UserID"))
                    User.Username = CStr(Reader("Username"))
                    User.FirstName = Convert.ToString(Reader("FirstName"))
                    User.LastName = Convert.ToString(Reader("LastName"))
                    User.Email = Convert.ToString(Reader("Email"))
                    User.IsSuperUser = CBool(Reader("IsSuperUser"))
                End Using
                Cmd = New SqlCommand("select RoleName from " & Qualifier & "UserRoles where UserID=@UserID", Con)
                Cmd.Parameters.AddWithValue("@UserID", User.UserID)
                Using Reader As SqlDataReader = Cmd.ExecuteReader()
                    While Reader.Read()
                        User.Roles.Add(CStr(Reader("RoleName")))
                    End While
                End Using
            End Using
            Return User
        End Function
    End Class
End Namespace

Namespace DotNetNuke.Services.Localization
    Public Class Localization
        ''' <summary>The value of key (key & ".Text" when it has no dot) in a .resx file; Nothing when absent.</summary>
        Public Shared Function GetString(ByVal Key As String, ByVal ResourceFile As String) As String
            If String.IsNullOrEmpty(Key) OrElse String.IsNullOrEmpty(ResourceFile) Then Return Nothing
            If Not Key.Contains(".") Then Key &= ".Text"
            ' Only the file named is read, while DotNetNuke would also look for a culture-specific
            ' file such as Name.de-DE.resx for the current culture.
            If Not ResourceFile.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) Then ResourceFile &= ".resx"
            Dim Path As String
            If ResourceFile.StartsWith("~") OrElse ResourceFile.StartsWith("/") Then
                Path = HostingEnvironment.MapPath(ResourceFile)
            Else
                Path = IO.Path.Combine(HttpRuntime.AppDomainAppPath, ResourceFile)
            End If
            If Path Is Nothing OrElse Not File.Exists(Path) Then Return Nothing
            Dim Doc As New XmlDocument
            Doc.Load(Path)
            For Each Node As XmlElement In Doc.SelectNodes("/root/data")
                If Node.GetAttribute("name") = Key Then Return Node.SelectSingleNode("value")?.InnerText
            Next
            Return Nothing
        End Function

        ''' <summary>Sets each column's header from {HeaderText}.Header where the file has it.</summary>
        Public Shared Sub LocalizeDataGrid(ByRef grid As DataGrid, ByVal ResourceFile As String)
            For Each Column As DataGridColumn In grid.Columns
                If Column.HeaderText <> "" Then
                    Dim Text As String = GetString(Column.HeaderText & ".Header", ResourceFile)
                    If Text IsNot Nothing Then Column.HeaderText = Text
                End If
            Next
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.Services.Log.EventLog
    Public Class LogInfo
        Public LogPortalID As Integer
        Public LogPortalName As String
        Public LogUserID As Integer
        Public LogTypeKey As String
    End Class

    ''' <summary>Appends each entry as a line to the file the EventLog appSetting names.</summary>
    Public Class EventLogController
        Public Sub AddLog(ByVal objLogInfo As LogInfo)
            AddLog(objLogInfo.LogTypeKey & " PortalID=" & objLogInfo.LogPortalID & " PortalName=" & objLogInfo.LogPortalName & " UserID=" & objLogInfo.LogUserID)
        End Sub

        Friend Shared Sub AddLog(ByVal Line As String)
            Dim LogFile As String = ConfigurationManager.AppSettings("EventLog")
            ' With no EventLog setting the entry is dropped without trace, whereas DotNetNuke
            ' keeps its event log in the database.
            If String.IsNullOrEmpty(LogFile) Then Return
            SyncLock GetType(EventLogController)
                File.AppendAllText(LogFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Line & Environment.NewLine)
            End SyncLock
        End Sub
    End Class
End Namespace

Namespace DotNetNuke.Services.Exceptions
    Public Module Exceptions
        ''' <summary>Shows the error's message inside the module and logs it; a redirect's
        ''' ThreadAbortException is let through.</summary>
        Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception)
            If TypeOf exc Is Threading.ThreadAbortException Then Return
            Log.EventLog.EventLogController.AddLog("MODULE_LOAD_EXCEPTION " & exc.ToString())
            Dim Message As New Label With {.CssClass = "NormalRed", .Text = HttpUtility.HtmlEncode("Error: " & exc.Message)}
            ctrl.Controls.AddAt(0, Message)
        End Sub

        Public Sub ProcessPageLoadException(ByVal exc As Exception)
            If TypeOf exc Is Threading.ThreadAbortException Then Return
            Log.EventLog.EventLogController.AddLog("PAGE_LOAD_EXCEPTION " & exc.ToString())
            HttpContext.Current.Response.Write(HttpUtility.HtmlEncode("Error: " & exc.Message))
        End Sub
    End Module
End Namespace

Namespace DotNetNuke.Services.Mail
    Public Enum MailPriority
        Normal
        Low
        High
    End Enum

    Public Enum MailFormat
        Text = 0
        Html = 1
    End Enum

    Public Class Mail
        ''' <summary>Delivers the message as a .eml file into the MailDrop folder; "" when sent,
        ''' else the error.</summary>
        Public Shared Function SendMail(ByVal MailFrom As String, ByVal MailTo As String, ByVal Cc As String, ByVal Bcc As String, ByVal Priority As MailPriority, ByVal Subject As String, ByVal BodyFormat As MailFormat, ByVal BodyEncoding As System.Text.Encoding, ByVal Body As String, ByVal Attachment As String, ByVal SMTPServer As String, ByVal SMTPAuthentication As String, ByVal SMTPUsername As String, ByVal SMTPPassword As String) As String
            Try
                Using Message As New Net.Mail.MailMessage(MailFrom, MailTo.Replace(";", ","))
                    If Cc <> "" Then Message.CC.Add(Cc.Replace(";", ","))
                    If Bcc <> "" Then Message.Bcc.Add(Bcc.Replace(";", ","))
                    Message.Priority = CType([Enum].Parse(GetType(Net.Mail.MailPriority), Priority.ToString()), Net.Mail.MailPriority)
                    Message.Subject = Subject
                    Message.SubjectEncoding = BodyEncoding
                    Message.Body = Body
                    Message.BodyEncoding = BodyEncoding
                    Message.IsBodyHtml = BodyFormat = MailFormat.Html
                    ' SMTPServer only names the client's host and nothing connects to it.
                    ' Attachment, SMTPAuthentication, SMTPUsername and SMTPPassword are ignored,
                    ' so no file is attached and no credentials are used, unlike DotNetNuke, which
                    ' sends through that server with them.
                    Dim Client As New Net.Mail.SmtpClient(If(SMTPServer, "localhost"))
                    Client.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                    Client.PickupDirectoryLocation = ConfigurationManager.AppSettings("MailDrop")
                    Client.Send(Message)
                End Using
                Return ""
            Catch exc As Exception
                Log.EventLog.EventLogController.AddLog("SMTP_ERROR " & exc.ToString())
                Return exc.Message
            End Try
        End Function
    End Class
End Namespace

Namespace DotNetNuke.UI.UserControls
    ''' <summary>DNN's label with help: renders its text as a label.</summary>
    Public Class LabelControl
        Inherits Label
    End Class

    ''' <summary>DNN's rich text editor: here a multi-line text box.</summary>
    Public Class TextEditor
        Inherits TextBox

        Public Sub New()
            TextMode = TextBoxMode.MultiLine
            Rows = 10
            Columns = 60
        End Sub
    End Class
End Namespace
