Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the running site as a browser does: one cookie jar (the ASP.NET session), redirects
''' followed, forms posted back with their view state and fields. The site's address comes from
''' FR_BASE_URL (default http://127.0.0.1:8080/).
''' </summary>
Public Class SiteClient
    Implements IDisposable

    Public Shared ReadOnly BaseUrl As New Uri(If(Environment.GetEnvironmentVariable("FR_BASE_URL"), "http://127.0.0.1:8080/"))

    Private ReadOnly m_Http As HttpClient

    ''' <summary>The last page received.</summary>
    Public Property Page As SitePage

    Public Sub New()
        Dim oHandler As New HttpClientHandler With {.AllowAutoRedirect = False, .UseCookies = True, .CookieContainer = New CookieContainer()}
        m_Http = New HttpClient(oHandler) With {.Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    ''' <summary>GET a path relative to the site; redirects are followed unless Follow is False.</summary>
    Public Function [Get](ByVal Path As String, Optional ByVal Follow As Boolean = True) As SitePage
        Return Send(HttpMethod.Get, New Uri(BaseUrl, Path), Nothing, Follow)
    End Function

    ''' <summary>
    ''' Posts the last page's form back: every field the form holds (hidden ones such as __VIEWSTATE,
    ''' __VIEWSTATEGENERATOR and __EVENTVALIDATION included), with Fields put over them. A button is
    ''' sent by naming it in Fields; a __doPostBack is sent with EventTarget and EventArgument.
    ''' </summary>
    Public Function PostBack(Optional ByVal Fields As IDictionary(Of String, String) = Nothing, Optional ByVal EventTarget As String = "",
                             Optional ByVal EventArgument As String = "", Optional ByVal Follow As Boolean = True) As SitePage
        Dim oValues As Dictionary(Of String, String) = Page.FormFields()
        oValues("__EVENTTARGET") = EventTarget
        oValues("__EVENTARGUMENT") = EventArgument
        If Fields IsNot Nothing Then
            For Each kv In Fields
                oValues(kv.Key) = kv.Value
            Next
        End If
        Dim sBody As String = String.Join("&", oValues.Select(Function(kv) WebUtility.UrlEncode(kv.Key) & "=" & WebUtility.UrlEncode(If(kv.Value, ""))))
        Return Send(HttpMethod.Post, Page.FormAction(), New StringContent(sBody, Encoding.UTF8, "application/x-www-form-urlencoded"), Follow)
    End Function

    ''' <summary>
    ''' Posts the last page's form as a browser's multipart post: its fields, the named button, and
    ''' Data as the file of the file input FileField. Redirects are not followed unless Follow is True.
    ''' </summary>
    Public Function PostFile(ByVal FileField As String, ByVal Data() As Byte, ByVal ContentType As String, ByVal Button As String,
                             Optional ByVal Follow As Boolean = False) As SitePage
        Dim oForm As New MultipartFormDataContent()
        For Each kv In Page.FormFields()
            oForm.Add(New StringContent(kv.Value), kv.Key)
        Next
        oForm.Add(New StringContent(Button), Button)
        Dim oFile As New ByteArrayContent(Data)
        oFile.Headers.ContentType = New Headers.MediaTypeHeaderValue(ContentType)
        oForm.Add(oFile, FileField, "upload.jpg")
        Return Send(HttpMethod.Post, Page.FormAction(), oForm, Follow)
    End Function

    ''' <summary>The bytes of a page of the site (an image, say), in this client's session.</summary>
    Public Function GetBytes(ByVal Path As String) As Byte()
        Return m_Http.GetByteArrayAsync(New Uri(BaseUrl, Path)).Result
    End Function

    ''' <summary>
    ''' Names the client as a browser (User-Agent): the pages offer the image editor only to a browser
    ''' the site knows can show it, and a client without a name gets their own buttons.
    ''' </summary>
    Public Sub NameBrowser()
        m_Http.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) Gecko/20100101 Firefox/128.0")
    End Sub

    Private Function Send(ByVal Method As HttpMethod, ByVal Url As Uri, ByVal Content As HttpContent, ByVal Follow As Boolean) As SitePage
        Dim oRedirects As New List(Of Uri)
        Do
            Dim oRequest As New HttpRequestMessage(Method, Url) With {.Content = Content}
            Using oResponse As HttpResponseMessage = m_Http.SendAsync(oRequest).Result
                Dim oPage As New SitePage With {
                    .Status = oResponse.StatusCode,
                    .Url = Url,
                    .Html = oResponse.Content.ReadAsStringAsync().Result,
                    .Redirects = oRedirects}
                If oResponse.Headers.Location IsNot Nothing Then
                    oPage.Location = New Uri(Url, oResponse.Headers.Location)
                End If
                Page = oPage
                If Not Follow OrElse oPage.Location Is Nothing OrElse CInt(oPage.Status) < 300 OrElse CInt(oPage.Status) > 399 Then
                    Return oPage
                End If
                If oRedirects.Count >= 10 Then Throw New InvalidOperationException("Too many redirects: " & String.Join(" ", oRedirects))
                oRedirects.Add(oPage.Location)
                Url = oPage.Location
                Method = HttpMethod.Get
                Content = Nothing
            End Using
        Loop
    End Function

    ''' <summary>Opens the start page (which starts the session) and fills in the logon form.</summary>
    Public Function LogOn(ByVal UserName As String, ByVal Password As String, Optional ByVal Resolution As String = "1080,1920") As SitePage
        Me.Get("")
        Assert.EndsWith("/Logon.aspx", Page.Url.AbsolutePath)
        Return PostBack(New Dictionary(Of String, String) From {
            {"txtUserName", UserName},
            {"txtPassword", Password},
            {"txtScreenResolution", Resolution},
            {"txtEdgePresent", "OFF"},
            {"lblHostName", "testhost"},
            {"lblLocalUserName", UserName},
            {"btnOK", "OK"}}, Follow:=False)
    End Function

    ''' <summary>Logon's Close: ends the session, which gives its licence back.</summary>
    Public Sub LogOff()
        Me.Get("Logon.aspx")
        PostBack(EventTarget:="btnClose")
        Assert.Equal(HttpStatusCode.OK, Page.Status)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Http.Dispose()
    End Sub
End Class

''' <summary>One response: status, address, redirect target and the page's HTML, with readers for its form.</summary>
Public Class SitePage
    Public Property Status As HttpStatusCode
    Public Property Url As Uri
    Public Property Location As Uri
    Public Property Html As String
    ''' <summary>The redirect targets followed to reach this page.</summary>
    Public Property Redirects As List(Of Uri)

    Private Shared ReadOnly AttributePattern As New Regex("([\w:.-]+)\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))", RegexOptions.Compiled)

    Private Shared Function Attributes(ByVal Tag As String) As Dictionary(Of String, String)
        Dim oAttributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In AttributePattern.Matches(Tag)
            oAttributes(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
        Next
        For Each sFlag As String In {"checked", "selected"}
            If Regex.IsMatch(Tag, "\s" & sFlag & "(?=[\s/>=])", RegexOptions.IgnoreCase) Then oAttributes(sFlag) = sFlag
        Next
        Return oAttributes
    End Function

    ''' <summary>The fields the page's form would post: inputs (not buttons), checked boxes, selected options, text areas.</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim oFields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim a = Attributes(m.Value)
            If Not a.ContainsKey("name") Then Continue For
            Dim sType As String = If(a.ContainsKey("type"), a("type").ToLowerInvariant(), "text")
            Select Case sType
                Case "submit", "button", "image", "reset", "file"
                    Continue For
                Case "checkbox", "radio"
                    If Not a.ContainsKey("checked") Then Continue For
            End Select
            oFields(a("name")) = If(a.ContainsKey("value"), a("value"), If(sType = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Html, "(<select\b[^>]*>)(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim a = Attributes(m.Groups(1).Value)
            If Not a.ContainsKey("name") Then Continue For
            Dim sValue As String = Nothing
            For Each o As Match In Regex.Matches(m.Groups(2).Value, "(<option\b[^>]*>)([^<]*)", RegexOptions.IgnoreCase)
                Dim oa = Attributes(o.Groups(1).Value)
                Dim sOption As String = If(oa.ContainsKey("value"), oa("value"), WebUtility.HtmlDecode(o.Groups(2).Value.Trim()))
                If sValue Is Nothing OrElse oa.ContainsKey("selected") Then sValue = sOption
                If oa.ContainsKey("selected") Then Exit For
            Next
            If sValue IsNot Nothing Then oFields(a("name")) = sValue
        Next
        For Each m As Match In Regex.Matches(Html, "(<textarea\b[^>]*>)(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim a = Attributes(m.Groups(1).Value)
            If a.ContainsKey("name") Then oFields(a("name")) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        Return oFields
    End Function

    ''' <summary>Where the page's form posts to.</summary>
    Public Function FormAction() As Uri
        Dim m As Match = Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New InvalidOperationException("The page " & Url.ToString() & " has no form.")
        Dim a = Attributes(m.Value)
        Return If(a.ContainsKey("action") AndAlso a("action").Length > 0, New Uri(Url, a("action")), Url)
    End Function

    ''' <summary>The text shown by the element with this id (tags removed, entities decoded, spaces collapsed), or Nothing.</summary>
    Public Function Text(ByVal Id As String) As String
        Dim m As Match = Regex.Match(Html, "<(\w+)\b[^>]*\sid\s*=\s*[""']" & Regex.Escape(Id) & "[""'][^>]*>(.*?)</\1>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not m.Success Then Return Nothing
        Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "<[^>]*>", " ")), "\s+", " ").Trim()
    End Function
End Class
