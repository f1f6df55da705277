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
        Dim body As String = String.Join("&", FormValues(fields, eventTarget, eventArgument).Select(Function(p) WebUtility.UrlEncode(p.Key) & "=" & WebUtility.UrlEncode(p.Value)))
        Return Send(New Uri(Url).PathAndQuery, Text.Encoding.UTF8.GetBytes(body), "application/x-www-form-urlencoded")
    End Function

    ''' <summary>Posts the current page's form back as multipart/form-data, with one file in the file input named fileField.</summary>
    Public Function PostFile(ByVal fields As Dictionary(Of String, String), ByVal fileField As String, ByVal fileName As String, ByVal content As Byte()) As String
        Dim boundary As String = "----" & Guid.NewGuid().ToString("N")
        Dim body As New IO.MemoryStream
        Dim add = Sub(part As String)
                      Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(part)
                      body.Write(bytes, 0, bytes.Length)
                  End Sub
        For Each pair In FormValues(fields, "", "")
            add("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & pair.Key & """" & vbCrLf & vbCrLf & pair.Value & vbCrLf)
        Next
        add("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        body.Write(content, 0, content.Length)
        add(vbCrLf & "--" & boundary & "--" & vbCrLf)
        Return Send(New Uri(Url).PathAndQuery, body.ToArray(), "multipart/form-data; boundary=" & boundary)
    End Function

    ''' <summary>The current page's hidden fields, the event target and argument, and the fields given.</summary>
    Private Function FormValues(ByVal fields As Dictionary(Of String, String), ByVal eventTarget As String, ByVal eventArgument As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        values("__EVENTTARGET") = eventTarget
        values("__EVENTARGUMENT") = eventArgument
        For Each pair In fields
            values(pair.Key) = pair.Value
        Next
        Return values
    End Function

    Private Function Send(ByVal path As String, ByVal body As Byte(), Optional ByVal contentType As String = Nothing) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(SiteUrl & path), HttpWebRequest)
        request.CookieContainer = _cookies
        request.Timeout = 120000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = contentType
            request.GetRequestStream().Write(body, 0, body.Length)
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
