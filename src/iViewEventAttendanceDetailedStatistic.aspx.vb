' Lets a user pick one date and shows a detailed attendance statistics report for the group named
' in the query string. Page_Load turns away requests without a positive GroupID and sets the date
' only on first load. btnGen_Click then builds the report URL from the stored GroupID and the
' chosen date and sets it as the source of rptframe.
Imports System.Web
Imports BizCubeMain.PrintMain
Imports iKnowledgeBase.modDataStd
Imports iControls.BizCubeInterface
Imports System.Web.HttpContext
Imports iKnowledgeBase.modPublic

Public Class EventAttendanceDetailedStatistic
    Inherits System.Web.UI.Page
    Private GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        ' Response.End stops the request here, so no later handler runs with a GroupID of zero or
        ' less.
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            Response.End()
        End If
        If Not IsPostBack Then
            DateFrom.DbSelectedDate = Now
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim o As CrystalOutputFormat = [Enum].Parse(GetType(BizCubeMain.PrintMain.CrystalOutputFormat), rblOutputFormat.SelectedValue)
        ' The date is URL-encoded because the d MMM yyyy format contains spaces.
        Dim Url As String = CrytalReport_Request(RID.Value, o) & "&@ParentGroupID=" & GroupID & "&@Date=" & HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & "&@Date_DT=dt" & "&@FirstDayOfWeekOffset=0"
        rptframe.Attributes("Src") = Url
    End Sub

End Class
