Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports iKnowledgeBase.KBCommon
Imports iContact

''' <summary>
''' Code-behind for a page that lists one group's attendance records, filtered by event name and
''' date range, with per-row view, update and delete actions shown according to the current person's
''' rights.
''' </summary>
Public Class AttendanceHistory2
    Inherits System.Web.UI.Page

    Dim GroupID As Integer
    Dim PersonID As Integer

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Get param values

        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        ' NZInt falls back to 0, so a missing or non-numeric GroupID stops here as well as a
        ' non-positive one. Response.End halts the request, so the lines below never run without a
        ' valid group.
        If GroupID <= 0 Then
            ' Cannot continue
            Response.Clear()
            Response.Write("Missing GroupID - cannot continue.")
            Response.End()
        End If
        ' The current person is looked up on every request, postbacks included, because the grid's
        ' row-binding handler checks their attendance rights with it.
        PersonID = iContact.iContact.GetCurrentPersonID()

        dteFrom.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday
        dteTo.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday

        ' Default dates and the new-attendance link are set only on the first request, so a
        ' postback keeps the range the user picked.
        If Not Page.IsPostBack Then
            Dim dteFirst As Date
            Dim dteLast As Date
            Dim dteNextMonth As Date
            Dim dteFirstNextMonth As Date
            ' Despite its name, this is the first day of the current month. The range built from
            ' it runs from the previous month's first day to the current month's last day. For
            ' example, on any day in March, From is 1 February and To is 31 March.
            dteFirstNextMonth = New Date(Date.Today.Year, Date.Today.Month, 1)
            dteFirst = dteFirstNextMonth.AddMonths(-1)
            dteLast = New Date(Date.Today.Year, Date.Today.Month, 1).AddDays(-1)
            dteNextMonth = New Date(Date.Today.Year, Date.Today.Month, 1).AddMonths(1)
            dteFrom.SelectedDate = dteFirst
            dteTo.SelectedDate = dteNextMonth.AddDays(-1)
            LoadHistory(True)
            rlbtnNewAttendance.Visible = CanTakeAttendance(GroupID, PersonID)
            If rlbtnNewAttendance.Visible Then
                rlbtnNewAttendance.URL = "EventAttendance3.aspx?GroupID=" & CStr(GroupID)
            End If
        End If
    End Sub

    Private Sub LoadHistory(ByVal RefreshViewState As Boolean)
        Dim SQL As String
        Dim Dt As DataTable
        Dim SearchBy As String

        ' Passing False reuses the table cached in ViewState. A fresh query still runs if the
        ' cache is empty.
        If RefreshViewState Or (ViewState("Dt_Data") Is Nothing) Then
            ' Execute SQL Query
            SearchBy = IIf(Len(txtEventName.Text) > 0, " AND EventName LIKE " & SQLQuotes("%" & txtEventName.Text & "%", DBType.DBStringN), Nothing)
            SearchBy = SearchBy & IIf(Not dteFrom.IsEmpty, " AND FromDate >= " & SQLQuotes(dteFrom.SelectedDate, DBType.DBDate), Nothing)
            ' Comparing with the day after the To date keeps rows that fall at any time on the To
            ' day itself, not just at its midnight.
            SearchBy = SearchBy & IIf(Not dteTo.IsEmpty, " AND FromDate < DATEADD(dd, 1, CONVERT(DATETIME," & SQLQuotes(dteTo.SelectedDate, DBType.DBDate) & ",102))", Nothing)
            SQL = "SELECT * FROM vwAttendanceHistoryList WHERE GroupID=" & GroupID & SearchBy & " ORDER BY FromDate DESC"
            Dt = New DataTable
            ExecSQLDR(SQL, Dt, 240, False, "")
            ' Bind datagrid
            dgAttendanceHistory.DataSource = Dt
            dgAttendanceHistory.DataBind()
            ' The table is cached so that paging can rebind without another database call.
            Me.ViewState("Dt_Data") = Dt
        Else
            ' ****** NO DB CALL REQUIRED ******
            ' Data has already been retrieved from DB and stored in ViewState.
            dgAttendanceHistory.DataSource = CType(Me.ViewState("Dt_Data"), DataTable)
            dgAttendanceHistory.DataBind()
        End If
        ' These four columns are hidden after every bind, whichever branch ran. Their labels are
        ' still filled in the row handler.
        dgAttendanceHistory.Columns.FindByUniqueName("Salvation").Visible = False
        dgAttendanceHistory.Columns.FindByUniqueName("Decision").Visible = False
        dgAttendanceHistory.Columns.FindByUniqueName("Integration").Visible = False
        dgAttendanceHistory.Columns.FindByUniqueName("Guest").Visible = False
    End Sub

    Private Sub dgAttendanceHistory_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles dgAttendanceHistory.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim lblRegular = CType(e.Item.FindControl("lblRegular"), Label)
            Dim lblIntegration = CType(e.Item.FindControl("lblIntegration"), Label)
            Dim lblNewFriend = CType(e.Item.FindControl("lblNewFriend"), Label)
            Dim lblGuest = CType(e.Item.FindControl("lblGuest"), Label)
            Dim lblTotal = CType(e.Item.FindControl("lblTotal"), Label)
            Dim rlbtnView = CType(e.Item.FindControl("rlbtnView"), IGWebAppSecure.RedirectLinkButton)
            If rlbtnView IsNot Nothing Then
                ' Each row's links carry its ContactID as CID. A null value becomes 0.
                rlbtnView.URL = "EventAttendance3.aspx?GroupID=" & GroupID & "&CID=" & NZInt(e.Item.DataItem("ContactID"), 0)
            End If
            Dim rlbtnUpdate = CType(e.Item.FindControl("rlbtnUpdate"), IGWebAppSecure.RedirectLinkButton)
            ' Update and delete appear only for people who can take attendance for this group. The
            ' same check runs again for each row.
            rlbtnUpdate.Visible = CanTakeAttendance(GroupID, PersonID)
            If rlbtnUpdate IsNot Nothing Then
                rlbtnUpdate.URL = "EventAttendanceDate2.aspx?GroupID=" & GroupID & "&CID=" & NZInt(e.Item.DataItem("ContactID"), 0)
            End If
            Dim lbnDelete = CType(e.Item.FindControl("lbnDelete"), iControls.ConfirmationLinkButton)
            lbnDelete.Visible = CanTakeAttendance(GroupID, PersonID)
            ' ** Dont display any other columns other than Regular and Total for now!
            If HasPreAndPost Then
                If lblRegular IsNot Nothing Then lblRegular.Text = NZInt(e.Item.DataItem("PRA_Regular"), 0) & " / " & NZInt(e.Item.DataItem("POA_Regular"), 0)
                If lblIntegration IsNot Nothing Then lblIntegration.Text = NZInt(e.Item.DataItem("PRA_Integration"), 0) & " / " & NZInt(e.Item.DataItem("POA_Integration"), 0)
                If lblNewFriend IsNot Nothing Then lblNewFriend.Text = NZInt(e.Item.DataItem("PRA_NewFriend"), 0) & " / " & NZInt(e.Item.DataItem("POA_NewFriend"), 0)
                If lblGuest IsNot Nothing Then lblGuest.Text = NZInt(e.Item.DataItem("PRA_Guest"), 0) & " / " & NZInt(e.Item.DataItem("POA_Guest"), 0)
                lblTotal.Text = (NZInt(e.Item.DataItem("PRA_Regular"), 0) + NZInt(e.Item.DataItem("PRA_Integration"), 0) + NZInt(e.Item.DataItem("PRA_NewFriend"), 0) + NZInt(e.Item.DataItem("PRA_Guest"), 0)) & " / " & (NZInt(e.Item.DataItem("POA_Regular"), 0) + NZInt(e.Item.DataItem("POA_Integration"), 0) + NZInt(e.Item.DataItem("POA_NewFriend"), 0) + NZInt(e.Item.DataItem("POA_Guest"), 0))
            Else
                ' Without the pair, only the POA counts are shown, and the total is the sum of the
                ' four POA columns.
                If lblRegular IsNot Nothing Then lblRegular.Text = CStr(NZInt(e.Item.DataItem("POA_Regular"), 0))
                If lblIntegration IsNot Nothing Then lblIntegration.Text = CStr(NZInt(e.Item.DataItem("POA_Integration"), 0))
                If lblNewFriend IsNot Nothing Then lblNewFriend.Text = CStr(NZInt(e.Item.DataItem("POA_NewFriend"), 0))
                If lblGuest IsNot Nothing Then lblGuest.Text = CStr(NZInt(e.Item.DataItem("POA_Guest"), 0))
                lblTotal.Text = CStr(NZInt(e.Item.DataItem("POA_Regular"), 0) + NZInt(e.Item.DataItem("POA_Integration"), 0) + NZInt(e.Item.DataItem("POA_NewFriend"), 0) + NZInt(e.Item.DataItem("POA_Guest"), 0))
            End If
        End If
    End Sub

    Private Sub dgAttendanceHistory_ItemCommand(sender As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles dgAttendanceHistory.ItemCommand
        Dim KeyID As Integer
        Dim Dt As DataTable
        Dim RetMsg As String
        ' Upper-casing makes the command-name match case-insensitive.
        Select Case UCase(e.CommandName)
            Case "DELETE"
                ' A non-numeric argument becomes 0, and that 0 is still sent to the procedure.
                KeyID = NZInt(e.CommandArgument, 0)
                Dt = Nothing
                ' The batch collects the procedure's output parameters into a single SELECT, so
                ' its results come back as one row in Dt. The message box is shown only when that
                ' row is returned.
                If ExecSQLDR("DECLARE @Success bit, @RetMsg nvarchar(800), @DelIDs NVARCHAR(500); EXEC dbo.spCtc_DeleteAttendanceHistory " & CStr(KeyID) & "," & CStr(IGWebAppSecure.Main.GetCurrentLoginID()) & ",@Success OUTPUT,@DelIDs OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@DelIDs AS DelIDs,@RetMsg AS RetMsg;", Dt, 240, False, "") > 0 Then
                    RetMsg = NZStr(Dt.Rows(0).Item("RetMsg"), "")
                    ' A null Success value counts as failure.
                    If NZBool(Dt.Rows(0).Item("Success"), False) = False Then
                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Record deleted successfully');self.close();</script>")
                    End If
                End If
                ' Refresh
                LoadHistory(True)
        End Select
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadHistory(True)
    End Sub

    ''' <summary>
    ''' Both paging handlers rebind from the cached table instead of querying again.
    ''' </summary>
    Private Sub dgAttendanceHistory_PageIndexChanged(source As Object, e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgAttendanceHistory.PageIndexChanged
        LoadHistory(False)
    End Sub

    Private Sub dgAttendanceHistory_PageSizeChanged(source As Object, e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgAttendanceHistory.PageSizeChanged
        LoadHistory(False)
    End Sub

End Class
