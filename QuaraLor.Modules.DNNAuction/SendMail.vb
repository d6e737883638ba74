Imports System
Imports System.Text
Imports DotNetNuke
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.FileSystem
Imports DotNetNuke.Services.Log.EventLog
Imports DotNetNuke.Entities

''' <summary>
''' Inherits PortalModuleBase so that the current PortalSettings can supply the sender address.
''' </summary>
Public Class SendMail
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Public Function SendMail(ByVal Email As String, ByVal Subject As String, ByVal Body As String, Optional ByVal HTML As Boolean = False, Optional ByVal BCC As String = "") As Boolean
        Dim MailHTML As String
        If HTML = True Then
            ' The flag becomes the text "1" or "0", which is converted below to the MailFormat
            ' value with that number.
            MailHTML = 1
        Else
            MailHTML = 0
        End If

        Dim EmailFrom As String
        EmailFrom = PortalSettings.Email

        Dim bSent As Boolean

        ' SMTP server, authentication mode and credentials are read from host settings on each
        ' send. Missing entries become empty strings through Convert.ToString.
        Dim smtpAuthentication As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPAuthentication"))
        Dim smtusername As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPUsername"))
        Dim smtppassword As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPPassword"))
        Dim smtpservername As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPServer"))

        ' Sends from the portal email with no CC and the optional BCC. The result is True only
        ' when the mail call returns an empty string, so any returned message counts as failure.
        bSent = DotNetNuke.Services.Mail.Mail.SendMail(EmailFrom, Email, "", BCC, DotNetNuke.Services.Mail.MailPriority.Normal, Subject, CType(MailHTML, DotNetNuke.Services.Mail.MailFormat), System.Text.Encoding.UTF8, Body, "", smtpservername, smtpAuthentication, smtusername, smtppassword) = ""
        Return bSent
    End Function

    ''' <summary>
    ''' Works like SendMail, except that the caller chooses the sender.
    ''' </summary>
    Public Function SendMailFromTo(ByVal FromEmail As String, ByVal Email As String, ByVal Subject As String, ByVal Body As String, Optional ByVal HTML As Boolean = False, Optional ByVal BCC As String = "") As Boolean
        Dim MailHTML As String
        If HTML = True Then
            MailHTML = 1
        Else
            MailHTML = 0
        End If

        Dim EmailFrom As String
        EmailFrom = PortalSettings.Email

        Dim bSent As Boolean

        Dim smtpAuthentication As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPAuthentication"))
        Dim smtusername As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPUsername"))
        Dim smtppassword As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPPassword"))
        Dim smtpservername As String = Convert.ToString(DotNetNuke.Entities.Host.Host.GetHostSettingsDictionary()("SMTPServer"))

        ' FromEmail, not the portal address, is passed on as the sender.
        bSent = DotNetNuke.Services.Mail.Mail.SendMail(FromEmail, Email, "", BCC, DotNetNuke.Services.Mail.MailPriority.Normal, Subject, CType(MailHTML, DotNetNuke.Services.Mail.MailFormat), System.Text.Encoding.UTF8, Body, "", smtpservername, smtpAuthentication, smtusername, smtppassword) = ""
        Return bSent
    End Function

End Class
