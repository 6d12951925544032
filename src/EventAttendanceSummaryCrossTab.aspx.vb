' Requests a report for a positive GroupID in the query string over a date range, using the same
' flow as the other pages: Page_Load validates the group and sets default dates, then the button
' builds the URL and points the iframe at it. The range is sent as StartDate and EndDate.
Imports BizCubeMain.PrintMain.CrystalOutputFormat
Imports BizCubeMain.PrintMain

Public Class EventAttendanceSummaryCrossTab
    Inherits System.Web.UI.Page

    Dim GroupID As Integer

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' This is re-read on every request, so GroupID is set before btnGen_Click runs on a
        ' postback.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then

            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            ' Ending the response here skips the rest of the page, including any button handler.
            Response.End()
        End If

        If Not IsPostBack Then
            ' This only runs on first load, so dates the user picks survive postbacks; the default
            ' starts one month before now.
            DateFrom.DbSelectedDate = DateAdd(DateInterval.Month, -1, Now)
            DateTo.DbSelectedDate = Now
        End If

    End Sub
    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        ' If the selected value names no CrystalOutputFormat member, this throws before any URL is
        ' built.
        Dim OutputFormat As CrystalOutputFormat = System.Enum.Parse(GetType(CrystalOutputFormat), rblOutputFormat.SelectedValue)
        Dim SourceURL As String

        ' FirstDayOfWeekOffset is fixed at 0. Each date is "d MMM yyyy" text, URL-encoded so its
        ' spaces become "+".
        SourceURL = CrytalReport_Request(RID.Value, OutputFormat, "", "") & _
            "&@ParentGroupID=" & GroupID & _
            "&@FirstDayOfWeekOffset=" & 0 & _
            "&@StartDate=" & System.Web.HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & _
            "&@StartDate_DT=dt" & _
            "&@EndDate=" & System.Web.HttpUtility.UrlEncode(Format(DateTo.SelectedDate, "d MMM yyyy")) & _
            "&@EndDate_DT=dt"

        ' Changing Src makes the iframe fetch the new report URL.
        rptframe.Attributes("Src") = SourceURL

    End Sub
End Class
