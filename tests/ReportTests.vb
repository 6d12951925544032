Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The report pages: each builds its report request from the user's choices and points its frame at it.</summary>
Public Class ReportTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own login, group and
    ''' signed-in user.
    ''' </summary>
    Private ReadOnly Login As Integer = Db.NewLoginID()
    ''' <summary>
    ''' Unique group name. It also serves as the member role's tag name.
    ''' </summary>
    Private ReadOnly GroupName As String = Db.Unique("Life Group ")
    Private ReadOnly GroupID As Integer
    Private ReadOnly User As Site

    Public Sub New()
        GroupID = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName, GroupType) VALUES (@p0, 'Life Group'); SELECT SCOPE_IDENTITY();", GroupName))
        ' The role tag is named after the group, and bitmask 2 goes with the Member role.
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Member', 2)", GroupID, GroupName)
        Dim RoleID = Db.NewPerson("Reporter " & GroupName, Login)
        ' Tagging the new person with that tag joins them to the group. The ad hoc page relies on
        ' this to list the group.
        Db.Scalar("INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p1)", RoleID, GroupName)
        ' Passing the login makes the Site sign in first, so the report pages run as this user.
        User = New Site(Login)
    End Sub

    ''' <summary>Opens Page, posts it back with Fields and the named button, and returns the frame's address.</summary>
    Private Function Generate(ByVal Page As String, ByVal Fields As Dictionary(Of String, String), Optional ByVal Button As String = "btnGen", Optional ByVal Frame As String = "rptframe") As String
        ' PostBack leaves submit inputs out when it scrapes the form, so the button's name must be
        ' added for the page to see the post as its click. This writes into the caller's
        ' dictionary.
        Fields(Button) = "x"
        Dim Html = User.PostBack(Page, Fields).Content.ReadAsStringAsync().Result
        ' The pattern expects id before src within the iframe tag. The captured src is then
        ' HTML-decoded so &amp; separators become real ampersands.
        Dim Src = Regex.Match(Html, "<iframe[^>]*id=""" & Frame & """[^>]*src=""([^""]*)""", RegexOptions.IgnoreCase)
        ' The whole page becomes the failure message, which shows any validation text that stopped
        ' the frame from being set.
        Assert.True(Src.Success, Html)
        Return WebUtility.HtmlDecode(Src.Groups(1).Value)
    End Function

    ''' <summary>The viewer's page for a request: the report id, format and its parameters.</summary>
    Private Function View(ByVal Src As String) As String
        ' Decoded so that parameter values compare as plain text.
        Return WebUtility.HtmlDecode(User.GetText(Src))
    End Function

    <Fact>
    Public Sub DetailsReport_CarriesGroupAndDateRange()
        ' Dates are posted in ISO form, and the viewer echoes them as day, short month and year.
        Dim Src = Generate("EventAttendanceReportDetails.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"DateFrom", "2026-03-01"}, {"DateTo", "2026-03-31"}, {"rblOutputFormat", "HTML4"}})
        Dim Report = View(Src)
        Assert.Contains("Report EventAttendanceReportDetails", Report)
        Assert.Contains("Format: HTML4", Report)
        Assert.Contains("@ParentGroupID = " & GroupID, Report)
        Assert.Contains("@FromDate = 1 Mar 2026", Report)
        Assert.Contains("@ToDate = 31 Mar 2026", Report)
    End Sub

    <Fact>
    Public Sub ReportPages_WithoutGroup_AnswerWithTheirMessage()
        ' With GroupID=0, each page's entire body must be this message.
        For Each Page In {"EventAttendanceReportDetails", "EventAttendanceSummaryCrossTab", "EventAttendanceSummaryForWeek", "EventCourseDetailsReport",
                          "EventCourseSummaryReport", "PRNG", "iViewEventAttendanceDetailedStatistic", "iViewEventAttendanceKPI",
                          "iViewEventAttendanceOverAllReport", "iViewEventAttendanceReportbyGroupID", "EventAttendanceAd_hoc"}
            Assert.Equal("GroupID needs to be specified for this report to be generated.", User.GetText(Page & ".aspx?GroupID=0"))
        Next
    End Sub

    <Fact>
    Public Sub CrossTab_SendsStartAndEndDates()
        ' The cross tab names its range @StartDate and @EndDate rather than @FromDate and @ToDate.
        Dim Report = View(Generate("EventAttendanceSummaryCrossTab.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"DateFrom", "2026-02-01"}, {"DateTo", "2026-02-28"}, {"rblOutputFormat", "PDF"}}))
        Assert.Contains("Format: PDF", Report)
        Assert.Contains("@StartDate = 1 Feb 2026", Report)
        Assert.Contains("@EndDate = 28 Feb 2026", Report)
    End Sub

    <Fact>
    Public Sub SummaryForWeek_SendsTheWeekDate()
        Dim Report = View(Generate("EventAttendanceSummaryForWeek.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"DateFrom", "2026-04-05"}, {"rblOutputFormat", "PDF"}}))
        Assert.Contains("@EventWeekDate = 5 Apr 2026", Report)
        Assert.Contains("@ParentGroupID = " & GroupID, Report)
    End Sub

    <Fact>
    Public Sub CourseReports_SendTheGroup()
        For Each Page In {"EventCourseDetailsReport", "EventCourseSummaryReport"}
            ' Course reports post no fields of their own, so only the group goes through.
            Dim Report = View(Generate(Page & ".aspx?GroupID=" & GroupID, New Dictionary(Of String, String)))
            Assert.Contains("Report " & Page, Report)
            Assert.Contains("@GroupID = " & GroupID, Report)
        Next
    End Sub

    <Fact>
    Public Sub Prng_SendsGroupAndDates()
        ' PRNG calls its group parameter @GID. No output format is posted, so the page's own
        ' default is used.
        Dim Report = View(Generate("PRNG.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"DateFrom", "2026-01-04"}, {"DateTo", "2026-01-11"}}))
        Assert.Contains("@GID = " & GroupID, Report)
        Assert.Contains("@StartDate = 4 Jan 2026", Report)
        Assert.Contains("@EndDate = 11 Jan 2026", Report)
    End Sub

    <Fact>
    Public Sub IViewReports_SendTheirDates()
        Dim Report = View(Generate("iViewEventAttendanceDetailedStatistic.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"DateFrom", "2026-05-10"}, {"rblOutputFormat", "PDF"}}))
        Assert.Contains("@Date = 10 May 2026", Report)
        Report = View(Generate("iViewEventAttendanceOverAllReport.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"DateFrom", "2026-05-01"}, {"DateTo", "2026-05-31"}, {"rblOutputFormat", "PDF"}}))
        Assert.Contains("@FromDate = 1 May 2026", Report)
        Assert.Contains("@ToDate = 31 May 2026", Report)
        Report = View(Generate("iViewEventAttendanceReportbyGroupID.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"DateFrom", "2026-05-17"}, {"rblOutputFormat", "PDF"}}))
        Assert.Contains("@GroupID = " & GroupID, Report)
        Assert.Contains("@ForWeek = 17 May 2026", Report)
    End Sub

    <Fact>
    Public Sub Kpi_ListsTheYearsSundaysAndSendsTheChosenWeek()
        Dim Page = User.GetText("iViewEventAttendanceKPI.aspx?GroupID=" & GroupID)
        Dim Year = Date.Now.Year
        ' The year list must start with the current year, followed by the previous one.
        Assert.Matches("<option[^>]*>" & Year & "</option>\s*<option[^>]*>" & (Year - 1) & "</option>", Page)
        ' DayOfWeek counts Sunday as 0, so (7 - day) Mod 7 gives the days to the first Sunday. If
        ' the first of January is a Monday, that is 6; if it is a Sunday, it is 0 and the day
        ' itself is kept.
        Dim FirstSunday = New Date(Year, 1, 1).AddDays((7 - New Date(Year, 1, 1).DayOfWeek) Mod 7)
        Assert.Contains(">" & FirstSunday.ToString("d MMM yyyy") & "</option>", Page)
        ' Chooses the Weekly type with that Sunday. The viewer should receive the Sunday as @Date
        ' and the year as @Year.
        Dim Report = View(Generate("iViewEventAttendanceKPI.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"ddlyearly", CStr(Year)}, {"ddlreporttype", "Weekly"}, {"ddlweekly", FirstSunday.ToString("d MMM yyyy")}, {"rblOutputFormat", "PDF"}}))
        Assert.Contains("@Date = " & FirstSunday.ToString("d MMM yyyy"), Report)
        Assert.Contains("@Year = " & Year, Report)
    End Sub

    <Fact>
    Public Sub AdHoc_ListsTheUsersGroupsAndStatTypes()
        Dim Page = User.GetText("EventAttendanceAd_hoc.aspx?GroupID=" & GroupID)
        ' The group is listed because the constructor tagged the user into it.
        Assert.Contains(">" & GroupName & "</option>", Page)
        Dim Year = Date.Now.Year
        Dim Sunday = New Date(Year, 1, 1).AddDays((7 - New Date(Year, 1, 1).DayOfWeek) Mod 7).ToString("d MMM yyyy")
        Dim Report = View(Generate("EventAttendanceAd_hoc.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"ddlViewType", "Group"}, {"ddlGroup", CStr(GroupID)}, {"ddlyear", CStr(Year)}, {"ddlFromDate", Sunday}, {"ddlToDate", Sunday}}))
        ' The trailing "<" stops a longer id that begins with this one from matching.
        Assert.Contains("@GroupID = " & GroupID & "<", Report)
        Assert.Contains("@StartDate = " & Sunday, Report)
        ' @StartDate_DT is expected as the literal text dt.
        Assert.Contains("@StartDate_DT = dt", Report)
        ' Posting __EVENTTARGET as ddlViewType replays the dropdown's auto-postback. That should
        ' refill the choices with stat types such as Worship.
        Page = User.PostBack("EventAttendanceAd_hoc.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "ddlViewType"}, {"ddlViewType", "Stat Type"}, {"ddlyear", CStr(Year)}}).Content.ReadAsStringAsync().Result
        Assert.Contains(">Worship</option>", Page)
    End Sub

    <Fact>
    Public Sub OverallReport_OpensPrintHtmlUnlessTheRangeRunsBackwards()
        Dim Fields As New Dictionary(Of String, String) From {{"dteFrom", "2026-06-01"}, {"dteTo", "2026-06-30"}}
        ' This page uses its own button and frame names, so both are passed in.
        Dim Src = Generate("OverallAttendanceReport.aspx?GroupID=" & GroupID, Fields, "btnGenerate", "fmPrintPDF")
        ' P1 is the group id. P2 follows; its value is not checked here.
        Assert.StartsWith("PrintHTML.aspx?RP=OverallAttendance&P1=" & GroupID & "&P2=", Src)
        Dim Report = User.GetText(Src)
        Assert.Contains("Report OverallAttendance", Report)
        Assert.Contains("Param1: " & GroupID, Report)
        ' Read with GetText rather than View, so the quotes are still HTML-encoded.
        Assert.Contains("Recipients: Target LIKE N&#39;%&#39;", Report)
        ' A range of a single day still opens the frame.
        Assert.StartsWith("PrintHTML.aspx?", Generate("OverallAttendanceReport.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"dteFrom", "2026-06-15"}, {"dteTo", "2026-06-15"}}, "btnGenerate", "fmPrintPDF"))
        ' The button is listed directly because this post does not go through Generate. With the
        ' range reversed, the frame must get no src.
        Fields = New Dictionary(Of String, String) From {{"dteFrom", "2026-06-30"}, {"dteTo", "2026-06-01"}, {"btnGenerate", "x"}}
        Dim Html = User.PostBack("OverallAttendanceReport.aspx?GroupID=" & GroupID, Fields).Content.ReadAsStringAsync().Result
        Assert.DoesNotMatch("id=""fmPrintPDF""[^>]*src=", Html)
    End Sub

    <Fact>
    Public Sub AssimilationReports_SendTheirFilters()
        ' An empty txtAgeTo is expected to reach the report as 0.
        Dim Report = View(Generate("assimilationDetail.aspx", New Dictionary(Of String, String) From {{"txtAgeFrom", "18"}, {"txtAgeTo", ""}, {"txtLocation", "North"}}))
        Assert.Contains("Report assimilationDetail", Report)
        Assert.Contains("@AgeFrom = 18", Report)
        Assert.Contains("@AgeTo = 0", Report)
        Assert.Contains("@Location = North", Report)
        Report = View(Generate("AssimilationSummaryReport.aspx", New Dictionary(Of String, String) From {{"txtYear", "2025"}}))
        Assert.Contains("Report AssimilationSummaryReport", Report)
        Assert.Contains("@year = 2025", Report)
    End Sub
End Class
