Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Imports System.Web
Imports QuaraLor.Modules.DNNAuction.zForums
Imports System.Web.UI.Page
Imports MessagingInterfaceMI

Public Class HTMLEmail

    Dim context As HttpContext = HttpContext.Current

    ''' <summary>
    ''' Unchanged copy of the last loaded template. HTML is the working copy that replacehtml edits
    ''' and send mails, and newHTML copies this field back into it between recipients.
    ''' </summary>
    Dim oHTML As String = ""
    Public HTML As String = ""
    Public Email As String = ""
    Public SendTo As String = ""
    Public Subject As String = ""
    Public BCC As String = ""

    Function GetSiteURL(Optional ByVal PostField As String = "DesktopModules/DNNAuction/") As String
        Dim str As String = "http://" & context.Request.ServerVariables("SERVER_NAME") & _
            context.Request.ServerVariables("SCRIPT_NAME")
        GetSiteURL = Mid(str, 1, InStrRev(str, "/")) & PostField
    End Function

    ''' <summary>
    ''' Fills both copies from the file, so no newHTML call is needed right after it. On any error
    ''' it writes a notice into the response, empties both copies and returns False.
    ''' </summary>
    Function loademailformat(ByVal FN As String) As Boolean
        Dim emailpath As String = context.Server.MapPath("DesktopModules/DNNAuction/EmailFormats/" & FN)
        Dim oSF As System.IO.StreamReader
        Try
            oSF = System.IO.File.OpenText(emailpath)
            oHTML = oSF.ReadToEnd
            oSF.Close()
            HTML = oHTML
            loademailformat = True
        Catch ex As Exception
            context.Response.Write("HTML Email Format: Can't load " & emailpath & "<br>")
            oHTML = ""
            HTML = oHTML
            loademailformat = False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same contract as loademailformat, but fetches FN with a synchronous HTTP GET; any status
    ''' other than 200 clears both copies.
    ''' </summary>
    Function loademailformatOld(ByVal FN As String) As Boolean
        Dim xml As Object = CreateObject("Msxml2.ServerXMLHTTP")
        xml.open("GET", FN, False)
        xml.setRequestHeader("Content-Type", "application/x-www-form-urlencoded")
        xml.Send()
        If xml.status = 200 Then
            oHTML = xml.responsetext
            HTML = oHTML
            loademailformatOld = True
        Else
            context.Response.Write("HTML Email Format: Can't locate " & FN & "<br>")
            oHTML = ""
            HTML = oHTML
            loademailformatOld = False
        End If
    End Function

    Sub newHTML()
        HTML = oHTML
    End Sub
    Sub replacehtml(ByVal cFind As String, ByVal cReplace As String)
        ' Names are trimmed and lowercased, and every "<name>" and escaped "&lt;name&gt;" is
        ' replaced. The match is case-sensitive, so a template tag written "<FirstName>" is left
        ' untouched.
        HTML = Replace(HTML, "<" & Trim(LCase(cFind)) & ">", cReplace)
        HTML = Replace(HTML, "&lt;" & Trim(LCase(cFind)) & "&gt;", cReplace)
    End Sub

    Sub send()
        Dim oSM As New SendMail
        oSM.SendMail(Email, Subject, HTML, True, BCC)
    End Sub

End Class
