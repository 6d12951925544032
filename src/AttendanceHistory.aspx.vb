' Lists a group's attendance history in a Telerik grid, filtered by event name and date range, and
' lets permitted users open, update or delete records. Page_Load reads the group from the query
' string and the current person on every request, then on first load sets a default date range and
' calls LoadHistory. LoadHistory queries the history view and caches the resulting DataTable in
' ViewState under "Dt_Data". Search and delete re-query, while paging and page-size changes rebind
' from that cache. ItemDataBound fills each row's counts and links, and ItemCommand deletes a
' record through a stored procedure.
Imports iControls
Imports IGWebAppSecure
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports BizCubeMain.Main

Public Class AttendanceHistory
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These fields are not kept between requests, so Page_Load sets them each time before any
    ''' postback event handler reads them.
    ''' </summary>
    Private GroupID As Integer
    Private PersonID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing or non-numeric GroupID becomes 0 and the response ends with a message, so no
        ' query ever runs with GroupID 0.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("Missing GroupID - cannot continue.")
            Response.End()
        End If
        PersonID = iContact.iContact.GetCurrentPersonID

        dteFrom.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday
        dteTo.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday

        If (Not Page.IsPostBack) Then
            ' Default range runs from the first day of last month to the end of this month: today
            ' 15 March gives 1 February to 31 March.
            Dim FirstDate As DateTime = DateAdd(DateInterval.Month, -1, New DateTime(Date.Today.Year, Date.Today.Month, 1))
            Dim LastDate As DateTime = DateAdd(DateInterval.Day, -1, New DateTime(Date.Today.Year, Date.Today.Month, 1))
            ' First of this month plus one month, minus one day, gives this month's last day; for
            ' February 2024 that is 29 February.
            Dim MonthEndDate As DateTime = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, New DateTime(Date.Today.Year, Date.Today.Month, 1)))

            dteFrom.SelectedDate = FirstDate
            dteTo.SelectedDate = MonthEndDate

            ' Only the first load binds here; postbacks rebind through the event handlers below.
            Call LoadHistory(True)

            rlbtnNewAttendance.Visible = Attendance.CanTakeAttendance(GroupID, PersonID)
            If rlbtnNewAttendance.Visible Then
                rlbtnNewAttendance.URL = "EventAttendance.aspx?GroupID=" & CStr(GroupID)
            End If

        End If

    End Sub

    ''' <summary>
    ''' True forces a fresh query; False rebinds the cached table and queries only when ViewState
    ''' holds none.
    ''' </summary>
    Private Sub LoadHistory(ByVal RefreshViewState As Boolean)
        Dim sSQL As String
        Dim dt As DataTable

        If (RefreshViewState = True) Or (ViewState("Dt_Data") Is Nothing) Then
            ' Each filter is appended only when its field is filled, so an empty form filters by
            ' group alone; the event name matches anywhere in EventName through the surrounding %
            ' wildcards.
            Dim sSearchRestriction As String = IIf(Len(txtEventName.Text) > 0, " AND EventName LIKE " & SQLQuotes("%" & txtEventName.Text & "%", DBType.DBStringN), Nothing)
            sSearchRestriction &= IIf(Not dteFrom.IsEmpty, " AND FromDate >= " & SQLQuotes(dteFrom.SelectedDate, DBType.DBDate), Nothing)
            ' The upper bound is the day after the To date, exclusive, so events at any time on
            ' the To date are included: To 31 March gives FromDate before 1 April.
            sSearchRestriction &= IIf(Not dteTo.IsEmpty, " AND FromDate < DATEADD(dd, 1, CONVERT(DATETIME," & SQLQuotes(dteTo.SelectedDate, DBType.DBDate) & ",102))", Nothing)

            sSQL = "SELECT * FROM vwAttendanceHistoryList WHERE GroupID=" & CStr(GroupID) & sSearchRestriction & " ORDER BY FromDate DESC"
            dt = New DataTable
            Call ExecSQLDR(sSQL, dt, 240, False, "")
            dgAttendanceHistory.DataSource = dt
            dgAttendanceHistory.DataBind()

            ' Cached so paging can rebind without another round trip to the database.
            ViewState("Dt_Data") = dt
        Else
            dgAttendanceHistory.DataSource = CType(ViewState("Dt_Data"), DataTable)
            dgAttendanceHistory.DataBind()
        End If

        ' Runs after both branches, so the Salvation and Decision columns stay hidden whenever
        ' their configured text is empty.
        If Len(Attendance.SalvationText) <= 0 Then dgAttendanceHistory.Columns.FindByUniqueName("Salvation").Visible = False
        If Len(Attendance.DecisionText) <= 0 Then dgAttendanceHistory.Columns.FindByUniqueName("Decision").Visible = False

    End Sub

    Private Sub dgAttendanceHistory_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles dgAttendanceHistory.ItemDataBound
        ' Header, footer and other non-data items are skipped.
        If TypeOf e.Item Is GridDataItem Then
            Dim lblRegular As Label = CType(e.Item.FindControl("lblRegular"), Label)
            Dim lblIntegration As Label = CType(e.Item.FindControl("lblIntegration"), Label)
            Dim lblNewFriend As Label = CType(e.Item.FindControl("lblNewFriend"), Label)
            Dim lblGuest As Label = CType(e.Item.FindControl("lblGuest"), Label)
            Dim lblTotal As Label = CType(e.Item.FindControl("lblTotal"), Label)

            Dim rlbtnView As RedirectLinkButton = CType(e.Item.FindControl("rlbtnView"), RedirectLinkButton)
            If rlbtnView IsNot Nothing Then
                ' A null ContactID puts CID=0 in the link.
                rlbtnView.URL = "EventAttendance.aspx?GroupID=" & CStr(GroupID) & "&CID=" & CStr(NZInt(e.Item.DataItem("ContactID"), 0))
            End If
            Dim rlbtnUpdate As RedirectLinkButton = CType(e.Item.FindControl("rlbtnUpdate"), RedirectLinkButton)
            ' Update and delete show only when the current person may take attendance for this
            ' group; the check runs once per row.
            rlbtnUpdate.Visible = Attendance.CanTakeAttendance(GroupID, PersonID)
            If rlbtnUpdate IsNot Nothing Then
                rlbtnUpdate.URL = "EventAttendanceDate.aspx?GroupID=" & CStr(GroupID) & "&CID=" & CStr(NZInt(e.Item.DataItem("ContactID"), 0))
            End If
            Dim lbnDelete As ConfirmationLinkButton = CType(e.Item.FindControl("lbnDelete"), ConfirmationLinkButton)
            lbnDelete.Visible = Attendance.CanTakeAttendance(GroupID, PersonID)

            ' With pre and post counts each cell reads "pre / post": PRA 3,1,0,2 and POA 4,1,1,2
            ' give Regular "3 / 4" and Total "6 / 8".
            If Attendance.HasPreAndPost Then
                ' Show Totals as Pre/Post
                If lblRegular IsNot Nothing Then lblRegular.Text = NZInt(e.Item.DataItem("PRA_Regular"), 0) & " / " & NZInt(e.Item.DataItem("POA_Regular"), 0)
                If lblIntegration IsNot Nothing Then lblIntegration.Text = NZInt(e.Item.DataItem("PRA_Integration"), 0) & " / " & NZInt(e.Item.DataItem("POA_Integration"), 0)
                If lblNewFriend IsNot Nothing Then lblNewFriend.Text = NZInt(e.Item.DataItem("PRA_NewFriend"), 0) & " / " & NZInt(e.Item.DataItem("POA_NewFriend"), 0)
                If lblGuest IsNot Nothing Then lblGuest.Text = NZInt(e.Item.DataItem("PRA_Guest"), 0) & " / " & NZInt(e.Item.DataItem("POA_Guest"), 0)
                lblTotal.Text = CStr(NZInt(e.Item.DataItem("PRA_Regular"), 0) + NZInt(e.Item.DataItem("PRA_Integration"), 0) + NZInt(e.Item.DataItem("PRA_NewFriend"), 0) + NZInt(e.Item.DataItem("PRA_Guest"), 0)) & " / " & CStr(NZInt(e.Item.DataItem("POA_Regular"), 0) + NZInt(e.Item.DataItem("POA_Integration"), 0) + NZInt(e.Item.DataItem("POA_NewFriend"), 0) + NZInt(e.Item.DataItem("POA_Guest"), 0))
            Else

                ' Show Totals as Taken only
                If lblRegular IsNot Nothing Then lblRegular.Text = NZInt(e.Item.DataItem("POA_Regular"), 0)
                If lblIntegration IsNot Nothing Then lblIntegration.Text = NZInt(e.Item.DataItem("POA_Integration"), 0)
                If lblNewFriend IsNot Nothing Then lblNewFriend.Text = NZInt(e.Item.DataItem("POA_NewFriend"), 0)
                If lblGuest IsNot Nothing Then lblGuest.Text = NZInt(e.Item.DataItem("POA_Guest"), 0)
                ' This total also adds AddnAtt1 to AddnAtt4, which have no cells of their own: POA
                ' 4,1,1,2 with AddnAtt 2,0,0,1 gives 11.
                lblTotal.Text = CStr(NZInt(e.Item.DataItem("POA_Regular"), 0) + NZInt(e.Item.DataItem("POA_Integration"), 0) + NZInt(e.Item.DataItem("POA_NewFriend"), 0) + NZInt(e.Item.DataItem("POA_Guest"), 0) + NZInt(e.Item.DataItem("AddnAtt1"), 0) + NZInt(e.Item.DataItem("AddnAtt2"), 0) + NZInt(e.Item.DataItem("AddnAtt3"), 0) + NZInt(e.Item.DataItem("AddnAtt4"), 0))
            End If

        End If
    End Sub

    Private Sub dgAttendanceHistory_ItemCommand(sender As Object, e As GridCommandEventArgs) Handles dgAttendanceHistory.ItemCommand
        ' Upper-casing lets "Delete" in any case match.
        Select Case UCase(e.CommandName)
            Case "DELETE"
                ' A delete only proceeds when the person currently has permission, whatever the
                ' rendered buttons showed.
                If Not Attendance.CanTakeAttendance(GroupID, PersonID) Then Exit Select
                Dim AttendanceID As Integer = NZInt(e.CommandArgument, 0)

                Dim dt As DataTable = Nothing
                ' The batch declares the output parameters, runs the procedure with the attendance
                ' ID and login ID, then selects both outputs as one row so ExecSQLDR can read them
                ' into dt.
                Dim sSQL As String = "DECLARE @Success bit, @RetMsg nvarchar(800); " & _
                        "EXEC dbo.spCtc_DeleteAttendanceHistory " & AttendanceID & "," & GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; " & _
                        "SELECT @Success AS Success,@RetMsg AS RetMsg;"
                ' A message is shown only when ExecSQLDR returns a positive value.
                If ExecSQLDR(sSQL, dt, 240, False, "") > 0 Then
                    Dim sMsg As String = NZStr(dt.Rows(0).Item("RetMsg"), "")
                    If Not NZBool(dt.Rows(0).Item("Success"), False) Then
                        ' Both outcomes register under the key "OnClick" and show a browser alert;
                        ' success also closes the window.
                        Page.ClientScript.RegisterClientScriptBlock([GetType](), "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                    Else
                        Page.ClientScript.RegisterClientScriptBlock([GetType](), "OnClick", "<script type='text/javascript'>alert('Record deleted successfully');self.close();</script>")
                    End If
                End If
                ' Re-queries whatever the outcome so the grid reflects the database.
                Call LoadHistory(True)

        End Select

    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' Applies the current filter fields by re-querying.
        Call LoadHistory(True)
    End Sub

    Private Sub dgAttendanceHistory_PageIndexChanged(source As Object, e As GridPageChangedEventArgs) Handles dgAttendanceHistory.PageIndexChanged
        ' Rebinds from the cache, so filter fields edited since the last search take effect only
        ' after Search is clicked.
        Call LoadHistory(False)
    End Sub

    Private Sub dgAttendanceHistory_PageSizeChanged(source As Object, e As GridPageSizeChangedEventArgs) Handles dgAttendanceHistory.PageSizeChanged
        Call LoadHistory(False)
    End Sub

End Class
