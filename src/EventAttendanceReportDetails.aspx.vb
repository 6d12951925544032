' Builds a report request URL from a chosen output format, a positive GroupID taken from the query
' string and a date range, and loads that URL into an iframe. Page_Load runs first on every
' request: it checks the group and, on first load only, fills in default dates. btnGen_Click then
' reads the stored GroupID and the pickers.
Imports BizCubeMain.PrintMain.CrystalOutputFormat
Imports BizCubeMain.PrintMain

Public Class EventAttendanceReportDetails
    Inherits System.Web.UI.Page

    Dim GroupID As Integer

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' This is read again on postbacks as well, so the click handler always has it; any
        ' fallback of 0 is rejected just below.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then

            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            ' Response.End stops the page here, so no report can be requested without a valid
            ' group.
            Response.End()
        End If

        If Not IsPostBack Then
            ' The default range is the past month. DateAdd clamps to month end, so going back one
            ' month from the 31st lands on the last day of a shorter month.
            DateFrom.DbSelectedDate = DateAdd(DateInterval.Month, -1, Now)
            DateTo.DbSelectedDate = Now
        End If
    End Sub

    Private Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        ' Enum.Parse throws if the selected value is not a CrystalOutputFormat member.
        Dim OutputFormat As CrystalOutputFormat = System.Enum.Parse(GetType(CrystalOutputFormat), rblOutputFormat.SelectedValue)
        Dim SourceURL As String

        ' Dates are written as "d MMM yyyy" and URL-encoded, which turns their spaces into "+";
        ' each date has a _DT=dt pair after it, and EventName is sent empty.
        SourceURL = CrytalReport_Request(RID.Value, OutputFormat, "", "") & _
            "&@ParentGroupID=" & GroupID & _
            "&@FirstDayOfWeekOffset=" & 0 & _
            "&@FromDate=" & System.Web.HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & _
            "&@FromDate_DT=dt" & _
            "&@ToDate=" & System.Web.HttpUtility.UrlEncode(Format(DateTo.SelectedDate, "d MMM yyyy")) & _
            "&@ToDate_DT=dt" & _
            "&@EventName="

        rptframe.Attributes("Src") = SourceURL

    End Sub
End Class
