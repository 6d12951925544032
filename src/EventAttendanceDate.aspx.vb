Imports iContact.Attendance
Imports iContact.iContact
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Calendar
Imports System.Data.SqlClient

Public Class EventAttendanceDate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled from the query string on every request, both on first load and on postback, because
    ''' the page object is rebuilt each time. The Save handler relies on these values being set here
    ''' before it runs.
    ''' </summary>
    Dim GroupID As Integer
    Dim ContactID As Integer
    Dim CanTakeAttn As Boolean

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        ' The permission is worked out on each load, so a Save postback is checked again against
        ' the current person rather than against the state at first display.
        CanTakeAttn = CanTakeAttendance(GroupID, GetCurrentPersonID())
        ContactID = NZInt(Request.QueryString("CID"), 0)

        If IsPostBack = False Then

            Dim dtEventList As DataTable = Nothing
            ' The list is bound only on first display and only when the query returns a positive
            ' count. On postbacks the combo keeps its items and selection without another query.
            If ExecSQLDR("SELECT Subject FROM vwAttendanceSubject ORDER BY Subject", dtEventList, 240, False, "") > 0 Then
                Subject.DataSource = dtEventList
                Subject.DataBind()
            End If

            Dim dtNext As DataTable = Nothing
            If GetAttendanceEventDetails(ContactID, dtNext) = True Then

                ' The first row of the stored event details supplies the current subject and dates
                ' used to pre-fill the form.
                Dim strEventName As String = dtNext.Rows(0).Item("Subject")
                If strEventName IsNot Nothing Then
                    ' The subject is matched first against item values, then against item text. If
                    ' neither matches, the combo's selection stays unchanged.
                    Dim nFindIndex As Integer = Subject.FindItemIndexByValue(strEventName)
                    If nFindIndex >= 0 Then
                        Subject.SelectedIndex = nFindIndex
                    Else
                        nFindIndex = Subject.FindItemIndexByText(strEventName)
                        If nFindIndex >= 0 Then
                            Subject.SelectedIndex = nFindIndex
                        End If
                    End If
                End If

                ' DbSelectedDate takes the raw column value, so the database field can be assigned
                ' without converting it first.
                dtFrom.DbSelectedDate = dtNext.Rows(0).Item("TargetDate")
                dtTo.DbSelectedDate = dtNext.Rows(0).Item("EndDate")

            End If

        End If

    End Sub

    Private Function GetSubject() As String
        ' The value or text of the combo is taken with double quotes removed. An empty result
        ' leaves the stored subject unchanged when saving.
        Return Replace(GetRadComboValueOrText(Subject, "-Select Event-"), """", "")
    End Function

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        ' Without attendance permission the click does nothing: no message is shown and no update
        ' is run.
        If CanTakeAttn = True Then

            ' The literal is converted to a Date at run time and serves as the lower bound for
            ' both pickers.
            Dim tDate As Date = "1 Jan 1950"

            ' SelectedDate is nullable, so for an empty picker the comparison gives Nothing,
            ' GetValueOrDefault gives False, and the error is shown. A date on or before the bound
            ' also fails.
            If Not (dtFrom.SelectedDate > tDate).GetValueOrDefault() Then
                lblError.Text = "Event From date & time is required and has to be after 1 Jan 1950. "
                Exit Sub
            End If

            If Not (dtTo.SelectedDate > tDate).GetValueOrDefault() Then
                lblError.Text = "Event To date & time is required and has to be after 1 Jan 1950. "
                Exit Sub
            End If

            ' This reads as (From <= To) = False, so only a To earlier than From is rejected and
            ' equal times pass. For example, From 10:00 and To 09:00 on the same day gives False =
            ' False, which is True, so the message is shown.
            If dtFrom.SelectedDate <= dtTo.SelectedDate = False Then
                lblError.Text = "Event Date Range Invalid. Event Date To should be greater than the Event Date From. "
                Exit Sub
            End If

            ' The CASE keeps the existing Subject when GetSubject returns an empty string. The
            ' Misc condition limits the update to the contact row that belongs to this group.
            Dim strSQL As String = "UPDATE tblCtcContact SET " &
                                   "TargetDate=" & SQLQuotes(dtFrom.SelectedDate, DBType.DBDateTime) & "," &
                                   "EndDate=" & SQLQuotes(dtTo.SelectedDate, DBType.DBDateTime) & "," &
                                   "Subject=CASE WHEN LEN(" & SQLQuotes(GetSubject(), DBType.DBStringN) & ")>0 THEN " & SQLQuotes(GetSubject(), DBType.DBStringN) & " ELSE Subject END " &
                                   "WHERE ContactID=" & ContactID & " AND Misc=" & SQLQuotes(GroupID, DBType.DBStringN)
            ' Success means at least one row changed. A CID that does not match the group's row
            ' updates nothing and shows the error text instead.
            If ExecSQLNonQuery(strSQL, 240, False, "") > 0 Then
                ' The page runs as a pop-up: the script confirms the save and closes the window.
                Page.ClientScript.RegisterClientScriptBlock(Type.GetType("System.String"), "OnClick", "<script language='javascript'>alert('Attendance details successfully updated'); self.close();</script>")
            Else
                lblError.Text = "An unexpected error has occurred when updating event date to tblCtcContact"
            End If

        End If

    End Sub

    Private Sub dtFrom_SelectedDateChanged(sender As Object, e As SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        On Error GoTo L0
        ' Reading a nullable with no value into a DateTime raises an error, so an empty To picker
        ' jumps to the logging label and the To date is left as it was.
        Dim dEventTo As DateTime = dtTo.SelectedDate
        ' The To date moves to the new From day but keeps its own time. For example, From set to
        ' some day at 14:00 while To held 16:30 gives To on that same day at 16:30. If From is
        ' cleared, today's date is used.
        dtTo.SelectedDate = CDate(Format(NZDate(dtFrom.SelectedDate, Now()), "d MMM yyyy") & " " & dEventTo.ToString("HH:mm"))
        Exit Sub
L0:         'catch here
        ' Errors raised after On Error land here and are only logged, so the page goes on without
        ' showing the user a message.
        ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotifyUrgent, False, False)
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes the window without saving anything.
        Page.ClientScript.RegisterClientScriptBlock(Type.GetType("System.String"), "OnClick", "<script language='javascript'>self.close();</script>")
    End Sub
End Class

''' <summary>
''' Follows the same load, check and save flow as the class above, but has no subject list and
''' writes only the two dates.
''' </summary>
Public Class EventAttendanceDate2
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The controls are declared WithEvents so the Handles clauses below can attach to their
    ''' events.
    ''' </summary>
    Protected WithEvents sr1 As Global.iControls.SkinResource
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEventDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEventFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents dtFrom_Val As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents dtFrom As Global.Telerik.Web.UI.RadDateTimePicker
    Protected WithEvents dtTo_Val As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents dtTo As Global.Telerik.Web.UI.RadDateTimePicker
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    Dim GroupID As Integer
    Dim ContactID As Integer
    Dim CanTakeAttn As Boolean

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        CanTakeAttn = CanTakeAttendance(GroupID, GetCurrentPersonID())

        ' The same first-row lookup as above, but it fills only the two date pickers.
        Dim dtNext As DataTable = Nothing
        ContactID = NZInt(Request.QueryString("CID"), 0)
        If IsPostBack = False Then
            If GetAttendanceEventDetails(ContactID, dtNext) = True Then
                dtFrom.DbSelectedDate = dtNext.Rows(0).Item("TargetDate")
                dtTo.DbSelectedDate = dtNext.Rows(0).Item("EndDate")
            End If
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If CanTakeAttn = True Then

            Dim tDate As Date = "1 Jan 1950"

            If Not (dtFrom.SelectedDate > tDate).GetValueOrDefault() Then
                lblError.Text = "Event From date & time is required and has to be after 1 Jan 1950. "
                Exit Sub
            End If

            If Not (dtTo.SelectedDate > tDate).GetValueOrDefault() Then
                lblError.Text = "Event To date & time is required and has to be after 1 Jan 1950. "
                Exit Sub
            End If

            If dtFrom.SelectedDate <= dtTo.SelectedDate = False Then
                lblError.Text = "Event Date Range Invalid. Event Date To should be greater than the Event Date From. "
                Exit Sub
            End If

            ' Subject is not part of this update, so the stored subject stays untouched.
            Dim strSQL As String = "UPDATE tblCtcContact SET " &
                                   "TargetDate=" & SQLQuotes(dtFrom.SelectedDate, DBType.DBDateTime) & "," &
                                   "EndDate=" & SQLQuotes(dtTo.SelectedDate, DBType.DBDateTime) & " " &
                                   "WHERE ContactID=" & ContactID & " AND Misc=" & SQLQuotes(GroupID, DBType.DBStringN)
            If ExecSQLNonQuery(strSQL, 240, False, "") > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Type.GetType("System.String"), "OnClick", "<script language='javascript'>alert('Attendance date successfully updated'); self.close();</script>")
            Else
                lblError.Text = "An unexpected error has occurred when updating event date to tblCtcContact"
            End If

        End If
    End Sub

    Private Sub dtFrom_SelectedDateChanged(sender As Object, e As SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        On Error GoTo L0
        Dim dEventTo As DateTime = dtTo.SelectedDate
        ' Keeps the To time of day while moving it to the From date. The same rule as above
        ' applies, including the fallback to today when From is empty.
        dtTo.SelectedDate = CDate(Format(NZDate(dtFrom.SelectedDate, Now()), "d MMM yyyy") & " " & dEventTo.ToString("HH:mm"))
        Exit Sub
L0:         'catch here
        ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotifyUrgent, False, False)
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Page.ClientScript.RegisterClientScriptBlock(Type.GetType("System.String"), "OnClick", "<script language='javascript'>self.close();</script>")
    End Sub

End Class
