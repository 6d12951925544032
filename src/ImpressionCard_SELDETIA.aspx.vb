Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class ImpressionCard_SELDETIA
    Inherits System.Web.UI.Page

    Private ContactID As Int32
    Private GroupID As Int32
    Private RoleID As Int32

    Private CanChangeEvent As Boolean
    Private EventName As String
    Private EventDate As DateTime
    Private EventDateTo As DateTime

    Public TblPRoles As DataTable
    Public TblRels As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' GroupID is read from the "GID" query value on every request, with no ViewState fallback,
        ' and is passed to the Attendance helpers that look up or create the event.
        GroupID = NZInt(Request.QueryString("GID"))
        ' A RoleID in ViewState (set by choosing a duplicate or by creating a person during a
        ' save) wins over the "RID" query value once it is above zero, so later postbacks keep
        ' working on that person. IIf evaluates both arguments, so both sources are always read.
        RoleID = IIf(NZInt(ViewState("RoleID")) > 0, NZInt(ViewState("RoleID")), NZInt(Request.QueryString("RID")))
        ' ContactID follows the same rule with ViewState("CID"), which LoadEventDetails and
        ' CheckAndSaveData keep up to date.
        ContactID = IIf(NZInt(ViewState("CID")) > 0, NZInt(ViewState("CID")), NZInt(Request.QueryString("CID")))

        ' Len of a missing query value is 0, so a missing and an empty "EN" both leave the event
        ' editable. MakeUIConsistent uses this flag to lock the event combo and both date pickers
        ' when the caller fixed the event.
        CanChangeEvent = Len(Request.QueryString("EN")) <= 0
        EventName = NZStr(Request.QueryString("EN"))
        ' Both dates fall back to Now() and are only pushed into the pickers when LoadEventDetails
        ' runs with TryAssignEventQS True.
        EventDate = NZDate(Request.QueryString("ED"), Now())
        EventDateTo = NZDate(Request.QueryString("EDT"), Now())

        ' Cleared on every request so that only messages from the current postback are shown.
        lblError.Text = ""
        ' The loaders run only on the first request. On postbacks the controls keep their own
        ' state, and reloading here would overwrite the user's edits.
        If Not Page.IsPostBack Then
            InitLookupValues()
            LoadPersonDetails()
            LoadEventDetails(True)
        End If
    End Sub

    Private Sub InitLookupValues()
        hSTabLink.Value = 0

        ' Runs before LoadPersonDetails and LoadEventDetails, which select values in list controls
        ' across the page.
        Call PG_PopulateListItems(Controls)
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' The button is enabled again as soon as CheckAndSaveData returns, including when it
        ' returned early on a validation error or on duplicates.
        btnSave.Enabled = False
        ' A full save: validation, a duplicate search for a new person, then the writes.
        CheckAndSaveData(False, False)
        btnSave.Enabled = True
    End Sub

    Protected Sub btnChkDuplicates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChkDuplicates.Click
        ' Validation and the duplicate search only; CheckAndSaveData returns before any write.
        CheckAndSaveData(True, False)
    End Sub

    Protected Sub btnSaveAnyway_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAnyway.Click
        ' Skips the duplicate search, so a new person is created even when matches exist.
        CheckAndSaveData(False, True)
    End Sub

    Protected Sub dgDuplicates_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        ' Paging rebinds from ViewState("Dt_Data") instead of running the duplicate search again.
        Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_PageSizeChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_UpdateCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        ' Choosing a row in the duplicates grid clears the duplicates flag and switches the form
        ' to that existing person.
        hdDuplicates.Value = "0"

        ' The role comes from the row's DataKeyValues Hashtable, so the grid's data keys must
        ' include "RoleID".
        RoleID = CInt(CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)("RoleID"))
        ' Storing it in ViewState makes Page_Load prefer it on later postbacks, so the next save
        ' updates this person instead of creating a new one.
        ViewState("RoleID") = RoleID
        ' Only the person section is reloaded; the event and impression fields keep what the user
        ' entered.
        Call LoadPersonDetails()
    End Sub

    Protected Sub BirthdayYY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BirthdayYY.TextChanged
        ' Shows or hides the estimated-age selector as the typed year becomes a full year or stops
        ' being one.
        Call MakeUIConsistent()
    End Sub

    Protected Sub Subject_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles Subject.SelectedIndexChanged
        ' The Attendance helper receives the combo and both pickers. LoadEventDetails(False) then
        ' looks up the attendance record for the new choice without reapplying the query values.
        Call Attendance.SubjectChanged(GroupID, Subject, dtFrom, dtTo)
        LoadEventDetails(False)
    End Sub

    Protected Sub dtFrom_SelectedDateChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        ' Any failure while composing the new end date is logged as urgent, and the handler
        ' returns without reloading the event details.
        On Error GoTo L0
        Dim sSav As DateTime = dtTo.SelectedDate
        ' Moves dtTo onto dtFrom's day while keeping dtTo's time. For example, if dtTo was 19:30
        ' on some other day, it becomes 19:30 on the day just picked in dtFrom.
        dtTo.SelectedDate = CDate(Format(NZDate(dtFrom.SelectedDate, Now()), "d MMM yyyy") & " " & sSav.ToString("HH:mm"))
        LoadEventDetails(False)
        Exit Sub
L0:
        ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, SeverityLvl.ErrorNotifyUrgent)
    End Sub

    ''' <summary>
    ''' For data rows, the link's client click opens the contact viewer for the person behind the
    ''' role in CommandArgument. "return false" stops the postback. The link must sit in the second
    ''' cell.
    ''' </summary>
    Private Sub dgRelationship_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgRelationship.ItemDataBound
        Dim LnkRoleID As LinkButton

        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.Item
                LnkRoleID = e.Item.Cells(1).FindControl("lnkRoleID")
                ' The popup window name is built from the argument with hyphens removed, so each
                ' role opens its own window and a second click on the same role reuses it.
                If Not LnkRoleID Is Nothing Then LnkRoleID.Attributes.Add("onclick", IGWebAppSecure.Main.JSPopupWindowCall("../iContact/Contacts/ContactViewer.aspx?PID=" & iContact.iContact.GetPersonID(LnkRoleID.CommandArgument) & "", "View2" & Replace(LnkRoleID.CommandArgument, "-", ""), 850, 600, True, True, True, True) & "; return false")
        End Select
    End Sub

    Private Sub dgRelationship_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgRelationship.ItemCommand
        Select Case e.CommandName
            Case "Delete"
                ' A non-empty argument is appended to the "|"-separated list in
                ' ViewState("RelDel"). CheckAndSaveData later splits this list and removes each
                ' entry. An empty argument only drops the row from the grid.
                If Len(e.CommandArgument) > 0 Then ViewState("RelDel") &= "|" & e.CommandArgument

                TblRels = ViewState("TblRels")
                ' DataSetIndex is the row's position in the bound table. The grid is bound
                ' directly to TblRels in the same order, so the index matches the row to remove.
                TblRels.Rows.RemoveAt(e.Item.DataSetIndex)
                dgRelationship.DataSource = TblRels
                dgRelationship.DataBind()
        End Select
    End Sub

    Protected Sub btnAddRelation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddRelation.Click
        Dim DRNew As DataRow
        Dim DR As DataRow

        ' Adds a row only when a person is picked, that person is not the one being edited, and a
        ' relationship type is selected.
        If (actbPerson.RoleID > 0 And actbPerson.RoleID <> RoleID) And Relationship.SelectedIndex >= 0 Then
            TblRels = ViewState("TblRels")
            ' At most one row per related person: if the picked role is already listed, the click
            ' does nothing.
            For Each DR In TblRels.Rows
                If NZInt(DR("RoleID_A")) = actbPerson.RoleID Then Return
            Next
            DRNew = TblRels.NewRow
            DRNew.Item("RoleID_A") = actbPerson.RoleID
            ' An empty LinkID marks a row that has not been saved yet.
            DRNew.Item("LinkID") = ""
            DRNew.Item("DisplayName") = actbPerson.Text
            ' Uses the text after the first "/" of the relationship's display text, so "A/B" gives
            ' "B". A text with no "/" makes index 1 out of range and throws.
            DRNew.Item("RelKeyAB") = Split(Relationship.SelectedItem.Text, "/")(1)
            ' Only rows added here get a RelLookUpID. Rows loaded from the database get '' from
            ' the query, so CheckAndSaveData creates relationships only for these new rows.
            DRNew.Item("RelLookUpID") = Relationship.SelectedValue
            ' InsertAt(0) puts the newest relationship at the top of the grid.
            TblRels.Rows.InsertAt(DRNew, 0)
            dgRelationship.DataSource = TblRels
            dgRelationship.DataBind()
            ' Resetting the picker makes the RoleID > 0 guard fail on a repeated click until
            ' another person is chosen.
            actbPerson.RoleID = -1
        End If
    End Sub

    ''' <summary>
    ''' A value is invalid only when it is longer than three characters, is not numeric and is not
    ''' the "Year" placeholder that LoadPersonDetails writes. So "abc" and "Year" pass, and "19x5"
    ''' fails.
    ''' </summary>
    Sub ValidateYear(ByVal sender As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs)
        Dim S As String = NZStr(args.Value)

        If Len(S) > 3 And Not IsNumeric(S) And S <> "Year" Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' ErrorMsg is ByRef. CheckAndSaveData passes lblError.Text, and VB copies a ByRef property
    ''' argument back, so the message lands on the label. The first failing rule sets the message
    ''' and returns.
    ''' </summary>
    Private Function FormValidate(ByVal ValidateEvent As Boolean, ByRef ErrorMsg As String) As Boolean
        If Not (Len(LastName.Text) > 0 Or Len(FirstName.Text) > 0 Or Len(MiddleName.Text) > 0 Or Len(OtherName.Text) > 0) Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            Return False
        End If
        If ValidateEvent Then
            If Len(Attendance.GetRadComboValueOrText(Subject)) <= 0 Then
                ErrorMsg = "Please select an Event <br />"
                Return False
            End If
        End If

        Return True
    End Function

    Private Sub Pre_LoadDuplicates()
        Dim Dt_Data As DataTable

        ' Does nothing until a duplicate search has stored results for this page.
        If ViewState("Dt_Data") IsNot Nothing Then
            Dt_Data = ViewState("Dt_Data")
            dgDuplicates.DataSource = Dt_Data
            dgDuplicates.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any impression control holds an answer. SelectedIndex &gt; 0 treats
    ''' each list's first item as unanswered. The result decides whether an event is created and
    ''' whether an impression row is written.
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
        Dim OldBirthYr As Int32
        Dim LI As ListItem
        Dim DR As DataRow
        Dim Sql As String

        ' When nothing matches RoleID, a blank row is added so that the Rows(0) reads below and
        ' the page-wide data binding still find a row.
        TblPRoles = PG_GetSelectDataTable(Me.Controls, "pRoles", "vwCtcPRoles", "RoleID=" & RoleID, "Age")
        If TblPRoles.Rows.Count = 0 Then
            DR = TblPRoles.NewRow
            TblPRoles.Rows.Add(DR)
        End If

        ' Fetches the relationships where this role is RoleID_B, with the other person's name.
        ' Rows are ordered by the lowest RelationshipLevel defined for each key, then by key, then
        ' by name. The '' RelLookUpID keeps loaded rows from being re-added on save.
        Sql = "SELECT tblCtcRelationships.RoleID_A, tblCtcRelationships.LinkID, vwCtcPRoles.DisplayName, tblCtcRelationships.RelKeyAB, '' AS RelLookUpID " & _
                        " FROM tblCtcRelationships LEFT OUTER JOIN vwCtcPRoles ON tblCtcRelationships.RoleID_A = vwCtcPRoles.RoleID " & _
                        " LEFT OUTER JOIN (SELECT RelKeyAB,MIN(RelationshipLevel) as RelLevel FROM tblCtcRelationSetUp GROUP BY RelKeyAB) MyRelationLevel ON tblCtcRelationships.RelKeyAB = " & _
                        " MyRelationLevel.RelKeyAB " & _
                        " WHERE tblCtcRelationships.RoleID_B =" & RoleID & _
                        " ORDER BY MyRelationLevel.RelLevel,MyRelationLevel.RelKeyAB,vwCtcPRoles.DisplayName "
        ExecSQLDR(Sql, TblRels)
        ' Kept in ViewState so that the add, delete and save postbacks can work on the same table.
        ViewState("TblRels") = TblRels
        dgRelationship.DataSource = TblRels
        ' Page.DataBind binds every binding expression on the page, not only the relationship
        ' grid.
        Page.DataBind()

        Call PG_TryAssignListItems(Me.Controls)

        ' Fills an empty year with the "Year" placeholder, which ValidateYear accepts.
        If Len(BirthdayYY.Text) = 0 Then BirthdayYY.Text = "Year"

        EstBirthdayYY.ClearSelection()

        ' An age range is picked only when the role has no Age and no positive year is typed.
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) And NZInt(BirthdayYY.Text) <= 0 Then
            ' The stored estimated birth year is turned into an age. For example, a year 40 below
            ' the current year gives 40.
            OldBirthYr = NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"))
            If OldBirthYr > 0 Then OldBirthYr = CInt(Year(Now())) - OldBirthYr

            ' Only ages from 1 to 149 are kept; anything else, including 0 for a year equal to the
            ' current one, becomes -1 and selects nothing.
            If OldBirthYr > 0 And OldBirthYr < 150 Then
            Else
                OldBirthYr = -1
            End If

            If OldBirthYr >= 0 Then
                Dim MidB As Int32
                Dim MidE As Int32
                Dim MidS As String = ""

                MidB = 0
                MidE = 0

                For Each LI In EstBirthdayYY.Items
                    ' Each item's value is expected as "B-E|…", where B-E is an inclusive age
                    ' range. An age of 40 selects the first item whose value starts "40-49|". A
                    ' value without "-" would throw on index 1.
                    MidS = Split(LI.Value, "|")(0)
                    MidB = NZInt(Split(MidS, "-")(0))
                    MidE = NZInt(Split(MidS, "-")(1))

                    If OldBirthYr >= MidB And OldBirthYr <= MidE Then
                        EstBirthdayYY.SelectedValue = LI.Value
                        Exit For
                    End If
                Next
            End If
        End If

        Dim Status As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Marital Status' AND RoleID=" & RoleID))

        MS_OthersTxt.Text = ""
        ' LCase makes the match case-insensitive. An empty status leaves the radios as they are.
        ' Any unknown text ticks Others and is shown as entered.
        Select Case LCase(Status)
            Case ""
            Case "single" : MS_Single.Checked = True
            Case "married" : MS_Married.Checked = True
            Case "divorced" : MS_Divorced.Checked = True
            Case Else : MS_Others.Checked = True : MS_OthersTxt.Text = Status
        End Select

        NoOfChildren.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\No of Children' AND RoleID=" & RoleID))

        Dim LangUsed As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Language' AND RoleID=" & RoleID))
        ' An item is selected when its Text appears anywhere in the stored string, ignoring case.
        ' The save writes the selected items' Values joined by ";".
        For Each LI In Language.Items
            LI.Selected = InStr(LangUsed, LI.Text, CompareMethod.Text) > 0
        Next

        Dim IamI As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\I am' AND RoleID=" & RoleID))
        Iam_OthersTxt.Text = ""
        ' Same mapping as the marital status. Here an empty value falls into Case Else, and the
        ' Len check leaves Others unticked.
        Select Case LCase(IamI)
            Case "working" : Iam_Working.Checked = True
            Case "nsf" : Iam_NSF.Checked = True
            Case "student" : Iam_Student.Checked = True
            Case "retired" : Iam_Retired.Checked = True
            Case Else
                If Len(IamI) > 0 Then
                    Iam_Others.Checked = True : Iam_OthersTxt.Text = IamI
                End If
        End Select

        Iam_WorkingAt.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Working At' AND RoleID=" & RoleID))
        Iam_WorkingAs.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Working As' AND RoleID=" & RoleID))
        Iam_CurrentSchool.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Current School' AND RoleID=" & RoleID))

        Call AssignDDL(NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Level of Education' AND RoleID=" & RoleID)), Iam_SchoolLevel, True, "", 0, True)

        ' Runs after BirthdayYY is filled so that the estimated-age selector's visibility matches
        ' the loaded year.
        Call MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' TryAssignEventQS is True only on the first request, when the query-string event is pushed
    ''' into the controls. When it is False, the user's current choices are kept.
    ''' </summary>
    Private Sub LoadEventDetails(ByVal TryAssignEventQS As Boolean)
        Dim TblData As DataTable
        Dim IamChristian As String
        Dim WhatILike As String
        Dim LikeTo As String
        Dim Sql As String

        TblData = Nothing

        If TryAssignEventQS Then
            Call Attendance.SetRadComboValueOrText(Subject, EventName)
            dtFrom.SelectedDate = NZDate(EventDate, Today())
            dtTo.SelectedDate = NZDate(EventDateTo, Today())
        End If

        ' The label is built before the stored attendance record below can replace the subject and
        ' dates.
        lblImpression.Text = "Your Impression (" & Attendance.GetRadComboValueOrText(Subject) & ", " & Format(dtFrom.SelectedDate, "ddd d MMM yyyy") & ")"

        ContactID = NZInt(Request.QueryString("CID"), 0)       ' Note to Self : Do not use NZInt(ViewState) or QueryString Zero into UPDATE SQLs
        ' Without a "CID", the attendance record is looked up by group, event and start date. A
        ' result of zero or less means no record exists yet.
        If ContactID <= 0 Then ContactID = Attendance.CheckAttendanceExist(GroupID, Attendance.GetRadComboValueOrText(Subject), dtFrom.SelectedDate)

        ' Stored for Page_Load on later postbacks. "(New)" means CheckAndSaveData will create the
        ' event, but only if impression answers are given.
        ViewState("CID") = ContactID
        lblEventInfo.Text = IIf(ContactID > 0, "(" & ContactID & ")", "(New)")

        If ContactID > 0 Then
            'Post Meeting Info
            TblData = Nothing
            ' For an existing record, its stored subject and dates override whatever the controls
            ' held.
            If Attendance.GetAttendanceEventDetails(ContactID, TblData) Then
                Call Attendance.SetRadComboValueOrText(Subject, NZStr(TblData.Rows(0)("Subject"), ""))
                dtFrom.DbSelectedDate = TblData.Rows(0)("TargetDate")
                dtTo.DbSelectedDate = TblData.Rows(0)("EndDate")
            End If
        End If

        TblData = Nothing
        ' TOP 1 means at most one impression is used per ContactID and RoleID pair. A new visitor
        ' with both values at zero normally gets no row and falls through to the Else branch.
        Sql = "SELECT TOP 1 ImpressionID,InvitedbyRoleID,FirstVisit,Openness,BeforeChurch,OverallImpression,WhatILikeAbtMtg,WhatILikeAbtMtgOthers,PeopleImpression,LikeTo,LikeToOthers,IamChristian,IamChristianChurch,GodWantsMe,PrayFor,ReasonsForVisit,VisitRemarks FROM tblCtcEventImpression WHERE ContactID=" & ContactID & " AND RoleID=" & RoleID
        If ExecSQLDR(Sql, TblData) > 0 Then
            ' ViewState("ImpID") decides at save time between inserting a new impression and
            ' updating this one.
            ViewState("ImpID") = NZInt(TblData.Rows(0).Item("ImpressionID"))
            InvitedBy.RoleID = NZInt(TblData.Rows(0).Item("InvitedbyRoleID"))
            AssignDDL(NZInt(TblData.Rows(0).Item("FirstVisit")), FirstVisit, False, "", 0, True)
            AssignDDL(NZInt(TblData.Rows(0).Item("Openness")), Openness, False, "", 0, True)
            AssignDDL(NZStr(TblData.Rows(0).Item("BeforeChurch")), BeforeChurch, False, "", 0, True)
            AssignDDL(NZInt(TblData.Rows(0).Item("OverallImpression")), OverallImpression, False, "", 0, True)

            WhatILike = NZStr(TblData.Rows(0).Item("WhatILikeAbtMtg"))
            ' The choices are stored as texts joined by ";". Each box is ticked by a
            ' case-insensitive substring match of its own Text.
            ILike_Interaction.Checked = InStr(WhatILike, ILike_Interaction.Text, CompareMethod.Text) > 0
            ILike_Worship.Checked = InStr(WhatILike, ILike_Worship.Text, CompareMethod.Text) > 0
            ILike_Atmosphere.Checked = InStr(WhatILike, ILike_Atmosphere.Text, CompareMethod.Text) > 0
            ILike_Message.Checked = InStr(WhatILike, ILike_Message.Text, CompareMethod.Text) > 0
            ILike_Ministry.Checked = InStr(WhatILike, ILike_Ministry.Text, CompareMethod.Text) > 0
            ILike_Others.Checked = InStr(WhatILike, ILike_Others.Text, CompareMethod.Text) > 0
            ILike_OthersTxt.Text = NZStr(TblData.Rows(0).Item("WhatILikeAbtMtgOthers"))

            AssignDDL(NZStr(TblData.Rows(0).Item("PeopleImpression")), PeopleImpression, False, "", 0, True)


            LikeTo = NZStr(TblData.Rows(0).Item("LikeTo"))
            ' The single-choice answers are stored as one text and compared exactly, ignoring
            ' case, so at most one box in each group is ticked.
            LikeTo_ComeAgain.Checked = StrComp(LikeTo_ComeAgain.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowMore.Checked = StrComp(LikeTo_KnowMore.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowBecomeC.Checked = StrComp(LikeTo_KnowBecomeC.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowBecomeCBut.Checked = StrComp(LikeTo_KnowBecomeCBut.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_NotNow.Checked = StrComp(LikeTo_NotNow.Text, LikeTo, CompareMethod.Text) = 0
            LikeTo_KnowBecomeCButTxt.Text = NZStr(TblData.Rows(0).Item("LikeToOthers"))

            IamChristian = NZStr(TblData.Rows(0).Item("IamChristian"))
            IamC_New.Checked = StrComp(IamC_New.Text, IamChristian, CompareMethod.Text) = 0
            IamC_Occasional.Checked = StrComp(IamC_Occasional.Text, IamChristian, CompareMethod.Text) = 0
            IamC_Renew.Checked = StrComp(IamC_Renew.Text, IamChristian, CompareMethod.Text) = 0
            IamC_LookingForChurch.Checked = StrComp(IamC_LookingForChurch.Text, IamChristian, CompareMethod.Text) = 0
            IamC_AttAnotherChurch.Checked = StrComp(IamC_AttAnotherChurch.Text, IamChristian, CompareMethod.Text) = 0
            IamC_AttAnotherChurchTxt.Text = NZStr(TblData.Rows(0).Item("IamChristianChurch"))

            GodWantsMeTo.Text = NZStr(TblData.Rows(0).Item("GodWantsMe"))
            PlsPrayFor.Text = NZStr(TblData.Rows(0).Item("PrayFor"))
            ReasonsForVisit.Text = NZStr(TblData.Rows(0).Item("ReasonsForVisit"))
            VisitRemarks.Text = NZStr(TblData.Rows(0).Item("VisitRemarks"))
        Else
            ' ImpID -1 forces an insert at save time. Every answer is cleared so that switching to
            ' an event without an impression does not carry over the previous answers.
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

        Call MakeUIConsistent()
    End Sub

    Private Sub MakeUIConsistent()
        Subject.Enabled = CanChangeEvent
        dtFrom.Enabled = Subject.Enabled
        dtTo.Enabled = Subject.Enabled

        ' The selector is hidden only when the typed year is strictly between 1900 and 9999, the
        ' same range CheckAndSaveData uses to prefer the exact year. "1985" hides it; "85" or
        ' "Year" shows it.
        EstBirthdayYY.Visible = Not (NZInt(BirthdayYY.Text, 0) > 1900 And NZInt(BirthdayYY.Text, 0) < 9999)
        EstAgeLbl.Visible = EstBirthdayYY.Visible
    End Sub

    ''' <summary>
    ''' The steps run in this order: validators, required fields, duplicate search, login, event,
    ''' person, profile, relationships, impression. Each failure shows an alert and leaves, and
    ''' writes made before it stay in place.
    ''' </summary>
    Private Sub CheckAndSaveData(ByVal DoDupCheckOnly As Boolean, ByVal ForceSaveDuplicate As Boolean)
        ' Validate runs every validator, including ValidateYear, before IsValid is read.
        Me.Validate()
        Dim PageValid As Boolean = Page.IsValid

        If PageValid And FormValidate(True, lblError.Text) Then
            Dim HasDuplicates As Boolean = False
            Dim HasImpression As Boolean = HasImpressionInfo()
            Dim LoggedInContactID As Integer
            Dim PersonID As Int32
            Dim FullName As String
            Dim Married As String
            Dim Langs As String
            Dim Objects As String()
            Dim Sql As String
            Dim Dt_Data As DataTable
            Dim FromYrE As Int32
            Dim FromYrB As Int32

            Dim Iam As String
            Dim WhatILike As String
            Dim LikeTo As String

            Dim ImpID As Int32

            Dim IamChristian As String
            Dim VR As DataRow

            Dim N As Int32
            Dim LI As ListItem
            Dim dDate As DateTime

            HasDuplicates = False
            hdDuplicates.Value = "0"

            ' The search runs only for a new person and only when it is not forced. Matches fill
            ' the grid and set hdDuplicates to "1". They are also kept in ViewState for paging,
            ' and the save stops there.
            If RoleID <= 0 And Not ForceSaveDuplicate Then
                Dt_Data = Impression.GetDuplicatesDT(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text, Email2.Text)

                If Dt_Data.Rows.Count > 0 Then
                    hdDuplicates.Value = "1"
                    HasDuplicates = True

                    dgDuplicates.DataSource = Dt_Data
                    dgDuplicates.DataBind()
                    ViewState("Dt_Data") = Dt_Data

                    Return
                Else
                    If DoDupCheckOnly Then
                        lblError.Text = "No duplicates found."
                    End If
                End If
            End If

            ' A duplicate-check-only call ends here even when no duplicates were found.
            If DoDupCheckOnly Then Return

            ' The logged-in ID is required and is written as CreatedBy and ModifiedBy in the SQL
            ' below.
            LoggedInContactID = IGWebAppSecure.Main.GetCurrentLoginID()
            If LoggedInContactID <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - you have to be logged in to save Impression.');</script>")
                Exit Sub
            End If

            If HasImpression And ContactID <= 0 Then
                ' An event is created only when there are impression answers and no attendance
                ' record exists. The check that follows treats a ContactID still at zero or below
                ' as a failed save.
                Call Attendance.SaveEvent(ContactID, Attendance.GetRadComboValueOrText(Subject), dtFrom.SelectedDate, dtTo.SelectedDate, "", "", GroupID, 0, 0, 0, 0, lblError.Text)
                ViewState("CID") = ContactID
            End If

            If HasImpression And ContactID <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If

            ' The parts are joined as first, last, middle and other name. The double Replace
            ' collapses runs of up to four spaces, so a first name "A" with last name "B" gives "A
            ' B".
            FullName = Trim(Replace(Replace(Trim(FirstName.Text & IIf(Len(LastName.Text) > 0, " " & LastName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "") & IIf(Len(OtherName.Text) > 0, " " & OtherName.Text, "")), "  ", " "), "  ", " "))

            If RoleID <= 0 Then
                ' The new role ID is saved to ViewState at once, so a retry after a later failure
                ' updates this person instead of creating another.
                RoleID = iContact.iContact.CreatePersonRoleContact3(NZStr(rblTitle.SelectedValue), FirstName.Text, MiddleName.Text, LastName.Text, Nothing, FullName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Default", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text, iContact.iContact.PersonRoleContactReturn.RoleId)
                If RoleID > 0 Then ViewState("RoleID") = RoleID
            End If

            PersonID = NZInt(ExecSQLScalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & RoleID))
            ' Both IDs must be positive before any person or role update is built.
            If PersonID <= 0 Or RoleID <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If

            Sql = String.Empty
            ' A year from 1901 to 9998 is stored as the exact year and clears the estimate.
            ' Otherwise the part after "|" of the selected range is read as an age, and the
            ' estimate is that age subtracted from the current year. With neither, Sql stays empty
            ' and both columns are left untouched.
            If NZInt(BirthdayYY.Text, 0) > 1900 And NZInt(BirthdayYY.Text, 0) < 9999 Then
                Sql = "BirthdayYY=" & NZInt(BirthdayYY.Text, 0) & ",EstBirthdayYY=NULL,"
            ElseIf Len(EstBirthdayYY.SelectedValue) > 0 Then
                FromYrB = NZInt(Split(EstBirthdayYY.SelectedValue, "|")(1), 0)
                FromYrE = CInt(Year(Now())) - FromYrB
                If FromYrE > 1900 And FromYrE < 9999 Then
                    Sql = "BirthdayYY=NULL,EstBirthdayYY=" & FromYrE & ","
                Else
                    Sql = "BirthdayYY=NULL,EstBirthdayYY=NULL,"
                End If
            End If

            ' Sql now holds the extra assignments that go into the generated UPDATE, including the
            ' display name and the audit columns. The statement runs only when the builder returns
            ' text.
            Sql = PG_GetUpdateSQL(Me.Controls, "Person", "tblCtcPersons", "PersonID=" & PersonID, "", Sql & "DisplayName=" & SQLQuotes(FullName, DBType.DBStringN) & ",ModifiedDate=GETDATE(), ModifiedBy=" & LoggedInContactID)
            If Len(Sql) > 0 Then ExecSQLNonQuery(Sql)

            Sql = PG_GetUpdateSQL(Me.Controls, "Role", "tblCtcRoles", "RoleID=" & RoleID, "", "ModifiedDate=GETDATE(), ModifiedBy=" & LoggedInContactID)
            If Len(Sql) > 0 Then ExecSQLNonQuery(Sql)

            Married = ""
            If MS_Single.Checked = True Then
                Married = "Single"
            ElseIf MS_Married.Checked = True Then
                Married = "Married"
            ElseIf MS_Divorced.Checked = True Then
                Married = "Divorced"
            ElseIf MS_Others.Checked = True Then
                Married = MS_OthersTxt.Text
            End If

            ' The profile fields are written by RoleID and field name, the same names
            ' LoadPersonDetails reads. Empty values are written too.
            Impression.UpsertCtcFieldData(RoleID, "Profile\Marital Status", Married)
            Impression.UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)
            Langs = ""
            For Each LI In Language.Items
                If LI.Selected = True Then Langs = Langs & IIf(Len(Langs) > 0, ";", "") & LI.Value
            Next
            Impression.UpsertCtcFieldData(RoleID, "Profile\Language", Langs)

            ' Deletions run before additions. Empty pieces are skipped, including the one before
            ' the first "|" and the single one produced when nothing was deleted.
            Objects = Split(ViewState("RelDel"), "|")
            For N = LBound(Objects) To UBound(Objects)
                If Len(Objects(N)) > 0 Then iContact.iContact.RelationshipRemove(Objects(N))
            Next
            TblRels = ViewState("TblRels")
            For Each VR In TblRels.Rows
                ' Only rows added through btnAddRelation carry a RelLookUpID, so relationships
                ' that were loaded are not added again.
                If Len(NZStr(VR("RelLookUpID"), "")) > 0 Then iContact.iContact.RelationshipAdd(RoleID, NZInt(VR("RoleID_A")), NZInt(VR("RelLookUpID")))
            Next

            Iam = ""
            If Iam_Working.Checked = True Then
                Iam = "Working"
            ElseIf Iam_NSF.Checked = True Then
                Iam = "NSF"
            ElseIf Iam_Student.Checked = True Then
                Iam = "Student"
            ElseIf Iam_Retired.Checked = True Then
                Iam = "Retired"
            ElseIf Iam_Others.Checked = True Then
                Iam = Iam_OthersTxt.Text
            End If

            Impression.UpsertCtcFieldData(RoleID, "Profile\I am", Iam)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Working At", Iam_WorkingAt.Text)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Working As", Iam_WorkingAs.Text)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Current School", Iam_CurrentSchool.Text)
            Impression.UpsertCtcFieldData(RoleID, "Profile\Level of Education", Iam_SchoolLevel.SelectedValue)

            If HasImpression Then
                ImpID = NZInt(ViewState("ImpID"))
                ' A bare row with RoleID and audit columns is inserted, and SCOPE_IDENTITY returns
                ' its ID. It is kept in ViewState so a retry updates this row instead of inserting
                ' another.
                If ImpID <= 0 Then
                    ImpID = NZInt(ExecSQLScalar("INSERT INTO tblCtcEventImpression" & _
                                " (RoleID,CreatedBy,ModifiedBy,CreatedDate,ModifiedDate)" & _
                                " SELECT " & RoleID & "," & LoggedInContactID & "," & LoggedInContactID & ",GETDATE(),GETDATE(); SELECT SCOPE_IDENTITY() AS ImpressionID;"))
                    ViewState("ImpID") = ImpID
                End If
                If ImpID <= 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
                    Exit Sub
                End If

                ' The UPDATE writes every impression column, including ContactID, so the row is
                ' linked to the event resolved above.
                Sql = "ContactID=" & ContactID & ",InvitedbyRoleID=" & InvitedBy.RoleID & ",FirstVisit=" & NZInt(FirstVisit.SelectedValue) & ",Openness=" & NZInt(Openness.SelectedValue) & ",BeforeChurch=" & SQLQuotes(BeforeChurch.SelectedValue, DBType.DBStringN) & ",OverallImpression=" & NZInt(OverallImpression.SelectedValue)
                ' The ticked choices are joined with ";" in a fixed order. LoadEventDetails ticks
                ' them back by substring match.
                WhatILike = "" : If ILike_Interaction.Checked = True Then WhatILike = WhatILike & IIf(Len(WhatILike) > 0, ";", "") & ILike_Interaction.Text
                If ILike_Worship.Checked = True Then WhatILike = WhatILike & IIf(Len(WhatILike) > 0, ";", "") & ILike_Worship.Text
                If ILike_Atmosphere.Checked = True Then WhatILike = WhatILike & IIf(Len(WhatILike) > 0, ";", "") & ILike_Atmosphere.Text
                If ILike_Message.Checked = True Then WhatILike = WhatILike & IIf(Len(WhatILike) > 0, ";", "") & ILike_Message.Text
                If ILike_Ministry.Checked = True Then WhatILike = WhatILike & IIf(Len(WhatILike) > 0, ";", "") & ILike_Ministry.Text
                If ILike_Others.Checked = True Then WhatILike = WhatILike & IIf(Len(WhatILike) > 0, ";", "") & ILike_Others.Text
                Sql = Sql & ",WhatILikeAbtMtg=" & SQLQuotes(WhatILike, DBType.DBStringN) & ",WhatILikeAbtMtgOthers=" & SQLQuotes(ILike_OthersTxt.Text, DBType.DBStringN) & ",PeopleImpression=" & SQLQuotes(PeopleImpression.SelectedValue, DBType.DBStringN)

                LikeTo = ""
                ' For the single-choice groups, the first ticked box in this order wins.
                If LikeTo_ComeAgain.Checked = True Then
                    LikeTo = LikeTo_ComeAgain.Text
                ElseIf LikeTo_KnowMore.Checked = True Then
                    LikeTo = LikeTo_KnowMore.Text
                ElseIf LikeTo_KnowBecomeC.Checked = True Then
                    LikeTo = LikeTo_KnowBecomeC.Text
                ElseIf LikeTo_KnowBecomeCBut.Checked = True Then
                    LikeTo = LikeTo_KnowBecomeCBut.Text
                ElseIf LikeTo_NotNow.Checked = True Then
                    LikeTo = LikeTo_NotNow.Text
                End If
                Sql = Sql & ",LikeTo=" & SQLQuotes(LikeTo, DBType.DBStringN) & ",LikeToOthers=" & SQLQuotes(LikeTo_KnowBecomeCButTxt.Text, DBType.DBStringN)

                IamChristian = ""
                If IamC_New.Checked = True Then
                    IamChristian = IamC_New.Text
                ElseIf IamC_Occasional.Checked = True Then
                    IamChristian = IamC_Occasional.Text
                ElseIf IamC_Renew.Checked = True Then
                    IamChristian = IamC_Renew.Text
                ElseIf IamC_LookingForChurch.Checked = True Then
                    IamChristian = IamC_LookingForChurch.Text
                ElseIf IamC_AttAnotherChurch.Checked = True Then
                    IamChristian = IamC_AttAnotherChurch.Text
                End If

                Sql = Sql & ",IamChristian=" & SQLQuotes(IamChristian, DBType.DBStringN) & ",IamChristianChurch=" & SQLQuotes(IamC_AttAnotherChurchTxt.Text, DBType.DBStringN)

                Sql = Sql & ",GodWantsMe=" & SQLQuotes(GodWantsMeTo.Text, DBType.DBStringN) & ",PrayFor=" & SQLQuotes(PlsPrayFor.Text, DBType.DBStringN) & _
                     ",ReasonsForVisit=" & SQLQuotes(ReasonsForVisit.Text, DBType.DBStringN) & ",VisitRemarks=" & SQLQuotes(VisitRemarks.Text, DBType.DBStringN)

                Sql = "UPDATE tblCtcEventImpression SET " & Sql & ",ModifiedBy=" & LoggedInContactID & ",ModifiedDate=GETDATE() WHERE ImpressionID=" & ImpID
                ' At least one updated row counts as success. Only then is the person's
                ' first-visit date recomputed.
                If ExecSQLNonQuery(Sql) > 0 Then
                    'update FirstVisit UDF
                    Sql = "SELECT MIN(C.TargetDate) AS FirstVisit FROM tblCtcEventImpression I INNER JOIN tblCtcContact C ON I.ContactID=C.ContactID WHERE I.RoleID=" & RoleID
                    ' This is the earliest TargetDate across all of the role's impressions. The
                    ' fallback date means there are none, and in that case nothing is written.
                    dDate = NZDate(ExecSQLScalar(Sql), CDate("1 Jan 1950"))
                    If dDate > CDate("1 Jan 1950") Then
                        Impression.UpsertCtcFieldData(RoleID, "Pastoral/Date of First Visit", Format(dDate, "d MMM yyyy"))
                    End If


                    ' On success, the script reports it, calls refreshParent with the role and
                    ' closes the window.
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Impression successfully saved'); refreshParent('" & RoleID & "'); self.close();</script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
                End If
            Else
                ' Reached when there are no impression answers. Only the person, profile and
                ' relationship data were saved.
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Visitor information successfully saved (no Event Impression)'); refreshParent('" & RoleID & "'); self.close();</script>")
            End If
        End If
    End Sub

    Private Sub PostalCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PostalCode.TextChanged
        Dim CountryS As String

        ' In VB a string compared with Nothing also equals "", so an empty selection gets the
        ' default country too.
        If Country.SelectedValue = Nothing Then Country.SelectedValue = "Singapore"
        CountryS = Country.SelectedValue
        ' The four address textboxes' Text values are passed as arguments, so any ByRef parameters
        ' write back into them. Focus then moves to the second address line.
        Call Impression.GetAddressFromCountryPostalCode(CountryS, PostalCode.Text, AddrP1.Text, AddrP2.Text, AddrP3.Text, AddrP4.Text, "")
        AddrP2.Focus()
    End Sub

End Class
