' Shows an overall attendance report for a group over a from/to date range. Page_Load requires a
' positive GroupID and, on the first request only, sets the range to the past month ending today.
' btnGen_Click sends both dates with the stored GroupID in the report URL assigned to rptframe.
Imports System.Web
Imports BizCubeMain.PrintMain
Imports iKnowledgeBase.modDataStd
Imports iControls.BizCubeInterface
Imports System.Web.HttpContext
Imports iKnowledgeBase.modPublic

Public Class EventAttendanceOverallReport
    Inherits System.Web.UI.Page
    Private GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            Response.End()
        End If
        If Not IsPostBack Then
            ' The from-date is one calendar month before now, moved back to the last day of the
            ' month when that month is shorter.
            DateFrom.DbSelectedDate = DateAdd(DateInterval.Month, -1, Now)
            DateTo.DbSelectedDate = Now
        End If
    End Sub

    Private Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim o As CrystalOutputFormat = [Enum].Parse(GetType(BizCubeMain.PrintMain.CrystalOutputFormat), rblOutputFormat.SelectedValue)
        Dim Url As String = CrytalReport_Request(RID.Value, o) & "&@ParentGroupID=" & GroupID & "&@FirstDayOfWeekOffset=0" & "&@FromDate=" & HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & "&@FromDate_DT=dt" & "&@ToDate=" & HttpUtility.UrlEncode(Format(DateTo.SelectedDate, "d MMM yyyy")) & "&@ToDate_DT=dt"
        rptframe.Attributes("Src") = Url
    End Sub

End Class
