Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' The browser's part in the page tests: keeps the session cookie, reads the form of the page it is
' on and posts it back with the clicked button, as a browser does.
Public Class WebSession
    Public Shared ReadOnly Root As New Uri("http://127.0.0.1:8088/")
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Html As String = ""
    Public Url As Uri = Root

    Public Function Open(ByVal path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(Root, path)))
    End Function

    ' Signs in through the sign-in stand-in as the member with this Mc_Id.
    Public Shared Function SignedIn(ByVal memberId As Integer) As WebSession
        Dim s As New WebSession
        s.Open("login.aspx")
        s.Click("cmdLogin", "lstMember", memberId.ToString)
        Return s
    End Function

    ' Clicks a submit button; fields holds name/value pairs the user typed or chose.
    Public Function Click(ByVal button As String, ByVal ParamArray fields() As String) As String
        Return Post(button, "", fields)
    End Function

    ' Changes a list that posts back by itself (__doPostBack).
    Public Function Change(ByVal list As String, ByVal value As String) As String
        Return Post(Nothing, list, {list, value})
    End Function

    Private Function Post(ByVal button As String, ByVal target As String, ByVal fields() As String) As String
        Dim values = FormFields()
        If button IsNot Nothing Then
            Dim b = Regex.Match(Html, "<input[^>]*type=""submit""[^>]*name=""" & Regex.Escape(button) & """[^>]*>")
            Assert.True(b.Success, "no button " & button & " on " & Url.ToString)
            values(button) = Attr(b.Value, "value")
        End If
        values("__EVENTTARGET") = target
        For i = 0 To fields.Length - 1 Step 2
            values(fields(i)) = fields(i + 1)
        Next
        Dim body = String.Join("&", values.Select(Function(kv) WebUtility.UrlEncode(kv.Key) & "=" & WebUtility.UrlEncode(kv.Value)))
        Dim action = WebUtility.HtmlDecode(Attr(Regex.Match(Html, "<form[^>]*>").Value, "action"))
        Dim req As New HttpRequestMessage(HttpMethod.Post, New Uri(Url, action))
        req.Content = New StringContent(body, Encoding.UTF8, "application/x-www-form-urlencoded")
        Return Send(req)
    End Function

    Private Function Send(ByVal req As HttpRequestMessage) As String
        Dim res = client.SendAsync(req).Result
        Html = res.Content.ReadAsStringAsync().Result
        Url = res.RequestMessage.RequestUri
        Assert.True(res.IsSuccessStatusCode, CInt(res.StatusCode) & " " & Url.ToString & vbLf & Html)
        Return Html
    End Function

    ' The form's fields as the browser would send them, without any submit button.
    Public Function FormFields() As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim type = Attr(m.Value, "type"), name = Attr(m.Value, "name")
            If name <> "" AndAlso (type = "hidden" OrElse type = "text") Then values(name) = WebUtility.HtmlDecode(Attr(m.Value, "value"))
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>([^<]*)</textarea>")
            values(m.Groups(1).Value) = Regex.Replace(WebUtility.HtmlDecode(m.Groups(2).Value), "^\r?\n", "")
        Next
        For Each m As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim opts = Regex.Matches(m.Groups(2).Value, "<option[^>]*>")
            Dim chosen = opts.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected"))
            If chosen Is Nothing AndAlso opts.Count > 0 Then chosen = opts(0)
            If chosen IsNot Nothing Then values(m.Groups(1).Value) = WebUtility.HtmlDecode(Attr(chosen.Value, "value"))
        Next
        Return values
    End Function

    Public Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Return Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value
    End Function

    ' The value of a text box or the selected value of a list on the current page.
    Public Function Field(ByVal name As String) As String
        Dim v As String = Nothing
        Return If(FormFields().TryGetValue(name, v), v, Nothing)
    End Function

    ' The text of a label (span) by its id.
    Public Function Label(ByVal id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "<span id=""" & id & """[^>]*>(.*?)</span>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    Public Function HasButton(ByVal name As String) As Boolean
        Return Html.Contains("name=""" & name & """")
    End Function
End Class
