Imports System.Data.SqlClient

Public Class RegStatusCheck
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The load handler does no work on either first load or postback.
        If Not IsPostBack Then

        End If
    End Sub

End Class
