Imports System.Net
Imports System.Net.Http
Imports System.Text.Json

''' <summary>The started site (start.sh), reached over HTTP on 127.0.0.1 as a browser would.</summary>
Public Class Site
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")

    Public ReadOnly Cookies As New CookieContainer
    Public ReadOnly Client As HttpClient

    Public Sub New(Optional ByVal LoginID As Integer = 0)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = False}) With {
            .BaseAddress = New Uri(BaseUrl), .Timeout = TimeSpan.FromMinutes(3)}
        If LoginID > 0 Then Post("SignIn.ashx", New Dictionary(Of String, String) From {{"LoginID", CStr(LoginID)}})
    End Sub

    Public Function GetText(ByVal Path As String) As String
        Return Client.GetStringAsync(Path).Result
    End Function

    Public Function Post(ByVal Path As String, ByVal Fields As Dictionary(Of String, String)) As String
        Using Response = Client.PostAsync(Path, New FormUrlEncodedContent(Fields)).Result
            Return Response.Content.ReadAsStringAsync().Result
        End Using
    End Function

    ''' <summary>
    ''' Opens Path and posts its form back as a browser does: every field it holds with its value,
    ''' changed by Fields (e.g. a button's name and text, or __EVENTTARGET). Returns the response.
    ''' </summary>
    Public Function PostBack(ByVal Path As String, ByVal Fields As Dictionary(Of String, String), Optional ByVal Page As String = Nothing) As HttpResponseMessage
        If Page Is Nothing Then Page = GetText(Path)
        Dim Form As New Dictionary(Of String, String)
        For Each M As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(Page, "<input[^>]*type=""hidden""[^>]*>")
            Dim Name = System.Text.RegularExpressions.Regex.Match(M.Value, "name=""([^""]*)""")
            Dim Value = System.Text.RegularExpressions.Regex.Match(M.Value, "value=""([^""]*)""")
            If Name.Success Then Form(WebUtility.HtmlDecode(Name.Groups(1).Value)) = WebUtility.HtmlDecode(Value.Groups(1).Value)
        Next
        For Each F In Fields
            Form(F.Key) = F.Value
        Next
        Return Client.PostAsync(Path, New FormUrlEncodedContent(Form)).Result
    End Function

    ''' <summary>A JSON handler's reply to Action with the posted data.</summary>
    Public Function Json(ByVal Handler As String, ByVal Action As String, Optional ByVal Data As String = Nothing) As JsonElement
        Dim Fields As New Dictionary(Of String, String)
        If Data IsNot Nothing Then Fields("data") = Data
        Return JsonDocument.Parse(Post(Handler & "?Action=" & Action, Fields)).RootElement
    End Function
End Class
