Imports System.Data

Public Class AttendanceHistory01
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both IDs are filled in on every request by Page_Load, which runs before the grid and button
    ''' event handlers that read them.
    ''' </summary>
    Private GroupID As Integer, PersonID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        GroupID = modData.NZInt(Request.QueryString("GroupID"), 0)
        ' A missing, non-numeric or non-positive GroupID becomes 0 or less; Response.End stops the
        ' request here, so no later code runs without a valid group.
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("Missing GroupID - cannot continue.")
            Response.End()
        End If

        'Get the current person ID
        PersonID = iContact.Main.GetCurrentPersonID()

        ' These are set on every request, not only the first, so the calendars always start their
        ' weeks on Monday.
        dteFrom.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday
        dteTo.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday

        If Not Page.IsPostBack Then

            ' The defaults cover the previous month through the end of the current one: on 15
            ' March, From is 1 February.
            Dim dtfrom As DateTime = (New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)).AddMonths(-1)
            Dim dtTo As DateTime = (New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)).AddDays(-1)
            ' This value replaces the one above: the first of next month minus one day, so 31
            ' March in the same example.
            dtTo = (New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1)).AddMonths(+1).AddDays(-1)


            dteFrom.SelectedDate = dtfrom
            dteTo.SelectedDate = dtTo

            LoadHistory(True)

            ' The new-attendance link is shown and given its URL only when the current person may
            ' take attendance for this group.
            rlbtnNewAttendance.Visible = Attendance.CanTakeAttendance(GroupID, PersonID)
            If rlbtnNewAttendance.Visible Then
                rlbtnNewAttendance.URL = "Attendance01.aspx?GID=" & GroupID & "&PID=" & modData.NZInt(PersonID, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' With RefreshViewState True, or with nothing cached yet, the table is queried again and
    ''' stored in ViewState. Otherwise the cached table is rebound, so paging keeps the rows from
    ''' the last search without a database call.
    ''' </summary>
    Private Sub LoadHistory(ByVal RefreshViewState As Boolean)
        If RefreshViewState Or Me.ViewState("Dt_Data") Is Nothing Then

            Dim TmpSQL As String
            Dim TmpSQLWhere As String

            ' Each filter is added only when its control has a value; the Nothing branch adds an
            ' empty string, so the filters join the GroupID condition with AND.
            TmpSQLWhere = IIf(Len(txtEventName.Text) > 0, " AND AttItem LIKE " & modData.SQLQuotes("%" & txtEventName.Text & "%", modData.DBType.DBStringN), Nothing)

            TmpSQLWhere &= IIf(dteFrom.IsEmpty = False, " AND FromDate >= " & modData.SQLQuotes(dteFrom.SelectedDate, modData.DBType.DBDate), Nothing)
            ' The To date is compared as less than the following day, so events at any time on the
            ' To date itself are included.
            TmpSQLWhere &= IIf(dteTo.IsEmpty = False, " AND FromDate < DATEADD(dd, 1, CONVERT(DATETIME," & modData.SQLQuotes(dteTo.SelectedDate, modData.DBType.DBDate) & ",102))", Nothing)

            TmpSQL = "SELECT * FROM vwAttendanceHistoryList01 WHERE GroupID=" & GroupID & TmpSQLWhere & " ORDER BY FromDate DESC"

            'Execute the command to retrieve the data 
            Dim dtResults As DataTable = New DataTable
            modData.ExecSQLDR(TmpSQL, dtResults, 240, False, "")

            'Bind the data Source
            dgAttendanceHistory.DataSource = dtResults
            dgAttendanceHistory.DataBind()

            'Set data Source 
            Me.ViewState("Dt_Data") = dtResults

        Else
            dgAttendanceHistory.DataSource = CType(Me.ViewState("Dt_Data"), DataTable)
            dgAttendanceHistory.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Only data rows are handled, so header and footer items are skipped. Each row's links use
    ''' that row's ContactID.
    ''' </summary>
    Private Sub dgAttendanceHistory_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles dgAttendanceHistory.ItemDataBound
        Dim btnView As IGWebAppSecure.RedirectLinkButton
        Dim btnUpdate As IGWebAppSecure.RedirectLinkButton
        Dim btnDelete As iControls.ConfirmationLinkButton

        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then


            btnView = (DirectCast(e.Item.FindControl("rlbtnView"), IGWebAppSecure.RedirectLinkButton))
            If Not btnView Is Nothing Then
                btnView.URL = "Attendance01.aspx?GID=" & GroupID & "&CID=" & modData.NZInt(e.Item.DataItem("ContactID"), 0)
            End If


            btnUpdate = (DirectCast(e.Item.FindControl("rlbtnUpdate"), IGWebAppSecure.RedirectLinkButton))
            ' The permission check runs only for buttons that are already visible, so it can hide
            ' an update or delete button but never show one that the markup hid.
            If Not btnUpdate Is Nothing AndAlso btnUpdate.Visible Then
                btnUpdate.URL = "EventAttendanceDate.aspx?GroupID=" & GroupID & "&CID=" & modData.NZInt(e.Item.DataItem("ContactID"), 0)
                btnUpdate.Visible = Attendance.CanTakeAttendance(GroupID, PersonID)
            End If

            btnDelete = (DirectCast(e.Item.FindControl("lbnDelete"), iControls.ConfirmationLinkButton))
            If btnDelete IsNot Nothing AndAlso btnDelete.Visible Then
                btnDelete.Visible = Attendance.CanTakeAttendance(GroupID, PersonID)
            End If

        End If
    End Sub
    ''' <summary>
    ''' UCase makes the command name match regardless of case.
    ''' </summary>
    Private Sub dgAttendanceHistory_ItemCommand(sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles dgAttendanceHistory.ItemCommand
        Dim AttendanceID As Integer
        Dim dtR As DataTable
        Dim RetMsg As String
        Dim TmpSQL As String

        Select Case UCase(e.CommandName)
            Case "DELETE"
                ' A missing or non-numeric argument becomes 0.
                AttendanceID = modData.NZInt(e.CommandArgument, 0)
                dtR = Nothing


                ' The procedure's two output parameters are selected as a single row, so ExecSQLDR
                ' can return them in dtR.
                TmpSQL = "DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spCtc_DeleteAttendanceHistory " & AttendanceID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;"
                If modData.ExecSQLDR(TmpSQL, dtR, 240, False, "") > 0 Then
                    RetMsg = modData.NZStr(dtR.Rows(0).Item("RetMsg"), "")

                    ' A null Success counts as False, so the failure alert is shown.
                    If Not modData.NZBool(dtR.Rows(0).Item("Success"), False) Then

                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")

                    Else
                        ' The summary row is first copied to the _Del table and stamped with the
                        ' deleting login and time. The original is removed only if the stamping
                        ' UPDATE touched exactly one row. If the _Del table already held a row for
                        ' the same ContactID, the count is above one and the original row stays.
                        TmpSQL = "INSERT INTO tblCtcAttendanceReportSummary_Del (ContactID,AttendanceDate,GroupID,GroupName,GroupType,LeaderName,TotalMembers,TotalAsscMembers,WSTotal,WSMember,WSFVI,WSVI,WSVC,WSNB,WSAM,LGTotal,LGMember,LGFVI,LGVI,LGVC,LGNB,LGAM,ConvertTotal,Followup,SHP,SHPPct,SHPAM,FollowUpTotal,WFLTotal,WFLMember,WFLFVI,WFLVI,WFLVC,WFLNB,DMMTotal,SOWTotal,PMTotal,CreatedBy,CreatedDate,ModifiedBy,ModifiedDate) SELECT ContactID,AttendanceDate,GroupID,GroupName,GroupType,LeaderName,TotalMembers,TotalAsscMembers,WSTotal,WSMember,WSFVI,WSVI,WSVC,WSNB,WSAM,LGTotal,LGMember,LGFVI,LGVI,LGVC,LGNB,LGAM,ConvertTotal,Followup,SHP,SHPPct,SHPAM,FollowUpTotal,WFLTotal,WFLMember,WFLFVI,WFLVI,WFLVC,WFLNB,DMMTotal,SOWTotal,PMTotal,CreatedBy,CreatedDate,ModifiedBy,ModifiedDate " _
                        & "FROM tblCtcAttendanceReportSummary WHERE ContactID = " & AttendanceID & ";" _
                        & "UPDATE tblCtcAttendanceReportSummary_Del SET DeletedBy = " & IGWebAppSecure.Main.GetCurrentLoginID() & ", DeletedDate = getdate() WHERE ContactID = " & AttendanceID & ";" _
                        & "IF @@ROWCOUNT=1 BEGIN DELETE FROM tblCtcAttendanceReportSummary WHERE ContactID= " & AttendanceID & "; END"

                        ' The success alert and window close happen only when the batch reports
                        ' affected rows.
                        If modData.ExecSQLNonQuery(TmpSQL, 240, False, "") > 0 Then
                            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Record deleted successfully');self.close();</script>")
                        End If

                    End If
                End If

                ' The grid is requeried whatever the outcome, so it shows the table's current
                ' state.
                LoadHistory(True)

        End Select
    End Sub


    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' A search always rebuilds the query from the current name and date filters.
        LoadHistory(True)
    End Sub
    Private Sub dgAttendanceHistory_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgAttendanceHistory.PageIndexChanged
        ' Changing the page reuses the cached table, so the rows stay those of the last search,
        ' even if the filters were edited afterwards.
        LoadHistory(False)
    End Sub
    Private Sub dgAttendanceHistory_PageSizeChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgAttendanceHistory.PageSizeChanged
        LoadHistory(False)
    End Sub

End Class
