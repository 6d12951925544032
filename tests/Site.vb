Imports System.Net
Imports System.Net.Http

''' <summary>The started site (start.sh), reached over HTTP on 127.0.0.1 as a browser would.</summary>
Public Class Site
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")

    Public ReadOnly Cookies As New CookieContainer
    Public ReadOnly Client As HttpClient

    Public Sub New()
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = False}) With {
            .BaseAddress = New Uri(BaseUrl), .Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    Public Function GetText(ByVal Path As String) As String
        Return Client.GetStringAsync(Path).Result
    End Function
End Class
