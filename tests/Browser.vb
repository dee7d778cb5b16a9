Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions


''' <summary>
''' One browser against the running site: keeps its cookies and posts the last page's form back
''' with its hidden fields.
''' </summary>
Public Class Browser

    Public Shared ReadOnly Site As New Uri("http://127.0.0.1:8080/")

    Public ReadOnly Cookies As New CookieContainer()
    Public Page As String
    Public Url As Uri

    Private ReadOnly m_Client As New HttpClient(New HttpClientHandler() With {.CookieContainer = Cookies})


    Public Function [Get](ByVal path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(Site, path)))
    End Function

    ''' <summary>
    ''' Fields as name, value pairs; a name without "__" is a control of the content placeholder.
    ''' </summary>
    Public Function Post(ByVal ParamArray fields() As String) As String
        Dim values As New Dictionary(Of String, String)

        For Each m As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next

        For i = 0 To fields.Length - 1 Step 2
            values(If(fields(i).StartsWith("__"), "", "ctl00$ContentPlaceHolder1$") & fields(i)) = fields(i + 1)
        Next

        Return Send(New HttpRequestMessage(HttpMethod.Post, Url) With {.Content = New FormUrlEncodedContent(values)})
    End Function


    Private Function Send(ByVal request As HttpRequestMessage) As String
        Using response = m_Client.SendAsync(request).Result
            Url = response.RequestMessage.RequestUri
            Page = response.Content.ReadAsStringAsync().Result

            Return Page
        End Using
    End Function

End Class
