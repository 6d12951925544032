' Shows an attendance report for one group and one week, chosen by a single date. Page_Load
' requires a positive GroupID and sets the date to today on first load. btnGen_Click passes
' GroupID, an empty event name and the encoded week date in the report URL set on rptframe.
Imports System.Web
Imports BizCubeMain.PrintMain
Imports iKnowledgeBase.modDataStd
Imports iControls.BizCubeInterface
Imports System.Web.HttpContext
Imports iKnowledgeBase.modPublic

Public Class EventAttendanceReportbyGroupID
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
            DateFrom.DbSelectedDate = Now
        End If
    End Sub

    Private Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim o As CrystalOutputFormat = [Enum].Parse(GetType(BizCubeMain.PrintMain.CrystalOutputFormat), rblOutputFormat.SelectedValue)
        ' Unlike the other report pages, this one sends @GroupID rather than @ParentGroupID, and
        ' @EventName is sent as two single quotes.
        Dim Url As String = CrytalReport_Request(RID.Value, o) & "&@GroupID=" & GroupID & "&@EventName=''&@FirstDayOfWeekOffset=0" & "&@ForWeek=" & HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & "&@ForWeek_DT=dt"
        rptframe.Attributes("Src") = Url
    End Sub

End Class
