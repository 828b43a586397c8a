Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' A browser without script for the served site: keeps the session cookie, reads the last page's
''' form fields and posts them back with a button's name so that button's server event fires.
''' </summary>
Public Class SiteClient

    ''' <summary>
    ''' An attribute run is any mix of double-quoted text, single-quoted text and characters other
    ''' than quotes and &gt;. A &gt; inside a quoted value therefore does not end the tag.
    ''' </summary>
    Private Const Attr As String = "(?:""[^""]*""|'[^']*'|[^'"">])*"
    Private Shared ReadOnly InputTag As New Regex("<input\b(" & Attr & ")>", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Singleline lets the lazy body span lines, and each select stops at its own closing tag.
    ''' </summary>
    Private Shared ReadOnly SelectTag As New Regex("<select\b(" & Attr & ")>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    ''' <summary>
    ''' Option text runs up to the next &lt;, so options with no closing tag still parse.
    ''' </summary>
    Private Shared ReadOnly OptionTag As New Regex("<option\b(" & Attr & ")>([^<]*)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly TextAreaTag As New Regex("<textarea\b(" & Attr & ")>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    ''' <summary>
    ''' A name, then an optional value in double, single or no quotes. Only one of groups 2–4
    ''' matches, and bare names such as disabled or selected are kept with an empty value.
    ''' </summary>
    Private Shared ReadOnly AttrPair As New Regex("([\w:.-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+)))?")

    ''' <summary>
    ''' The trailing slash is trimmed because every path passed in begins with /.
    ''' </summary>
    Public ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("WELNONO_URL"), "http://127.0.0.1:8080").TrimEnd("/"c)
    ''' <summary>
    ''' One container is shared by every request of this client, so the session cookie from Login
    ''' goes with each later post.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' LastUrl is the address after redirects, and PostBack posts the form there.
    ''' </summary>
    Public Property LastUrl As String
    Public Property LastHtml As String = ""

    ''' <summary>Signs in on the stand-in sign-in page; returns its reply (the screens of the user's role).</summary>
    Public Function Login(ByVal UsrId As String) As String
        ' The sign-in page is fetched first so its hidden fields are in LastHtml when PostBack
        ' builds the form.
        GetPage("/UI_login.aspx")
        Return PostBack(New Dictionary(Of String, String) From {{"txtUsrId", UsrId}}, "btnLogin")
    End Function

    Public Function GetPage(ByVal Path As String) As String
        Return Send(BaseUrl & Path, Nothing, True)
    End Function

    ''' <summary>Posts the last page's form as a browser would, with fields overlaid and the button's name added.</summary>
    Public Function PostBack(ByVal Fields As Dictionary(Of String, String), Optional ByVal Button As String = Nothing) As String
        ' Starting from the page's own fields sends hidden state back unchanged; Fields only
        ' overrides or adds keys.
        Dim form As Dictionary(Of String, String) = FormFields()
        If Fields IsNot Nothing Then
            For Each kv In Fields
                form(kv.Key) = kv.Value
            Next
        End If
        ' The button's name in the post is what selects its server click; a button not found on
        ' the page is sent with an empty value.
        If Button IsNot Nothing Then form(Button) = If(InputAttr(Button, "value"), "")
        Return Send(LastUrl, Encode(form), True)
    End Function

    ''' <summary>Form-encoded POST to a web method; returns the text of the reply's root element.</summary>
    Public Function PostService(ByVal Path As String, ByVal Method As String, ByVal Form As Dictionary(Of String, String)) As String
        ' IsPage is False, so a service reply leaves LastUrl and LastHtml alone and later
        ' PostBacks still use the page.
        Dim reply As String = Send(BaseUrl & Path & "/" & Method, Encode(Form), False)
        Try
            ' A web-service reply wraps its string in one root element; Root.Value returns the
            ' decoded text. A reply that is not XML, such as an error page, is returned as is.
            Return Xml.Linq.XDocument.Parse(reply).Root.Value
        Catch ex As Xml.XmlException
            Return reply
        End Try
    End Function

    ''' <summary>The value of the named input of the last page; Nothing when there is none.</summary>
    Public Function FieldValue(ByVal Name As String) As String
        ' Only input tags are searched, and the first one named exactly Name wins. A select or
        ' textarea gives Nothing.
        Return InputAttr(Name, "value")
    End Function

    Public Function SelectOptions(ByVal Name As String) As List(Of String)
        For Each m As Match In SelectTag.Matches(LastHtml)
            If AttrOf(Attrs(m.Groups(1).Value), "name") = Name Then
                ' Values are returned in page order and taken from the first select with that
                ' name; no match gives an empty list.
                Return (From o As Match In OptionTag.Matches(m.Groups(2).Value) Select OptionValue(o)).ToList
            End If
        Next
        Return New List(Of String)
    End Function

    ''' <summary>The fields a browser would post: enabled hidden/text inputs, checked boxes, selected options, text areas.</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In InputTag.Matches(LastHtml)
            Dim a = Attrs(m.Groups(1).Value)
            ' A missing type counts as text, lowercased so that mixed-case types still match the
            ' checks below.
            Dim type As String = AttrOf(a, "type", "text").ToLower
            ' Unnamed and disabled fields are skipped, as a browser does not post them.
            If Not a.ContainsKey("name") OrElse a.ContainsKey("disabled") Then Continue For
            If {"submit", "button", "image", "reset", "file"}.Contains(type) Then Continue For
            If (type = "checkbox" Or type = "radio") And Not a.ContainsKey("checked") Then Continue For
            ' A checked box or radio with no value attribute posts "on".
            form(a("name")) = AttrOf(a, "value", If(type = "checkbox" Or type = "radio", "on", ""))
        Next
        For Each m As Match In SelectTag.Matches(LastHtml)
            Dim a = Attrs(m.Groups(1).Value)
            If Not a.ContainsKey("name") OrElse a.ContainsKey("disabled") Then Continue For
            Dim opts = OptionTag.Matches(m.Groups(2).Value).Cast(Of Match)().ToList
            ' The option marked selected is used, otherwise the first one; a select with no
            ' options is left out.
            Dim chosen = If(opts.FirstOrDefault(Function(o) Attrs(o.Groups(1).Value).ContainsKey("selected")), opts.FirstOrDefault)
            If chosen IsNot Nothing Then form(a("name")) = OptionValue(chosen)
        Next
        For Each m As Match In TextAreaTag.Matches(LastHtml)
            Dim a = Attrs(m.Groups(1).Value)
            ' The leading line break is trimmed because a browser drops the first newline after
            ' the opening tag.
            If a.ContainsKey("name") AndAlso Not a.ContainsKey("disabled") Then form(a("name")) = HttpUtility.HtmlDecode(m.Groups(2).Value).TrimStart(ControlChars.Cr, ControlChars.Lf)
        Next
        Return form
    End Function

    Private Function InputAttr(ByVal Name As String, ByVal Attribute As String) As String
        For Each m As Match In InputTag.Matches(LastHtml)
            Dim a = Attrs(m.Groups(1).Value)
            If AttrOf(a, "name") = Name Then Return AttrOf(a, Attribute)
        Next
        Return Nothing
    End Function

    Private Shared Function OptionValue(ByVal o As Match) As String
        ' The value attribute wins; otherwise the option's trimmed, decoded text is used.
        Return AttrOf(Attrs(o.Groups(1).Value), "value", HttpUtility.HtmlDecode(o.Groups(2).Value.Trim))
    End Function

    Private Shared Function AttrOf(ByVal a As Dictionary(Of String, String), ByVal Key As String, Optional ByVal DefaultValue As String = Nothing) As String
        Return If(a.ContainsKey(Key), a(Key), DefaultValue)
    End Function

    Private Shared Function Attrs(ByVal Text As String) As Dictionary(Of String, String)
        ' Keys ignore case, so NAME and name find the same attribute; a repeated attribute keeps
        ' its last value.
        Dim a As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each m As Match In AttrPair.Matches(Text)
            a(m.Groups(1).Value) = HttpUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
        Next
        Return a
    End Function

    Private Shared Function Encode(ByVal Form As Dictionary(Of String, String)) As String
        ' Keys and values are both URL-encoded, and a Nothing value is sent as empty.
        Return String.Join("&", From kv In Form Select HttpUtility.UrlEncode(kv.Key) & "=" & HttpUtility.UrlEncode(If(kv.Value, "")))
    End Function

    ''' <summary>GET (Body Nothing) or form POST, following redirects; an error reply's body is returned too.</summary>
    Private Function Send(ByVal Url As String, ByVal Body As String, ByVal IsPage As Boolean) As String
        Dim req As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
        req.CookieContainer = Cookies
        req.AllowAutoRedirect = True
        ' The timeout is in milliseconds: two minutes.
        req.Timeout = 120000
        If Body IsNot Nothing Then
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(Body)
            Using s As Stream = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Using r As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
            Dim html As String = r.ReadToEnd()
            If IsPage Then
                ' ResponseUri is the address after any redirect, which is how a GetIt redirect
                ' shows up in LastUrl.
                LastUrl = resp.ResponseUri.ToString
                LastHtml = html
            End If
            resp.Close()
            Return html
        End Using
    End Function
End Class
