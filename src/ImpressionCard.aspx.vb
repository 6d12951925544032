Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports iContact
Imports iKnowledgeBase
Imports IGWebAppSecure
Imports Telerik.Web.UI

''' <summary>
''' Web form page that shows one visitor's profile, relationships and impression of an event, and
''' saves all three together. On the first request it loads the person for RoleID and the event for
''' the querystring or the resolved ContactID. On postbacks it keeps its state in ViewState: RoleID,
''' CID, ImpID, TblRels, RelDel and Dt_Data, because the fields below are rebuilt on every request.
''' Every save button ends in CheckAndSaveData, which writes person, profile, relationship and
''' impression data in a fixed order.
''' </summary>
Public Class ImpressionCard
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Event contact the impression belongs to. Page_Load takes it from ViewState "CID" first and
    ''' the CID querystring second, and LoadEventDetails resolves it again and stores it back.
    ''' </summary>
    Dim ContactID As Integer
    Dim GroupID As Integer
    Dim RoleID As Integer
    ''' <summary>
    ''' True only when the EN querystring is empty. MakeUIConsistent uses it to lock the event combo
    ''' and both date pickers when the caller has fixed the event.
    ''' </summary>
    Dim CanChangeEvent As Boolean
    Dim EventName As String
    ''' <summary>
    ''' Falls back to Now when ED or EDT is missing. Only LoadEventDetails(True) on the first
    ''' request copies these into the pickers.
    ''' </summary>
    Dim EventDate As Date
    Dim EventDateTo As Date

    ''' <summary>
    ''' Role row loaded for RoleID. When no row matches, LoadPersonDetails adds a blank row, so
    ''' Rows(0) can always be read afterwards.
    ''' </summary>
    Public TblPRoles As DataTable
    ''' <summary>
    ''' Relationship rows for the grid, kept in ViewState "TblRels" between postbacks. Adds and
    ''' deletes only change this copy. The database is changed only by CheckAndSaveData.
    ''' </summary>
    Public TblRels As DataTable

    ''' <summary>
    ''' Member fields do not survive a postback, so they are rebuilt here. ViewState values win over
    ''' the querystring, so a role created by a save or chosen from the duplicates grid stays in
    ''' use. Example: RID=0 in the URL and ViewState RoleID=57 after a save gives RoleID=57.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GroupID = NZInt(Request.QueryString("GID"), 0)
        RoleID = IIf(NZInt(ViewState("RoleID"), 0) > 0, NZInt(ViewState("RoleID"), 0), NZInt(Request.QueryString("RID"), 0))
        ContactID = IIf(NZInt(ViewState("CID"), 0) > 0, NZInt(ViewState("CID"), 0), NZInt(Request.QueryString("CID"), 0))
        CanChangeEvent = (Len(Request.QueryString("EN")) <= 0)
        EventName = NZStr(Request.QueryString("EN"), "")
        EventDate = NZDate(Request.QueryString("ED"), Now)
        EventDateTo = NZDate(Request.QueryString("EDT"), Now)

        ' Cleared on every request so a message only shows for the postback that produced it.
        lblError.Text = ""
        ' Loading runs only once. Postbacks keep control values through ViewState, and reloading
        ' them here would overwrite what the user typed.
        If Not Me.Page.IsPostBack Then
            InitLookupValues()

            LoadPersonDetails()
            LoadEventDetails(True)
        End If

    End Sub

    Private Sub InitLookupValues()
        hSTabLink.Value = 0
        ' Called before LoadPersonDetails and LoadEventDetails, which assign selections into the
        ' page's list controls.
        PG_PopulateListItems(Me.Controls)
    End Sub

    ''' <summary>
    ''' Full save. For a new person (RoleID &lt;= 0) it stops and shows the duplicates grid if any
    ''' match is found.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        CheckAndSaveData(False, False)
    End Sub

    ''' <summary>
    ''' Runs only validation and the duplicate search, and never writes data.
    ''' </summary>
    Protected Sub btnChkDuplicates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChkDuplicates.Click
        CheckAndSaveData(True, False)
    End Sub
    ''' <summary>
    ''' Skips the duplicate search, so a new person is created even if matches exist.
    ''' </summary>
    Protected Sub btnSaveAnyway_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAnyway.Click
        CheckAndSaveData(False, True)
    End Sub
    ''' <summary>
    ''' Paging rebinds from the table saved in ViewState "Dt_Data", without searching again.
    ''' </summary>
    Protected Sub dgDuplicates_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        Pre_LoadDuplicates()
    End Sub
    Protected Sub dgDuplicates_PageSizeChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Pre_LoadDuplicates()
    End Sub
    ''' <summary>
    ''' Picking a row in the duplicates grid switches the form to that existing person. The
    ''' duplicates flag is cleared, and RoleID is stored in ViewState, so later saves update this
    ''' person instead of creating a new one.
    ''' </summary>
    Protected Sub dgDuplicates_UpdateCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        hdDuplicates.Value = "0"

        ' Needs RoleID to be among the grid's data key names, or the lookup fails.
        RoleID = CInt(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex).Item("RoleID"))
        ViewState("RoleID") = RoleID
        ' Only person data is reloaded. The impression fields and ViewState "ImpID" keep their
        ' current values.
        LoadPersonDetails()

    End Sub

    ''' <summary>
    ''' Shows or hides the estimated-age picker as soon as a full birth year is typed.
    ''' </summary>
    Protected Sub BirthdayYY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BirthdayYY.TextChanged
        MakeUIConsistent()
    End Sub


    ''' <summary>
    ''' Attendance.SubjectChanged receives the combo and both pickers through local variables, which
    ''' are then written back to the control fields. LoadEventDetails(False) then resolves the
    ''' contact and impression again for the new event, without reapplying the querystring.
    ''' </summary>
    Protected Sub Subject_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles Subject.SelectedIndexChanged
        Dim radDT As Telerik.Web.UI.RadDateTimePicker
        Dim radDTTo As Telerik.Web.UI.RadDateTimePicker
        Dim rad As Telerik.Web.UI.RadComboBox
        rad = Subject
        radDT = dtFrom
        radDTTo = dtTo
        Attendance.SubjectChanged(GroupID, rad, radDT, radDTTo)
        dtTo = radDTTo
        dtFrom = radDT
        Subject = rad
        LoadEventDetails(False)
    End Sub
    ''' <summary>
    ''' Moves dtTo onto dtFrom's day while keeping dtTo's time of day. Example: dtTo at 21:30 and a
    ''' new dtFrom on day D gives dtTo = D 21:30. The date is formatted as text and parsed back with
    ''' CDate.
    ''' </summary>
    Protected Sub dtFrom_SelectedDateChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        ' Any error in the block, for instance from converting an empty dtTo, jumps to
        ' Err_Handler. In that case the event reload is skipped.
        On Error GoTo Err_Handler
        With CDate(dtTo.SelectedDate)
            dtTo.SelectedDate = CDate(Format(NZDate(dtFrom.SelectedDate, Now), "d MMM yyyy") & " " & .ToString("HH:mm"))
            LoadEventDetails(False)
        End With

Err_Exit:
        Exit Sub
Err_Handler:
        ' The error is only logged. Nothing is shown to the user and the exception is not raised
        ' again.
        ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotifyUrgent, False, False)

    End Sub

    ''' <summary>
    ''' For data rows only (not headers or footers), the role link opens the contact viewer in a
    ''' popup instead of posting back. The trailing "return false" cancels the link's own postback.
    ''' </summary>
    Private Sub dgRelationship_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles dgRelationship.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem
                Dim lnk As LinkButton
                lnk = e.Item.Cells(1).FindControl("lnkRoleID")
                If lnk IsNot Nothing Then
                    ' The popup URL takes the person ID looked up from the row's role ID. The
                    ' window name uses the CommandArgument with hyphens removed, so each related
                    ' person opens in a separate window.
                    lnk.Attributes.Add("onclick", Main.JSPopupWindowCall("../iContact/Contacts/ContactViewer.aspx?PID=" & iContact.iContact.GetPersonID(CInt(lnk.CommandArgument), Nothing) & "&t=f", "View2" & Replace(lnk.CommandArgument, "-", ""), 850, 600, True, True, True, True) & "; return false")
                End If


        End Select
    End Sub


    ''' <summary>
    ''' A delete only changes the ViewState table. Rows loaded from the database carry a LinkID,
    ''' which is added to the "|"-separated ViewState "RelDel" list for RelationshipRemove at save.
    ''' Rows added this session have an empty LinkID and are just dropped.
    ''' </summary>
    Private Sub dgRelationship_ItemCommand(source As Object, e As DataGridCommandEventArgs) Handles dgRelationship.ItemCommand
        Dim cmd = e.CommandName
        Select Case cmd
            Case "Delete"
                If Len(e.CommandArgument) > 0 Then
                    ViewState("RelDel") &= "|" & e.CommandArgument
                End If

                ' The table from ViewState is changed in place, so the removal persists for later
                ' postbacks without storing it again.
                TblRels = ViewState("TblRels")
                ' DataSetIndex is the row's position in the bound table. Rows line up because the
                ' grid is always bound straight from this same table.
                TblRels.Rows.RemoveAt(e.Item.DataSetIndex)
                dgRelationship.DataSource = TblRels
                dgRelationship.DataBind()
        End Select

    End Sub


    ''' <summary>
    ''' Needs a picked person (RoleID &gt; 0) who is not the current person, and a chosen
    ''' relationship. A person already in the table is ignored without any message. New rows get
    ''' RelLookUpID set, which is the only thing that makes CheckAndSaveData call RelationshipAdd
    ''' for them.
    ''' </summary>
    Protected Sub btnAddRelation_Click(sender As Object, e As EventArgs) Handles btnAddRelation.Click
        Dim Tr As DataRow
        If actbPerson.RoleID > 0 And actbPerson.RoleID <> RoleID And Relationship.SelectedIndex >= 0 Then
            TblRels = ViewState("TblRels")
            For Each Tr In TblRels.Rows
                If NZInt(Tr("RoleID_A"), 0) = actbPerson.RoleID Then
                    'Already exist - exit 
                    Exit Sub
                End If
            Next
            Tr = TblRels.NewRow
            Tr("RoleID_A") = actbPerson.RoleID
            Tr("LinkID") = ""
            Tr("DisplayName") = actbPerson.Text
            ' Takes the part after the first "/" of the relationship's display text, e.g. "A/B"
            ' gives "B". Text without "/" raises an index error.
            Tr("RelKeyAB") = Split(Relationship.SelectedItem.Text, "/")(1)
            Tr("RelLookUpID") = Relationship.SelectedValue
            ' Inserted at the top, so new relations appear first in the grid.
            TblRels.Rows.InsertAt(Tr, 0)
            dgRelationship.DataSource = TblRels
            dgRelationship.DataBind()
            ' Resetting to -1 fails the RoleID > 0 test, so a second click cannot add the same
            ' person again.
            actbPerson.RoleID = -1
        End If
    End Sub

    ''' <summary>
    ''' Only flags text that is longer than 3 characters, not numeric, and not the "Year"
    ''' placeholder. Example: "19x5" is invalid, while "abc", "Year" and "12345" pass. The year
    ''' range is checked elsewhere (1901–9998 in MakeUIConsistent and CheckAndSaveData).
    ''' </summary>
    Public Sub ValidateYear(sender As Object, args As ServerValidateEventArgs)
        Dim BirthYr As String = NZStr(args.Value, "")
        If Len(BirthYr) > 3 And Not IsNumeric(BirthYr) And BirthYr <> "Year" Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Sub


    ''' <summary>
    ''' Requires at least one of the four name fields, and, when ValidateEvent is set, an event
    ''' value or text from Subject. CheckAndSaveData passes lblError.Text as ErrorMsg ByRef, which
    ''' VB writes back to the property, so the message shows on the page.
    ''' </summary>
    Private Function FormValidate(ByVal ValidateEvent As Boolean, ByRef ErrorMsg As String) As Boolean
        If Not (Len(LastName.Text) > 0 Or Len(FirstName.Text) > 0 Or Len(MiddleName.Text) > 0 Or Len(OtherName.Text) > 0) Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            Return False
        End If
        If ValidateEvent Then
            Dim EventID As String = Attendance.GetRadComboValueOrText(Subject, "-Select Event-")
            If Len(EventID) <= 0 Then
                ErrorMsg = "Please select an Event <br />"
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rebinds only when a duplicate search has already stored its results. Otherwise the grid is
    ''' left as it is.
    ''' </summary>
    Private Sub Pre_LoadDuplicates()
        If ViewState("Dt_Data") Is Nothing = False Then
            dgDuplicates.DataSource = CType(ViewState("Dt_Data"), DataTable)
            dgDuplicates.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' True as soon as any impression field has input. Index 0 of each dropdown counts as no
    ''' answer. The result decides whether CheckAndSaveData creates an event contact and an
    ''' impression row, or saves person data only.
    ''' </summary>
    Private Function HasImpressionInfo() As Boolean
        If FirstVisit.SelectedIndex > 0 Then Return True
        If Openness.SelectedIndex > 0 Then Return True
        If BeforeChurch.SelectedIndex > 0 Then Return True
        If OverallImpression.SelectedIndex > 0 Then Return True
        If ILike_Atmosphere.Checked Then Return True
        If ILike_Interaction.Checked Then Return True
        If ILike_Message.Checked Then Return True
        If ILike_Ministry.Checked Then Return True
        If ILike_Others.Checked Then Return True
        If ILike_Worship.Checked Then Return True
        If Len(ILike_OthersTxt.Text) > 0 Then Return True
        If PeopleImpression.SelectedIndex > 0 Then Return True
        If LikeTo_ComeAgain.Checked Then Return True
        If LikeTo_KnowBecomeC.Checked Then Return True
        If LikeTo_KnowBecomeCBut.Checked Then Return True
        If LikeTo_KnowMore.Checked Then Return True
        If LikeTo_NotNow.Checked Then Return True
        If Len(LikeTo_KnowBecomeCButTxt.Text) > 0 Then Return True
        If IamC_AttAnotherChurch.Checked Then Return True
        If IamC_LookingForChurch.Checked Then Return True
        If IamC_New.Checked Then Return True
        If IamC_Occasional.Checked Then Return True
        If IamC_Renew.Checked Then Return True
        If Len(IamC_AttAnotherChurchTxt.Text) > 0 Then Return True
        If Len(GodWantsMeTo.Text) > 0 Then Return True
        If Len(PlsPrayFor.Text) > 0 Then Return True
        If Len(ReasonsForVisit.Text) > 0 Then Return True
        If Len(VisitRemarks.Text) > 0 Then Return True

        Return False
    End Function

    Private Sub LoadPersonDetails()
        Dim sqlQ As String
        ' Loads the role's row from vwCtcPRoles into TblPRoles.
        TblPRoles = PG_GetSelectDataTable(Me.Controls, "pRoles", "vwCtcPRoles", "RoleID=" & RoleID, "Age")
        ' A new visitor (RoleID 0) gets no rows. A blank row is added so the Rows(0) reads below
        ' work and the form shows empty.
        If TblPRoles.Rows.Count = 0 Then
            Dim TR = TblPRoles.NewRow : TblPRoles.Rows.Add(TR)
        End If

        ' Lists relationships where this person is RoleID_B. Rows are ordered by the lowest
        ' RelationshipLevel set up for each RelKeyAB, then by key, then by name. RelLookUpID is
        ' selected as '' so these existing rows are never re-added by CheckAndSaveData.
        sqlQ = "SELECT tblCtcRelationships.RoleID_A, tblCtcRelationships.LinkID, vwCtcPRoles.DisplayName, tblCtcRelationships.RelKeyAB, '' AS RelLookUpID " _
       & " FROM tblCtcRelationships LEFT OUTER JOIN vwCtcPRoles ON tblCtcRelationships.RoleID_A = vwCtcPRoles.RoleID " _
       & " LEFT OUTER JOIN (SELECT RelKeyAB,MIN(RelationshipLevel) as RelLevel FROM tblCtcRelationSetUp GROUP BY RelKeyAB) MyRelationLevel ON tblCtcRelationships.RelKeyAB = " _
       & " MyRelationLevel.RelKeyAB " _
       & " WHERE tblCtcRelationships.RoleID_B =" & RoleID & " ORDER BY MyRelationLevel.RelLevel,MyRelationLevel.RelKeyAB,vwCtcPRoles.DisplayName "
        ExecSQLDR(sqlQ, TblRels, 240, False, "")
        ' Kept in ViewState so grid adds and deletes on later postbacks work on this same table.
        ViewState("TblRels") = TblRels
        dgRelationship.DataSource = TblRels
        ' Binds every control on the page, including dgRelationship with the table assigned just
        ' above.
        Me.Page.DataBind()
        PG_TryAssignListItems(Me.Controls)

        ' The "Year" placeholder is accepted by ValidateYear, and NZInt treats it as no year
        ' elsewhere in this page.
        If Len(BirthdayYY.Text) = 0 Then
            BirthdayYY.Text = "Year"
        End If

        EstBirthdayYY.ClearSelection()
        Dim ByYY As Integer, ByYY2 As Integer, ByYY3 As Integer
        ' The estimated-age picker is set only when the role has no Age and no real birth year is
        ' shown. The stored EstBirthdayYY is a year, and subtracting it from the current year
        ' gives an age. That age is matched against list values of the form "lo-hi|x". Example: a
        ' year 30 before now gives 30, which selects the item whose range holds 30, such as
        ' "26-35|…".
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) And NZInt(BirthdayYY.Text, 0) <= 0 Then
            ByYY3 = NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"), 0)
            If ByYY3 > 0 Then
                ByYY = Now.Year - ByYY3
            End If
            ' A missing estimate or an age outside 1–149 becomes -1, which skips the matching
            ' loop.
            If Not (ByYY > 0 And ByYY < 150) Then ByYY = -1
            If ByYY >= 0 Then
                ByYY2 = 0 : ByYY3 = 0
                Dim LItm As ListItem, LItxt As String = ""
                For Each LItm In EstBirthdayYY.Items
                    ' Every item value must have "lo-hi" before its first "|", or Split(...)(1)
                    ' raises an index error.
                    LItxt = Split(LItm.Value, "|")(0)
                    ByYY2 = NZInt(Split(LItxt, "-")(0), 0)
                    ByYY3 = NZInt(Split(LItxt, "-")(1), 0)
                    If ByYY >= ByYY2 And ByYY <= ByYY3 Then
                        EstBirthdayYY.SelectedValue = LItm.Value : Exit For
                    End If
                Next
            End If
        End If

        ' Profile values are free text in tblCtcRoleData, keyed by FieldName and RoleID. The
        ' comparison ignores case. An empty value leaves all radios as they are, and any other
        ' unknown text selects Others and copies the text.
        Dim MaritalStatus As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Marital Status' AND RoleID=" & RoleID, 240, False, ""), "")

        MS_OthersTxt.Text = ""
        Select Case LCase(MaritalStatus)
            Case ""
            Case "single" : MS_Single.Checked = True
            Case "married" : MS_Married.Checked = True
            Case "divorced" : MS_Divorced.Checked = True
            Case Else
                MS_Others.Checked = True : MS_OthersTxt.Text = MaritalStatus

        End Select

        ' An empty string is shown when no row exists.
        NoOfChildren.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\No of Children' AND RoleID=" & RoleID, 240, False, ""), "")

        Dim OthLang As String
        ' A language is ticked when its item text appears anywhere in the stored string, ignoring
        ' case. A plain substring test is used, so a name contained inside another also matches.
        OthLang = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Language' AND RoleID=" & RoleID, 240, False, ""), "")
        Dim Lst As ListItem
        For Each Lst In Language.Items
            Lst.Selected = InStr(OthLang, Lst.Text, CompareMethod.Text) > 0
        Next

        ' Where I am ?
        Dim I_am As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\I am' AND RoleID=" & RoleID, 240, False, ""), "")
        ' Same mapping as marital status. Here the Others text is only filled when the stored
        ' value is non-empty.
        Iam_OthersTxt.Text = ""
        Select Case LCase(I_am)
            Case "working" : Iam_Working.Checked = True
            Case "nsf" : Iam_NSF.Checked = True
            Case "student" : Iam_Student.Checked = True
            Case "retired" : Iam_Retired.Checked = True
            Case Else
                If Len(I_am) > 0 Then
                    Iam_Others.Checked = True : Iam_OthersTxt.Text = I_am
                End If
        End Select


        Iam_WorkingAt.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Working At' AND RoleID=" & RoleID, 240, False, ""), "")
        Iam_WorkingAs.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Working As' AND RoleID=" & RoleID, 240, False, ""), "")
        Iam_CurrentSchool.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Current School' AND RoleID=" & RoleID, 240, False, ""), "")
        Dim Who As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Level of Education' AND RoleID=" & RoleID, 240, False, ""), "")
        ' The stored text is applied to the education dropdown through AssignDDL.
        AssignDDL(Who, Iam_SchoolLevel, True, "", 0, True)

        ' Applies visibility and locking after all values are in place.
        MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' With TryAssignEventQS, the querystring event and dates go into the pickers first. The
    ''' contact is then resolved, and its impression row for this role is either loaded into the
    ''' controls or every impression control is cleared.
    ''' </summary>
    Private Sub LoadEventDetails(ByVal TryAssignEventQS As Boolean)

        Dim Rs As DataTable = Nothing, SQLq As String, ImpressionID As Integer
        Dim I_Like As String

        ' Default from Querystring:-
        If TryAssignEventQS Then
            ' Used only on the first request. Subject changes pass False so the user's choice is
            ' not replaced by the querystring.
            Attendance.SetRadComboValueOrText(Subject, EventName)
            ' EventDate already defaults to Now in Page_Load, so this fallback is rarely reached.
            dtFrom.SelectedDate = NZDate(EventDate, DateTime.Today)
            dtTo.SelectedDate = NZDate(EventDateTo, DateTime.Today)
        End If


        ' Heading shows the event and start day as chosen before any contact record may override
        ' them below.
        lblImpression.Text = "Your Impression (" & Attendance.GetRadComboValueOrText(Subject, "-Select Event-") & ", " & Format(dtFrom.SelectedDate, "ddd d MMM yyyy") & ")"

        ' Re-read from the querystring each time, ignoring ViewState, so changing the event or
        ' date finds that event's contact. Without a CID, an existing attendance for this group,
        ' event and start date is looked up. The result is stored in ViewState for Page_Load on
        ' later postbacks.
        ContactID = NZInt(Request.QueryString("CID"), 0)
        If ContactID <= 0 Then
            ContactID = Attendance.CheckAttendanceExist(GroupID, Attendance.GetRadComboValueOrText(Subject, "-Select Event-"), dtFrom.SelectedDate)
        End If
        ViewState("CID") = ContactID

        lblEventInfo.Text = IIf(ContactID > 0, "(" & ContactID & ")", "(New)")
        If ContactID > 0 Then
            ' Get the Subject, Date From and Date To according to the ContactID
            Rs = Nothing
            ' An existing contact's stored subject and dates override the pickers.
            If Attendance.GetAttendanceEventDetails(ContactID, Rs) = True Then
                Attendance.SetRadComboValueOrText(Subject, NZStr(Rs.Rows(0).Item("Subject"), ""))
                dtFrom.DbSelectedDate = Rs.Rows(0).Item("TargetDate")
                dtTo.DbSelectedDate = Rs.Rows(0).Item("EndDate")
            End If

        End If


        ' At most one impression per contact and role is read. With ContactID 0 this looks for
        ' rows with ContactID 0.
        SQLq = "SELECT TOP 1 ImpressionID,InvitedbyRoleID,FirstVisit,Openness,BeforeChurch,OverallImpression,WhatILikeAbtMtg,WhatILikeAbtMtgOthers,PeopleImpression,LikeTo,LikeToOthers,IamChristian,IamChristianChurch,GodWantsMe,PrayFor,ReasonsForVisit,VisitRemarks FROM tblCtcEventImpression WHERE ContactID=" & ContactID & " AND RoleID=" & RoleID
        Rs = Nothing
        If ExecSQLDR(SQLq, Rs, 240, False, "") > 0 Then
            ImpressionID = NZInt(Rs.Rows(0).Item("ImpressionID"), 0)
            ' A positive ImpID makes CheckAndSaveData update this row instead of inserting one.
            ViewState("ImpID") = ImpressionID

            InvitedBy.RoleID = NZInt(Rs.Rows(0).Item("InvitedbyRoleID"), 0)

            AssignDDL(NZInt(Rs.Rows(0).Item("FirstVisit"), 0), FirstVisit, False, "", 0, True)
            AssignDDL(NZInt(Rs.Rows(0).Item("Openness"), 0), Openness, False, "", 0, True)
            AssignDDL(NZStr(Rs.Rows(0).Item("BeforeChurch"), ""), BeforeChurch, False, "", 0, True)
            AssignDDL(NZInt(Rs.Rows(0).Item("OverallImpression"), 0), OverallImpression, False, "", 0, True)

            I_Like = NZStr(Rs.Rows(0).Item("WhatILikeAbtMtg"), "")
            ' WhatILikeAbtMtg is the ";"-joined texts of the ticked boxes written by
            ' CheckAndSaveData. Each box is ticked again by a case-insensitive substring search of
            ' that text.
            ILike_Interaction.Checked = InStr(I_Like, ILike_Interaction.Text, CompareMethod.Text) > 0
            ILike_Worship.Checked = InStr(I_Like, ILike_Worship.Text, CompareMethod.Text) > 0
            ILike_Atmosphere.Checked = InStr(I_Like, ILike_Atmosphere.Text, CompareMethod.Text) > 0
            ILike_Message.Checked = InStr(I_Like, ILike_Message.Text, CompareMethod.Text) > 0
            ILike_Ministry.Checked = InStr(I_Like, ILike_Ministry.Text, CompareMethod.Text) > 0
            ILike_Others.Checked = InStr(I_Like, ILike_Others.Text, CompareMethod.Text) > 0
            ILike_OthersTxt.Text = NZStr(Rs.Rows(0).Item("WhatILikeAbtMtgOthers"), "")


            AssignDDL(NZStr(Rs.Rows(0).Item("PeopleImpression"), ""), PeopleImpression, False, "", 0, True)

            Dim LikeTo As String
            LikeTo = NZStr(Rs.Rows(0).Item("LikeTo"), "")

            ' LikeTo holds one option text. It is compared exactly, ignoring case, so at most one
            ' box ends up ticked.
            LikeTo_ComeAgain.Checked = StrComp(LikeTo_ComeAgain.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowMore.Checked = StrComp(LikeTo_KnowMore.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowBecomeC.Checked = StrComp(LikeTo_KnowBecomeC.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowBecomeCBut.Checked = StrComp(LikeTo_KnowBecomeCBut.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_NotNow.Checked = StrComp(LikeTo_NotNow.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowBecomeCButTxt.Text = NZStr(Rs.Rows(0).Item("LikeToOthers"), "")

            Dim IamC As String
            IamC = NZStr(Rs.Rows(0).Item("IamChristian"), "")
            ' IamChristian is stored and matched the same way as LikeTo.
            IamC_New.Checked = StrComp(IamC_New.Text, IamC, CompareMethod.Text) = 0
            IamC_Occasional.Checked = StrComp(IamC_Occasional.Text, IamC, CompareMethod.Text) = 0
            IamC_Renew.Checked = StrComp(IamC_Renew.Text, IamC, CompareMethod.Text) = 0
            IamC_LookingForChurch.Checked = StrComp(IamC_LookingForChurch.Text, IamC, CompareMethod.Text) = 0
            IamC_AttAnotherChurch.Checked = StrComp(IamC_AttAnotherChurch.Text, IamC, CompareMethod.Text) = 0
            IamC_AttAnotherChurchTxt.Text = NZStr(Rs.Rows(0).Item("IamChristianChurch"), "")


            GodWantsMeTo.Text = NZStr(Rs.Rows(0).Item("GodWantsMe"), "")
            PlsPrayFor.Text = NZStr(Rs.Rows(0).Item("PrayFor"), "")
            ReasonsForVisit.Text = NZStr(Rs.Rows(0).Item("ReasonsForVisit"), "")
            VisitRemarks.Text = NZStr(Rs.Rows(0).Item("VisitRemarks"), "")


        Else
            ' -1 tells CheckAndSaveData to insert a new impression. Every field is cleared so
            ' values from a previously shown event do not carry over.
            ViewState("ImpID") = -1
            InvitedBy.RoleID = 0
            FirstVisit.ClearSelection()
            Openness.ClearSelection()
            BeforeChurch.ClearSelection()
            OverallImpression.ClearSelection()
            ILike_Interaction.Checked = False
            ILike_Worship.Checked = False
            ILike_Atmosphere.Checked = False
            ILike_Message.Checked = False
            ILike_Ministry.Checked = False
            ILike_Others.Checked = False
            ILike_OthersTxt.Text = ""
            PeopleImpression.ClearSelection()
            LikeTo_ComeAgain.Checked = False
            LikeTo_KnowMore.Checked = False
            LikeTo_KnowBecomeC.Checked = False
            LikeTo_KnowBecomeCBut.Checked = False
            LikeTo_NotNow.Checked = False
            LikeTo_KnowBecomeCButTxt.Text = ""
            IamC_New.Checked = False
            IamC_Occasional.Checked = False
            IamC_Renew.Checked = False
            IamC_LookingForChurch.Checked = False
            IamC_AttAnotherChurch.Checked = False
            IamC_AttAnotherChurchTxt.Text = ""
            GodWantsMeTo.Text = ""
            PlsPrayFor.Text = ""
            ReasonsForVisit.Text = ""
            VisitRemarks.Text = ""


        End If

        MakeUIConsistent()

    End Sub

    ''' <summary>
    ''' Locks the event combo and both date pickers when the event came from the querystring. The
    ''' estimated-age picker and its label show only while BirthdayYY does not hold a number from
    ''' 1901 to 9998.
    ''' </summary>
    Private Sub MakeUIConsistent()
        Subject.Enabled = CanChangeEvent
        dtFrom.Enabled = Subject.Enabled
        dtTo.Enabled = Subject.Enabled

        EstBirthdayYY.Visible = Not (NZInt(BirthdayYY.Text, 0) > 1900 And NZInt(BirthdayYY.Text, 0) < 9999)
        EstAgeLbl.Visible = EstBirthdayYY.Visible
    End Sub

    ''' <summary>
    ''' Order of work: validate, run the duplicate search (new persons only), check login, create
    ''' the event contact if needed, create or update the person and role, then profile fields,
    ''' relationships, and finally the impression row. Each failure shows an alert and stops. Writes
    ''' made before that point stay in place, which the alert texts say for the person details.
    ''' </summary>
    Private Sub CheckAndSaveData(ByVal DoDupCheckOnly As Boolean, ByVal ForceSaveDuplicate As Boolean)
        Me.Page.Validate()
        Dim PgIsValid = Me.Page.IsValid
        ' lblError.Text goes in ByRef, so FormValidate's message lands on the label.
        If PgIsValid And FormValidate(True, lblError.Text) Then
            Dim CurrentLoginID As Integer
            Dim PastoralTxtVal As String
            Dim EstBirthYY_Lin As String
            Dim Sql As String
            Dim MaritalStatus As String
            Dim LanguageTxt As String
            Dim DeleteRels() As String
            Dim PersonID As Integer
            Dim UpdateSql As String
            Dim EstAge As Integer, BYY As Integer
            Dim IAm As String
            Dim LI As ListItem
            Dim TR As DataRow
            Dim ImpressionID As Integer


            Dim GotImpressionInfo As Boolean
            Dim ILikeText As String
            Dim LikeToText As String
            Dim IamChristianText As String

            Dim FirstVisitDate As Date

            Dim Dt_Data As DataTable

            Dim NoDuplicates As Boolean = False
            ' Evaluated once up front. It decides both the event contact creation and the
            ' impression branch.
            GotImpressionInfo = HasImpressionInfo()
            hdDuplicates.Value = "0"
            ' The duplicate search runs only for a person not yet saved, and only when not forced.
            ' A match shows the grid, sets the hidden flag to "1", and stops before anything is
            ' written.
            If RoleID <= 0 And ForceSaveDuplicate = False Then
                Dt_Data = Impression.GetDuplicatesDT(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text, Email2.Text)
                If Dt_Data.Rows.Count > 0 Then
                    hdDuplicates.Value = "1"
                    NoDuplicates = True
                    dgDuplicates.DataSource = Dt_Data
                    dgDuplicates.DataBind()
                    ' Kept for grid paging through Pre_LoadDuplicates.
                    ViewState("Dt_Data") = Dt_Data
                    Exit Sub
                Else
                    If DoDupCheckOnly Then
                        lblError.Text = "No duplicates found."
                    End If
                End If
            End If

            ' The duplicate check button ends here whether or not matches were found.
            If DoDupCheckOnly Then Exit Sub


            CurrentLoginID = Main.GetCurrentLoginID()
            ' Without a login ID the audit columns cannot be filled, so nothing is written.
            If CurrentLoginID <= 0 Then
                ' Login has probably timed-out whilst using the form, so no user ID to match entry_by/modified_by fields on database
                Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression - you have to be logged in to save Impression.');</script>")
                Exit Sub
            End If
            ' An event contact is created only when there is impression data to attach to it.
            ' SaveEvent receives ContactID, and the check below reads ContactID afterwards to see
            ' whether a contact exists.
            If GotImpressionInfo And ContactID <= 0 Then
                Attendance.SaveEvent(ContactID, Attendance.GetRadComboValueOrText(Subject, "-Select Event-"), dtFrom.SelectedDate, dtTo.SelectedDate, "", "", GroupID, 0, 0, 0, 0, lblError.Text)
                ViewState("CID") = ContactID
            End If
            ' If there is still no contact, the save stops before any person data is written.
            If GotImpressionInfo And ContactID <= 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If


            ' Display name is "Last First Middle", trimmed, with double spaces collapsed once.
            ' Example: LastName "L", FirstName "F", MiddleName "M" gives "L F M". An empty
            ' LastName with FirstName "F" gives "F".
            PastoralTxtVal = Replace(Trim(LastName.Text & IIf(Len(FirstName.Text) > 0, " " & FirstName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "")), "  ", " ")

            If RoleID <= 0 Then
                ' Create a new Person first - this creates the associated roleID too
                RoleID = NZInt(iContact.iContact.CreatePersonRoleContact3(NZStr(rblTitle.SelectedValue, ""), FirstName.Text, MiddleName.Text, LastName.Text, , PastoralTxtVal, , , , , , , "Default", , , , , , , , , , , , , , , , , , , lblError.Text, iContact.iContact.PersonRoleContactReturn.RoleIDOnly), 0)
                ' Stored so a failure later in this save, or another click, updates this person
                ' instead of creating a second one.
                ViewState("RoleID") = RoleID
            End If

            ' The person ID behind the role is needed for the tblCtcPersons update. If it is
            ' missing, the save stops.
            PersonID = NZInt(ExecSQLScalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & RoleID, 240, False, ""), 0)
            If PersonID <= 0 Or RoleID <= 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If

            ' Extra SET fragment for birth year. A real year from 1901 to 9998 is stored and the
            ' estimate set to NULL. Otherwise the number after "|" in the estimated-age value is
            ' subtracted from the current year. Example: "…|30" gives Now.Year − 30, stored as
            ' EstBirthdayYY. With neither set, the fragment stays empty.
            EstBirthYY_Lin = String.Empty
            If NZInt(BirthdayYY.Text, 0) > 1900 And NZInt(BirthdayYY.Text, 0) < 9999 Then
                EstBirthYY_Lin = "BirthdayYY=" & NZInt(BirthdayYY.Text, 0) & ",EstBirthdayYY=NULL,"
            ElseIf Len(EstBirthdayYY.SelectedValue) > 0 Then
                BYY = NZInt(Split(EstBirthdayYY.SelectedValue, "|")(1), 0)
                EstAge = Now.Year - BYY
                If EstAge > 1900 And EstAge < 9999 Then
                    EstBirthYY_Lin = "BirthdayYY=NULL,EstBirthdayYY=" & EstAge & ","
                Else
                    EstBirthYY_Lin = "BirthdayYY=NULL,EstBirthdayYY=NULL,"
                End If
            End If

            ' The update statement for tblCtcPersons comes from the page controls in the "Person"
            ' group, plus the birth-year fragment, display name and audit columns. An empty result
            ' is skipped.
            UpdateSql = PG_GetUpdateSQL(Me.Controls, "Person", "tblCtcPersons", "PersonID=" & PersonID, "", EstBirthYY_Lin _
                                        & "DisplayName=" & SQLQuotes(PastoralTxtVal, DBType.DBStringN) _
                  & ",ModifiedDate=GETDATE(), ModifiedBy=" & CurrentLoginID)
            If Len(UpdateSql) > 0 Then ExecSQLNonQuery(UpdateSql, 240, False, "")

            ' Same for tblCtcRoles, using the "Role" group with only audit columns added.
            UpdateSql = PG_GetUpdateSQL(Me.Controls, "Role", "tblCtcRoles", "RoleID=" & RoleID, "", "ModifiedDate=GETDATE(), ModifiedBy=" & CurrentLoginID)
            If Len(UpdateSql) > 0 Then ExecSQLNonQuery(UpdateSql, 240, False, "")


            ' Now Save & update other fields:-
            MaritalStatus = ""
            ' Mirrors the load mapping in LoadPersonDetails, so the fixed words saved here read
            ' back as the same radios.
            If MS_Single.Checked Then
                MaritalStatus = "Single"
            ElseIf MS_Married.Checked Then
                MaritalStatus = "Married"
            ElseIf MS_Divorced.Checked Then
                MaritalStatus = "Divorced"
            ElseIf MS_Others.Checked Then
                MaritalStatus = MS_OthersTxt.Text
            End If
            Impression.UpsertCtcFieldData(RoleID, "Profile\Marital Status", MaritalStatus)

            Impression.UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)

            LanguageTxt = ""
            For Each LI In Language.Items
                If LI.Selected Then
                    ' Selected language values are joined with ";".
                    LanguageTxt = IIf(Len(LanguageTxt) > 0, LanguageTxt & ";", "") & LI.Value
                End If
            Next


            Impression.UpsertCtcFieldData(RoleID, "Profile\Language", LanguageTxt)

            ' RelDel begins with "|", so the first element is empty. The Len test skips empty
            ' entries, including when nothing was deleted.
            DeleteRels = Split(ViewState("RelDel"), "|")
            Dim i As Integer
            For i = LBound(DeleteRels) To UBound(DeleteRels)
                If Len(DeleteRels(i)) > 0 Then
                    iContact.iContact.RelationshipRemove(DeleteRels(i), Nothing)
                End If
            Next


            ' Only rows added in this session carry a RelLookUpID. Rows loaded from the database
            ' have '' and are not added again.
            TblRels = ViewState("TblRels")
            For Each TR In TblRels.Rows
                If Len(NZStr(TR("RelLookUpID"), "")) > 0 Then
                    iContact.iContact.RelationshipAdd(RoleID, NZInt(TR("RoleID_A"), 0), NZInt(TR("RelLookUpID"), 0), Nothing, Nothing, Nothing)
                End If
            Next


            IAm = ""
            If Iam_Working.Checked Then
                IAm = "Working"
            ElseIf Iam_NSF.Checked Then
                IAm = "NSF"
            ElseIf Iam_Student.Checked Then
                IAm = "Student"
            ElseIf Iam_Retired.Checked Then
                IAm = "Retired"
            ElseIf Iam_Others.Checked Then
                IAm = Iam_OthersTxt.Text
            End If
            Impression.UpsertCtcFieldData(RoleID, "Profile\I am", IAm)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Working At", Iam_WorkingAt.Text)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Working As", Iam_WorkingAs.Text)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Current School", Iam_CurrentSchool.Text)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Level of Education", Iam_SchoolLevel.SelectedValue)

            ' Without impression input only the person is saved, and the else branch reports that.
            If GotImpressionInfo Then

                ' A positive value comes from LoadEventDetails; -1 or 0 means no row exists yet.
                ImpressionID = NZInt(ViewState("ImpID"), 0)

                If ImpressionID <= 0 Then

                    ' Need to create a tblCtcEventImpression ( RoleID && ContactID )
                    Sql = "INSERT INTO tblCtcEventImpression (RoleID,CreatedBy,ModifiedBy,CreatedDate,ModifiedDate) " _
                        & "SELECT " & RoleID & "," & CurrentLoginID & "," & CurrentLoginID & ",GETDATE(),GETDATE(); " _
                        & "SELECT SCOPE_IDENTITY() AS ImpressionID;"

                    ' The insert sets only RoleID and audit columns. SCOPE_IDENTITY in the same
                    ' batch returns the new ImpressionID, and ContactID and the answers are filled
                    ' by the UPDATE below.
                    ImpressionID = NZInt(ExecSQLScalar(Sql, 240, False, ""), 0)
                    ViewState("ImpID") = ImpressionID

                End If
                ' Person data is already written at this point, which the alert says.
                If ImpressionID <= 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
                    Exit Sub
                End If

                ' Builds the SET list. Numeric answers default to 0 and text answers go through
                ' SQLQuotes.
                UpdateSql = "ContactID=" & ContactID & ",InvitedbyRoleID=" & InvitedBy.RoleID _
                            & ",FirstVisit=" & NZInt(FirstVisit.SelectedValue, 0) _
                            & ",Openness=" & NZInt(Openness.SelectedValue, 0) _
                            & ",BeforeChurch=" & SQLQuotes(BeforeChurch.SelectedValue, DBType.DBStringN) _
                            & ",OverallImpression=" & NZInt(OverallImpression.SelectedValue, 0)

                ' ";"-joined texts of the ticked boxes, in a fixed order. LoadEventDetails reads
                ' them back by substring search.
                ILikeText = ""
                If ILike_Interaction.Checked Then ILikeText &= IIf(Len(ILikeText) > 0, ";", "") & ILike_Interaction.Text
                If ILike_Worship.Checked Then ILikeText &= IIf(Len(ILikeText) > 0, ";", "") & ILike_Worship.Text
                If ILike_Atmosphere.Checked Then ILikeText &= IIf(Len(ILikeText) > 0, ";", "") & ILike_Atmosphere.Text
                If ILike_Message.Checked Then ILikeText &= IIf(Len(ILikeText) > 0, ";", "") & ILike_Message.Text
                If ILike_Ministry.Checked Then ILikeText &= IIf(Len(ILikeText) > 0, ";", "") & ILike_Ministry.Text
                If ILike_Others.Checked Then ILikeText &= IIf(Len(ILikeText) > 0, ";", "") & ILike_Others.Text

                UpdateSql &= ",WhatILikeAbtMtg=" & SQLQuotes(ILikeText, DBType.DBStringN) _
                    & ",WhatILikeAbtMtgOthers=" & SQLQuotes(ILike_OthersTxt.Text, DBType.DBStringN) _
                    & ",PeopleImpression=" & SQLQuotes(PeopleImpression.SelectedValue, DBType.DBStringN)

                ' Only the first ticked option in this order is saved, matching the single value
                ' LoadEventDetails expects.
                LikeToText = ""
                If LikeTo_ComeAgain.Checked Then
                    LikeToText = LikeTo_ComeAgain.Text
                ElseIf LikeTo_KnowMore.Checked Then
                    LikeToText = LikeTo_KnowMore.Text
                ElseIf LikeTo_KnowBecomeC.Checked Then
                    LikeToText = LikeTo_KnowBecomeC.Text
                ElseIf LikeTo_KnowBecomeCBut.Checked Then
                    LikeToText = LikeTo_KnowBecomeCBut.Text
                ElseIf LikeTo_NotNow.Checked Then
                    LikeToText = LikeTo_NotNow.Text
                End If

                UpdateSql &= ",LikeTo=" & SQLQuotes(LikeToText, DBType.DBStringN) _
                            & ",LikeToOthers=" & SQLQuotes(LikeTo_KnowBecomeCButTxt.Text, DBType.DBStringN)

                ' Same single-choice rule as LikeTo.
                IamChristianText = ""
                If IamC_New.Checked Then
                    IamChristianText = IamC_New.Text
                ElseIf IamC_Occasional.Checked Then
                    IamChristianText = IamC_Occasional.Text
                ElseIf IamC_Renew.Checked Then
                    IamChristianText = IamC_Renew.Text
                ElseIf IamC_LookingForChurch.Checked Then
                    IamChristianText = IamC_LookingForChurch.Text
                ElseIf IamC_AttAnotherChurch.Checked Then
                    IamChristianText = IamC_AttAnotherChurch.Text
                End If
                UpdateSql &= ",IamChristian=" & SQLQuotes(IamChristianText, DBType.DBStringN) _
                            & ",IamChristianChurch=" & SQLQuotes(IamC_AttAnotherChurchTxt.Text, DBType.DBStringN)

                UpdateSql &= ",GodWantsMe=" & SQLQuotes(GodWantsMeTo.Text, DBType.DBStringN) _
                            & ",PrayFor=" & SQLQuotes(PlsPrayFor.Text, DBType.DBStringN) _
                            & ",ReasonsForVisit=" & SQLQuotes(ReasonsForVisit.Text, DBType.DBStringN) _
                            & ",VisitRemarks=" & SQLQuotes(VisitRemarks.Text, DBType.DBStringN)

                ' Now UPDATE tblCtcEventImpression
                UpdateSql = "UPDATE tblCtcEventImpression SET " & UpdateSql & ",ModifiedBy=" & CurrentLoginID _
                    & ",ModifiedDate=GETDATE() WHERE ImpressionID=" & ImpressionID

                ' Zero affected rows counts as failure.
                If ExecSQLNonQuery(UpdateSql, 240, False, "") > 0 Then

                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
                    Exit Sub
                End If

                ' Earliest event date across all of this role's impressions. The 1 Jan 1950
                ' fallback marks that no date was found, so the pastoral field is written only
                ' when a real date exists.
                Sql = "SELECT MIN(C.TargetDate) AS FirstVisit FROM tblCtcEventImpression I INNER JOIN tblCtcContact C ON I.ContactID=C.ContactID WHERE I.RoleID=" & RoleID
                FirstVisitDate = NZDate(ExecSQLScalar(Sql, 240, False, ""), CDate("1 Jan 1950"))
                If FirstVisitDate > CDate("1 Jan 1950") Then
                    Impression.UpsertCtcFieldData(RoleID, "Pastoral/Date of First Visit", Format(FirstVisitDate, "d MMM yyyy"))
                End If

                ' The registered script alerts, calls refreshParent with the role ID, and closes
                ' this window.
                Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script language='javascript'>alert('Impression successfully saved'); refreshParent('" & RoleID & "'); self.close();</script>")

            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script language='javascript'>alert('Visitor information successfully saved (no Event Impression)'); refreshParent('" & RoleID & "'); self.close();</script>")
            End If


        End If
    End Sub


    Private Sub PostalCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PostalCode.TextChanged
        ' The country defaults when none is selected, before the address lookup by country and
        ' postal code.
        If Country.SelectedValue = Nothing Then Country.SelectedValue = "Singapore"
        With Me
            Impression.GetAddressFromCountryPostalCode(Country.SelectedValue, PostalCode.Text, AddrP1.Text, AddrP2.Text, AddrP3.Text, AddrP4.Text,
                                                   "")
            ' Moves focus to the second address field after the lookup.
            AddrP2.Focus()
        End With
    End Sub


End Class
