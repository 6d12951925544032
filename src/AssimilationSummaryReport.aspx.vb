Imports BizCubeMain.PrintMain
Imports System.Web.UI
Public Class AssimilationSummaryReport
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sets the year to the current year on the first load only, so a year the user has edited
    ''' survives postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            txtYear.Text = Year(Now)
        End If
    End Sub

    Private Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim sReportID As String
        Dim sPrintFormat As CrystalOutputFormat
        Dim sRecordSelectionFormula As String
        Dim sReportParams As String
        Dim sErrMsg As String

        sReportID = Me.RID.Value
        sPrintFormat = CrystalOutputFormat.PDF
        sRecordSelectionFormula = ""
        sErrMsg = ""

        ' The report URL comes from CrytalReport_Request for PDF output with an empty selection
        ' formula, and the year is then appended as the @year parameter.
        sReportParams = String.Concat(CrytalReport_Request(sReportID, sPrintFormat, sRecordSelectionFormula, sErrMsg), "&@year=", txtYear.Text)
        ' On error, an alert is shown and the frame source is left unchanged. The message is
        ' JavaScript-encoded so it stays inside the string literal.
        If Not String.IsNullOrEmpty(sErrMsg) Then
            ClientScript.RegisterStartupScript(Me.GetType(), "RptErr", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(sErrMsg) & "');", True)
            Exit Sub
        End If
        Me.rptframe.Attributes("Src") = sReportParams
    End Sub
End Class
