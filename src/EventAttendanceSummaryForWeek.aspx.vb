' Requests a report for a positive GroupID in the query string using a single date sent as
' EventWeekDate. Page_Load rejects a missing group and seeds the date, and the button builds the
' URL and loads it into the iframe.
Imports BizCubeMain.PrintMain.CrystalOutputFormat
Imports BizCubeMain.PrintMain

Public Class EventAttendanceSummaryForWeek
    Inherits System.Web.UI.Page

    Dim GroupID As Integer

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' This is read on every request, postbacks included, so the click handler sees the current
        ' group.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            ' A missing or non-positive group ends the response with a plain message.
            Response.End()
        End If

        If Not IsPostBack Then
            ' On first load the date defaults to today; later postbacks keep the user's choice.
            DateFrom.DbSelectedDate = Now
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        ' This throws when the selected value is not a CrystalOutputFormat member.
        Dim OutputFormat As CrystalOutputFormat = System.Enum.Parse(GetType(CrystalOutputFormat), rblOutputFormat.SelectedValue)
        Dim SourceURL As String

        ' The date goes as URL-encoded "d MMM yyyy" text with an EventWeekDate_DT=dt pair, and
        ' FirstDayOfWeekOffset is fixed at 0.
        SourceURL = CrytalReport_Request(RID.Value, OutputFormat, "", "") & _
            "&@ParentGroupID=" & GroupID & _
            "&@FirstDayOfWeekOffset=" & 0 & _
            "&@EventWeekDate=" & System.Web.HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & _
            "&@EventWeekDate_DT=dt"

        rptframe.Attributes("Src") = SourceURL

    End Sub
End Class
