' Drives a pop-up page for recording attendance at one group's event, keyed by the GroupID in the
' query string and an event ID taken from the query string, ViewState or a lookup by group,
' subject and start date. Page_Load reads which input sections to show and the user's right to
' take attendance, then LoadEventAttendanceData fills the header fields and the regulars and guest
' grids, with MakeUIConsistent setting what is enabled. Saving turns every grid into one attendee
' table and writes the event, its type fields and its attendees in that order. Guests added from
' the impression card arrive as a postback argument and go into a separate grid of new guests.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports iKnowledgeBase.iKnowledgeBase
Imports iControls.modExcel
Imports EventAttendance
Imports iControls
Imports Telerik.Web.UI
Imports BizCubeMain.modPageHelper
Imports System.Web
Imports IGWebAppSecure
Imports iEventAttendance.Attendance

Partial Public Class EventAttendance3
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Required group; Page_Load ends the response when it is missing or not positive.
    ''' </summary>
    Private GroupID As Integer
    ''' <summary>
    ''' Event ID; zero or less means no saved event matches the current subject and start date yet.
    ''' </summary>
    Private ContactID As Integer
    Private AttTakerPersonID As Integer
    ''' <summary>
    ''' Set on every request from the current person and group; it decides whether grid clicks, save
    ''' and guest links are usable.
    ''' </summary>
    Private CanTakeAttn As Boolean
    ''' <summary>
    ''' True when the query string carries no CID, so the page was opened to create an event;
    ''' subject and dates stay editable only then.
    ''' </summary>
    Private AddNewMode As Boolean

    ''' <summary>
    ''' Attendance type row for the page's data binding; LoadEventAttendanceData ensures it has at
    ''' least one row before Page.DataBind runs.
    ''' </summary>
    Public Tbl As New DataTable

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        GroupID = NZInt(Request.QueryString("GroupID"))
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("Missing GroupID - cannot continue.")
            ' Response.End stops the request here, so nothing below runs without a valid group.
            Response.End()
        End If

        dtFrom.Calendar.FirstDayOfWeek = FirstDayOfWeek.Monday
        dtTo.Calendar.FirstDayOfWeek = FirstDayOfWeek.Monday

        ' The function result is a bit mask of sections to show, e.g. 5 (1 + 4) shows the
        ' additional-attendance and guest panels and hides the regulars panel.
        Dim sSQL2 As String = "SELECT dbo.fnAtt_ShowAttInputSections(" & GroupID & ");"
        Dim nSect As Integer = 0
        nSect = NZInt(ExecSQLScalar(sSQL2), 0)

        PnlAA.Visible = (nSect And 1) = 1
        PnlR.Visible = (nSect And 2) = 2
        PnlI.Visible = (nSect And 4) = 4

        lblError.Text = ""
        lblAddMsg.Text = ""

        ' ViewState wins over the query string because LoadEventAttendanceData stores the event it
        ' found there, and a new event matched by subject and date must survive postbacks.
        ContactID = IIf(NZInt(ViewState("CID")) > 0, NZInt(ViewState("CID")), NZInt(Request.QueryString("CID")))
        AddNewMode = NZInt(Request.QueryString("CID")) <= 0

        ' Evaluated on each request, before any grid binds, because the ItemDataBound handlers and
        ' MakeUIConsistent read it.
        CanTakeAttn = Attendance.CanTakeAttendance(GroupID, iContact.iContact.GetCurrentPersonID())

        If Not Page.IsPostBack Then
            lblGroup.Text = iContact.iCtcGroups.GetGroupName(GroupID)

            dtFrom.SelectedDate = Now
            dtTo.SelectedDate = Now

            Dim DR As DataTable = Nothing
            Dim sSQL3 As String = "SELECT Subject FROM vwAttendanceSubject ORDER BY Subject"
            ' Lists are only assigned when the query returns rows; they bind later through
            ' Page.DataBind in LoadEventAttendanceData.
            If ExecSQLDR(sSQL3, DR) > 0 Then
                Subject.DataSource = DR
            End If

            DR = Nothing
            Dim sSQL As String = "SELECT Description FROM tblCtcLookup WHERE LookupCat='iAtt.NoMeeting' ORDER BY DispOrder"
            If ExecSQLDR(sSQL, DR) > 0 Then
                cmbNoEventReason.DataSource = DR
            Else
                lblNoEvent.Text = ""
                cmbNoEventReason.Visible = False
            End If
            LoadEventAttendanceData()
        Else
            ' A postback whose argument holds "_LoadIntegrationGuest:" carries a role ID after the
            ' last colon, e.g. "g_LoadIntegrationGuest:42" gives role 42, which is added to the
            ' new-guest grid.
            Dim ctrStr As String = Request.Item(postEventArgumentID)
            If InStr(ctrStr, "_LoadIntegrationGuest:", CompareMethod.Text) > 0 Then
                Dim sIndex As String = Mid(ctrStr, InStrRev(ctrStr, ":") + 1)
                Dim nRoleID As Integer = NZInt(sIndex)
                AddNewIGPerson(nRoleID)
            End If
        End If
    End Sub

    Private Sub Subject_SelectedIndexChanged(ByVal o As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles Subject.SelectedIndexChanged
        ' The subject change may move the date pickers first, so the event lookup in
        ' LoadEventAttendanceData uses the updated dates.
        Attendance.SubjectChanged(GroupID, Subject, dtFrom, dtTo)
        LoadEventAttendanceData()
    End Sub

    Protected Sub dtFrom_SelectedDateChanged(sender As Object, e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        On Error GoTo ErrHandler

        ' The end keeps its time of day but moves to the new start date, e.g. start 3 Mar 10:00
        ' with end 1 Mar 12:30 gives end 3 Mar 12:30; an empty start falls back to now.
        Dim dEndDate As Date = dtTo.SelectedDate
        dtTo.SelectedDate = Format(NZDate(dtFrom.SelectedDate, Now), "d MMM yyyy") & " " & dEndDate.ToString("HH:mm")
        LoadEventAttendanceData()

        Exit Sub
ErrHandler:
        ' Errors are logged and the page carries on without reloading the grids.
        ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotify)
    End Sub

    Protected Sub cmbNoEventReason_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles cmbNoEventReason.SelectedIndexChanged
        ' A chosen no-event reason hides the attendance panels in MakeUIConsistent.
        MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' Each regulars row holds up to three people; a slot with no RoleID is the unfilled tail
    ''' produced by ConvertTo3Columns.
    ''' </summary>
    Private Sub dgRegulars_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles dgRegulars.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then

            Dim imgPre As Image = e.Item.FindControl("imgPre")
            Dim imgPost As Image = e.Item.FindControl("imgPost")
            Dim imgPre2 As Image = e.Item.FindControl("imgPre2")
            Dim imgPost2 As Image = e.Item.FindControl("imgPost2")
            Dim imgPre3 As Image = e.Item.FindControl("imgPre3")
            Dim imgPost3 As Image = e.Item.FindControl("imgPost3")

            ' Empty slots get their pre and post images hidden so no blank person shows in the
            ' row.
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

            ' Adding an empty OnClick attribute over the images' click handlers leaves the marks
            ' visible but not clickable for users without attendance rights.
            If CanTakeAttn = False Then
                imgPre.Attributes.Add("OnClick", "")
                imgPre2.Attributes.Add("OnClick", "")
                imgPre3.Attributes.Add("OnClick", "")

                imgPost.Attributes.Add("OnClick", "")
                imgPost2.Attributes.Add("OnClick", "")
                imgPost3.Attributes.Add("OnClick", "")
            End If

        ElseIf TypeOf e.Item Is GridHeaderItem Then
            ' Without pre and post attendance only one mark is kept, so the header labels of the
            ' Post columns are blanked.
            If HasPreAndPost = False Then
                Dim lbl As Label = e.Item.FindControl("Post1")
                If lbl IsNot Nothing Then lbl.Text = ""
                lbl = e.Item.FindControl("Post2")
                If lbl IsNot Nothing Then lbl.Text = ""
                lbl = e.Item.FindControl("Post3")
                If lbl IsNot Nothing Then lbl.Text = ""
            End If
        End If
    End Sub

    Private Sub dgIG_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles dgIG.ItemDataBound
        ProcessIntegration_ItemDataBound(sender, e)
    End Sub

    Private Sub dgIGNew_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles dgIGNew.ItemDataBound
        ProcessIntegration_ItemDataBound(sender, e)
    End Sub

    ''' <summary>
    ''' Shared by the existing-guest and new-guest grids, which use the same control IDs in their
    ''' templates.
    ''' </summary>
    Private Sub ProcessIntegration_ItemDataBound(ByRef sender As Object, ByRef e As GridItemEventArgs)
        If TypeOf e.Item Is GridDataItem Then
            Dim imgPre As Image = e.Item.FindControl("imgPre")
            Dim imgPost As Image = e.Item.FindControl("imgPost")
            If CanTakeAttn = False Then
                imgPre.Attributes.Add("OnClick", "")
                imgPost.Attributes.Add("OnClick", "")
            End If

            Dim ddlGuestType As RadComboBox = e.Item.FindControl("ddlGuestType")
            ' The guest type combo is matched by the row's role name text; when no item has that
            ' text, the selected index is whatever FindItemIndexByText returns for a miss.
            ddlGuestType.SelectedIndex = ddlGuestType.Items.FindItemIndexByText(NZStr(e.Item.DataItem("RoleName"), ""))

            Dim rlbImp As RedirectLinkButton = e.Item.FindControl("rlbImp")
            If Not rlbImp Is Nothing Then
                ' The impression card link carries the group, the person's role, both event dates
                ' and the URL-encoded subject so that page can open on the same event.
                rlbImp.URL = "../ImpressionCard/ImpressionCard.aspx?GID=" & GroupID & "&RID=" & NZInt(e.Item.DataItem("RoleID"), 0) & "&ED=" & Format$(dtFrom.SelectedDate, "d MMM yyyy HH:mm") & "&EDT=" & Format$(dtTo.SelectedDate, "d MMM yyyy HH:mm") & "&EN=" & System.Web.HttpUtility.UrlEncode(GetSubject())
            End If
        ElseIf TypeOf e.Item Is GridHeaderItem Then
            If HasPreAndPost = False Then
                Dim lbl As Label = e.Item.FindControl("Post")
                If lbl IsNot Nothing Then lbl.Text = ""
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        CloseWindow()
    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' The window only closes, with a success alert, when every save step returned True.
        If SaveEventAttendance() Then CloseWindow(True)
    End Sub

    ''' <summary>
    ''' Returns False when validation fails or when any of the event, attendee or post-save steps
    ''' does not succeed; the page then stays open.
    ''' </summary>
    Private Function SaveEventAttendance() As Boolean
        SaveEventAttendance = False

        Page.Validate()
        If Me.Page.IsValid Then
            ' Attendee rows share this one table layout whichever grid they come from; Salvation
            ' and Decision are always "0" here.
            Dim DT As New DataTable
            DT.Columns.Add("RoleID")
            DT.Columns.Add("RoleName")
            DT.Columns.Add("PreAttn")
            DT.Columns.Add("PostAttn")
            DT.Columns.Add("Salvation")
            DT.Columns.Add("Decision")

            ' Panels hidden by the section mask are skipped, so their grids add no attendee rows.
            If PnlR.Visible Then
                Dim itm As GridDataItem, PostAttn As HtmlInputHidden, PreAttn As HtmlInputHidden, RoleID As HtmlInputHidden
                Dim PostAttn2 As HtmlInputHidden, PreAttn2 As HtmlInputHidden, RoleID2 As HtmlInputHidden
                Dim PostAttn3 As HtmlInputHidden, PreAttn3 As HtmlInputHidden, RoleID3 As HtmlInputHidden
                For Each itm In dgRegulars.Items
                    RoleID = itm.FindControl("hdRoleID")
                    PreAttn = itm.FindControl("txtPre")
                    PostAttn = itm.FindControl("txtPost")

                    RoleID2 = itm.FindControl("hdRoleID2")
                    PreAttn2 = itm.FindControl("txtPre2")
                    PostAttn2 = itm.FindControl("txtPost2")

                    RoleID3 = itm.FindControl("hdRoleID3")
                    PreAttn3 = itm.FindControl("txtPre3")
                    PostAttn3 = itm.FindControl("txtPost3")

                    ' Regulars keep the fixed regular role name, while guests below take the text
                    ' chosen in their guest type combo.
                    AddSaveRow(DT, NZInt(RoleID.Value, 0), Attendance.RegularRole, PreAttn.Value, PostAttn.Value, "0", "0")
                    AddSaveRow(DT, NZInt(RoleID2.Value, 0), Attendance.RegularRole, PreAttn2.Value, PostAttn2.Value, "0", "0")
                    AddSaveRow(DT, NZInt(RoleID3.Value, 0), Attendance.RegularRole, PreAttn3.Value, PostAttn3.Value, "0", "0")
                Next
            End If

            If PnlI.Visible Then
                Dim itm As GridDataItem, ddlGuestType As RadComboBox, PostAttn As HtmlInputHidden, PreAttn As HtmlInputHidden, RoleID As HtmlInputHidden
                ' Existing guests and the newly added guests are both saved; rows cleared by
                ' AddNewIGPerson have no role ID control value and fail the RoleID check in
                ' AddSaveRow.
                For Each itm In dgIG.Items
                    RoleID = itm.FindControl("hdRoleID")
                    ddlGuestType = itm.FindControl("ddlGuestType")
                    PreAttn = itm.FindControl("txtPre")
                    PostAttn = itm.FindControl("txtPost")
                    AddSaveRow(DT, NZInt(RoleID.Value, 0), ddlGuestType.SelectedItem.Text, PreAttn.Value, PostAttn.Value, "0", "0")
                Next
                For Each itm In dgIGNew.Items
                    RoleID = itm.FindControl("hdRoleID")
                    ddlGuestType = itm.FindControl("ddlGuestType")
                    PreAttn = itm.FindControl("txtPre")
                    PostAttn = itm.FindControl("txtPost")
                    AddSaveRow(DT, NZInt(RoleID.Value, 0), ddlGuestType.SelectedItem.Text, PreAttn.Value, PostAttn.Value, "0", "0")
                Next
            End If

            ' Looked up before saving so the post-save procedure runs only for an event that did
            ' not exist before this save.
            Dim EventExists As Integer = CheckAttendanceExist(GroupID, GetSubject(), dtFrom.SelectedDate)
            Dim AlreadyExists As Boolean = False
            If EventExists > 0 Then AlreadyExists = True

            If SaveEvent(EventExists, GetSubject(), dtFrom.SelectedDate, dtTo.SelectedDate, cmbNoEventReason.SelectedValue, txtRemarks.Text, GroupID, NZInt(AddnAtt1.Text, 0), NZInt(AddnAtt2.Text, 0), NZInt(AddnAtt3.Text, 0), NZInt(AddnAtt4.Text, 0), lblError.Text) Then
                ' Writes the attendance type fields of the page's controls for this event; an
                ' empty statement means there is nothing to update.
                Dim sSQLTy As String = modData.PG_GetUpdateSQL(Me.Controls, "", "tblAttendanceType", "ContactID=" & EventExists)
                If Len(sSQLTy) > 0 Then
                    modData.ExecSQLNonQuery(sSQLTy)
                End If

                If SaveEventAttendees(EventExists, DT, GroupID, lblError.Text) Then
                    If AlreadyExists = False Then
                        Dim LoginID As Integer = GetCurrentLoginID()
                        ' Runs only on the first save of an event, with the login, event start and
                        ' group.
                        Dim nRtn As Integer = ExecSQLNonQuery("EXEC dbo.spAtt_SaveEventAttendance_Post " & SQLQuotes(LoginID, DBType.DBNumeric) & "," & SQLQuotes(dtFrom.SelectedDate, DBType.DBDateTime) & "," & SQLQuotes(GroupID, DBType.DBNumeric))
                    End If

                    Return True
                End If
            End If
        End If
    End Function

    Private Function GetSubject() As String
        ' Quotes are stripped from the subject, and the "-Select Event-" prompt is passed as the
        ' combo's placeholder text.
        Return Replace(Attendance.GetRadComboValueOrText(Subject, "-Select Event-"), """", "")
    End Function

    ''' <summary>
    ''' Appends one attendee row; rows with a role ID of zero or less are dropped.
    ''' </summary>
    Private Sub AddSaveRow(ByRef DT As DataTable, RoleID As Integer, RoleName As String, PreAttn As String, PostAttn As String, Salvation As String, Decision As String)
        If RoleID <= 0 Then Exit Sub    'Discard the rows with invalid RoleID.
        Dim DR As DataRow = DT.NewRow
        DR("RoleID") = RoleID
        DR("RoleName") = RoleName
        ' Each flag is cut to one character with "0" as the filler, e.g. "" gives "0", "1" gives
        ' "1" and "10" gives "1".
        DR("PreAttn") = Left(PreAttn & "0", 1)
        DR("PostAttn") = Left(PostAttn & "0", 1)
        DR("Salvation") = Left(Salvation & "0", 1)
        DR("Decision") = Left(Decision & "0", 1)
        DT.Rows.Add(DR)
    End Sub

    Private Sub LoadEventAttendanceData()
        ' The query string CID wins; otherwise the event is found by group, subject and start
        ' date, so changing either can switch to another saved event or to a new one.
        ContactID = NZInt(Request.QueryString("CID"))
        If ContactID <= 0 Then
            ContactID = CheckAttendanceExist(GroupID, GetSubject(), dtFrom.SelectedDate)
        End If
        ' Stored so that Page_Load on the next postback uses this event even when the query string
        ' has no CID.
        ViewState("CID") = ContactID

        lblEventInfo.Text = IIf(ContactID > 0, "(" & ContactID & ")", "(New)")

        If ContactID > 0 Then

            Dim DT As DataTable = Nothing
            Dim DT2 As DataTable = Nothing

            ' Both tables are read from row 0 only, so a successful call has to return at least
            ' one row in each.
            If GetAttendanceEventDetails(ContactID, DT, DT2) Then
                Attendance.SetRadComboValueOrText(Subject, NZStr(DT.Rows(0)("Subject"), ""))
                dtFrom.DbSelectedDate = DT.Rows(0)("TargetDate")
                dtTo.DbSelectedDate = DT.Rows(0)("EndDate")
                txtRemarks.Text = NZStr(DT.Rows(0)("Message"), "")

                cmbNoEventReason.SelectedValue = NZStr(DT2.Rows(0)("NoEventReason"), "")

                AddnAtt1.Text = NZInt(DT2.Rows(0)("AddnAtt1"), 0)
                AddnAtt2.Text = NZInt(DT2.Rows(0)("AddnAtt2"), 0)
                AddnAtt3.Text = NZInt(DT2.Rows(0)("AddnAtt3"), 0)
                AddnAtt4.Text = NZInt(DT2.Rows(0)("AddnAtt4"), 0)
            End If

            If PnlR.Visible Then
                ' Regulars come as one row per person and are packed three per grid row.
                DT = LoadAttendeesForGroup_ExistingEvent(ContactID, True, False, False)
                dgRegulars.DataSource = ConvertTo3Columns(DT)
            End If

            If PnlI.Visible Then
                DT = LoadAttendeesForGroup_ExistingEvent(ContactID, False, True, True)
                dgIG.DataSource = DT
            End If

            ' Dates of an event opened by CID are fixed; an event found by lookup in add mode can
            ' still have its dates changed.
            dtFrom.Enabled = AddNewMode
            dtTo.Enabled = AddNewMode
        Else
            txtRemarks.Text = ""

            Dim DT As DataTable = Nothing
            If PnlR.Visible Then
                DT = LoadAttendeesForGroup_NewEvent(GroupID, True, False, False)
                dgRegulars.DataSource = ConvertTo3Columns(DT)
            End If

            If PnlI.Visible Then
                DT = LoadAttendeesForGroup_NewEvent(GroupID, False, True, True)
                dgIG.DataSource = DT
            End If
        End If

        Dim sSQL As String = modData.PG_GetSelectSQL(Me.Controls, "", "tblAttendanceType", "ContactID=" & ContactID)
        If Len(sSQL) > 0 Then
            modData.ExecSQLDR(sSQL, Tbl)
            ' An empty result still gets a blank row so Tbl has a row when Page.DataBind runs;
            ' with no SQL a fresh table with one blank row is used.
            If Tbl.Rows.Count = 0 Then Tbl.Rows.Add(Tbl.NewRow)
        Else
            Tbl = New DataTable
            Tbl.Rows.Add(Tbl.NewRow)
        End If
        ' Binds the grids and lists given data sources above as well as the page's binding
        ' expressions.
        Page.DataBind()

        modData.PG_TryAssignListItems(Me.Controls)

        ' A full reload hides the new-guest grid; it only shows again after AddNewIGPerson rebinds
        ' it.
        dgIGNew.Visible = False
        MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' Packs people three to a row; the loop adds 2 to i in its body and the For adds 1, e.g. 7
    ''' people give rows (0,1,2), (3,4,5) and (6) with the last two slots empty.
    ''' </summary>
    Private Function ConvertTo3Columns(ByRef DT As DataTable) As DataTable
        Dim DTOut As New DataTable
        DTOut.Columns.Add("DisplayName")
        DTOut.Columns.Add("RoleID")
        DTOut.Columns.Add("PreAtt")
        DTOut.Columns.Add("PostAtt")

        DTOut.Columns.Add("DisplayName2")
        DTOut.Columns.Add("RoleID2")
        DTOut.Columns.Add("PreAtt2")
        DTOut.Columns.Add("PostAtt2")

        DTOut.Columns.Add("DisplayName3")
        DTOut.Columns.Add("RoleID3")
        DTOut.Columns.Add("PreAtt3")
        DTOut.Columns.Add("PostAtt3")

        If DT.Rows.Count > 0 Then
            Dim DR As DataRow, i As Integer
            For i = 0 To DT.Rows.Count - 1
                DR = DTOut.NewRow()
                DR("DisplayName") = DT.Rows(i)("DisplayName")
                DR("RoleID") = DT.Rows(i)("RoleID")
                DR("PreAtt") = DT.Rows(i)("PreAtt")
                DR("PostAtt") = DT.Rows(i)("PostAtt")
                ' Moves to the second slot; the bound check below leaves the slot empty when the
                ' list has run out.
                i += 1

                If i < DT.Rows.Count Then
                    DR("DisplayName2") = DT.Rows(i)("DisplayName")
                    DR("RoleID2") = DT.Rows(i)("RoleID")
                    DR("PreAtt2") = DT.Rows(i)("PreAtt")
                    DR("PostAtt2") = DT.Rows(i)("PostAtt")
                End If

                i += 1
                If i < DT.Rows.Count Then
                    DR("DisplayName3") = DT.Rows(i)("DisplayName")
                    DR("RoleID3") = DT.Rows(i)("RoleID")
                    DR("PreAtt3") = DT.Rows(i)("PreAtt")
                    DR("PostAtt3") = DT.Rows(i)("PostAtt")
                End If

                DTOut.Rows.Add(DR)
            Next
        End If

        Return DTOut
    End Function

    ''' <summary>
    ''' Rebuilds the new-guest grid from its current rows and adds the given role unless it is
    ''' already there, taking over any marks it had in the existing-guest grid.
    ''' </summary>
    Private Sub AddNewIGPerson(RoleID As Integer)
        Dim DT As New DataTable
        Dim RoleName As String = ""
        Dim PreAttn As String = "0"
        Dim PostAttn As String = "0"
        Dim Salvation As String = "0"
        Dim Decision As String = "0"

        Dim PostAttn2 As HtmlInputHidden, PreAttn2 As HtmlInputHidden

        For Each itm As GridDataItem In dgIG.Items
            Dim RoleID2 As HtmlInputHidden = itm.FindControl("hdRoleID")
            ' When the person is already listed among existing guests, their marks and guest type
            ' move to the new entry and the old row's cells are cleared so they are not shown
            ' twice.
            If NZInt(RoleID2.Value, 0) = RoleID Then
                PreAttn2 = itm.FindControl("txtPre")
                PostAttn2 = itm.FindControl("txtPost")
                Dim ddl2 As RadComboBox = itm.FindControl("ddlGuestType")

                PreAttn = PreAttn2.Value
                PostAttn = PostAttn2.Value
                RoleName = ddl2.Text

                itm.Cells.Clear()
            End If
        Next

        ' Role IDs are wrapped in brackets, e.g. "(12)(34)", so a search for "(1)" cannot match
        ' inside "(12)".
        Dim Guests As String = ""
        For Each itm As GridDataItem In dgIGNew.Items
            Dim RoleID2 As HtmlInputHidden = itm.FindControl("hdRoleID")
            PreAttn2 = itm.FindControl("txtPre")
            PostAttn2 = itm.FindControl("txtPost")
            Dim ddlGuestType As RadComboBox = itm.FindControl("ddlGuestType")

            ' Rows without a positive role ID are dropped when the grid is rebuilt.
            If NZInt(RoleID2.Value, 0) > 0 Then
                Guests &= "(" & NZInt(RoleID2.Value, 0) & ")"
                GetNewAttendeeDetails(DT, NZInt(RoleID2.Value, 0), ddlGuestType.SelectedItem.Text, PreAttn2.Value, PostAttn2.Value, "0", "0")
            End If
        Next

        If InStr(Guests, "(" & RoleID & ")") <= 0 Then
            If Len(RoleName) <= 0 Then
                ' With no role name carried over, the configured default role name is used, and
                ' "New Friend" when that too is empty.
                RoleName = ExecSQLScalar("SELECT LookUpKey FROM tblCtcLookup WHERE LookUpCat='DefaultRoleName'")
            End If
            GetNewAttendeeDetails(DT, RoleID, IIf(Len(RoleName) > 0, RoleName, "New Friend"), PreAttn, PostAttn, Salvation, Decision)
            ' The message uses the display name of the last row added to DT, which is the person
            ' just added.
            lblAddMsg.Text = IIf(Len(RoleName) > 0, NZStr(RoleName, "") & " ", "New Friend ") & NZStr(DT.Rows(DT.Rows.Count - 1)("DisplayName"), "") & " added/updated."
        End If

        dgIGNew.DataSource = DT
        dgIGNew.DataBind()
        dgIGNew.Visible = True
        MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' Recomputes enabled and visible states from the rights, subject, reason, pre/post setting and
    ''' date; it runs after every load and change.
    ''' </summary>
    Private Sub MakeUIConsistent()
        Dim bSubjSet As Boolean = Len(GetSubject()) > 0

        OverallTakeAttn.Style.Clear()
        OverallTakeAttn.Style.Add("display", "none")
        ' The block is hidden server side and the hidden field tells client script whether a
        ' subject has been chosen.
        ShowOverallTakeAttn.Value = IIf(bSubjSet, "1", "0")

        Subject.Enabled = AddNewMode

        ' Editing needs both the right to take attendance and a chosen subject; otherwise
        ' everything is read-only and Cancel becomes Close.
        If CanTakeAttn And bSubjSet Then
            dgRegulars.Enabled = True
            dgIG.Enabled = True
            dgIGNew.Enabled = True
            btnSave.Visible = True
            rlbtnIntegrationGuest.Visible = True

            cmbNoEventReason.Enabled = True
            ' Any reason past the first list item means the event did not take place, so all
            ' attendance panels are hidden.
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
            btnCancel.Text = "Close"
            dtFrom.Enabled = False
            dtTo.Enabled = False
            rlbtnIntegrationGuest.Visible = False
            cmbNoEventReason.Enabled = False
        End If

        ' The last column of both guest grids is shown only together with the add-guest link.
        If rlbtnIntegrationGuest.Visible Then
            Dim EventDate As String = Format$(dtFrom.SelectedDate, "d MMM yyyy HH:mm")
            Dim EventDateTo As String = Format$(dtTo.SelectedDate, "d MMM yyyy HH:mm")
            ' Date strings are URL-encoded here because they contain spaces and a colon.
            rlbtnIntegrationGuest.URL = "../ImpressionCard/ImpressionCard.aspx?GID=" & GroupID & "&CID=" & ContactID & "&EN=" & HttpUtility.UrlEncode(GetSubject()) & "&ED=" & HttpUtility.UrlEncode(EventDate) & "&EDT=" & HttpUtility.UrlEncode(EventDateTo)
            dgIG.Columns(dgIG.Columns.Count - 1).Visible = True
            dgIGNew.Columns(dgIGNew.Columns.Count - 1).Visible = True
        Else
            dgIG.Columns(dgIG.Columns.Count - 1).Visible = False
            dgIGNew.Columns(dgIGNew.Columns.Count - 1).Visible = False
        End If

        ' With a single mark per person, the pre columns and pre buttons go and the post buttons
        ' are relabelled as plain check and uncheck all.
        If HasPreAndPost = False Then
            With dgRegulars
                If .Visible = True Then
                    chkPreRBtns.Visible = False
                    chkPostR.Text = "Check All"
                    unchkPostR.Text = "Uncheck All"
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

        dgIG.Columns.FindByUniqueName("Salvation").Visible = False
        dgIGNew.Columns.FindByUniqueName("Salvation").Visible = False
        dgIG.Columns.FindByUniqueName("Decision").Visible = False
        dgIGNew.Columns.FindByUniqueName("Decision").Visible = False

        btnSave.Width = 80

        ' Past the allowed age the button is disabled with an explanation and its text kept in
        ' ViewState; a later date change that is allowed again restores the text and enables it.
        If btnSave.Enabled = True And Attendance2.CanSaveAttendance(GetCurrentLoginID(), dtFrom.SelectedDate) = False Then
            ViewState("SaveText") = btnSave.Text
            btnSave.Text = "Cannot save events that are too long ago"
            btnSave.Width = 200
            btnSave.Enabled = False
        ElseIf btnSave.Enabled = False AndAlso ViewState("SaveText") IsNot Nothing AndAlso Attendance2.CanSaveAttendance(GetCurrentLoginID(), dtFrom.SelectedDate) Then
            btnSave.Text = CStr(ViewState("SaveText"))
            btnSave.Enabled = True
        End If

        ' Only the date part of the start is compared with today to label the event as today,
        ' upcoming or past.
        If Len(GetSubject()) > 0 And dtFrom.IsEmpty = False Then
            lblEventDateChkMsg.Visible = True
            lblEventDateView.Visible = True
            lblEventDateView.Text = Format(dtFrom.SelectedDate, "dddd d MMM yyyy")

            Dim dIn As Date = dtFrom.SelectedDate
            Dim dEvent As Date = dIn.Date
            If Now.Date = dEvent Then
                lblEventDateView.Text &= " (Today)"
            ElseIf Now.Date < dEvent Then
                lblEventDateView.Text &= " (Upcoming event)"
            ElseIf Now.Date > dEvent Then
                lblEventDateView.Text &= " (Past event)"
            End If
        Else
            lblEventDateChkMsg.Visible = False
            lblEventDateView.Visible = False
        End If
    End Sub

    Private Sub CloseWindow(Optional SaveSuccessful As Boolean = False)
        If SaveSuccessful = True Then
            ' The alert says "updated" for an event that had an ID when the page was handled and
            ' "saved" for a new one.
            Me.Page.ClientScript.RegisterClientScriptBlock(Type.[GetType]("System.String"), "OnClick", "<script language='javascript'>alert('Attendance successfully " & IIf(ContactID > 0, "updated", "saved") & "'); self.close();</script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(Type.[GetType]("System.String"), "OnClick", "<script language='javascript'>self.close();</script>")
        End If
    End Sub

    Protected Sub Resync_Click(sender As Object, e As EventArgs) Handles Resync.Click
        ' Only runs for an existing event, and only after the current marks save, so resyncing
        ' does not lose unsaved input before the grids reload.
        If GroupID > 0 And ContactID > 0 Then
            If SaveEventAttendance() Then
                Attendance.ResyncAttendeesForGroup_ExistingEvent(ContactID, GroupID)
                LoadEventAttendanceData()
            End If
        End If
    End Sub

End Class
