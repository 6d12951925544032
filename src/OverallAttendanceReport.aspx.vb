Imports System.Web.UI

''' <summary>
''' Lets the user pick a date range, then points a frame at PrintHTML with the report ID, group and
''' dates.
''' </summary>
Public Class OverallAttendanceReport
    Inherits System.Web.UI.Page
    Private ReportID As String
    Private GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This is read on every load, postbacks included, so the click handler sees it; a missing
        ' value becomes 0.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)

        Me.dteFrom.Calendar.FirstDayOfWeek = WebControls.FirstDayOfWeek.Monday
        Me.dteTo.Calendar.FirstDayOfWeek = WebControls.FirstDayOfWeek.Monday

    End Sub

    Protected Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click

        ' The report ID comes from a hidden field, not the query string.
        ReportID = NZStr(hdReportID.Value, "")

        ' The frame is pointed only when both dates are set and To is not before From; otherwise
        ' it keeps its previous source.
        If Me.dteTo.SelectedDate >= Me.dteFrom.SelectedDate And (Not Me.dteFrom.IsEmpty And Not Me.dteTo.IsEmpty) Then
            ' PrintHTML reads these as RP, P1, P2 and P3, with the dates in their default string
            ' form.
            fmPrintPDF.Attributes("Src") = "PrintHTML.aspx?RP=" & ReportID & "&P1=" & GroupID & "&P2=" & Me.dteFrom.SelectedDate & "&P3=" & Me.dteTo.SelectedDate()
        End If
    End Sub


End Class
