Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

' Test helper: drives the running site as a browser does. It keeps the cookies, opens pages,
' reads the form's fields and posts the form back with them (multipart, as the form says).
Public Class Browser

    ''' <summary>
    ''' All paths given to Open and PostForm are resolved against this base address.
    ''' </summary>
    Public Const Site As String = "http://127.0.0.1"

    ' Cookies kept by hand: the item page's ItemIDs value holds commas, which CookieContainer splits.
    Private ReadOnly Cookies As New Dictionary(Of String, String)
    ''' <summary>
    ''' Page holds the last response body and Address the final URL after redirects; both are
    ''' replaced on every Send.
    ''' </summary>
    Public Page As String = ""
    Public Address As Uri
    ''' <summary>
    ''' Fields may hold the same name more than once, as a multi-select posts. Files holds one entry
    ''' per file input, either "name" or "name|path" once Attach has run.
    ''' </summary>
    Public Fields As New List(Of KeyValuePair(Of String, String))
    Public Files As New List(Of String)

    Public Sub New(Optional ByVal User As String = Nothing)
        ' Signing in through PostForm leaves the session cookies in Cookies, so every later
        ' request carries this user's login.
        If User IsNot Nothing Then PostForm("/Login.aspx", "username=" & User)
    End Sub

    Public Function Cookie(ByVal Name As String) As String
        ' Returns Nothing when the site has not set the cookie or has expired it.
        Return If(Cookies.ContainsKey(Name), Cookies(Name), Nothing)
    End Function

    Public Function Open(ByVal Path As String) As String
        ' A Nothing body makes Send issue a GET.
        Return Send(New Uri(New Uri(Site), Path), Nothing, Nothing)
    End Function

    ' Posts url-encoded fields, as the sign-in page or PayPal does.
    Public Function PostForm(ByVal Path As String, ByVal Body As String) As String
        ' The body must already be url-encoded, for example %40 for "@", because it is sent as
        ' ASCII bytes without further encoding.
        Return Send(New Uri(New Uri(Site), Path), "application/x-www-form-urlencoded", Encoding.ASCII.GetBytes(Body))
    End Function

    ' The full name of the form field whose name ends with the control's ID.
    Public Function FieldName(ByVal ID As String) As String
        ' Names are scanned in page order and the first one that equals ID or ends in "$" & ID
        ' wins, so "txtAmount" finds "ctl00$Main$txtAmount".
        For Each Name As String In Regex.Matches(Page, "name=""([^""]+)""").Cast(Of Match)().Select(Function(M) WebUtility.HtmlDecode(M.Groups(1).Value))
            If Name = ID OrElse Name.EndsWith("$" & ID) Then Return Name
        Next
        Throw New InvalidOperationException("No field " & ID & " on " & Address.ToString() & vbCrLf & Page)
    End Function

    Public Sub SetField(ByVal ID As String, ByVal Value As String)
        Dim Name As String = FieldName(ID)
        ' Every earlier value under that name is removed, so a field posted several times ends up
        ' with this single value.
        Fields.RemoveAll(Function(F) F.Key = Name)
        Fields.Add(New KeyValuePair(Of String, String)(Name, Value))
    End Sub

    Public Sub Check(ByVal ID As String)
        ' "on" is what a browser posts for a ticked box without a value attribute.
        SetField(ID, "on")
    End Sub

    ' Ticks the box of the grid row that shows the given text.
    Public Sub CheckRow(ByVal RowText As String, ByVal ID As String)
        ' Each match runs from a <tr to the first </tr> after it. The first chunk that holds both
        ' the text and a field whose name ends in $ID gets ticked.
        For Each Row As Match In Regex.Matches(Page, "<tr\b(?:(?!</tr>).)*</tr>", RegexOptions.Singleline)
            Dim Box As Match = Regex.Match(Row.Value, "name=""([^""]*\$" & ID & ")""")
            If Row.Value.Contains(RowText) AndAlso Box.Success Then
                SetField(Box.Groups(1).Value, "on")
                Return
            End If
        Next
        Throw New InvalidOperationException("No row " & RowText & vbCrLf & Page)
    End Sub

    Public Sub Attach(ByVal ID As String, ByVal FileName As String)
        ' The field must be a file input that ReadForm listed, or IndexOf gives -1. Submit later
        ' reads the file from the path after the "|".
        Files(Files.IndexOf(FieldName(ID))) = FieldName(ID) & "|" & FileName
    End Sub

    ' Clicks a submit button.
    Public Function Click(ByVal ID As String) As String
        Dim Name As String = FieldName(ID)
        ' The regex only finds a value attribute that comes after the name. Without one the button
        ' is posted with an empty value.
        Dim Value As Match = Regex.Match(Page, "name=""" & Regex.Escape(Name) & """[^>]*value=""([^""]*)""")
        ' A browser posts only the clicked submit button, since ReadForm skips buttons, so its
        ' name and value are added here.
        SetField(ID, WebUtility.HtmlDecode(Value.Groups(1).Value))
        Return Submit()
    End Function

    ' Clicks an image button, at its top-left corner.
    Public Function ClickImage(ByVal ID As String) As String
        Dim Name As String = FieldName(ID)
        ' An image button is posted as its name with .x and .y coordinates rather than a value.
        ' Fields is rebuilt after each response, so these pairs do not pile up.
        Fields.Add(New KeyValuePair(Of String, String)(Name & ".x", "1"))
        Fields.Add(New KeyValuePair(Of String, String)(Name & ".y", "1"))
        Return Submit()
    End Function

    ' Follows a __doPostBack link or auto-postback list (whose control ID ends the target).
    Public Function PostBack(ByVal ID As String, Optional ByVal Argument As String = "") As String
        ' The quote may be plain, escaped as \' inside script strings, or written &#39; inside
        ' attributes. The target may not contain quotes, ampersands or backslashes and must end
        ' with the ID.
        Dim Target As Match = Regex.Match(Page, "__doPostBack\(\\?(?:'|&#39;)([^'&\\]*" & Regex.Escape(ID) & ")\\?(?:'|&#39;)")
        If Not Target.Success Then Throw New InvalidOperationException("No postback " & ID & vbCrLf & Page)
        Return Raise(Target.Groups(1).Value, Argument)
    End Function

    ' Posts the form back as the page's script does for the control with this unique ID.
    Public Function Raise(ByVal Target As String, ByVal Argument As String) As String
        ' WebForms reads these two hidden fields to decide which control raised the postback and
        ' with what argument.
        SetField("__EVENTTARGET", Target)
        SetField("__EVENTARGUMENT", Argument)
        Return Submit()
    End Function

    ' Follows the postback link that shows the given text (menus, link buttons).
    Public Function PostBackLink(ByVal LinkText As String) As String
        ' The optional &nbsp; run allows indented menu items, and the \b after the text keeps
        ' "Item" from matching "Items Won".
        Dim Link As Match = Regex.Match(Page, "__doPostBack\(&#39;([^&]*)&#39;,&#39;([^&]*)&#39;\)""[^>]*>(?:&nbsp;)*" & Regex.Escape(LinkText) & "\b")
        If Not Link.Success Then Throw New InvalidOperationException("No link " & LinkText & vbCrLf & Page)
        Return Raise(Link.Groups(1).Value, Link.Groups(2).Value)
    End Function

    Public Function Submit() As String
        ' The action is HTML-decoded, turning &amp; back into &, and is resolved against the
        ' current address.
        Dim Action As String = WebUtility.HtmlDecode(Regex.Match(Page, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        ' The boundary includes the clock's ticks so it is unlikely to appear in any field value.
        Dim Boundary As String = "----TestBoundary" & DateTime.Now.Ticks.ToString()
        Dim Body As New MemoryStream
        Dim Write = Sub(Text As String)
                        Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Text)
                        Body.Write(Bytes, 0, Bytes.Length)
                    End Sub
        For Each Field In Fields
            Write("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""" & Field.Key & """" & vbCrLf & vbCrLf & Field.Value & vbCrLf)
        Next
        For Each FileField As String In Files
            ' Appending "|" makes Parts(1) exist even when nothing is attached. An empty file name
            ' is then sent with no content, as a browser does for an empty file input.
            Dim Parts As String() = (FileField & "|").Split("|"c)
            Write("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""" & Parts(0) & """; filename=""" & Path.GetFileName(Parts(1)) & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
            If Parts(1) <> "" Then Body.Write(File.ReadAllBytes(Parts(1)), 0, CInt(New FileInfo(Parts(1)).Length))
            Write(vbCrLf)
        Next
        ' The closing boundary ends with "--", which marks the end of the multipart body.
        Write("--" & Boundary & "--" & vbCrLf)
        Return Send(New Uri(Address, Action), "multipart/form-data; boundary=" & Boundary, Body.ToArray())
    End Function

    Private Function Send(ByVal Url As Uri, ByVal ContentType As String, ByVal Body As Byte()) As String
        Dim Request As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
        ' Redirects are followed by hand so that cookies set on the redirecting response are
        ' stored before the next request.
        Request.AllowAutoRedirect = False
        Request.Timeout = 120000
        Request.Headers.Add("Cookie", String.Join("; ", Cookies.Select(Function(C) C.Key & "=" & C.Value)))
        If Body IsNot Nothing Then
            Request.Method = "POST"
            Request.ContentType = ContentType
            Using Stream As Stream = Request.GetRequestStream()
                Stream.Write(Body, 0, Body.Length)
            End Using
        End If
        Dim Response As HttpWebResponse
        Try
            Response = CType(Request.GetResponse(), HttpWebResponse)
        Catch Ex As WebException When Ex.Response IsNot Nothing
            Response = CType(Ex.Response, HttpWebResponse)
        End Try
        ' Several Set-Cookie headers arrive joined by commas. A split happens only where a comma
        ' is followed by name=, so the comma in an expires date or in the ItemIDs value does not
        ' split a cookie.
        For Each SetCookie As String In Regex.Split(If(Response.Headers("Set-Cookie"), ""), ",(?=\s*[^;,=\s]+=)")
            Dim Pair As Match = Regex.Match(SetCookie, "^\s*([^=]+)=([^;]*)")
            If Not Pair.Success Then Continue For
            ' An empty value, or an expiry in a year starting with 19, means the site is deleting
            ' the cookie.
            If Pair.Groups(2).Value = "" OrElse Regex.IsMatch(SetCookie, "expires=[^;]*19\d\d", RegexOptions.IgnoreCase) Then
                Cookies.Remove(Pair.Groups(1).Value)
            Else
                Cookies(Pair.Groups(1).Value) = Pair.Groups(2).Value
            End If
        Next
        ' Only 302 and 301 are followed, with a GET, and the Location is resolved against the
        ' current URL.
        If Response.StatusCode = HttpStatusCode.Found OrElse Response.StatusCode = HttpStatusCode.MovedPermanently Then
            Response.Close()
            Return Send(New Uri(Url, Response.Headers("Location")), Nothing, Nothing)
        End If
        Using Reader As New StreamReader(Response.GetResponseStream())
            Page = Reader.ReadToEnd()
        End Using
        Address = Response.ResponseUri
        ' ReadForm rebuilds Fields and Files from the new page, so values set before a request do
        ' not carry over to the next form.
        ReadForm()
        Return Page
    End Function

    ' The fields a browser would post: hidden and text inputs, ticked boxes, lists' chosen options,
    ' text areas, and every file input (empty unless attached).
    Private Sub ReadForm()
        Fields.Clear()
        Files.Clear()
        For Each Tag As Match In Regex.Matches(Page, "<input\b[^>]*>|<select\b.*?</select>|<textarea\b.*?</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim Name As String = Attribute(Tag.Value, "name")
            If Name Is Nothing Then Continue For
            If Tag.Value.StartsWith("<select", StringComparison.OrdinalIgnoreCase) Then
                Dim Options As MatchCollection = Regex.Matches(Tag.Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
                Dim Chosen = Options.Cast(Of Match)().Where(Function(O) O.Value.Contains("selected")).ToList()
                ' With nothing selected, a drop-down posts its first option, while a multiple
                ' list, or one with a size of 2 to 9, posts nothing.
                If Chosen.Count = 0 AndAlso Options.Count > 0 AndAlso Not Tag.Value.Contains("multiple") AndAlso Not Regex.IsMatch(Tag.Value, "size=""[2-9]") Then Chosen.Add(Options(0))
                For Each O As Match In Chosen
                    Fields.Add(New KeyValuePair(Of String, String)(Name, Attribute(O.Value, "value")))
                Next
            ElseIf Tag.Value.StartsWith("<textarea", StringComparison.OrdinalIgnoreCase) Then
                Dim Text As String = Regex.Match(Tag.Value, ">(.*)</textarea>", RegexOptions.Singleline).Groups(1).Value
                ' Leading line breaks are removed because HTML drops the newline right after
                ' <textarea>.
                Fields.Add(New KeyValuePair(Of String, String)(Name, WebUtility.HtmlDecode(Text.TrimStart(vbCr(0), vbLf(0)))))
            Else
                Select Case If(Attribute(Tag.Value, "type"), "text").ToLower()
                    ' Buttons are left out; Click and ClickImage add only the one that is pressed.
                    Case "submit", "button", "image", "reset"
                    Case "file"
                        Files.Add(Name)
                    Case "checkbox", "radio"
                        ' A checkbox or radio button is posted only if its tag contains "checked",
                        ' with "on" as the value when the tag has none.
                        If Tag.Value.Contains("checked") Then Fields.Add(New KeyValuePair(Of String, String)(Name, If(Attribute(Tag.Value, "value"), "on")))
                    Case Else
                        ' A missing type counts as text, and a missing value posts as an empty
                        ' string.
                        Fields.Add(New KeyValuePair(Of String, String)(Name, If(Attribute(Tag.Value, "value"), "")))
                End Select
            End If
        Next
    End Sub

    Private Shared Function Attribute(ByVal Tag As String, ByVal Name As String) As String
        ' Only double-quoted attributes preceded by whitespace are found; the value comes back
        ' HTML-decoded, or Nothing when the attribute is absent.
        Dim M As Match = Regex.Match(Tag, "\s" & Name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(M.Success, WebUtility.HtmlDecode(M.Groups(1).Value), Nothing)
    End Function

    ' The page's text as a reader sees it: no scripts or tags, spaces collapsed.
    Public ReadOnly Property Text As String
        Get
            ' Inline tags such as span, a, b, font and label are removed without a space so words
            ' stay joined. Other tags become spaces, so "<td>Fees lamp</td><td>10.00</td>" reads
            ' "Fees lamp 10.00".
            Dim Words As String = Regex.Replace(Regex.Replace(Page, "<script.*?</script>|<style.*?</style>", "", RegexOptions.Singleline), "</?(span|a|b|font|label)\b[^>]*>", "")
            Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(Words, "<[^>]+>", " ")), "\s+", " ")
        End Get
    End Property

End Class
