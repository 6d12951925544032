' Generates a report for one group as a PDF inside an iframe on the page. Page_Load requires a
' positive GroupID in the query string. The button handler asks CrytalReport_Request for a report
' URL and then appends GroupID as a report parameter.
Option Explicit On
Option Strict On
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BizCubeMain.ctcModule
Imports BizCubeMain.ctcModule.modTemplate
Imports BizCubeMain.PrintMain


Partial Class EventCourseDetailsReport
    Inherits System.Web.UI.Page

    Private GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing or non-numeric GroupID becomes 0, which is rejected below.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            ' Response.End stops the request here, so no page markup follows the message.
            Response.End()
        End If
        If (Not IsPostBack) Then
            'One time actions here.
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim myRID As String = RID.Value
        Dim OutputFormat As CrystalOutputFormat = CrystalOutputFormat.PDF
        Dim strPassKey As String = ""
        Dim ErrMessage As String = ""
        ' The report parameter is added even when the request failed. That is harmless because the
        ' URL is discarded on error.
        Dim strSrc As String = CrytalReport_Request(myRID, OutputFormat, strPassKey, ErrMessage) & "&@GroupID=" & GroupID
        If Not String.IsNullOrEmpty(ErrMessage) Then
            ' The error is JavaScript-encoded so quotes or line breaks inside it cannot break the
            ' alert call.
            ClientScript.RegisterStartupScript(Me.GetType(), "RptErr", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ErrMessage) & "');", True)
            Exit Sub
        End If
        ' The iframe loads the report only after a successful request.
        rptframe.Attributes("Src") = strSrc
    End Sub
End Class
