Imports Telerik.Web.UI
Imports BizCubeMain.PrintMain
Imports IGWebAppSecure.Main

Public Class EventAttendanceAd_hoc
    Inherits System.Web.UI.Page
    Private GroupID As Integer
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GroupID = modData.NZInt(Request.QueryString("GroupID"), 0)
        ' Any value that does not come back as a positive number stops the request here, because
        ' Response.End ends processing. No control is bound and no handler runs in that case.
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            Response.End()
        End If
        ' The year list is filled before the week lists because both week lists read
        ' ddlyear.SelectedValue. With no explicit selection, that value is the first item, which
        ' bindYear makes the current year.
        If Not IsPostBack Then
            bindYear()
            bindFromWeek(ddlyear.SelectedValue)
            bindToWeek(ddlyear.SelectedValue)
            Dim dt As DataTable = Nothing
            Dim sql As String = "SELECT DISTINCT StatType FROM vwAttendanceStatType_HOPE ORDER BY StatType"
            ' The drop-down is bound only when the query returns at least one row. With zero rows,
            ' ddlStatType keeps whatever items it already had.
            If modData.ExecSQLDR(sql, dt, 240, False, "") > 0 Then
                ddlStatType.DataSource = dt : ddlStatType.DataBind()
            End If
            dt = Nothing
            ' Only groups where the current login's person has a role row are listed. DISTINCT
            ' makes a group reached through several role rows appear once.
            sql = "SELECT DISTINCT G.GroupID, G.GroupName FROM tblCtcRoleGDA GDA INNER JOIN tblCtcGroups G ON GDA.GroupID=G.GroupID INNER JOIN tblCtcPersons P ON GDA.PersonID=P.PersonID WHERE P.LoginID = " & CStr(GetCurrentLoginID()) & " ORDER BY G.GroupName"
            If modData.ExecSQLDR(sql, dt, 240, False, "") > 0 Then
                ddlGroup.DataSource = dt : ddlGroup.DataBind()
            End If
            dt = Nothing
            ' Same query as above, further narrowed to groups whose GroupType is 'Life Group'.
            sql = "SELECT DISTINCT G.GroupID, G.GroupName FROM tblCtcRoleGDA GDA INNER JOIN tblCtcGroups G ON GDA.GroupID=G.GroupID INNER JOIN tblCtcPersons P ON GDA.PersonID=P.PersonID WHERE G.GroupType = 'Life Group' AND P.LoginID = " & CStr(GetCurrentLoginID()) & " ORDER BY G.GroupName"
            If modData.ExecSQLDR(sql, dt, 240, False, "") > 0 Then
                ddlLifeGroup.DataSource = dt : ddlLifeGroup.DataBind()
            End If
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim iframeRI As String
        Dim RIReportId As String = RID.Value
        Dim outputFormat As CrystalOutputFormat = CrystalOutputFormat.HTML4
        Dim RGParamList = ""
        Dim ErrMsg As String = ""
        ' The report id is taken from RID. ErrMsg is passed in and checked right after the call,
        ' so a non-empty message means no usable base URL came back.
        iframeRI = BizCubeMain.PrintMain.CrytalReport_Request(RIReportId, outputFormat, RGParamList, ErrMsg)
        If Not String.IsNullOrEmpty(ErrMsg) Then
            ' JavaScriptStringEncode keeps quotes or line breaks in the message from breaking the
            ' alert literal. Exiting leaves the frame's existing source untouched.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "RptErr", "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ErrMsg) & "');", True)
            Exit Sub
        End If
        ' Each parameter is appended to the base URL as "&@Name=value". The two date parameters
        ' are each followed by a companion _DT parameter that carries the literal "dt".
        iframeRI += "&@ParentGroupID=" & GroupID
        iframeRI += "&@StatType=" & System.Web.HttpUtility.UrlEncode(ddlStatType.SelectedValue)
        iframeRI += "&@GroupID=" & ddlGroup.SelectedValue
        ' The selected text was written by bindFromWeek in the same "d MMM yyyy" format, so CDate
        ' reads it back. For example, 7 Jan 2024 is sent as "7+Jan+2024" after UrlEncode.
        iframeRI += "&@StartDate=" & System.Web.HttpUtility.UrlEncode(Format(CDate(ddlFromDate.SelectedValue), "d MMM yyyy"))
        iframeRI += "&@StartDate_DT=" & "dt"
        iframeRI += "&@EndDate=" & System.Web.HttpUtility.UrlEncode(Format(CDate(ddlToDate.SelectedValue), "d MMM yyyy"))
        iframeRI += "&@EndDate_DT=" & "dt"
        iframeRI += "&@LifeGroupID=" & ddlLifeGroup.SelectedValue
        rptframe.Attributes("Src") = iframeRI
    End Sub

    Protected Sub ddlViewType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlViewType.SelectedIndexChanged
        Dim ddlViewTypeValue = ddlViewType.SelectedValue
        ' Switches between two fixed sets of visible filters. Any value other than "Group" or
        ' "Stat Type" leaves visibility as it was.
        Select Case ddlViewTypeValue
            Case "Group"
                ddlStatType.Visible = False
                ddlGroup.Visible = True
                ddlyear.Visible = True
                ddlFromDate.Visible = True
                ddlToDate.Visible = True
                ddlLifeGroup.Visible = False
                btnAdd.Visible = False
                ddlMB.Visible = True
                ddlSHP.Visible = True
                ddlSHPpct.Visible = True
                ddlCV.Visible = True
                ddlFU.Visible = True
                ddlWSMB.Visible = True
                ddlWSFVI.Visible = True
                ddlWSVI.Visible = True
                ddlWSVC.Visible = True
                ddlWSTot.Visible = True
                ddlLGMB.Visible = True
                ddlLGFVI.Visible = True
                ddlLGVI.Visible = True
                ddlLGVC.Visible = True
                ddlLGTot.Visible = True
            Case "Stat Type"
                ddlStatType.Visible = True
                ddlGroup.Visible = False
                ddlyear.Visible = False
                ddlFromDate.Visible = True
                ddlToDate.Visible = True
                ddlLifeGroup.Visible = True
                btnAdd.Visible = True
                ddlMB.Visible = False
                ddlSHP.Visible = False
                ddlSHPpct.Visible = False
                ddlCV.Visible = False
                ddlFU.Visible = False
                ddlWSMB.Visible = False
                ddlWSFVI.Visible = False
                ddlWSVI.Visible = False
                ddlWSVC.Visible = False
                ddlWSTot.Visible = False
                ddlLGMB.Visible = False
                ddlLGFVI.Visible = False
                ddlLGVI.Visible = False
                ddlLGVC.Visible = False
                ddlLGTot.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Builds the last three years, for example 2023, 2024 and 2025 when run in 2025. They are then
    ''' reversed, so the list reads newest first and defaults to the current year.
    ''' </summary>
    Protected Sub bindYear()
        Dim y As Integer
        y = Now.Year
        Dim dateN As DateTime
        Dim arr As New ArrayList
        For index = -2 To 0
            dateN = DateAdd(DateInterval.Year, index, Now)
            arr.Add(dateN.Year)
        Next

        Dim a1 = arr.ToArray
        Array.Reverse(a1)

        Dim i As Integer
        For Each i In a1
            ddlyear.Items.Add(i.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Clears the from-week list and refills it with one item per row returned for the year. Each
    ''' item's text and value are both the formatted LastDayOfWeek date.
    ''' </summary>
    Protected Sub bindFromWeek(ByVal SelectYear As String)
        Dim sqlFromDate As String
        'Format sql string
        sqlFromDate = "SELECT * FROM dbo.fnAtt_GetDateForLastDayOfWeekForYear(" & modData.SQLQuotes(SelectYear, modData.DBType.DBStringN) & ")"
        Dim DT_FromDate As DataTable = Nothing
        Dim rows As Integer
        ddlFromDate.Items.Clear()
        'Execute sqlFromDate
        If modData.ExecSQLDR(sqlFromDate, DT_FromDate, 240, False, "") > 0 Then
            For rows = 0 To DT_FromDate.Rows.Count - 1
                ' Inserting at index rows while counting up from 0 appends the dates in the order
                ' the query returned them.
                ddlFromDate.Items.Insert(rows, Format(DT_FromDate.Rows(rows).Item("LastDayOfWeek"), "d MMM yyyy"))
            Next
            ddlFromDate.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Runs the same query as bindFromWeek but fills a separate list, so the start and end of the
    ''' range are picked independently.
    ''' </summary>
    Protected Sub bindToWeek(ByVal SelectYear As String)
        Dim sqlToDate As String
        sqlToDate = "SELECT * FROM dbo.fnAtt_GetDateForLastDayOfWeekForYear(" & modData.SQLQuotes(SelectYear, modData.DBType.DBStringN) & ")"
        Dim DT_ToDate As DataTable = Nothing
        Dim rows As Integer
        ddlToDate.Items.Clear()
        If modData.ExecSQLDR(sqlToDate, DT_ToDate, 240, False, "") > 0 Then
            For rows = 0 To DT_ToDate.Rows.Count - 1
                ddlToDate.Items.Insert(rows, Format(DT_ToDate.Rows(rows).Item("LastDayOfWeek"), "d MMM yyyy"))
            Next
            ddlToDate.DataBind()
        End If
    End Sub

    Protected Sub ddlyear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlyear.SelectedIndexChanged
        ' Changing the year rebuilds both week lists, which discards any dates chosen before.
        bindFromWeek(ddlyear.SelectedValue)
        bindToWeek(ddlyear.SelectedValue)
    End Sub

End Class
