Imports BizCubeMain.modPageHelper
Imports iControls.modCtrl
Imports iControls.modDebug
Imports iControls.modPageHelper
Imports iControls.modSession
Imports iContact.Attendance
Imports iContact.iContact
Imports iContact.iCtcGroups
Imports Telerik.Web.UI

''' <summary>
''' Code-behind for a page that records attendance for one group's event. It chooses an event by
''' subject and start time and lists members in a three-per-row grid and integration guests in two
''' grids. Pre, post, salvation and decision marks are read from hidden inputs in the grid rows, and
''' the event and its attendees are written through the Attendance module.
''' </summary>
Public Class EventAttendance
	Inherits System.Web.UI.Page

	Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
	Protected WithEvents sr1 As iControls.SkinResource
	Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
	Protected WithEvents ScriptManager1 As System.Web.UI.ScriptManager
	Protected WithEvents RadFormDecorator1 As Telerik.Web.UI.RadFormDecorator
	Protected WithEvents lblError As System.Web.UI.WebControls.Label
	Protected WithEvents vsAttendance As System.Web.UI.WebControls.ValidationSummary
	Protected WithEvents lblGroup As System.Web.UI.WebControls.Label
	Protected WithEvents Resync As iControls.ConfirmationLinkButton
	Protected WithEvents lblEvent As System.Web.UI.WebControls.Label
	Protected WithEvents Subject_Val As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents lblEventInfo As System.Web.UI.WebControls.Label
	Protected WithEvents Subject As Telerik.Web.UI.RadComboBox
	Protected WithEvents lblEventDate As System.Web.UI.WebControls.Label
	Protected WithEvents lblEventFrom As System.Web.UI.WebControls.Label
	Protected WithEvents dtFrom_Val As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents dtFrom As Telerik.Web.UI.RadDateTimePicker
	Protected WithEvents dtTo_Val As System.Web.UI.WebControls.RequiredFieldValidator
	Protected WithEvents dtTo As Telerik.Web.UI.RadDateTimePicker
	Protected WithEvents lblEventDateChkMsg As System.Web.UI.WebControls.Label
	Protected WithEvents lblEventDateView As System.Web.UI.WebControls.Label
	Protected WithEvents lblNoEvent As System.Web.UI.WebControls.Label
	Protected WithEvents cmbNoEventReason As Telerik.Web.UI.RadComboBox
	Protected WithEvents ShowOverallTakeAttn As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents OverallTakeAttn As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents PnlAA As System.Web.UI.WebControls.Panel
	Protected WithEvents AddnAtt1 As System.Web.UI.WebControls.TextBox
	Protected WithEvents AddnAtt2 As System.Web.UI.WebControls.TextBox
	Protected WithEvents AddnAtt3 As System.Web.UI.WebControls.TextBox
	Protected WithEvents AddnAtt4 As System.Web.UI.WebControls.TextBox
	Protected WithEvents PnlR As System.Web.UI.WebControls.Panel
	Protected WithEvents lblReg As System.Web.UI.WebControls.Label
	Protected WithEvents chkPreRBtns As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents chkPreR As System.Web.UI.WebControls.Button
	Protected WithEvents unchkPreR As System.Web.UI.WebControls.Button
	Protected WithEvents chkPostRBtns As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents chkPostR As System.Web.UI.WebControls.Button
	Protected WithEvents unchkPostR As System.Web.UI.WebControls.Button
	Protected WithEvents dgRegulars As Telerik.Web.UI.RadGrid
	Protected WithEvents PnlI As System.Web.UI.WebControls.Panel
	Protected WithEvents lblIG As System.Web.UI.WebControls.Label
	Protected WithEvents chkPreIBtns As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents chkPreI As System.Web.UI.WebControls.Button
	Protected WithEvents unchkPreI As System.Web.UI.WebControls.Button
	Protected WithEvents chkPostIBtns As System.Web.UI.HtmlControls.HtmlGenericControl
	Protected WithEvents chkPostI As System.Web.UI.WebControls.Button
	Protected WithEvents unchkPostI As System.Web.UI.WebControls.Button
	Protected WithEvents lblAddMsg As System.Web.UI.WebControls.Label
	Protected WithEvents rlbtnIntegrationGuest As IGWebAppSecure.RedirectLinkButton
	Protected WithEvents dgIGNew As Telerik.Web.UI.RadGrid
	Protected WithEvents dgIG As Telerik.Web.UI.RadGrid
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	Protected WithEvents Label3 As System.Web.UI.WebControls.Label
	Protected WithEvents Label4 As System.Web.UI.WebControls.Label
	Protected WithEvents txtenjoy As Telerik.Web.UI.RadTextBox
	Protected WithEvents txtexalt As Telerik.Web.UI.RadTextBox
	Protected WithEvents txtEdify As Telerik.Web.UI.RadTextBox
	Protected WithEvents txtenvision As Telerik.Web.UI.RadTextBox
	Protected WithEvents txtEncourage As Telerik.Web.UI.RadTextBox
	Protected WithEvents lblRem As System.Web.UI.WebControls.Label
	Protected WithEvents txtRemarks As Telerik.Web.UI.RadTextBox
	Protected WithEvents btnSave As iControls.SingleClickButton
	Protected WithEvents btnCancel As iControls.SingleClickButton

	''' <summary>
	''' Read from the query string on every request; any value of zero or below stops the page
	''' before any other work is done.
	''' </summary>
	Private GroupID As Integer
	''' <summary>
	''' Holds the event's contact ID, or 0 for an event not yet saved. It is kept in ViewState
	''' between postbacks so a lookup by subject and date survives later requests.
	''' </summary>
	Private ContactID As Integer
	Private AttTakerPersonID As Integer
	Public Tbl As New DataTable
	''' <summary>
	''' Computed on every load for the current person; when False, the grids are disabled and their
	''' image click handlers are blanked.
	''' </summary>
	Private CanTakeAttn As Boolean
	''' <summary>
	''' True only when the query string carries no positive CID. An event found later by subject and
	''' date does not change it, so the subject and dates stay editable in that case.
	''' </summary>
	Private AddNewMode As Boolean
	''' <summary>
	''' Nonzero when the page was opened with an Icon query value; Cancel then redirects instead of
	''' closing the window.
	''' </summary>
	Dim Icon As Integer

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		GroupID = NZInt(Request.QueryString("GroupID"), 0)
		Icon = NZInt(Request.QueryString("Icon"), 0)

		' Response.End stops the request here, so none of the code below runs without a valid
		' group.
		If GroupID <= 0 Then
			Response.Clear()
			Response.Write("Missing GroupID - cannot continue.")
			Response.End()
		End If

		dtFrom.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday
		dtTo.Calendar.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Monday


		' The scalar is a bit mask of the input sections to show. Each And converts to Boolean, so
		' a result of 5 (1 + 4) shows the additional-attendance and integration panels and hides
		' the regulars panel.
		Dim SQL As String = "SELECT dbo.fnAtt_ShowAttInputSections(" & GroupID & ");"
		Dim ShowAttInputSections As Integer = NZInt(ExecSQLScalar(SQL), 0)
		' Panel visibility set here also decides later what LoadEventAttendanceData loads and what
		' SaveEventAttendance collects, so it must be set before either runs.
		PnlAA.Visible = ShowAttInputSections And 1
		PnlR.Visible = ShowAttInputSections And 2
		PnlI.Visible = ShowAttInputSections And 4

		lblError.Text = ""
		lblAddMsg.Text = ""
		ContactID = IIf(NZInt(ViewState("CID"), 0) > 0, NZInt(ViewState("CID"), 0), NZInt(Request.QueryString("CID"), 0))        'Load EventID from last ViewState, or reload from QueryString
		' AddNewMode reads the query string directly rather than ContactID, because ContactID may
		' come from ViewState.
		AddNewMode = (NZInt(Request.QueryString("CID"), 0) <= 0)
		CanTakeAttn = CanTakeAttendance(GroupID, GetCurrentPersonID)

		' Lookup lists, labels and the default dates are set only on the first request; on
		' postbacks the controls keep their posted state.
		If Me.IsPostBack = False Then
			lblGroup.Text = GetGroupName(GroupID)

			lblReg.Text = RegularRole & "s"
			lblIG.Text = IntegrationRole & "/" & GuestRole
			rlbtnIntegrationGuest.Text = "Add " & NewFriendRole
			' Both pickers start at the current time, so a new event initially has the same start
			' and end.
			Me.dtFrom.SelectedDate = Now
			Me.dtTo.SelectedDate = Now

			'Get current events subject list
			Dim DTS As System.Data.DataTable = Nothing
			Dim SQL2 As String = "SELECT Subject FROM vwAttendanceSubject ORDER BY Subject"
			If ExecSQLDR(SQL2, DTS) > 0 Then Me.Subject.DataSource = DTS

			'Get No Event Reasons
			DTS = Nothing
			SQL2 = "SELECT Description FROM tblCtcLookup WHERE LookupCat='iAtt.NoMeeting' ORDER BY DispOrder"
			' When the lookup has no no-event reasons, the label is blanked and the combo is
			' hidden, so the reason can never be chosen.
			If ExecSQLDR(SQL2, DTS) > 0 Then
				Me.cmbNoEventReason.DataSource = DTS
			Else
				lblNoEvent.Text = ""
				cmbNoEventReason.Visible = False
			End If

			' The subject data source and the pickers must be set before this call, because the
			' event lookup inside it uses the current subject and start date.
			LoadEventAttendanceData()
		Else
			'Properly convert .NET Page Callback events back to Postbacks
			Dim eventTarget As String = Request(postEventArgumentID)
			If InStr(eventTarget, "_LoadIntegrationGuest:", CompareMethod.Text) > 0 Then
				Dim NewRoleID As Integer = NZInt(Mid(eventTarget, InStrRev(eventTarget, ":") + 1), 0)
				AddNewIGPerson(NewRoleID)
			End If
		End If
	End Sub

	Private Sub Subject_SelectedIndexChanged(ByVal o As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles Subject.SelectedIndexChanged
		' The chosen subject may reset the pickers inside SubjectChanged. The reload then finds
		' whether an event already exists for that subject and date.
		Attendance.SubjectChanged(GroupID, Subject, dtFrom, dtTo)
		LoadEventAttendanceData()
	End Sub

	Protected Sub dtFrom_SelectedDateChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
		' Any runtime error, such as dtTo having no date to convert, jumps to the log line, and
		' the reload is skipped.
		On Error GoTo Completed
		Dim T As DateTime = CDate(Me.dtTo.SelectedDate)
		' Moves dtTo onto dtFrom's day while keeping dtTo's own clock time. If dtFrom is set to a
		' new day and dtTo held 21:30 on another day, dtTo becomes 21:30 on the new day. If dtFrom
		' is empty, the current date is used.
		Me.dtTo.SelectedDate = CDate(Format(NZDate(Me.dtFrom.SelectedDate, Now), "d MMM yyyy") & " " & T.ToString("HH:mm"))
		LoadEventAttendanceData()
		Exit Sub
Completed:
		ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotify)
	End Sub

	Protected Sub cmbNoEventReason_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles cmbNoEventReason.SelectedIndexChanged
		' Only the UI is refreshed; picking a reason does not reload attendee data.
		MakeUIConsistent()
	End Sub

	''' <summary>
	''' Each data row holds up to three members, one per slot. Slots beyond the end of the list (for
	''' example, slots 2 and 3 of the last row when there are 7 members) have no RoleID, so their
	''' images are hidden.
	''' </summary>
	Private Sub dgRegulars_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles dgRegulars.ItemDataBound
		If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
			Dim imgPre As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPre"), System.Web.UI.WebControls.Image)
			Dim imgPost As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPost"), System.Web.UI.WebControls.Image)
			Dim imgPre2 As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPre2"), System.Web.UI.WebControls.Image)
			Dim imgPost2 As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPost2"), System.Web.UI.WebControls.Image)
			Dim imgPre3 As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPre3"), System.Web.UI.WebControls.Image)
			Dim imgPost3 As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPost3"), System.Web.UI.WebControls.Image)


			If NZInt(e.Item.DataItem("RoleID"), 0) < 1 Then
				imgPre.Visible = False
				imgPost.Visible = False
			End If
			If NZInt(e.Item.DataItem("RoleID2"), 0) < 1 Then
				imgPre2.Visible = False
				imgPost2.Visible = False
			End If
			If NZInt(e.Item.DataItem("RoleID3"), 0) < 1 Then
				imgPre3.Visible = False
				imgPost3.Visible = False
			End If

			' Setting OnClick to an empty string overrides the handler on the image, so marks
			' cannot be toggled on the client by someone who cannot take attendance.
			If CanTakeAttn = False Then
				imgPre.Attributes.Add("OnClick", "")
				imgPre2.Attributes.Add("OnClick", "")
				imgPre3.Attributes.Add("OnClick", "")
				imgPost.Attributes.Add("OnClick", "")
				imgPost2.Attributes.Add("OnClick", "")
				imgPost3.Attributes.Add("OnClick", "")
			End If
		ElseIf TypeOf e.Item Is Telerik.Web.UI.GridHeaderItem Then
			Dim lbl As System.Web.UI.WebControls.Label

			' Without a separate post count, the post headers of all three slots are blanked. The
			' matching columns are handled in MakeUIConsistent.
			If Attendance.HasPreAndPost = False Then
				lbl = CType(e.Item.FindControl("Post1"), System.Web.UI.WebControls.Label)
				If lbl IsNot Nothing Then
					lbl.Text = ""
				End If
				lbl = CType(e.Item.FindControl("Post2"), System.Web.UI.WebControls.Label)
				If lbl IsNot Nothing Then
					lbl.Text = ""
				End If
				lbl = CType(e.Item.FindControl("Post3"), System.Web.UI.WebControls.Label)
				If lbl IsNot Nothing Then
					lbl.Text = ""
				End If
			End If
		End If
	End Sub

	Private Sub dgIG_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles dgIG.ItemDataBound
		ProcessIntegration_ItemDataBound(sender, e)
	End Sub

	Private Sub dgIGNew_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles dgIGNew.ItemDataBound
		ProcessIntegration_ItemDataBound(sender, e)
	End Sub

	''' <summary>
	''' Shared by the existing-guest grid and the newly-added-guest grid, which use the same row
	''' template control IDs.
	''' </summary>
	Private Sub ProcessIntegration_ItemDataBound(ByRef sender As Object, ByRef e As Telerik.Web.UI.GridItemEventArgs)
		If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
			Dim imgPre As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPre"), System.Web.UI.WebControls.Image)
			Dim imgPost As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgPost"), System.Web.UI.WebControls.Image)

			Dim imgS As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgS"), System.Web.UI.WebControls.Image)
			Dim imgD As System.Web.UI.WebControls.Image = CType(e.Item.FindControl("imgD"), System.Web.UI.WebControls.Image)

			If CanTakeAttn = False Then
				imgPre.Attributes.Add("OnClick", "")
				imgPost.Attributes.Add("OnClick", "")

				imgS.Attributes.Add("OnClick", "")
				imgD.Attributes.Add("OnClick", "")
			End If

			Dim C = CType(e.Item.FindControl("ddlGuestType"), Telerik.Web.UI.RadComboBox)
			' Selects the guest-type item whose text equals the row's RoleName. Saving later reads
			' the selected item's text as the role name.
			C.SelectedIndex = C.Items.FindItemIndexByText(NZStr(e.Item.DataItem("RoleName"), ""))

			' The impression-card link is only set when the template has one. It carries the
			' group, the person's role, both event times and the URL-encoded subject.
			Dim L As IGWebAppSecure.RedirectLinkButton = e.Item.FindControl("rlbImp")
			If L IsNot Nothing Then
				L.URL = "../ImpressionCard/ImpressionCard.aspx?GID=" & GroupID & "&RID=" & NZInt(e.Item.DataItem("RoleID"), 0) & "&ED=" & Format(Me.dtFrom.SelectedDate, "d MMM yyyy HH:mm") & "&EDT=" & Format(Me.dtTo.SelectedDate, "d MMM yyyy HH:mm") & "&EN=" & System.Web.HttpUtility.UrlEncode(GetSubject)
			End If
		ElseIf TypeOf e.Item Is Telerik.Web.UI.GridHeaderItem Then
			Dim lbl As System.Web.UI.WebControls.Label
			If Attendance.HasPreAndPost = False Then
				lbl = CType(e.Item.FindControl("Post"), System.Web.UI.WebControls.Label)
				If lbl IsNot Nothing Then
					lbl.Text = ""
				End If
			End If
		End If
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		' A page opened with Icon runs outside a popup, so it redirects to the landing page rather
		' than closing the window.
		If Icon <> 0 Then
			RedirectMe("../landing.htm")
			Exit Sub
		Else
			CloseWindow()
		End If
	End Sub

	Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
		Dim SaveSuccessful As Boolean = SaveEventAttendance()
		' On failure the window stays open so the error text in lblError can be read.
		If SaveSuccessful Then CloseWindow(SaveSuccessful)
	End Sub

	''' <summary>
	''' Validates the page, collects every mark from the visible grids into one table, saves the
	''' event header and then the attendees. It returns True only when both saves succeed, and False
	''' on validation failure or either failed save.
	''' </summary>
	Private Function SaveEventAttendance() As Boolean
		Dim RetVal As Boolean = False
		Me.Page.Validate()
		If Me.Page.IsValid = False Then Exit Function

		Dim SQL As String
		' One row per attendee, with marks as single characters; AddSaveRow fills it and skips
		' rows without a positive RoleID.
		Dim DT As New DataTable
		DT.Columns.Add("RoleID")
		DT.Columns.Add("RoleName")
		DT.Columns.Add("PreAttn")
		DT.Columns.Add("PostAttn")
		DT.Columns.Add("Salvation")
		DT.Columns.Add("Decision")

		' Hidden panels are skipped entirely, so their grids add nothing to the save.
		If PnlR.Visible = True Then
			For Each GDI As Telerik.Web.UI.GridDataItem In dgRegulars.Items
				'New three column RadGrid rows
				Dim hdRoleID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPre As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPost As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost"), System.Web.UI.HtmlControls.HtmlInputHidden)

				Dim hdRoleID2 As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID2"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPre2 As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre2"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPost2 As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost2"), System.Web.UI.HtmlControls.HtmlInputHidden)

				Dim hdRoleID3 As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID3"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPre3 As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre3"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPost3 As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost3"), System.Web.UI.HtmlControls.HtmlInputHidden)

				' Each grid row is flattened back into up to three attendee rows. Empty slots have
				' no role ID, so AddSaveRow drops them. Regulars never carry salvation or decision
				' marks, hence "0".
				AddSaveRow(DT, NZInt(hdRoleID.Value, 0), RegularRole, txtPre.Value, txtPost.Value, "0", "0")
				AddSaveRow(DT, NZInt(hdRoleID2.Value, 0), RegularRole, txtPre2.Value, txtPost2.Value, "0", "0")
				AddSaveRow(DT, NZInt(hdRoleID3.Value, 0), RegularRole, txtPre3.Value, txtPost3.Value, "0", "0")

			Next
		End If

		' Guests from both grids are saved with the role name taken from their guest-type combo,
		' so a changed relationship is stored.
		If PnlI.Visible = True Then
			'Add rows from 2 Integration Guests RadGrids
			For Each GDI As Telerik.Web.UI.GridDataItem In dgIG.Items
				'ExistingIGGuests
				Dim hdRoleID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim ddlGuestType As Telerik.Web.UI.RadComboBox = CType(GDI.FindControl("ddlGuestType"), Telerik.Web.UI.RadComboBox)
				Dim txtPre As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPost As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost"), System.Web.UI.HtmlControls.HtmlInputHidden)

				Dim txtS As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtS"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtD As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtD"), System.Web.UI.HtmlControls.HtmlInputHidden)

				AddSaveRow(DT, NZInt(hdRoleID.Value, 0), ddlGuestType.SelectedItem.Text, txtPre.Value, txtPost.Value, txtS.Value, txtD.Value)
			Next
			For Each GDI As Telerik.Web.UI.GridDataItem In dgIGNew.Items
				'NewIGGuests
				Dim hdRoleID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim ddlGuestType As Telerik.Web.UI.RadComboBox = CType(GDI.FindControl("ddlGuestType"), Telerik.Web.UI.RadComboBox)
				Dim txtPre As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPost As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost"), System.Web.UI.HtmlControls.HtmlInputHidden)

				Dim txtS As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtS"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtD As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtD"), System.Web.UI.HtmlControls.HtmlInputHidden)

				AddSaveRow(DT, NZInt(hdRoleID.Value, 0), ddlGuestType.SelectedItem.Text, txtPre.Value, txtPost.Value, txtS.Value, txtD.Value)
			Next
		End If

		' Taken before SaveEvent runs, so UpdatingExistingEvent reflects whether the event existed
		' before this save.
		Dim AttendanceExists As Integer = Attendance.CheckAttendanceExist(GroupID, GetSubject, dtFrom.SelectedDate)
		Dim UpdatingExistingEvent As Boolean = False
		If AttendanceExists > 0 Then UpdatingExistingEvent = True

		If Attendance.SaveEvent( _
																AttendanceExists _
																, GetSubject() _
																, dtFrom.SelectedDate _
																, dtTo.SelectedDate _
																, cmbNoEventReason.SelectedValue _
																, txtRemarks.Text _
																, GroupID _
																, NZInt(AddnAtt1.Text, 0) _
																, NZInt(AddnAtt2.Text, 0) _
																, NZInt(AddnAtt3.Text, 0) _
																, NZInt(AddnAtt4.Text, 0) _
																, lblError.Text) Then

			' Writes values from the page's bound controls into the event's row of the
			' attendance-type table. An empty statement means there is nothing to write.
			SQL = PG_GetUpdateSQL(Me.Controls, "", "tblAttendanceType", "ContactID=" & AttendanceExists)
			If Len(SQL) > 0 Then ExecSQLNonQuery(SQL)

			If Attendance.SaveEventAttendees(AttendanceExists, DT, GroupID, lblError.Text) Then

				'In case of insert new row, process post attendance. If an attendance taker
				'does not process the meeting and the system creates a next dated meeting, 
				'the new week will display a message looking for attendance, but the system 
				'will not automatically process this event via the Post button. We just 
				'process this automatically here. We do not use the centralised 
				'CanTakeAttendance() function, because we are only interested in the login
				'people (as these will be the automated attendance taker) when post processing
				'if an attendance taker takes agenda items. In this case, don't run post processing

				If UpdatingExistingEvent = False Then

					' The post-processing step uses the login ID rather than the attendance-taker
					' check, and runs only when no event existed before this save.
					Dim PersonID As Integer = IGWebAppSecure.Main.GetCurrentLoginID
					Dim ReturnCode As Integer = ExecSQLNonQuery("EXEC dbo.spAtt_SaveEventAttendance_Post " _
																													 & SQLQuotes(PersonID, DBType.DBNumeric) _
																													 & "," & SQLQuotes(dtFrom.SelectedDate, DBType.DBDateTime) _
																													 & "," & SQLQuotes(GroupID, DBType.DBNumeric))

				End If

				Return True
			End If
		End If
		Return RetVal
	End Function

	Private Function GetSubject() As String
		' Double-quote characters are removed from the subject before it is used for lookups,
		' saving and URLs.
		Return Replace(Attendance.GetRadComboValueOrText(Me.Subject, "-Select Event-"), Chr(34), "")
	End Function

	''' <summary>
	''' Normalises each mark to its first character, with an empty value becoming "0". For example,
	''' "" gives "0", "1" gives "1" and "10" gives "1". Rows with RoleID of zero or below, such as
	''' empty grid slots, are not added.
	''' </summary>
	Private Sub AddSaveRow(ByRef DT As DataTable, ByVal RoleID As Integer, ByVal RoleName As String, ByVal PreAttn As String, ByVal PostAttn As String, ByVal Salvation As String, ByVal Decision As String)
		If RoleID <= 0 Then Exit Sub
		Dim DR As DataRow = DT.NewRow()
		DR("RoleID") = RoleID
		DR("RoleName") = RoleName
		DR("PreAttn") = Left(PreAttn & "0", 1)
		DR("PostAttn") = Left(PostAttn & "0", 1)
		DR("Salvation") = Left(Salvation & "0", 1)
		DR("Decision") = Left(Decision & "0", 1)
		DT.Rows.Add(DR)
	End Sub

	''' <summary>
	''' Resolves which event is being edited, fills the header fields and the attendee grids from it
	''' (or from the group for a new event), binds the page and then refreshes the UI. Called on
	''' first load, after subject or date changes, and after a resync.
	''' </summary>
	Private Sub LoadEventAttendanceData()
		ContactID = NZInt(Request.QueryString("CID"), 0)
		' With no CID in the query string, an existing event is looked up by group, subject and
		' start date. A result of 0 means a new event.
		If ContactID <= 0 Then ContactID = Attendance.CheckAttendanceExist(GroupID, GetSubject, dtFrom.SelectedDate)
		' Stored so the next postback's Page_Load prefers this ID over the query string.
		ViewState("CID") = ContactID

		' Shows "(1234)" for an existing event with that ID, or "(New)".
		lblEventInfo.Text = IIf(ContactID > 0, "(" & ContactID & ")", "(New)")

		If ContactID > 0 Then
			Dim DT As System.Data.DataTable = Nothing
			Dim DTActualAttendance As System.Data.DataTable = Nothing
			' Only the first row of each returned table is used. The no-event reason and the four
			' additional counts come from the actual-attendance table.
			If GetAttendanceEventDetails(ContactID, DT, DTActualAttendance) = True Then
				Attendance.SetRadComboValueOrText(Me.Subject, NZStr(DT.Rows(0)("Subject"), ""))
				Me.dtFrom.DbSelectedDate = DT.Rows(0)("TargetDate")
				Me.dtTo.DbSelectedDate = DT.Rows(0)("EndDate")
				Me.txtRemarks.Text = NZStr(DT.Rows(0)("Message"), "")
				'Load No Event Reason
				Me.cmbNoEventReason.SelectedValue = NZStr(DTActualAttendance.Rows(0)("NoEventReason"), "")

				AddnAtt1.Text = NZInt(DTActualAttendance.Rows(0)("AddnAtt1"), 0)
				AddnAtt2.Text = NZInt(DTActualAttendance.Rows(0)("AddnAtt2"), 0)
				AddnAtt3.Text = NZInt(DTActualAttendance.Rows(0)("AddnAtt3"), 0)
				AddnAtt4.Text = NZInt(DTActualAttendance.Rows(0)("AddnAtt4"), 0)

			End If

			'Load Regulars from event attendance. 
			If PnlR.Visible = True Then
				' Attendees come from the saved event, not from current group membership, so
				' people who joined later do not appear until a resync.
				DT = Attendance.LoadAttendeesForGroup_ExistingEvent(ContactID, True, False, False)
				dgRegulars.DataSource = ConvertTo3Columns(DT)
			End If

			'Load Integration/Guests from event attendance - generally, only IGs can be added in event templates.
			If PnlI.Visible = True Then
				'Use GroupName/Relationship rather than Guest/NewFriend for existing meeting, otherwise the first post-dated event will show Guest/First Timers/New Friends as they will be in the LoadAttendeesForGroup_NewEvent
				'All Guests in LoadAttendeesForGroup_ExistingEvent are shown in dgIG, not just the first week.
				DT = Attendance.LoadAttendeesForGroup_ExistingEvent(ContactID, False, True, True)
				dgIG.DataSource = DT
			End If

			'Disable changing event time for past events.
			dtFrom.Enabled = AddNewMode
			dtTo.Enabled = AddNewMode

		Else
			' For a new event, remarks are cleared and attendees come from the group's current
			' members and guests.
			Me.txtRemarks.Text = ""
			'Load values for a new meeting event. IGs/Guests are recalled from Attendance2 ESP
			Dim DT As System.Data.DataTable = Nothing
			If PnlR.Visible = True Then
				DT = Attendance.LoadAttendeesForGroup_NewEvent(GroupID, True, False, False)
				dgRegulars.DataSource = ConvertTo3Columns(DT)
			End If
			If PnlI.Visible = True Then
				DT = Attendance.LoadAttendeesForGroup_NewEvent(GroupID, False, True, True)
				dgIG.DataSource = DT
			End If
		End If

		' Tbl is filled from the attendance-type row for this event. If that query returns no row,
		' or if no statement is built, a single empty row is added, so Tbl always has a row 0
		' before the page binds.
		Dim SQL As String = PG_GetSelectSQL(Me.Controls, "", "tblAttendanceType", "ContactID=" & ContactID)
		If Len(SQL) > 0 Then
			ExecSQLDR(SQL, Tbl)
			If Tbl.Rows.Count = 0 Then Tbl.Rows.Add(Tbl.NewRow)
		Else
			Tbl = New DataTable
			Tbl.Rows.Add(Tbl.NewRow)
		End If

		' Binds every control on the page at once, including the grids whose data sources were set
		' above.
		Me.Page.DataBind()
		PG_TryAssignListItems(Me.Controls)

		' Newly added guests from earlier postbacks are hidden on each reload; they only come back
		' through AddNewIGPerson.
		dgIGNew.Visible = False
		MakeUIConsistent()
	End Sub

	''' <summary>
	''' Packs a one-person-per-row table into rows of three slots. The loop advances PairCount twice
	''' inside the body and once at Next, so each pass uses three source rows. With 7 rows, passes
	''' use rows 0–2, 3–5 and 6, giving three grid rows; the last has only slot 1 filled.
	''' </summary>
	Private Function ConvertTo3Columns(ByRef DT As DataTable) As DataTable
		Dim TwoCol As New DataTable
		TwoCol.Columns.Add("DisplayName")
		TwoCol.Columns.Add("RoleID")
		TwoCol.Columns.Add("PreAtt")
		TwoCol.Columns.Add("PostAtt")
		TwoCol.Columns.Add("DisplayName2")
		TwoCol.Columns.Add("RoleID2")
		TwoCol.Columns.Add("PreAtt2")
		TwoCol.Columns.Add("PostAtt2")
		TwoCol.Columns.Add("DisplayName3")
		TwoCol.Columns.Add("RoleID3")
		TwoCol.Columns.Add("PreAtt3")
		TwoCol.Columns.Add("PostAtt3")

		' An empty source gives an empty table with all twelve columns, so the grid still binds.
		If DT.Rows.Count > 0 Then
			For PairCount As Integer = 0 To DT.Rows.Count - 1
				Dim DR As DataRow = TwoCol.NewRow
				DR("DisplayName") = DT.Rows(PairCount)("DisplayName")
				DR("RoleID") = DT.Rows(PairCount)("RoleID")
				DR("PreAtt") = DT.Rows(PairCount)("PreAtt")
				DR("PostAtt") = DT.Rows(PairCount)("PostAtt")
				PairCount += 1
				If PairCount < DT.Rows.Count Then
					DR("DisplayName2") = DT.Rows(PairCount)("DisplayName")
					DR("RoleID2") = DT.Rows(PairCount)("RoleID")
					DR("PreAtt2") = DT.Rows(PairCount)("PreAtt")
					DR("PostAtt2") = DT.Rows(PairCount)("PostAtt")
				End If
				PairCount += 1
				If PairCount < DT.Rows.Count Then
					DR("DisplayName3") = DT.Rows(PairCount)("DisplayName")
					DR("RoleID3") = DT.Rows(PairCount)("RoleID")
					DR("PreAtt3") = DT.Rows(PairCount)("PreAtt")
					DR("PostAtt3") = DT.Rows(PairCount)("PostAtt")
				End If
				TwoCol.Rows.Add(DR)
			Next
		End If
		Return TwoCol
	End Function


	''' <summary>
	''' Adds or refreshes a guest in the new-guest grid after the impression-card page posts back
	''' with a role ID. Marks the person already had in the existing-guest grid are carried over,
	''' and the new-guest grid is rebuilt from its current rows plus this person.
	''' </summary>
	Private Sub AddNewIGPerson(ByVal RoleID As Integer)
		Dim DT As New DataTable
		Dim NewIGPersons As String = ""
		Dim NewRelationship As String = ""
		Dim NewPreAttn As String = "0"
		Dim NewPostAttn As String = "0"
		Dim NewSalvation As String = "0"
		Dim NewD As String = "0"

		'Where the new guest is already in the ddlAttendance_Pre will get
		'moved to the bottom of the list and not in the middle.		
		'If there is a previous dgIGNew then save before getting a new row added there
		'Get previous new row added to dgIGNew so can save it before adding another row.
		For Each GDI As Telerik.Web.UI.GridDataItem In dgIG.Items
			Dim hdRoleID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID"), System.Web.UI.HtmlControls.HtmlInputHidden)
			If NZInt(hdRoleID.Value, 0) = RoleID Then
				Dim txtPre As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtPost As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim ddlGuestType As Telerik.Web.UI.RadComboBox = CType(GDI.FindControl("ddlGuestType"), Telerik.Web.UI.RadComboBox)

				Dim txtS As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtS"), System.Web.UI.HtmlControls.HtmlInputHidden)
				Dim txtD As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtD"), System.Web.UI.HtmlControls.HtmlInputHidden)

				NewPreAttn = txtPre.Value
				NewPostAttn = txtPost.Value
				NewRelationship = ddlGuestType.Text
				NewSalvation = txtS.Value
				NewD = txtD.Value
				GDI.Cells.Clear()
			End If
		Next

		'If already in one of the dgIGNew, save that one before adding yet another new one
		For Each GDI As Telerik.Web.UI.GridDataItem In dgIGNew.Items
			Dim hdRoleID As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("hdRoleID"), System.Web.UI.HtmlControls.HtmlInputHidden)
			Dim txtPre As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPre"), System.Web.UI.HtmlControls.HtmlInputHidden)
			Dim txtPost As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtPost"), System.Web.UI.HtmlControls.HtmlInputHidden)
			Dim ddlGuestType As Telerik.Web.UI.RadComboBox = CType(GDI.FindControl("ddlGuestType"), Telerik.Web.UI.RadComboBox)

			Dim txtS As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtS"), System.Web.UI.HtmlControls.HtmlInputHidden)
			Dim txtD As System.Web.UI.HtmlControls.HtmlInputHidden = CType(GDI.FindControl("txtD"), System.Web.UI.HtmlControls.HtmlInputHidden)

			If NZInt(hdRoleID.Value, 0) > 0 Then
				' Role IDs are stored as "(id)" tokens so the check below matches whole IDs.
				' "(12)" is not found inside "(123)".
				NewIGPersons &= "(" & NZInt(hdRoleID.Value, 0) & ")"
				Attendance.GetNewAttendeeDetails(DT, NZInt(hdRoleID.Value, 0), ddlGuestType.SelectedItem.Text, txtPre.Value, txtPost.Value, txtS.Value, txtD.Value, True)
			End If
		Next

		'Add a new row for new guests to allow selecting them to enter.
		If InStr(NewIGPersons, "(" & RoleID & ")") <= 0 Then
			If Len(NewRelationship) <= 0 Then
				' With no relationship carried over, the default comes from the lookup table. If
				' that is empty too, "New Friend" is used.
				NewRelationship = ExecSQLScalar("SELECT LookUpKey FROM tblCtcLookup WHERE LookUpCat='DefaultRoleName'")
			End If
			Attendance.GetNewAttendeeDetails(DT, RoleID, IIf(Len(NewRelationship) > 0, NewRelationship, "New Friend"), NewPreAttn, NewPostAttn, NewSalvation, NewD, True)
			' The confirmation takes the display name from the last row of DT, after the row for
			' this role was requested.
			lblAddMsg.Text = IIf(Len(NewRelationship) > 0, NZStr(NewRelationship, "") & " ", "New Friend ") & NZStr(DT.Rows(DT.Rows.Count - 1)("DisplayName"), "") & " added/updated."

		End If

		dgIGNew.DataSource = DT
		dgIGNew.DataBind()
		dgIGNew.Visible = True
		Me.MakeUIConsistent()
	End Sub

	''' <summary>
	''' Recomputes enabled and visible state from the subject, CanTakeAttn, the no-event reason, the
	''' pre/post setting, salvation and decision texts, and whether the login may save for the
	''' chosen date. It runs after every load and every guest add.
	''' </summary>
	Private Sub MakeUIConsistent()

		' An attendance-taking UI is offered only once a subject is chosen.
		Dim ShowTakeAttn As Boolean = Len(GetSubject) > 0
		OverallTakeAttn.Style.Clear()
		' The block is always hidden on the server; the hidden input carries whether it should be
		' shown for the client to act on.
		OverallTakeAttn.Style.Add("display", "none")
		ShowOverallTakeAttn.Value = IIf(ShowTakeAttn, "1", "0")

		Subject.Enabled = AddNewMode

		If CanTakeAttn And ShowTakeAttn Then
			dgRegulars.Enabled = True
			dgIG.Enabled = True
			dgIGNew.Enabled = True
			btnSave.Visible = True
			rlbtnIntegrationGuest.Visible = True

			cmbNoEventReason.Enabled = True

			' A reason other than the first list item means no event took place, so all three
			' input panels are hidden.
			If NZInt(cmbNoEventReason.SelectedIndex, 0) > 0 Then
				PnlAA.Visible = False
				PnlR.Visible = False
				PnlI.Visible = False
			End If

			chkPreR.Enabled = True
			unchkPreR.Enabled = True
			chkPostR.Enabled = True
			unchkPostR.Enabled = True

			chkPreI.Enabled = True
			unchkPreI.Enabled = True
			chkPostI.Enabled = True
			unchkPostI.Enabled = True
		Else
			chkPreR.Enabled = False
			unchkPreR.Enabled = False
			chkPostR.Enabled = False
			unchkPostR.Enabled = False
			chkPreI.Enabled = False
			unchkPreI.Enabled = False
			chkPostI.Enabled = False
			unchkPostI.Enabled = False
			dgRegulars.Enabled = False
			dgIG.Enabled = False
			dgIGNew.Enabled = False
			btnSave.Visible = False
			' Without rights or a subject, the page is read-only: Save is hidden, Cancel reads
			' Close, and the dates are locked.
			btnCancel.Text = "Close"
			dtFrom.Enabled = False
			dtTo.Enabled = False
			rlbtnIntegrationGuest.Visible = False
			cmbNoEventReason.Enabled = False
		End If

		If rlbtnIntegrationGuest.Visible Then
			Dim strNewActivityDate As String = Format(Me.dtFrom.SelectedDate, "d MMM yyyy HH:mm")
			Dim strNewActivityEndDate As String = Format(Me.dtTo.SelectedDate, "d MMM yyyy HH:mm")

			rlbtnIntegrationGuest.URL = "../ImpressionCard/ImpressionCard.aspx?GID=" & GroupID & "&CID=" & ContactID & "&EN=" & System.Web.HttpUtility.UrlEncode(GetSubject) & "&ED=" & System.Web.HttpUtility.UrlEncode(strNewActivityDate) & "&EDT=" & System.Web.HttpUtility.UrlEncode(strNewActivityEndDate)
			' The last column of both guest grids is shown only while the add-guest link is
			' available.
			dgIG.Columns(dgIG.Columns.Count - 1).Visible = True
			dgIGNew.Columns(dgIGNew.Columns.Count - 1).Visible = True
		Else
			dgIG.Columns(dgIG.Columns.Count - 1).Visible = False
			dgIGNew.Columns(dgIGNew.Columns.Count - 1).Visible = False
		End If

		If Attendance.HasPreAndPost = False Then
			With dgRegulars
				If .Visible = True Then
					chkPreRBtns.Visible = False
					chkPostR.Text = "Check All"
					unchkPostR.Text = "Uncheck All"

					' Columns 0, 3 and 6 are hidden, one for each of the three slots in a regulars
					' row, leaving only the post mark per person.
					.Columns(0).Visible = False
					.Columns(3).Visible = False
					.Columns(6).Visible = False
				End If
			End With

			With dgIG
				If .Visible = True Then
					chkPreIBtns.Visible = False
					chkPostI.Text = "Check All"
					unchkPostI.Text = "Uncheck All"
					.Columns(0).Visible = False
				End If
			End With

			With dgIGNew
				If .Visible = True Then
					.Columns(0).Visible = False
				End If
			End With
		End If

		' Salvation and decision columns are hidden when no label text is configured for them.
		If Len(Attendance.SalvationText) <= 0 Then
			dgIG.Columns.FindByUniqueName("Salvation").Visible = False
			dgIGNew.Columns.FindByUniqueName("Salvation").Visible = False
		End If

		If Len(Attendance.DecisionText) <= 0 Then
			dgIG.Columns.FindByUniqueName("Decision").Visible = False
			dgIGNew.Columns.FindByUniqueName("Decision").Visible = False
		End If

		btnSave.Width = 80
		' When the login may not save attendance for this start date, the original caption is kept
		' in ViewState and the button is disabled with an explanation. The next branch restores it
		' when the date becomes allowed again.
		If btnSave.Enabled = True And Attendance2.CanSaveAttendance(IGWebAppSecure.Main.GetCurrentLoginID, dtFrom.SelectedDate) = False Then
			ViewState("SaveText") = btnSave.Text
			btnSave.Text = "Cannot save events that are too long ago"
			btnSave.Width = 200
			btnSave.Enabled = False
		ElseIf btnSave.Enabled = False AndAlso ViewState("SaveText") IsNot Nothing AndAlso Attendance2.CanSaveAttendance(IGWebAppSecure.Main.GetCurrentLoginID, dtFrom.SelectedDate) Then
			btnSave.Text = CStr(ViewState("SaveText"))
			btnSave.Enabled = True
		End If

		' Shows the start day with a relative tag: today, upcoming (a later day) or past (an
		' earlier day).
		If Len(GetSubject) > 0 And dtFrom.IsEmpty = False Then
			lblEventDateChkMsg.Visible = True
			lblEventDateView.Visible = True
			lblEventDateView.Text = Format(dtFrom.SelectedDate, "dddd d MMM yyyy")
			If Today.Date = CDate(dtFrom.SelectedDate).Date Then
				lblEventDateView.Text &= " (Today)"
			ElseIf Today.Date < CDate(dtFrom.SelectedDate).Date Then
				lblEventDateView.Text &= " (Upcoming event)"
			ElseIf Today.Date > CDate(dtFrom.SelectedDate).Date Then
				lblEventDateView.Text &= " (Past event)"
			End If
		Else
			lblEventDateChkMsg.Visible = False
			lblEventDateView.Visible = False
		End If

	End Sub

	''' <summary>
	''' Both branches register their script under the same type and key, so only one of them is
	''' emitted per request. A successful save says "updated" when the page held an event ID,
	''' otherwise "saved".
	''' </summary>
	Private Sub CloseWindow(Optional ByVal SaveSuccessful As Boolean = False)
		If SaveSuccessful Then
			Me.Page.ClientScript.RegisterClientScriptBlock(System.Type.GetType("System.String"), "OnClick", "<script language='javascript'>alert('Attendance successfully " & IIf(ContactID > 0, "updated", "saved") & "'); self.close();</script>")
		Else
			Me.Page.ClientScript.RegisterClientScriptBlock(System.Type.GetType("System.String"), "OnClick", "<script language='javascript'>self.close();</script>")
		End If
	End Sub

	Protected Sub Resync_Click(sender As Object, e As EventArgs) Handles Resync.Click
		' Only existing events can be resynced. The current marks are saved first, so they are not
		' lost, and the grids are then reloaded from the resynced attendee list.
		If GroupID > 0 And ContactID > 0 Then
			If SaveEventAttendance() Then
				Attendance.ResyncAttendeesForGroup_ExistingEvent(ContactID, GroupID)
				LoadEventAttendanceData()
			End If
		End If
	End Sub

End Class
