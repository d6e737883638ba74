Imports System.IO
Imports System.Web

' Test helper: runs library calls that read the request (HttpContext) inside an ASP.NET host of
' the site's own folder and web.config, as the site would; giving the tests' own AppDomain an
' HttpContext would switch its configuration to a web one it cannot read.
Public Class Hosted
    Inherits MarshalByRefObject

    Public Shared Function Start() As Hosted
        Dim SiteFolder As String = Path.Combine(Site.RunFolder, "site")
        Dim Assembly As String = GetType(Hosted).Assembly.Location
        File.Copy(Assembly, Path.Combine(SiteFolder, "bin", Path.GetFileName(Assembly)), True)
        Return CType(Hosting.ApplicationHost.CreateApplicationHost(GetType(Hosted), "/", SiteFolder), Hosted)
    End Function

    Private Sub Request()
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("Default.aspx", "tabid=1", New StringWriter()))
    End Sub

    Public Function AddReview(ByVal ItemID As Integer, ByVal Title As String, ByVal Review As String, ByVal Reviewer As String, ByVal Rating As Integer) As String
        Request()
        Return New AAPRatingsDB().AddReview(ItemID, Title, Review, Reviewer, Rating)
    End Function

    Public Function Submitbuyitnow(ByVal ItemID As Integer, ByVal UserID As Integer, ByVal Quantity As Integer) As String
        Request()
        Return New ItemsDB().Submitbuyitnow(ItemID, UserID, Quantity)
    End Function

    Public Function SendMail(ByVal Email As String, ByVal Subject As String, ByVal Body As String) As Boolean
        Request()
        Return New SendMail().SendMail(Email, Subject, Body)
    End Function

    ' The format's text after the item name is filled in, or Nothing when it could not be loaded.
    Public Function LoadEmailFormatOld(ByVal Url As String) As String
        Request()
        Dim Mail As New HTMLEmail
        If Not Mail.loademailformatOld(Url) Then Return Nothing
        Mail.newHTML()
        Mail.replacehtml("itemname", "Old kettle")
        Return Mail.HTML
    End Function

End Class
