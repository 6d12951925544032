Imports System.Web
Imports System.Web.Services

Public Class InitModule : Implements System.Web.IHttpHandler

    ''' <summary>
    ''' The handler runs modSupport.InitModule and answers in plain text: "OK" on success, or "Err:"
    ''' followed by the collected message.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim sErrMsg As String = ""
        context.Response.ContentType = "text/plain"
        If modSupport.InitModule(sErrMsg) Then
            context.Response.Write("OK")
        Else
            context.Response.Write("Err:" & sErrMsg)
        End If
    End Sub

    ''' <summary>
    ''' Returning False makes ASP.NET create a new handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
