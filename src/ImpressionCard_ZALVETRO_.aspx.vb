Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports iContact
Imports Telerik
Imports Telerik.Web
Imports Telerik.Web.UI
Imports System.Data
Imports BizCubeMain
''' <summary>
''' Records a visitor's personal details and, optionally, their impression of an event, and saves
''' both. Page_Load reads the group, role, contact, event and mode from the query string, but
''' prefers ViewState values for role and contact. This lets a role picked from the duplicate grid,
''' or created during a save, carry over to later postbacks. On first load it fills the lookups, the
''' person's details and the event impression. Every save button goes through CheckAndSaveData,
''' which validates, checks for duplicates of a new person, then creates or updates the person,
''' profile fields, pending relationship changes and the impression row. When Ck=1, only the person
''' data is saved and the event parts are skipped.
''' </summary>
Public Class ImpressionCard_ZALVETRO_
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Event contact the impression belongs to. It is restored from ViewState("CID"), then reset by
    ''' LoadEventDetails, and stays 0 or less when no contact is known yet.
    ''' </summary>
    Private ContactID As Integer
    Private GroupID As Integer
    ''' <summary>
    ''' Role being edited. A value of 0 or less means a new person, who is created during the save.
    ''' </summary>
    Private RoleID As Integer
    ''' <summary>
    ''' True only when the query string has no EN value. MakeUIConsistent uses it to lock the event
    ''' and date pickers to a fixed event.
    ''' </summary>
    Private CanChangeEvent As Boolean
    Private EventName As String
    Private EventDate As Date
    Private EventDateTo As Date
    ''' <summary>
    ''' A value of 1 (from Ck) switches the page to a person-only mode: the title and
    ''' duplicate-check button are hidden, no event is required, and no impression is saved.
    ''' </summary>
    Private CheckTab As Integer
    ''' <summary>
    ''' Role row loaded by LoadPersonDetails. A blank row is added when the role has none, so that
    ''' Rows(0) can always be read.
    ''' </summary>
    Public TblPRoles As DataTable
    ''' <summary>
    ''' Relationship grid rows. They are kept in ViewState("TblRels") so deletions and additions
    ''' survive postbacks until the save applies them.
    ''' </summary>
    Public TblRels As DataTable
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' In person-only mode the group comes from the GroupID key instead of GID.
        GroupID = modData.NZInt(Request.QueryString("GID"), 0)
        CheckTab = modData.NZInt(Request.QueryString("Ck"), 0)
        If CheckTab = 1 Then
            TitleDiv.Visible = False
            GroupID = modData.NZInt(Request.QueryString("GroupID"), 0)
            btnChkDuplicates.Visible = False
        End If
        ' ViewState wins over the query string. This way a role chosen in the duplicate grid, or
        ' created by an earlier save attempt, is not replaced by the original RID on later
        ' postbacks.
        RoleID = IIf(modData.NZInt(ViewState("RoleID"), 0) > 0, modData.NZInt(ViewState("RoleID"), 0), modData.NZInt(Request.QueryString("RID"), 0))
        ContactID = IIf(modData.NZInt(ViewState("CID"), 0) > 0, modData.NZInt(ViewState("CID"), 0), modData.NZInt(Request.QueryString("CID"), 0))
        ' Len of a missing query value is 0, so the event can be changed only when no event name
        ' was passed in.
        CanChangeEvent = Len(Request.QueryString("EN")) <= 0
        EventName = modData.NZStr(Request.QueryString("EN"), "")
        ' Missing or unreadable dates fall back to the current time.
        EventDate = modData.NZDate(Request.QueryString("ED"), Now())
        EventDateTo = modData.NZDate(Request.QueryString("EDT"), Now())
        lblError.Text = ""
        ' Controls are filled only on the first request; postbacks keep the user's edits.
        If Page.IsPostBack = False Then
            InitLookupValues()
            LoadPersonDetails()
            LoadEventDetails(True)
        End If
    End Sub

#Region "Init"
    ''' <summary>
    ''' Must run before LoadPersonDetails, which assigns stored values to the list controls
    ''' populated here.
    ''' </summary>
    Private Sub InitLookupValues()


        ' Resets the hidden tab-link field to 0 on every first load.
        hSTabLink.Value = 0
        modData.PG_PopulateListItems(Me.Controls)


    End Sub
#End Region


#Region "Saving of Data"
    ''' <summary>
    ''' A normal save: a new person gets a duplicate check first, which can stop the save.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As System.EventArgs) Handles btnSave.Click
        CheckAndSaveData(False, False)
    End Sub

    ''' <summary>
    ''' Runs only the validation and duplicate search, and never writes data.
    ''' </summary>
    Protected Sub btnChkDuplicates_Click(sender As Object, e As System.EventArgs) Handles btnChkDuplicates.Click
        CheckAndSaveData(True, False)
    End Sub

    ''' <summary>
    ''' Skips the duplicate search, so a new person is created even when similar records exist.
    ''' </summary>
    Protected Sub btnSaveAnyway_Click(sender As Object, e As System.EventArgs) Handles btnSaveAnyway.Click
        CheckAndSaveData(False, True)
    End Sub
#End Region

    ''' <summary>
    ''' Paging rebinds from the table that CheckAndSaveData stored in ViewState("Dt_Data").
    ''' </summary>
    Protected Sub dgDuplicates_PageIndexChanged(source As Object, e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_PageSizeChanged(source As Object, e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Pre_LoadDuplicates()
    End Sub

    ''' <summary>
    ''' Choosing a duplicate row adopts that existing role and clears the duplicate flag. Storing
    ''' the role in ViewState makes Page_Load keep it, so the next save updates this person instead
    ''' of creating a new one.
    ''' </summary>
    Protected Sub dgDuplicates_UpdateCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        hdDuplicates.Value = "0"
        RoleID = CInt(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex).Item("RoleID"))
        ViewState("RoleID") = RoleID
        LoadPersonDetails()
    End Sub

    ''' <summary>
    ''' Re-evaluates whether the estimated-age picker is shown, based on the typed birth year.
    ''' </summary>
    Protected Sub BirthdayYY_TextChanged(sender As Object, e As System.EventArgs) Handles BirthdayYY.TextChanged
        MakeUIConsistent()
    End Sub

    Protected Sub Subject_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles Subject.SelectedIndexChanged
        ' Reloads the event details without reapplying the query-string event. A different subject
        ' may find a different existing contact and impression.
        SubjectChanged(GroupID, Subject, dtFrom, dtTo)
        LoadEventDetails(False)
    End Sub

    ''' <summary>
    ''' Moves dtTo to dtFrom's date but keeps dtTo's time of day. For example, dtFrom 5 Mar and dtTo
    ''' 1 Mar 19:30 give dtTo 5 Mar 19:30. An empty dtFrom uses today's date. Any error is logged
    ''' and the rest is skipped.
    ''' </summary>
    Protected Sub dtFrom_SelectedDateChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        On Error GoTo L0
        Dim oldDt As Date = dtTo.SelectedDate
        dtTo.SelectedDate = CDate(Format(modData.NZDate(dtFrom.SelectedDate, Now), "d MMM yyyy") & " " & oldDt.ToString("HH:mm"))
        LoadEventDetails(False)
        Exit Sub
L0:
        modSupport.ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
    End Sub

    ''' <summary>
    ''' For each data row, the lnkRoleID button opens the contact viewer for that person in a popup.
    ''' The appended "return false" stops the click from posting back.
    ''' </summary>
    Private Sub dgRelationship_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgRelationship.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.Item
                Dim Link1 As LinkButton = CType(e.Item.Cells(1).FindControl("lnkRoleID"), LinkButton)
                If Not Link1 Is Nothing Then
                    ' The popup window name is built from the role id with hyphens removed.
                    Link1.Attributes.Add("onclick", IGWebAppSecure.Main.JSPopupWindowCall("../iContact/Contacts/ContactViewer.aspx?PID=" & iContact.iContact.GetPersonID(CInt(Link1.CommandArgument), Nothing) _
                                                                      , "View2" & Replace(Link1.CommandArgument, "-", ""), 850, 600, True, True, True, True) & "; return false")
                End If
        End Select
    End Sub

    Private Sub dgRelationship_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgRelationship.ItemCommand
        Select Case e.CommandName

            Case "Delete"
                If Len(e.CommandArgument) > 0 Then
                    ' Deletions are only queued as a "|"-joined list in ViewState("RelDel");
                    ' RelationshipRemove runs at save. Rows added in this session have an empty
                    ' LinkID, so they are just dropped from the table.
                    ViewState("RelDel") &= "|" & e.CommandArgument
                End If
                ' The row is removed by its DataSetIndex from the ViewState table itself, so the
                ' grid and the later save both see the deletion.
                TblRels = ViewState("TblRels")
                TblRels.Rows.RemoveAt(e.Item.DataSetIndex)
                dgRelationship.DataSource = TblRels
                dgRelationship.DataBind()
        End Select
    End Sub

    Protected Sub btnAddRelation_Click(sender As Object, e As System.EventArgs) Handles btnAddRelation.Click
        ' Adds a row only when a person is chosen, that person is not this role, and a
        ' relationship type is selected.
        If actbPerson.RoleID > 0 And actbPerson.RoleID <> RoleID And Relationship.SelectedIndex >= 0 Then
            TblRels = ViewState("TblRels")
            For Each Rrow As DataRow In TblRels.Rows
                ' A person already in the list is silently ignored, so each related role appears
                ' at most once.
                If modData.NZInt(Rrow("RoleID_A"), 0) = actbPerson.RoleID Then Exit Sub
            Next
            Dim TmpRow As DataRow = TblRels.NewRow
            TmpRow("RoleID_A") = actbPerson.RoleID
            ' An empty LinkID marks the row as not yet stored.
            TmpRow("LinkID") = ""
            TmpRow("DisplayName") = actbPerson.Text
            ' Shows the part after "/" in the relationship text; for example, "Father/Son" gives
            ' "Son". Text with no "/" would fail here.
            TmpRow("RelKeyAB") = Split(Relationship.SelectedItem.Text, "/")(1)
            ' A non-empty RelLookUpID is what makes the save call RelationshipAdd for this row.
            ' Rows loaded from the database carry '' and are not re-added.
            TmpRow("RelLookUpID") = Relationship.SelectedValue
            ' Inserted at the top, and the table object is changed in place, so the ViewState copy
            ' holds the new row.
            TblRels.Rows.InsertAt(TmpRow, 0)
            dgRelationship.DataSource = TblRels

            dgRelationship.DataBind()
            ' Clears the person picker after adding.
            actbPerson.RoleID = -1
        End If


    End Sub

    ''' <summary>
    ''' Server validator for the birth year box. A value fails only when it is over 3 characters
    ''' long, not numeric, and not the "Year" placeholder. For example, "abcd" fails, while "ab",
    ''' "1985" and "Year" pass.
    ''' </summary>
    Public Sub ValidateYear(ByVal sender As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs)
        Dim Val As String
        Val = modData.NZStr(args.Value, "")
        If Len(Val) > 3 And Not IsNumeric(Val) And Val <> "Year" Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Sub
    ''' <summary>
    ''' Returns False at the first failed rule and puts its message in ErrorMsg. At least one name
    ''' field is always required. An event is required only when ValidateEvent is set and the page
    ''' is not in person-only mode.
    ''' </summary>
    Private Function FormValidate(ByVal ValidateEvent As Boolean, ByRef ErrorMsg As String) As Boolean
        FormValidate = True
        If Not (Len(LastName.Text) > 0 Or Len(FirstName.Text) > 0 Or Len(MiddleName.Text) > 0 Or Len(OtherName.Text) > 0) Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            FormValidate = False
            Exit Function
        End If


        If CheckTab <> 1 Then
            If ValidateEvent Then
                If Len(Attendance.GetRadComboValueOrText(Subject, "-Select Event-")) <= 0 Then
                    ErrorMsg = "Please select an Event <br />"
                    FormValidate = False
                    Exit Function
                End If
            End If
        End If

        Exit Function

    End Function
    ''' <summary>
    ''' Does nothing when no duplicate search has stored results yet.
    ''' </summary>
    Private Sub Pre_LoadDuplicates()
        If ViewState("Dt_Data") IsNot Nothing Then
            dgDuplicates.DataSource = CType(ViewState("Dt_Data"), DataTable)
            dgDuplicates.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' True as soon as any impression field has content. A list counts when its index is above 0,
    ''' since index 0 is treated as no choice. A checkbox counts when checked, and a text box when
    ''' it is non-empty. The result decides whether the save creates an event contact and writes an
    ''' impression row.
    ''' </summary>
    Private Function HasImpressionInfo() As Boolean
        HasImpressionInfo = False
        If FirstVisit.SelectedIndex > 0 Then
            Return True
        End If
        If Openness.SelectedIndex > 0 Then
            Return True
        End If
        If BeforeChurch.SelectedIndex > 0 Then
            Return True
        End If
        If OverallImpression.SelectedIndex > 0 Then
            Return True
        End If
        If ILike_Atmosphere.Checked Then
            Return True
        End If
        If ILike_Interaction.Checked Then
            Return True
        End If
        If ILike_Message.Checked Then
            Return True
        End If
        If ILike_Ministry.Checked Then
            Return True
        End If
        If ILike_Others.Checked Then
            Return True
        End If
        If ILike_Worship.Checked Then
            Return True
        End If
        If Len(ILike_OthersTxt.Text) > 0 Then
            Return True
        End If
        If PeopleImpression.SelectedIndex > 0 Then
            Return True
        End If
        If LikeTo_ComeAgain.Checked Then
            Return True
        End If
        If LikeTo_KnowBecomeC.Checked Then
            Return True
        End If
        If LikeTo_KnowBecomeCBut.Checked Then
            Return True
        End If
        If LikeTo_KnowMore.Checked Then
            Return True
        End If
        If LikeTo_NotNow.Checked Then
            Return True
        End If
        If Len(LikeTo_KnowBecomeCButTxt.Text) > 0 Then
            Return True
        End If
        If IamC_AttAnotherChurch.Checked Then
            Return True
        End If
        If IamC_LookingForChurch.Checked Then
            Return True
        End If
        If IamC_New.Checked Then
            Return True
        End If
        If IamC_Occasional.Checked Then
            Return True
        End If
        If IamC_Renew.Checked Then
            Return True
        End If
        If Len(IamC_AttAnotherChurchTxt.Text) > 0 Then
            Return True
        End If

        If Len(GodWantsMeTo.Text) > 0 Then
            Return True
        End If
        If Len(PlsPrayFor.Text) > 0 Then
            Return True
        End If

        If Len(ReasonsForVisit.Text) > 0 Then
            Return True
        End If
        If Len(VisitRemarks.Text) > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills the person section for the current RoleID: the role row, the relationship grid, the
    ''' birth-year estimate, and profile fields read from tblCtcRoleData.
    ''' </summary>
    Private Sub LoadPersonDetails()

        ' For a new person (RoleID 0 or less) this normally returns no rows, which the next step
        ' handles.
        TblPRoles = modData.PG_GetSelectDataTable(Me.Controls, "pRoles", "vwCtcPRoles", "RoleID=" & RoleID, "Age")

        If TblPRoles.Rows.Count = 0 Then
            Dim Rw As DataRow = TblPRoles.NewRow
            TblPRoles.Rows.Add(Rw)
        End If
        ' Lists relationships in which this role is RoleID_B, ordered by each relation key's
        ' lowest setup level, then by key and name. RelLookUpID is selected as '' so these
        ' existing rows are never re-added at save.
        Dim sSQL As String = "SELECT tblCtcRelationships.RoleID_A, tblCtcRelationships.LinkID, vwCtcPRoles.DisplayName, tblCtcRelationships.RelKeyAB," _
                        & " '' AS RelLookUpID  FROM tblCtcRelationships LEFT OUTER JOIN vwCtcPRoles ON tblCtcRelationships.RoleID_A = vwCtcPRoles.RoleID " _
                        & " LEFT OUTER JOIN (SELECT RelKeyAB,MIN(RelationshipLevel) as RelLevel FROM tblCtcRelationSetUp GROUP BY RelKeyAB) MyRelationLevel ON tblCtcRelationships.RelKeyAB = " _
                        & " MyRelationLevel.RelKeyAB " _
                        & " WHERE tblCtcRelationships.RoleID_B =" & RoleID _
                        & " ORDER BY MyRelationLevel.RelLevel,MyRelationLevel.RelKeyAB,vwCtcPRoles.DisplayName "
        modData.ExecSQLDR(sSQL, TblRels, 240, False, "")
        ' Stored so that Delete, Add and the save work on the same table across postbacks.
        ViewState("TblRels") = TblRels
        dgRelationship.DataSource = TblRels
        ' Data binding runs before the list selections and placeholder below are applied.
        Me.Page.DataBind()


        modData.PG_TryAssignListItems(Me.Controls)
        If Len(BirthdayYY.Text) = 0 Then BirthdayYY.Text = "Year" 'Preventing Textbox from hinting it is a numerical field
        ' Cleared first so that a previous person's estimate does not stay selected.
        EstBirthdayYY.ClearSelection()

        Dim Age As Integer
        ' The age is estimated only when the role has no stored Age and no usable birth year was
        ' typed. For example, a stored estimate 34 years before the current year gives Age 34.
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) And modData.NZInt(BirthdayYY.Text, 0) <= 0 Then
            Dim theYear As Integer = modData.NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"), 0)
            If theYear > 0 Then Age = Now.Year - theYear
            ' A missing estimated year leaves Age at 0. This, and any age of 150 or more, becomes
            ' -1, so nothing is selected.
            If Not (Age > 0 And Age < 150) Then Age = -1
            If Age >= 0 Then
                Dim low As Integer = 0
                Dim high As Integer = 0
                Dim theStr As String = ""


                ' Item values look like "low-high|years", and the first range that contains Age is
                ' selected. For example, "30-39|35" matches Age 34 with low 30 and high 39. Each
                ' value needs a "-" before the "|", or index (1) fails.
                For Each oLItem As ListItem In EstBirthdayYY.Items
                    theStr = Split(oLItem.Value, "|")(0)
                    low = modData.NZInt(Split(theStr, "-")(0), 0)
                    high = modData.NZInt(Split(theStr, "-")(1), 0)
                    If Age >= low And Age <= high Then
                        EstBirthdayYY.SelectedValue = oLItem.Value
                        Exit For
                    End If
                Next
            End If
        End If
        ' Each profile field is a separate TOP 1 lookup by FieldName. A missing row yields "".
        Church.Text = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Attending_Church' AND RoleID=" & RoleID, 240, False, ""), "")

        Dim MaritalStatus As String = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Marital Status' AND RoleID=" & RoleID, 240, False, ""), "")
        MS_OthersTxt.Text = ""
        ' Known statuses are matched case-insensitively. Any other non-empty text checks Others
        ' and shows the text. An empty value checks nothing.
        Select Case LCase(MaritalStatus)
            Case ""
            Case "single"
                MS_Single.Checked = True
            Case "married"
                MS_Married.Checked = True
            Case "divorced"
                MS_Divorced.Checked = True
            Case Else
                MS_Others.Checked = True
                MS_OthersTxt.Text = MaritalStatus
        End Select
        NoOfChildren.Text = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\No of Children' AND RoleID=" & RoleID, 240, False, ""), "")
        Dim Lang As String = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Language' AND RoleID=" & RoleID, 240, False, ""), "")
        ' The save stores languages joined by ";". On load, an item is selected when its text
        ' occurs anywhere in the stored string, ignoring case.
        For Each oLitem As ListItem In Language.Items
            oLitem.Selected = InStr(Lang, oLitem.Text, CompareMethod.Text) > 0
        Next

        Dim Iam As String = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\I am' AND RoleID=" & RoleID, 240, False, ""), "")
        Iam_OthersTxt.Text = ""

        ' Same mapping as marital status, except that an empty value leaves every option
        ' unchecked.
        Select Case LCase(Iam)
            Case "working"
                Iam_Working.Checked = True
            Case "nsf"
                Iam_NSF.Checked = True
            Case "student"
                Iam_Student.Checked = True
            Case "retired"
                Iam_Retired.Checked = True
            Case Else
                If Len(Iam) > 0 Then
                    Iam_Others.Checked = True
                    Iam_OthersTxt.Text = Iam
                End If
        End Select


        Iam_WorkingAt.Text = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Working At' AND RoleID=" & RoleID, 240, False, ""), "")
        Iam_WorkingAs.Text = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Working As' AND RoleID=" & RoleID, 240, False, ""), "")

        Iam_CurrentSchool.Text = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Current School' AND RoleID=" & RoleID, 240, False, ""), "")
        Dim Iam_SchoolLevelTxt As String = modData.NZStr(modData.ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Level of Education' AND RoleID=" & RoleID, 240, False, ""), "")
        modData.AssignDDL(Iam_SchoolLevelTxt, Iam_SchoolLevel, True, "", 0, True)

        ' Refreshes the enabled and visible state after the birth year text may have changed.
        MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' TryAssignEventQS is True only on first load. It pushes the query-string event name and dates
    ''' into the controls before anything is looked up.
    ''' </summary>
    Private Sub LoadEventDetails(ByVal TryAssignEventQS As Boolean)
        Dim dt As DataTable = Nothing
        If TryAssignEventQS Then
            SetRadComboValueOrText(Subject, EventName)
            dtFrom.SelectedDate = modData.NZDate(EventDate, Today)
            dtTo.SelectedDate = modData.NZDate(EventDateTo, Today)
        End If

        ' The heading reflects the current selection, before any stored contact overrides it.
        lblImpression.Text = "Your Impression (" & GetRadComboValueOrText(Subject, "-Select Event-") & ", " & Format(dtFrom.SelectedDate, "ddd d MMM yyyy") & ")"
        ' The CID query value is read again on every call. Without it, an existing attendance for
        ' this group, event and start date is looked up.
        ContactID = modData.NZInt(Request.QueryString("CID"), 0)
        If ContactID <= 0 Then
            ContactID = CheckAttendanceExist(GroupID, GetRadComboValueOrText(Subject, "-Select Event-"), dtFrom.SelectedDate)
        End If
        ' Saved so that Page_Load restores it on postback, and so the save knows whether an event
        ' contact already exists.
        ViewState("CID") = ContactID
        lblEventInfo.Text = IIf(ContactID > 0, "(" & ContactID & ")", "(New)")
        If ContactID > 0 Then
            dt = Nothing
            ' An existing contact's stored subject and dates replace whatever the controls showed.
            If GetAttendanceEventDetails(ContactID, dt) Then
                SetRadComboValueOrText(Subject, modData.NZStr(dt.Rows(0).Item("Subject"), ""))
                dtFrom.DbSelectedDate = dt.Rows(0).Item("TargetDate")

                dtTo.DbSelectedDate = dt.Rows(0).Item("EndDate")
            End If

        End If
        dt = Nothing

        ' One impression row is read per contact and role.
        Dim ImpSQL As String = "SELECT TOP 1 ImpressionID,InvitedbyRoleID,FirstVisit,Openness,BeforeChurch,OverallImpression,WhatILikeAbtMtg,WhatILikeAbtMtgOthers,PeopleImpression,LikeTo,LikeToOthers,IamChristian,IamChristianChurch,GodWantsMe,PrayFor,ReasonsForVisit,VisitRemarks" _
                            & " FROM tblCtcEventImpression WHERE ContactID=" & ContactID & " AND RoleID=" & RoleID


        If modData.ExecSQLDR(ImpSQL, dt, 240, False, "") > 0 Then
            ' The stored id lets the save update this row instead of inserting a new one.
            ViewState("ImpID") = modData.NZInt(dt.Rows(0).Item("ImpressionID"), 0)
            InvitedBy.RoleID = modData.NZInt(dt.Rows(0).Item("InvitedbyRoleID"), 0)
            Dim FirstVisitTxt As Object = modData.NZInt(dt.Rows(0).Item("FirstVisit"), 0)
            modData.AssignDDL(FirstVisitTxt, FirstVisit, False, "", 0, True)
            Dim OpennessTxt As Object = modData.NZInt(dt.Rows(0).Item("Openness"), 0)
            modData.AssignDDL(OpennessTxt, Openness, False, "", 0, True)
            Dim BeforeChurchTxt As String = modData.NZStr(dt.Rows(0).Item("BeforeChurch"), "")
            modData.AssignDDL(BeforeChurchTxt, BeforeChurch, False, "", 0, True)
            Dim OverallImpressionTxt As Object = modData.NZInt(dt.Rows(0).Item("OverallImpression"), 0)
            modData.AssignDDL(OverallImpressionTxt, OverallImpression, False, "", 0, True)

            Dim ILike_Interaction_Txt As String = modData.NZStr(dt.Rows(0).Item("WhatILikeAbtMtg"), "")

            ' WhatILikeAbtMtg holds the checked box texts joined by ";". Each box is checked when
            ' its text occurs in that string, ignoring case.
            ILike_Interaction.Checked = InStr(ILike_Interaction_Txt, ILike_Interaction.Text, CompareMethod.Text) > 0
            ILike_Worship.Checked = InStr(ILike_Interaction_Txt, ILike_Worship.Text, CompareMethod.Text) > 0
            ILike_Atmosphere.Checked = InStr(ILike_Interaction_Txt, ILike_Atmosphere.Text, CompareMethod.Text) > 0
            ILike_Message.Checked = InStr(ILike_Interaction_Txt, ILike_Message.Text, CompareMethod.Text) > 0
            ILike_Ministry.Checked = InStr(ILike_Interaction_Txt, ILike_Ministry.Text, CompareMethod.Text) > 0
            ILike_Others.Checked = InStr(ILike_Interaction_Txt, ILike_Others.Text, CompareMethod.Text) > 0
            ILike_OthersTxt.Text = modData.NZStr(dt.Rows(0).Item("WhatILikeAbtMtgOthers"), "")
            Dim PeopleImpressionTxt As String = modData.NZStr(dt.Rows(0).Item("PeopleImpression"), "")

            modData.AssignDDL(PeopleImpressionTxt, PeopleImpression, False, "", 0, True)
            Dim LikeTo_Txt As String = modData.NZStr(dt.Rows(0).Item("LikeTo"), "")

            ' LikeTo holds a single text, so each option is compared whole, ignoring case.
            LikeTo_ComeAgain.Checked = StrComp(LikeTo_ComeAgain.Text, LikeTo_Txt, CompareMethod.Text) = 0
            LikeTo_KnowMore.Checked = StrComp(LikeTo_KnowMore.Text, LikeTo_Txt, CompareMethod.Text) = 0
            LikeTo_KnowBecomeC.Checked = StrComp(LikeTo_KnowBecomeC.Text, LikeTo_Txt, CompareMethod.Text) = 0
            LikeTo_KnowBecomeCBut.Checked = StrComp(LikeTo_KnowBecomeCBut.Text, LikeTo_Txt, CompareMethod.Text) = 0
            LikeTo_NotNow.Checked = StrComp(LikeTo_NotNow.Text, LikeTo_Txt, CompareMethod.Text) = 0
            LikeTo_KnowBecomeCButTxt.Text = modData.NZStr(dt.Rows(0).Item("LikeToOthers"), "")
            Dim IamC_Txt As String = modData.NZStr(dt.Rows(0).Item("IamChristian"), "")

            ' IamChristian also holds a single text, compared whole, ignoring case.
            IamC_New.Checked = StrComp(IamC_New.Text, IamC_Txt, CompareMethod.Text) = 0
            IamC_Occasional.Checked = StrComp(IamC_Occasional.Text, IamC_Txt, CompareMethod.Text) = 0
            IamC_Renew.Checked = StrComp(IamC_Renew.Text, IamC_Txt, CompareMethod.Text) = 0
            IamC_LookingForChurch.Checked = StrComp(IamC_LookingForChurch.Text, IamC_Txt, CompareMethod.Text) = 0
            IamC_AttAnotherChurch.Checked = StrComp(IamC_AttAnotherChurch.Text, IamC_Txt, CompareMethod.Text) = 0
            IamC_AttAnotherChurchTxt.Text = modData.NZStr(dt.Rows(0).Item("IamChristianChurch"), "")
            GodWantsMeTo.Text = modData.NZStr(dt.Rows(0).Item("GodWantsMe"), "")
            PlsPrayFor.Text = modData.NZStr(dt.Rows(0).Item("PrayFor"), "")
            ReasonsForVisit.Text = modData.NZStr(dt.Rows(0).Item("ReasonsForVisit"), "")
            VisitRemarks.Text = modData.NZStr(dt.Rows(0).Item("VisitRemarks"), "")
        Else
            ' A value of -1 makes the save insert a new impression row. Every field is cleared, so
            ' answers from a previously shown event do not carry over.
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
    ''' Locks the event and date pickers when the event was fixed by the query string. Hides the
    ''' estimated-age picker and its label when the typed birth year is between 1901 and 9998; for
    ''' example, 1985 hides them.
    ''' </summary>
    Private Sub MakeUIConsistent()
        Subject.Enabled = CanChangeEvent
        dtFrom.Enabled = Subject.Enabled
        dtTo.Enabled = Subject.Enabled

        EstBirthdayYY.Visible = Not (modData.NZInt(BirthdayYY.Text, 0) > 1900 And modData.NZInt(BirthdayYY.Text, 0) < 9999)
        EstAgeLbl.Visible = EstBirthdayYY.Visible
    End Sub
    ''' <summary>
    ''' Runs every save path: validation, then an optional duplicate search, then the person,
    ''' profile, relationship and impression writes. DoDupCheckOnly stops after the search.
    ''' ForceSaveDuplicate skips the search.
    ''' </summary>
    Private Sub CheckAndSaveData(ByVal DoDupCheckOnly As Boolean, ByVal ForceSaveDuplicate As Boolean)

        ' Validators, including ValidateYear, must run before IsValid is read.
        Page.Validate()

        Dim bPageIsValid = Page.IsValid
        Dim bCheckMobileNoDuplicate As Boolean
        Dim bHasImpressionInfo As Boolean


        ' lblError.Text is passed ByRef, so FormValidate's message shows on the page.
        If bPageIsValid = False Or FormValidate(True, lblError.Text) = False Then
            Exit Sub
        End If

        bCheckMobileNoDuplicate = False
        ' Computed before any writes. It decides both the creation of the event contact and the
        ' impression update.
        bHasImpressionInfo = HasImpressionInfo()

        hdDuplicates.Value = "0"
        ' Only a new person is checked for duplicates, unless the save is forced.
        If RoleID <= 0 And Not ForceSaveDuplicate Then

            Dim dt As DataTable = GetDuplicatesDT_ZALVETRO(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text, Email2.Text)
            If dt.Rows.Count > 0 Then
                ' Matches are shown, and kept in ViewState for paging. The save stops here; the
                ' user either picks a row (UpdateCommand) or uses Save Anyway.
                hdDuplicates.Value = "1"
                bCheckMobileNoDuplicate = True
                dgDuplicates.DataSource = dt
                dgDuplicates.DataBind()
                ViewState("Dt_Data") = dt
                Exit Sub
            Else

                ' A normal save with no matches just continues.
                If DoDupCheckOnly Then lblError.Text = "No duplicates found."
            End If
        End If

        If DoDupCheckOnly Then Exit Sub

        Dim CurrentUserID As Integer = IGWebAppSecure.Main.GetCurrentLoginID

        ' The save needs a logged-in user id for the ModifiedBy and CreatedBy values.
        If CurrentUserID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - you have to be logged in to save Impression.');</script>")
            Exit Sub
        End If


        If CheckTab <> 1 Then
            ' With impression data but no contact yet, an event contact is created for the chosen
            ' subject and dates in this group. ContactID is checked again afterwards, and the save
            ' stops before any person data is written if it is still 0 or less.
            If bHasImpressionInfo And ContactID <= 0 Then
                SaveEvent(ContactID, GetRadComboValueOrText(Subject, "-Select Event-"), dtFrom.SelectedDate, dtTo.SelectedDate, "", "", GroupID, 0, 0, 0, 0, lblError.Text)
                ViewState("CID") = ContactID
            End If

            If bHasImpressionInfo And ContactID <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If


        'Either we do not have workable Impression info, or we have a ContactID to save Impression to

        Dim sSQL, sMbrStatus As String
        Dim nContactPersonID As Integer
        ' Builds "Last First Middle" and collapses one level of double spaces. For example,
        ' LastName "Doe", FirstName "Jane" and an empty middle name give "Doe Jane".
        Dim PersonName As String = Replace(Trim(LastName.Text & IIf(Len(FirstName.Text) > 0, " " & FirstName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "")), "  ", " ")
        'If Role ID<=0 - create person
        If RoleID <= 0 Then
            ' Creates the person, role and contact, and returns the new RoleID. Keeping it in
            ' ViewState means a retry after a later failure updates this person instead of
            ' creating another.
            Me.RoleID = modData.NZInt(iContact.iContact.CreatePersonRoleContact3(modData.NZStr(rblTitle.SelectedValue, ""), FirstName.Text, MiddleName.Text, LastName.Text, Nothing, PersonName, _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Default", _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                lblError.Text, iContact.iContact.PersonRoleContactReturn.ReturnRoleID), 0)
            ViewState("RoleID") = RoleID
        End If
        sSQL = "SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & RoleID
        nContactPersonID = modData.NZInt(modData.ExecSQLScalar(sSQL, 240, False, ""), 0)
        ' Both ids are needed for the following updates. If either is missing, nothing is written.
        If nContactPersonID <= 0 Or RoleID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
            Exit Sub
        End If

        'Saving Persons data
        Dim BDayYrSQL As String = String.Empty

        Dim thisYr As Integer


        ' A real year (1901 to 9998) is stored, and the estimate is cleared. Otherwise the part
        ' after "|" in the selected range is taken as years back. For example, "30-39|35" stores
        ' the current year minus 35 as EstBirthdayYY. With neither, both columns are left
        ' untouched.
        If modData.NZInt(BirthdayYY.Text, 0) > 1900 And modData.NZInt(BirthdayYY.Text, 0) < 9999 Then
            BDayYrSQL = "BirthdayYY=" & modData.NZInt(BirthdayYY.Text, 0) & ",EstBirthdayYY=NULL,"
        ElseIf Len(EstBirthdayYY.SelectedValue) > 0 Then
            thisYr = modData.NZInt(Split(EstBirthdayYY.SelectedValue, "|")(1), 0)
            Dim theBirthYr As Integer = Now.Year - thisYr
            If theBirthYr > 1900 And theBirthYr < 9999 Then
                BDayYrSQL = "BirthdayYY=NULL,EstBirthdayYY=" & theBirthYr & ","
            Else
                BDayYrSQL = "BirthdayYY=NULL,EstBirthdayYY=NULL,"
            End If

        End If
        ' The extra SET text (birth year clauses, DisplayName and audit columns) is passed in with
        ' the update for tblCtcPersons. An empty result skips execution.
        sSQL = modData.PG_GetUpdateSQL(Me.Controls, "Person", "tblCtcPersons", "PersonID=" & nContactPersonID, "", BDayYrSQL & "DisplayName=" & SQLQuotes(PersonName, DBType.DBStringN) _
                                       & ",ModifiedDate=GETDATE(), ModifiedBy=" & CurrentUserID)



        If Len(sSQL) > 0 Then modData.ExecSQLNonQuery(sSQL, 240, False, "")

        'Saving of Roledetails

        sSQL = modData.PG_GetUpdateSQL(Me.Controls, "Role", "tblCtcRoles", "RoleID=" & RoleID, "", "ModifiedDate=GETDATE(), ModifiedBy=" & CurrentUserID)

        If Len(sSQL) > 0 Then modData.ExecSQLNonQuery(sSQL, 240, False, "")

        ' Profile values are written through UpsertCtcFieldData by FieldName, matching the names
        ' that LoadPersonDetails reads back.
        UpsertCtcFieldData(RoleID, "Attending_Church", Church.Text)

        Dim ErrStr As String = ""
        ' Puts the role into this group's membership as "Non Member".
        SetPersonGroupRoleMembershipNonRegulars(modData.NZInt(GroupID, 0), modData.NZInt(RoleID, 0), "Non Member", ErrStr)


        'Saving of Role Data


        Select Case True
            ' The first checked option wins. Others stores the free text, and no selection stores
            ' "".
            Case MS_Single.Checked
                sMbrStatus = "Single"
            Case MS_Married.Checked
                sMbrStatus = "Married"
            Case MS_Divorced.Checked
                sMbrStatus = "Divorced"
            Case MS_Others.Checked
                sMbrStatus = MS_OthersTxt.Text
            Case Else
                sMbrStatus = ""
        End Select
        UpsertCtcFieldData(RoleID, "Profile\Marital Status", sMbrStatus)
        UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)

        Dim Lang As String = ""
        For Each oLitem As ListItem In Language.Items
            ' Selected item values are joined by ";". For example, two selected languages A and B
            ' give "A;B".
            If oLitem.Selected Then Lang = IIf(Len(Lang) > 0, Lang & ";", "") & oLitem.Value
        Next
        UpsertCtcFieldData(RoleID, "Profile\Language", Lang)

        'Add in new links
        For Each sLink As String In Split(ViewState("RelDel"), "|")
            ' Applies the queued deletions. The leading "|" in RelDel produces an empty first
            ' entry, which the length check skips.
            If Len(sLink) > 0 Then iContact.iContact.RelationshipRemove(sLink, Nothing)
        Next

        TblRels = ViewState("TblRels")
        For Each Rrow As DataRow In TblRels.Rows
            ' Only rows added in this session have a RelLookUpID. Each one links this role to
            ' RoleID_A with that relationship type.
            If Len(NZStr(Rrow("RelLookUpID"), "")) > 0 Then
                iContact.iContact.RelationshipAdd(Me.RoleID, NZInt(Rrow("RoleID_A"), 0), NZInt(Rrow("RelLookUpID"), 0), Nothing, Nothing, Nothing)
            End If
        Next


        Dim Iam As String = ""
        Select Case True
            ' The same first-checked-wins mapping as marital status, mirroring the load in
            ' LoadPersonDetails.
            Case Iam_Working.Checked
                Iam = "Working"
            Case Iam_NSF.Checked
                Iam = "NSF"
            Case Iam_Student.Checked
                Iam = "Student"
            Case Iam_Retired.Checked
                Iam = "Retired"
            Case Iam_Others.Checked
                Iam = Iam_OthersTxt.Text
            Case Else
                Iam = ""
        End Select
        UpsertCtcFieldData(RoleID, "Profile\I am", Iam)
        UpsertCtcFieldData(RoleID, "Profile\Working At", Iam_WorkingAt.Text)
        UpsertCtcFieldData(RoleID, "Profile\Working As", Iam_WorkingAs.Text)
        UpsertCtcFieldData(RoleID, "Profile\Current School", Iam_CurrentSchool.Text)
        UpsertCtcFieldData(RoleID, "Profile\Level of Education", Iam_SchoolLevel.SelectedValue)

        ' Impressions are written only outside person-only mode, and only when some impression
        ' field has content.
        If CheckTab <> 1 Then
            If bHasImpressionInfo Then
                Dim ImpID As Integer = modData.NZInt(ViewState("ImpID"), 0)
                ' With no loaded row (0 or -1), a stub row is inserted and its SCOPE_IDENTITY is
                ' read back. The id goes into ViewState so a retry updates that row.
                If ImpID <= 0 Then
                    ImpID = modData.NZInt(modData.ExecSQLScalar("INSERT INTO tblCtcEventImpression (RoleID,CreatedBy,ModifiedBy,CreatedDate,ModifiedDate) SELECT " & RoleID & "," & CurrentUserID & "," & CurrentUserID & ",GETDATE(),GETDATE(); SELECT SCOPE_IDENTITY() AS ImpressionID;", 240, False, ""), 0)
                    ViewState("ImpID") = ImpID
                End If
                ' Person data has already been saved at this point, which is why the message says
                ' so.
                If ImpID <= 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
                    Exit Sub

                End If
                ' Starts the SET list for the UPDATE assembled below. ContactID links the
                ' impression to its event contact.
                sSQL = "ContactID=" & ContactID & ",InvitedbyRoleID=" & InvitedBy.RoleID & ",FirstVisit=" & modData.NZInt(FirstVisit.SelectedValue, 0) & "" _
                                & ",Openness=" & modData.NZInt(Openness.SelectedValue, 0) _
                                & ",BeforeChurch=" & SQLQuotes(BeforeChurch.SelectedValue, DBType.DBStringN) _
                                & ",OverallImpression=" & modData.NZInt(OverallImpression.SelectedValue, 0)


                ' Joined in a fixed order with ";", which is the format LoadEventDetails searches
                ' when re-checking the boxes.
                Dim ILike As String = ""
                If ILike_Interaction.Checked Then ILike &= IIf(Len(ILike) > 0, ";", "") & ILike_Interaction.Text
                If ILike_Worship.Checked Then ILike &= IIf(Len(ILike) > 0, ";", "") & ILike_Worship.Text
                If ILike_Atmosphere.Checked Then ILike &= IIf(Len(ILike) > 0, ";", "") & ILike_Atmosphere.Text
                If ILike_Message.Checked Then ILike &= IIf(Len(ILike) > 0, ";", "") & ILike_Message.Text
                If ILike_Ministry.Checked Then ILike &= IIf(Len(ILike) > 0, ";", "") & ILike_Ministry.Text
                If ILike_Others.Checked Then ILike &= IIf(Len(ILike) > 0, ";", "") & ILike_Others.Text

                sSQL &= ",WhatILikeAbtMtg=" & SQLQuotes(ILike, DBType.DBStringN) _
                        & ",WhatILikeAbtMtgOthers=" & SQLQuotes(ILike_OthersTxt.Text, DBType.DBStringN) _
                        & ",PeopleImpression=" & SQLQuotes(PeopleImpression.SelectedValue, DBType.DBStringN)

                ' These are exclusive choices, so only the first checked option in this order is
                ' stored.
                Dim LikeTo As String = ""
                If LikeTo_ComeAgain.Checked Then
                    LikeTo = LikeTo_ComeAgain.Text
                ElseIf LikeTo_KnowMore.Checked Then
                    LikeTo = LikeTo_KnowMore.Text
                ElseIf LikeTo_KnowBecomeC.Checked Then
                    LikeTo = LikeTo_KnowBecomeC.Text
                ElseIf LikeTo_KnowBecomeCBut.Checked Then
                    LikeTo = LikeTo_KnowBecomeCBut.Text
                ElseIf LikeTo_NotNow.Checked Then
                    LikeTo = LikeTo_NotNow.Text
                End If
                sSQL &= ",LikeTo=" & SQLQuotes(LikeTo, DBType.DBStringN) _
                        & ",LikeToOthers=" & SQLQuotes(LikeTo_KnowBecomeCButTxt.Text, DBType.DBStringN)

                ' Also a single choice: the first checked option in order wins, and none gives "".
                Dim IamC As String = ""
                If IamC_New.Checked Then
                    IamC = IamC_New.Text
                ElseIf IamC_Occasional.Checked Then
                    IamC = IamC_Occasional.Text
                ElseIf IamC_Renew.Checked Then
                    IamC = IamC_Renew.Text
                ElseIf IamC_LookingForChurch.Checked Then
                    IamC = IamC_LookingForChurch.Text
                ElseIf IamC_AttAnotherChurch.Checked Then
                    IamC = IamC_AttAnotherChurch.Text
                End If
                sSQL &= ",IamChristian=" & SQLQuotes(IamC, DBType.DBStringN) _
                        & ",IamChristianChurch=" & SQLQuotes(IamC_AttAnotherChurchTxt.Text, DBType.DBStringN)

                sSQL &= ",GodWantsMe=" & SQLQuotes(GodWantsMeTo.Text, DBType.DBStringN) _
                                 & ",PrayFor=" & SQLQuotes(PlsPrayFor.Text, DBType.DBStringN) _
                                 & ",ReasonsForVisit=" & SQLQuotes(ReasonsForVisit.Text, DBType.DBStringN) _
                                 & ",VisitRemarks=" & SQLQuotes(VisitRemarks.Text, DBType.DBStringN)
                ' Wraps the collected SET list into one UPDATE for the impression id found or
                ' created above.
                sSQL = "UPDATE tblCtcEventImpression SET " & sSQL & ",ModifiedBy=" & CurrentUserID & ",ModifiedDate=GETDATE() WHERE ImpressionID=" & ImpID

                If modData.ExecSQLNonQuery(sSQL, 240, False, "") > 0 Then

                    'Sync tblCtcFieldData Pastoral\Date of First visit with first visit date
                    Dim dFirstDate As Date
                    ' Finds the earliest TargetDate among the contacts of all this role's
                    ' impressions.
                    sSQL = "SELECT MIN(C.TargetDate) AS FirstVisit FROM tblCtcEventImpression I INNER JOIN tblCtcContact C ON I.ContactID=C.ContactID WHERE I.RoleID=" & RoleID
                    ' The fallback date means no visit was found, and the Date of First Visit
                    ' field is then left alone.
                    dFirstDate = modData.NZDate(modData.ExecSQLScalar(sSQL, 240, False, ""), "1 Jan 1950")
                    If dFirstDate > "1 Jan 1950" Then
                        UpsertCtcFieldData(RoleID, "Pastoral/Date of First Visit", Format(dFirstDate, "d MMM yyyy"))
                    End If

                    ' On success, calls refreshParent with the role and closes the popup.
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Impression successfully saved'); refreshParent('" & RoleID & "'); self.close();</script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
                End If
            Else
                ' Without impression data, only the visitor details were saved.
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Visitor information successfully saved (no Event Impression)'); refreshParent('" & RoleID & "'); self.close();</script>")
            End If

        Else

            ' Person-only mode shows a message but leaves the page open.
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Non Member Successfully Saved'); </script>")
        End If


    End Sub

    Private Sub PostalCode_TextChanged(sender As Object, e As System.EventArgs) Handles PostalCode.TextChanged
        ' A fixed default country is used when none is selected.
        If Country.SelectedValue = Nothing Then Country.SelectedValue = "Singapore"
        ' Fills the address lines from the country and postal code. Focus then moves to the second
        ' address line.
        Impression.GetAddressFromCountryPostalCode(Country.SelectedValue, PostalCode.Text, AddrP1.Text, AddrP2.Text, AddrP3.Text, AddrP4.Text, "")

        AddrP2.Focus()
    End Sub

    ''' <summary>
    ''' Finds up to 100 people who may be the person being entered; CheckAndSaveData passes the
    ''' Email1 and Email2 boxes as Email and Email1. Rules are ORed together: exact first name, any
    ''' two partial name fields together, either email in either email column, or the mobile number
    ''' with spaces ignored. Only rows with no Organisation that the current login may access are
    ''' returned. With no inputs, an empty table is returned without a query.
    ''' </summary>
    Friend Function GetDuplicatesDT_ZALVETRO(ByVal FirstName As String, Optional ByVal MiddleName As String = Nothing,
                                     Optional ByVal LastName As String = Nothing, Optional ByVal Mobile As String = Nothing,
                                     Optional ByVal Email As String = Nothing,
                                     Optional ByVal Email1 As String = Nothing) As DataTable
        'Looking for Duplicated Displayname or email addresses

        Dim sSQL, sDup, sDupEmail, sDupEmail1, sDupMobile, sAllDupWhere As String
        ' An empty table is the result when no criteria apply.
        sDup = "" : sDupEmail = "" : sDupEmail1 = "" : sDupMobile = ""
        GetDuplicatesDT_ZALVETRO = New DataTable
        If Len(FirstName) > 0 Then
            sDup = "(FirstName=" & SQLQuotes(FirstName, DBType.DBStringN) & ")"
        End If

        ' Each name pair requires both parts to match partially; for example, first "Jo" and last
        ' "Li" match "John Lim".
        If Len(FirstName) > 0 And Len(MiddleName) > 0 Then
            sDup &= IIf(Len(sDup) > 0, " OR ", "") & "(FirstName LIKE " & SQLQuotes("%" & FirstName & "%", DBType.DBStringN) _
                  & " AND MiddleName LIKE " & SQLQuotes("%" & MiddleName & "%", DBType.DBStringN) _
                  & ")"

        End If
        If Len(FirstName) > 0 And Len(LastName) > 0 Then
            sDup &= IIf(Len(sDup) > 0, " OR ", "") & "(FirstName LIKE " & SQLQuotes("%" & FirstName & "%", DBType.DBStringN) _
                  & " AND LastName LIKE " & SQLQuotes("%" & LastName & "%", DBType.DBStringN) _
                  & ")"
        End If
        If Len(MiddleName) > 0 And Len(LastName) > 0 Then
            sDup &= IIf(Len(sDup) > 0, " OR ", "") & "(MiddleName LIKE " & SQLQuotes("%" & MiddleName & "%", DBType.DBStringN) _
                  & " AND LastName LIKE " & SQLQuotes("%" & LastName & "%", DBType.DBStringN) _
                  & ")"
        End If

        ' The name rules are grouped so they combine with the email and mobile rules as a single
        ' OR term.
        If Len(sDup) > 0 Then sDup = "(" & sDup & ")"
        If Len(Email) > 0 Then
            sDupEmail = "(Email1 LIKE " & SQLQuotes("%" & Email & "%", DBType.DBStringN) _
                      & " OR Email2 LIKE " & SQLQuotes("%" & Email & "%", DBType.DBStringN) _
                      & ")"
        End If
        If Len(Email1) > 0 Then
            sDupEmail1 = "(Email1 LIKE " & SQLQuotes("%" & Email1 & "%", DBType.DBStringN) _
                      & " OR Email2 LIKE " & SQLQuotes("%" & Email1 & "%", DBType.DBStringN) _
                      & ")"
        End If

        If Len(Mobile) > 0 Then
            ' Spaces are removed on both sides; for example, "12 34" is searched as "%1234%".
            sDupMobile = "(REPLACE(Mobile,' ','') LIKE " & SQLQuotes("%" & Replace(Mobile, " ", "") & "%", DBType.DBStringN) _
                      & ")"
        End If


        sAllDupWhere = sDup
        If Len(sDupEmail) > 0 Then sAllDupWhere &= IIf(Len(sAllDupWhere) > 0, " OR ", "") & sDupEmail
        If Len(sDupEmail1) > 0 Then sAllDupWhere &= IIf(Len(sAllDupWhere) > 0, " OR ", "") & sDupEmail1
        If Len(sDupMobile) > 0 Then sAllDupWhere &= IIf(Len(sAllDupWhere) > 0, " OR ", "") & sDupMobile
        If Len(sAllDupWhere) > 0 Then
            sSQL = "SELECT TOP 100 RoleID,FirstName,MiddleName,LastName,Mobile,Email1,Email2 FROM vwCtcPRoles WHERE LEN(ISNULL(Organisation,''))=0 AND (" & sAllDupWhere & ") AND [dbo].[fnCtc_CanAccessPersonID] (" & IGWebAppSecure.Main.GetCurrentLoginID & ",PersonID,2)=1"
            ' Logs the final query at debug level.
            modSupport.ModuleLog("zzzDupCheck:" & sSQL, modLogging.SeverityLvl.DebugInfo, False, False)
            modData.ExecSQLDR(sSQL, GetDuplicatesDT_ZALVETRO, 240, False, "")

        End If


    End Function

End Class
