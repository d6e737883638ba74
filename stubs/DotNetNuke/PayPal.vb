' Stands in for PayPal's IPN verification address: answers INVALID to every notice posted back,
' unless a test's own GET (?answer=VERIFIED) has set it to answer VERIFIED. Not PayPal's code.
Imports System.Web

Namespace PayPalStandIn
    Public Class Verification
        Implements IHttpHandler

        Private Shared Answer As String = "INVALID"

        Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(ByVal Context As HttpContext) Implements IHttpHandler.ProcessRequest
            ' Only a test's own GET sets the answer; a posted notice (the module's verification) only reads it.
            If Context.Request.HttpMethod = "GET" AndAlso Context.Request.QueryString("answer") IsNot Nothing Then
                Answer = If(Context.Request.QueryString("answer") = "VERIFIED", "VERIFIED", "INVALID")
            End If
            Context.Response.ContentType = "text/plain"
            Context.Response.Write(Answer)
        End Sub
    End Class
End Namespace
