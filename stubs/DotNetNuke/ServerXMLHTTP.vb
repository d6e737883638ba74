' Stands in for the COM object Msxml2.ServerXMLHTTP: CreateObject("Msxml2.ServerXMLHTTP") makes this
' class, which does a real HTTP request. Only the members the module calls.
Imports System.Net
Imports System.Runtime.InteropServices

Namespace Msxml2
    <ProgId("Msxml2.ServerXMLHTTP")>
    Public Class ServerXMLHTTP
        Private Request As HttpWebRequest

        Public status As Integer
        Public responsetext As String

        ''' <summary>
        ''' Async is ignored, so Send always waits for the reply, unlike MSXML, where an
        ''' asynchronous send returns at once.
        ''' </summary>
        Public Sub open(ByVal Method As String, ByVal Url As String, ByVal Async As Boolean)
            Request = CType(WebRequest.Create(Url), HttpWebRequest)
            Request.Method = Method
        End Sub

        Public Sub setRequestHeader(ByVal Name As String, ByVal Value As String)
            If String.Equals(Name, "Content-Type", StringComparison.OrdinalIgnoreCase) Then Request.ContentType = Value Else Request.Headers(Name) = Value
        End Sub

        Public Sub Send()
            Dim Response As HttpWebResponse
            Try
                Response = CType(Request.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                Response = CType(ex.Response, HttpWebResponse)
            End Try
            status = CInt(Response.StatusCode)
            Using Reader As New IO.StreamReader(Response.GetResponseStream())
                responsetext = Reader.ReadToEnd()
            End Using
        End Sub
    End Class
End Namespace
