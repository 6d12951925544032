' Builds a KPI attendance report URL for a group, over a period chosen as weekly, monthly,
' quarterly or yearly. Page_Load checks GroupID and, on first load only, fills the year list and
' then the week list for the selected year. Changing the report type switches which period lists
' show, and changing the year rebinds the weeks only in weekly mode. btnGen_Click reads every list
' and sends its value as a parameter to the report frame.
Imports System.Web
Imports System.Web.UI.WebControls

Imports BizCubeMain.PrintMain
Imports iKnowledgeBase.modDataStd
Imports iControls.BizCubeInterface
Imports System.Web.HttpContext
Imports iKnowledgeBase.modPublic


Public Class EventAttendanceKPI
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
            ' The order matters because bindWeek reads ddlyearly.SelectedValue, so years must be
            ' bound first; with no explicit selection the first item, the current year, is used.
            bindYear()
            bindWeek(ddlyearly.SelectedValue)
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim o As CrystalOutputFormat = [Enum].Parse(GetType(BizCubeMain.PrintMain.CrystalOutputFormat), rblOutputFormat.SelectedValue)
        Dim Url As String = CrytalReport_Request(RID.Value, o) & "&@ParentGroupID=" & GroupID
        Url = Url & "&@Year=" & ddlyearly.SelectedValue
        Url = Url & "&@ReportType=" & ddlreporttype.SelectedValue
        ' The weekly value is parsed back with CDate from the text bindWeek stored, then
        ' reformatted and encoded because it contains spaces.
        Url = Url & "&@Date=" & HttpUtility.UrlEncode(Format(CDate(ddlweekly.SelectedValue), "d MMM yyyy"))
        Url = Url & "&@Date_DT=dt"

        ' Month, quarter and week are all sent whatever @ReportType is, even when their lists are
        ' hidden.
        Url = Url & "&@Month=" & ddlmonthly.SelectedValue
        Url = Url & "&@Quarter=" & ddlquarterly.SelectedValue
        Url = Url & "&@FirstDayOfWeekOffset=0"
        rptframe.Attributes("Src") = Url
    End Sub

    Protected Sub ddlreporttype_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlreporttype.SelectedIndexChanged
        Select Case ddlreporttype.SelectedValue
            Case "Weekly"
                ddlweekly.Visible = True
                ' Weeks are rebound here because a year change made outside weekly mode does not
                ' refresh them.
                bindWeek(ddlyearly.SelectedValue)
                ddlmonthly.Visible = False
                ddlquarterly.Visible = False
                ddlyearly.Visible = True
            Case "Monthly"
                ddlweekly.Visible = False
                ddlmonthly.Visible = True
                ddlquarterly.Visible = False
                ddlyearly.Visible = True
            Case "Quarterly"
                ddlweekly.Visible = False
                ddlmonthly.Visible = False
                ddlquarterly.Visible = True
                ddlyearly.Visible = True
            Case "Yearly"
                ddlweekly.Visible = False
                ddlmonthly.Visible = False
                ddlquarterly.Visible = False
                ddlyearly.Visible = True
        End Select
    End Sub

    Protected Sub bindYear()

        Dim YearNow As Integer = Now.Year
        Dim Yr As Date
        Dim arr As New ArrayList
        ' Collects the current year Y and the two before it as Y-2, Y-1, Y; the reverse puts Y
        ' first so it becomes the default selection.
        For i = -2 To 0
            Yr = DateAdd(DateInterval.Year, i, Now)
            arr.Add(Yr.Year)
        Next
        Dim arrayYear() = arr.ToArray()
        Array.Reverse(arrayYear)
        Dim Year As Integer
        For Each Year In arrayYear
            ddlyearly.Items.Add(Year.ToString)
        Next
    End Sub

    Protected Sub bindWeek(SelectYear As String)
        Dim SQL As String = "SELECT * FROM dbo.fnAtt_GetDateForLastDayOfWeekForYear(" & SQLQuotes(SelectYear, DBType.DBStringN) & ")"
        Dim dr As DataTable = Nothing
        ' The list is cleared before the query, so an empty result leaves no weeks from a
        ' previously chosen year.
        ddlweekly.Items.Clear()
        If ExecSQLDR(SQL, dr) > 0 Then
            For i = 0 To dr.Rows.Count - 1
                ' Each item's text and value is the LastDayOfWeek date as d MMM yyyy, the form
                ' btnGen_Click parses with CDate.
                ddlweekly.Items.Insert(i, Format(dr.Rows(i)("LastDayOfWeek"), "d MMM yyyy"))
            Next
            ddlweekly.DataBind()
        End If


    End Sub

    Protected Sub ddlyearly_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlyearly.SelectedIndexChanged
        If ddlreporttype.SelectedValue = "Weekly" Then
            ddlweekly.Visible = True
            bindWeek(ddlyearly.SelectedValue)
        End If
    End Sub
End Class
