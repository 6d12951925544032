' Stand-in for the hosting portal's sign-in library (IGWebAppSecure), a sign-in service that is not
' rebuilt here: SignIn.ashx (SignInHandler) keeps the login id in a cookie, and Main reads it back.
Imports System.Web

Namespace IGWebAppSecure

    Public Module Main

        Friend Const LoginCookie As String = "IGWebAppSecure_LoginID"

        ''' <summary>The login id of the signed-in user, 0 when nobody is signed in.</summary>
        Public Function GetCurrentLoginID() As Integer
            Dim Context As HttpContext = HttpContext.Current
            If Context Is Nothing Then Return 0
            Dim Cookie As HttpCookie = Context.Request.Cookies(LoginCookie)
            Dim LoginID As Integer
            If Cookie Is Nothing OrElse Not Integer.TryParse(Cookie.Value, LoginID) OrElse LoginID < 0 Then Return 0
            Return LoginID
        End Function

        ''' <summary>The application's virtual path, the same for pages and handlers.</summary>
        Public Function GetReqAppPath() As String
            Return HttpRuntime.AppDomainAppVirtualPath
        End Function

        Public Function JSPopupWindowCall(ByVal URL As String, ByVal WindowName As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Resizable As Boolean, ByVal ScrollBars As Boolean, ByVal Centered As Boolean, ByVal Focus As Boolean) As String
            Dim Features As String = "width=" & Width & ",height=" & Height & ",resizable=" & If(Resizable, "yes", "no") & ",scrollbars=" & If(ScrollBars, "yes", "no")
            If Centered Then Features &= ",left=' + (screen.width - " & Width & ") / 2 + ',top=' + (screen.height - " & Height & ") / 2 + '"
            Return "var w = window.open('" & Replace(URL, "'", "\'") & "', '" & WindowName & "', '" & Features & "')" & If(Focus, "; if (w) w.focus()", "")
        End Function

    End Module

    ''' <summary>Only imported by the module's files.</summary>
    Public Module iaSecure
    End Module

    ''' <summary>A link button that navigates to URL.</summary>
    Public Class RedirectLinkButton
        Inherits LinkButton

        Public Property URL As String
            Get
                Return CStr(If(ViewState("URL"), ""))
            End Get
            Set(ByVal value As String)
                ViewState("URL") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If URL <> "" Then
                writer.AddAttribute(HtmlTextWriterAttribute.Href, ResolveClientUrl(URL))
                OnClientClick = ""
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

    End Class

    ''' <summary>
    ''' The stand-in sign-in page: GET shows a form, POST with LoginID signs in (0 signs out) and
    ''' goes on to ReturnUrl.
    ''' </summary>
    Public Class SignInHandler
        Implements IHttpHandler

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim Request As HttpRequest = context.Request
            If Request.HttpMethod = "POST" Then
                Dim LoginID As Integer
                Integer.TryParse(Request.Form("LoginID"), LoginID)
                Dim Cookie As New HttpCookie(LoginCookie, CStr(LoginID)) With {.HttpOnly = True, .Path = "/"}
                If LoginID <= 0 Then Cookie.Expires = Now.AddDays(-1)
                context.Response.Cookies.Add(Cookie)
                Dim ReturnUrl As String = Request.Form("ReturnUrl")
                If ReturnUrl <> "" AndAlso ReturnUrl.StartsWith("/") AndAlso Not ReturnUrl.StartsWith("//") Then
                    context.Response.Redirect(ReturnUrl, False)
                Else
                    context.Response.ContentType = "text/plain"
                    context.Response.Write(If(LoginID > 0, "Signed in as login " & LoginID, "Signed out"))
                End If
                Return
            End If
            context.Response.ContentType = "text/html"
            context.Response.Write("<html><body><form method=""post"">Login ID <input name=""LoginID"" /><input type=""hidden"" name=""ReturnUrl"" value=""" &
                HttpUtility.HtmlAttributeEncode(Request.QueryString("ReturnUrl")) & """ /><input type=""submit"" value=""Sign in"" /></form></body></html>")
        End Sub

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace

Namespace IGWebAppSecure.IGWebAppSecure
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modData
    End Module
    ''' <summary>Only imported by the module's files.</summary>
    Public Module modSupport
    End Module
End Namespace
