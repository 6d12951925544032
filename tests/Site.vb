Imports System.Net
Imports System.Net.Http
Imports System.Text.Json
Imports System.Text.RegularExpressions

''' <summary>The started site (start.sh), reached over HTTP on 127.0.0.1 as a browser would.</summary>
Public Class Site
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")

    ''' <summary>What Debian's chromium sends.</summary>
    Public Const UserAgent As String = "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.0.0 Safari/537.36"

    Public ReadOnly Cookies As New CookieContainer
    Public ReadOnly Client As HttpClient

    Public Sub New(Optional ByVal LoginID As Integer = 0)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = False}) With {
            .BaseAddress = New Uri(BaseUrl), .Timeout = TimeSpan.FromMinutes(3)}
        Client.DefaultRequestHeaders.UserAgent.ParseAdd(UserAgent)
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
    ''' Opens Path and posts its form back as a browser does: every field it holds that a browser
    ''' sends (inputs but buttons, ticked boxes, each select's chosen options, text areas), changed by
    ''' Fields (e.g. a button's name and text, or __EVENTTARGET; Nothing leaves a field out).
    ''' </summary>
    Public Function PostBack(ByVal Path As String, ByVal Fields As Dictionary(Of String, String), Optional ByVal Page As String = Nothing) As HttpResponseMessage
        If Page Is Nothing Then Page = GetText(Path)
        Dim Form As New List(Of KeyValuePair(Of String, String))
        Page = Regex.Replace(Page, "<script\b.*?</script>|<!--.*?-->", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        For Each M As Match In Regex.Matches(Page, "<(?<k>select)\b(?<a>" & TagBody & ")>(?<c>.*?)</select>|<(?<k>textarea)\b(?<a>" & TagBody & ")>(?<c>.*?)</textarea>|<(?<k>input)\b(?<a>" & TagBody & ")>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim Tag = M.Groups("a").Value, Name = Attr(Tag, "name"), Kind = If(Attr(Tag, "type"), "text").ToLower()
            If Name Is Nothing OrElse Flag(Tag, "disabled") Then Continue For
            Select Case M.Groups("k").Value.ToLower()
                Case "textarea"
                    Form.Add(New KeyValuePair(Of String, String)(Name, WebUtility.HtmlDecode(Regex.Replace(M.Groups("c").Value, "^\r?\n", ""))))
                Case "select"
                    Dim Options = Regex.Matches(M.Groups("c").Value, "<option\b(" & TagBody & ")>([^<]*)", RegexOptions.IgnoreCase).Cast(Of Match)().ToList()
                    Dim Chosen = Options.Where(Function(O) Flag(O.Groups(1).Value, "selected")).ToList()
                    If Not Flag(Tag, "multiple") Then Chosen = If(Chosen.Count > 0, {Chosen.Last()}, Options.Take(1)).ToList()
                    For Each O In Chosen
                        Form.Add(New KeyValuePair(Of String, String)(Name, If(Attr(O.Groups(1).Value, "value"), WebUtility.HtmlDecode(O.Groups(2).Value).Trim())))
                    Next
                Case Else
                    If {"submit", "button", "image", "reset", "file"}.Contains(Kind) Then Continue For
                    If (Kind = "checkbox" OrElse Kind = "radio") AndAlso Not Flag(Tag, "checked") Then Continue For
                    Form.Add(New KeyValuePair(Of String, String)(Name, If(Attr(Tag, "value"), If(Kind = "checkbox" OrElse Kind = "radio", "on", ""))))
            End Select
        Next
        For Each F In Fields
            Dim At = Form.FindIndex(Function(P) P.Key = F.Key)
            Form.RemoveAll(Function(P) P.Key = F.Key)
            If F.Value IsNot Nothing Then Form.Insert(If(At < 0, Form.Count, At), New KeyValuePair(Of String, String)(F.Key, F.Value))
        Next
        Return Client.PostAsync(Path, New FormUrlEncodedContent(Form)).Result
    End Function

    ''' <summary>A tag's attributes: anything up to its end, quoted values included.</summary>
    Private Const TagBody As String = "(?:[^>""']|""[^""]*""|'[^']*')*"

    ''' <summary>The value of a tag's attribute, or Nothing.</summary>
    Private Shared Function Attr(ByVal Tag As String, ByVal Name As String) As String
        Dim M = Regex.Match(Tag, "(?:^|\s)" & Name & "\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+))", RegexOptions.IgnoreCase)
        Return If(M.Success, WebUtility.HtmlDecode(M.Groups(1).Value & M.Groups(2).Value & M.Groups(3).Value), Nothing)
    End Function

    ''' <summary>Whether a tag has a boolean attribute such as checked, outside the quoted values.</summary>
    Private Shared Function Flag(ByVal Tag As String, ByVal Name As String) As Boolean
        Return Regex.IsMatch(Regex.Replace(Tag, """[^""]*""|'[^']*'", """"""), "(?:^|\s)" & Name & "(?:\s*=|\s|/|$)", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>A JSON handler's reply to Action with the posted data.</summary>
    Public Function Json(ByVal Handler As String, ByVal Action As String, Optional ByVal Data As String = Nothing) As JsonElement
        Dim Fields As New Dictionary(Of String, String)
        If Data IsNot Nothing Then Fields("data") = Data
        Return JsonDocument.Parse(Post(Handler & "?Action=" & Action, Fields)).RootElement
    End Function
End Class
