Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' A browser for the tests: keeps the cookies, follows redirects, and posts a page's form back
''' with its hidden fields (view state, event validation) and the fields given.
''' </summary>
Public Class SiteClient

    Private ReadOnly _cookies As New CookieContainer
    Public Property Url As String
    Public Property Html As String

    Public Shared ReadOnly Property SiteUrl As String = System.Configuration.ConfigurationManager.AppSettings("SiteUrl")

    ''' <summary>A client holding a signed-on session of the user, begun behind the licence check.</summary>
    Public Shared Function SignedOn(Optional ByVal login As String = "admin") As SiteClient
        Dim client As New SiteClient
        client.Get("/TestSignOn.aspx?login=" & login)
        Return client
    End Function

    Public Function [Get](ByVal path As String) As String
        Return Send(path, Nothing)
    End Function

    ''' <summary>Posts the current page's form back, as a click on the control named by eventTarget or a submit button in fields.</summary>
    Public Function Post(ByVal fields As Dictionary(Of String, String), Optional ByVal eventTarget As String = "", Optional ByVal eventArgument As String = "") As String
        Dim values As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        values("__EVENTTARGET") = eventTarget
        values("__EVENTARGUMENT") = eventArgument
        For Each pair In fields
            values(pair.Key) = pair.Value
        Next
        Dim body As String = String.Join("&", values.Select(Function(p) WebUtility.UrlEncode(p.Key) & "=" & WebUtility.UrlEncode(p.Value)))
        Return Send(New Uri(Url).PathAndQuery, body)
    End Function

    Private Function Send(ByVal path As String, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(SiteUrl & path), HttpWebRequest)
        request.CookieContainer = _cookies
        request.Timeout = 120000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
            request.GetRequestStream().Write(bytes, 0, bytes.Length)
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using reader As New IO.StreamReader(response.GetResponseStream())
            Html = reader.ReadToEnd()
        End Using
        Url = response.ResponseUri.ToString()
        Return Html
    End Function

End Class
