Imports Telerik.Web.UI

Partial Public Class PreEventVisitorCard
    Inherits System.Web.UI.Page

    Dim ContactID, RoleID As Integer
    Dim CanChangeEvent As Boolean
    Dim EventName As String
    Dim EventDate, EventDateTo As Date
    Public TblPRoles, TblRels As DataTable

#Region " PageLoad, InitVals "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A positive RoleID in ViewState wins over the RID query value. After a save or a pick
        ' from the duplicates grid stores one, later postbacks keep that person even though the
        ' query string still says RID=0.
        RoleID = IIf(NZInt(ViewState("RoleID"), 0) > 0, NZInt(ViewState("RoleID"), 0), NZInt(Request.QueryString("RID"), 0))
        ' CID follows the same rule as RoleID: a positive ViewState value beats the query string,
        ' so an attendance record created during a save stays selected on later postbacks.
        ContactID = IIf(NZInt(ViewState("CID"), 0) > 0, NZInt(ViewState("CID"), 0), NZInt(Request.QueryString("CID"), 0))
        ' The event can only be changed when no EN value is passed; MakeUIConsistent applies this
        ' by enabling or disabling the Subject combo.
        CanChangeEvent = (Len(Request.QueryString("EN")) <= 0)
        EventName = NZStr(Request.QueryString("EN"), "")
        ' Missing or unreadable ED and EDT values default to the current time, so LoadEventDetails
        ' always has a date to put in the pickers.
        EventDate = NZDate(Request.QueryString("ED"), Now())
        EventDateTo = NZDate(Request.QueryString("EDT"), Now())

        lblError.Text = ""
        ' Controls are filled only on the first request; postbacks keep their posted state, and
        ' each handler refreshes just the parts it affects.
        If Page.IsPostBack = False Then
            InitLookupValues()
            LoadPersonDetails()
            LoadEventDetails(True)
        End If
    End Sub

    Private Sub InitLookupValues()
        Dim sCat As String

        ' Lists are populated before the category is assigned, since AssignDDL can only select an
        ' item that already exists.
        Call PG_PopulateListItems(Me.Controls)

        sCat = NZStr(Request.QueryString("Cat"), "")
        If Len(sCat) > 0 Then
            ' When the Cat value matches no item, the first category is selected instead, so
            ' Category.SelectedItem is never empty for the later title and PIE checks.
            If Not AssignDDL(sCat, Category, False, "", 0, True) Then Category.SelectedIndex = 0
        Else
            Category.SelectedIndex = 0
        End If
    End Sub
#End Region

#Region " Events in Page "
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Plain save: for a new person it runs the duplicate search first and stops to show
        ' matches if any are found.
        Call CheckAndSaveData(False, False)
    End Sub

    Protected Sub btnChkDuplicates_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChkDuplicates.Click
        ' Check only: runs validation and the duplicate search, then returns without saving.
        Call CheckAndSaveData(True, False)
    End Sub

    Protected Sub btnSaveAnyway_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAnyway.Click
        ' Save anyway: skips the duplicate search, used after the user has seen the duplicates and
        ' chosen to create a new record.
        Call CheckAndSaveData(False, True)
    End Sub

    Protected Sub dgDuplicates_PageIndexChanged(source As Object, e As GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        ' Paging rebinds from the table cached in ViewState("Dt_Data") instead of running the
        ' duplicate search again.
        Call Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_PageSizeChanged(source As Object, e As GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Call Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_UpdateCommand(source As Object, e As GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        ' Picking a duplicate hides the duplicates panel and adopts that record's RoleID. Storing
        ' it in ViewState makes Page_Load prefer it over the query string on later postbacks.
        hdDuplicates.Value = "0"
        RoleID = CInt(CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)("RoleID"))
        ViewState("RoleID") = RoleID

        Call LoadPersonDetails()
        ' False keeps the event the user has already chosen instead of reapplying the query-string
        ' event.
        Call LoadEventDetails(False)
    End Sub

    Protected Sub BirthdayYY_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BirthdayYY.TextChanged
        ' A typed birth year can hide or show the estimated-age list.
        Call MakeUIConsistent()
    End Sub

    Protected Sub Subject_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles Subject.SelectedIndexChanged
        ' Subject and category together pick the event, so either change refreshes the dates and
        ' then looks again for an existing attendance record.
        Call Attendance.SubjectChanged(NZInt(Category.SelectedValue, 0), _
                Subject, dtFrom, dtTo)
        Call LoadEventDetails(False) 'If they override with another date
    End Sub

    Protected Sub Category_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Category.SelectedIndexChanged
        Call Attendance.SubjectChanged(NZInt(Category.SelectedValue, 0), _
                Subject, dtFrom, dtTo)
        Call LoadEventDetails(False) 'If they override with another date
    End Sub

    Protected Sub dtFrom_SelectedDateChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles dtFrom.SelectedDateChanged
        On Error GoTo ErrHandler
        ' Only the time of day of the current end date is kept from dtFr.
        Dim dtFr As Date = dtTo.SelectedDate

        ' The end date moves to the new start day but keeps its old time; a start on day D with an
        ' end at 18:30 gives an end of D 18:30. Any failure here jumps to ErrHandler, which logs
        ' it and returns.
        dtTo.SelectedDate = CDate(NZDate(dtFrom.SelectedDate, Now()).ToString("d MMM yyyy") & " " & dtFr.ToString("HH:mm"))
        Call LoadEventDetails(False) 'If they override with another date
        Exit Sub
ErrHandler:
        ModuleLog("dtFrom_SelectedDateChanged Err " & Err.Number & ": " & Err.Description, modLogging.SeverityLvl.ErrorNotifyUrgent, False, False)
    End Sub

    Private Sub dgRelationship_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgRelationship.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem
                ' The link opens the contact viewer in a popup on the client side, and "return
                ' false" stops the postback. The window name is built from the command argument
                ' with hyphens removed, so each related person opens in their own window.
                Dim lnk As LinkButton = CType(e.Item.Cells(1).FindControl("lnkRoleID"), LinkButton)
                If lnk IsNot Nothing Then
                    lnk.Attributes.Add("onclick", IGWebAppSecure.Main.JSPopupWindowCall("../iContact/Contacts/ContactViewer.aspx?PID=" & iContact.iContact.GetPersonID(CInt(lnk.CommandArgument), Nothing), "View2" & Replace(lnk.CommandArgument, "-", ""), 850, 600, True, True, True, True) & "; return false")
                End If
        End Select
    End Sub

    Private Sub dgRelationship_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgRelationship.ItemCommand
        Select Case e.CommandName
            Case "Delete"
                ' Non-empty command arguments are added to a pipe-separated list. CheckAndSaveData
                ' splits that list and passes each part to RelationshipRemove, so the removal only
                ' reaches the database on save.
                If Len(e.CommandArgument) > 0 Then ViewState("RelDel") &= "|" & e.CommandArgument

                If TblRels Is Nothing Then TblRels = CType(ViewState("TblRels"), DataTable)
                ' DataSetIndex is the row's position in the bound table. The row is removed from
                ' the ViewState copy, which is then stored again so the removal survives
                ' postbacks.
                TblRels.Rows.RemoveAt(e.Item.DataSetIndex)
                ViewState("TblRels") = TblRels
                dgRelationship.DataSource = TblRels : dgRelationship.DataBind()
                ' The row just removed may have been the inviter's, so the relationship-with-guest
                ' list is matched again.
                Call CheckRelationship(False)
        End Select
    End Sub

    Protected Sub btnAddRelation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddRelation.Click
        Call AddRelationship(actbPerson.RoleID, actbPerson.Text, _
            Relationship.SelectedItem.Text, Relationship.SelectedValue)
    End Sub

    Private Sub AddRelationship(ByVal OthRoleID As Integer, ByVal OthName As String, ByVal RelText As String, ByVal RelVal As String)
        Dim rwNew As DataRow

        ' A person other than the one being edited must be picked, and a real relationship must be
        ' selected; otherwise nothing happens.
        If (OthRoleID > 0 And OthRoleID <> RoleID) And RelVal <> "-Select Relationship-" And Len(RelVal) > 0 Then
            If TblRels Is Nothing Then TblRels = CType(ViewState("TblRels"), DataTable)

            ' One row per other person: if the table already has a row for OthRoleID, the method
            ' returns without changes, even when the relationship differs.
            For Each rwNew In TblRels.Rows
                If NZInt(rwNew.Item("RoleID_A"), 0) = OthRoleID Then Exit Sub
            Next
            rwNew = TblRels.NewRow
            rwNew.Item("RoleID_A") = OthRoleID
            ' An empty LinkID marks a row that is not yet in the database.
            rwNew.Item("LinkID") = ""
            rwNew.Item("DisplayName") = OthName
            ' RelText must contain a slash, and the part after it becomes the displayed key. This
            ' matches the "reverse/forward" shape of CmbSelText built by the load query.
            rwNew.Item("RelKeyAB") = Split(RelText, "/")(1)
            rwNew.Item("RelLookUpID") = RelVal
            rwNew.Item("CmbSelText") = RelText
            ' New rows go to the top. Only these rows carry a RelLookUpID, which is what makes the
            ' save loop create them.
            TblRels.Rows.InsertAt(rwNew, 0)
            dgRelationship.DataSource = TblRels : dgRelationship.DataBind()

            ' The person picker is cleared so the same person is not added twice by accident.
            actbPerson.RoleID = -1

            Call CheckRelationship(False)
        End If
    End Sub

    Public Sub ValidateYear(ByVal sender As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs)
        ' A value fails only when it is longer than 3 characters, not numeric, and not the "Year"
        ' placeholder. "abcd" fails, while "abc", "1985" and "Year" pass.
        Dim sTmp As String = NZStr(args.Value, "")

        If Len(sTmp) > 3 And Not IsNumeric(sTmp) And sTmp <> "Year" Then
            args.IsValid = False
        Else
            args.IsValid = True
        End If
    End Sub
#End Region

#Region " FormValidate, DataLoad and SaveData "
    ''' <summary>
    ''' Only the first failed rule is reported, through ErrorMsg. CheckAndSaveData passes
    ''' lblError.Text, so the message shows on the page directly. The event is checked only when
    ''' ValidateEvent is True.
    ''' </summary>
    Private Function FormValidate(ByVal ValidateEvent As Boolean, ByRef ErrorMsg As String) As Boolean
        If Not (Len(LastName.Text) > 0 Or Len(FirstName.Text) > 0 Or _
                Len(MiddleName.Text) > 0 Or Len(OtherName.Text) > 0) Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            Return False
        End If

        If NZInt(Category.SelectedValue, 0) <= 0 Then
            ErrorMsg = "Please select a Category <br />"
            Return False
        End If

        If ValidateEvent Then
            If Len(Attendance.GetRadComboValueOrText(Subject, "-Select Event-")) <= 0 Then
                ErrorMsg = "Please select an Event <br />"
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub Pre_LoadDuplicates()
        ' The grid is left unchanged when no duplicate search has run in this page's life.
        If ViewState("Dt_Data") IsNot Nothing Then
            dgDuplicates.DataSource = CType(ViewState("Dt_Data"), DataTable)
            dgDuplicates.DataBind()
        End If
    End Sub

    Private Sub LoadPersonDetails()
        Dim sSQL, tmpStr As String
        Dim rowP As DataRow

        Dim nInt, nYY, nYY1, nYY2 As Integer
        Dim cYY1YY2, tmpMS As String
        Dim LI As ListItem

        'Get Header (Group Membership) info
        TblPRoles = PG_GetSelectDataTable(Me.Controls, "pRoles", "vwCtcPRoles", "RoleID=" & RoleID, "Age")
        ' When there is no role row (a new person with RoleID 0), a blank row is added so the
        ' later Rows(0) reads find a row with null columns.
        If TblPRoles.Rows.Count = 0 Then
            rowP = TblPRoles.NewRow : TblPRoles.Rows.Add(rowP)
        End If

        If RoleID > 0 Then
            MyGroups.Text = iContact.iCtcGroups.GetInvolvedGroupAndRoles(RoleID)
            If Len(MyGroups.Text) > 0 Then
                MyGroups.Text = "Group involvement: " & MyGroups.Text
                lblCheckGroup.Text = "<br />*Existing record - please check to see if this Pre-Event should be input under another more specific group"
            Else
                lblCheckGroup.Text = ""
            End If
        Else
            MyGroups.Text = "" : lblCheckGroup.Text = ""
        End If

        'Get relationship data and all contacts in connecting
        sSQL = "SELECT tblCtcRelationships.RoleID_A, tblCtcRelationships.LinkID, vwCtcPRoles.DisplayName, " & _
            "tblCtcRelationships.RelKeyAB, '' AS RelLookUpID, " & _
            "ISNULL(Rel2.RelKeyAB,'')+'/'+tblCtcRelationships.RelKeyAB AS CmbSelText " & _
            "FROM tblCtcRelationships LEFT OUTER JOIN " & _
                  "vwCtcPRoles ON tblCtcRelationships.RoleID_A = vwCtcPRoles.RoleID " & _
            "LEFT OUTER JOIN " & _
                    "(SELECT RelKeyAB,MIN(RelationshipLevel) as RelLevel FROM tblCtcRelationSetUp " & _
                     "GROUP BY RelKeyAB) MyRelationLevel " & _
                "ON tblCtcRelationships.RelKeyAB =  MyRelationLevel.RelKeyAB " & _
            "LEFT OUTER JOIN tblCtcRelationships Rel2 ON tblCtcRelationships.LinkID=Rel2.LinkID " & _
            "AND tblCtcRelationships.RoleID_A<>Rel2.RoleID_A " & _
            "WHERE tblCtcRelationships.RoleID_B =" & RoleID & " " & _
            "ORDER BY MyRelationLevel.RelLevel,MyRelationLevel.RelKeyAB,vwCtcPRoles.DisplayName "
        ' The query returns every relationship in which this person is side B. CmbSelText is
        ' rebuilt as "other side/this side" to match the item text of the relationship lists.
        ' RelLookUpID is '' so that rows already stored are not added again on save.
        ExecSQLDR(sSQL, TblRels, 240, False, "")
        ViewState("TblRels") = TblRels
        ' Page.DataBind binds every data-bound control on the page, not only the relationship
        ' grid.
        dgRelationship.DataSource = TblRels : Page.DataBind()

        'Load Drop Down Lists
        Call PG_TryAssignListItems(Me.Controls)
        ' The placeholder "Year" is accepted by ValidateYear and counts as no year in the age
        ' checks.
        If Len(BirthdayYY.Text) = 0 Then BirthdayYY.Text = "Year"

        'Deal with Age range drop down list: Make it consistent with DB and load value if exists
        EstBirthdayYY.ClearSelection()
        ' An age range is chosen only when the role has no Age and no usable birth year was
        ' entered.
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) And NZInt(BirthdayYY.Text, 0) <= 0 Then
            nInt = NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"), 0)
            ' The stored estimated birth year becomes an age; a year 30 years back gives 30. A
            ' missing year leaves nYY at 0, which like any age outside 1 to 149 becomes -1 and
            ' skips the search.
            If nInt > 0 Then nYY = Now.Year - nInt
            If Not (nYY > 0 And nYY < 150) Then nYY = -1

            If nYY >= 0 Then
                nYY1 = 0 : nYY2 = 0 : cYY1YY2 = ""
                For Each LI In EstBirthdayYY.Items
                    ' Item values look like "lo-hi|rep". With "25-34|30", an age of 28 selects the
                    ' item, and on save the part after the bar (30) is turned back into a birth
                    ' year.
                    cYY1YY2 = Split(LI.Value, "|")(0)
                    nYY1 = NZInt(Split(cYY1YY2, "-")(0), 0)
                    nYY2 = NZInt(Split(cYY1YY2, "-")(1), 0)

                    If nYY >= nYY1 And nYY <= nYY2 Then 'must find LI because some may have no age
                        EstBirthdayYY.SelectedValue = LI.Value : Exit For
                    End If
                Next
            End If
        End If

        'Load Other People fields
        MS_OthersTxt.Text = "" : NoOfChildren.Text = ""
        Iam_OthersTxt.Text = ""
        If RoleID > 0 Then
            ' Known marital states tick their own option; any other non-empty text ticks Others
            ' and fills its text box.
            tmpMS = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\Marital Status' AND RoleID=" & RoleID, 240, False, ""), "")
            Select Case LCase(tmpMS)
                Case "single"
                    MS_Single.Checked = True
                Case "married"
                    MS_Married.Checked = True
                Case "divorced"
                    MS_Divorced.Checked = True
                Case Else
                    If Len(tmpMS) > 0 Then
                        MS_Others.Checked = True
                        MS_OthersTxt.Text = tmpMS
                    End If
            End Select
            NoOfChildren.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\No of Children' AND RoleID=" & RoleID, 240, False, ""), "")

            Dim tmpIam As String = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                        "FieldName='Profile\I am' AND RoleID=" & RoleID, 240, False, ""), "")
            ' Same pattern as marital status, for the occupation options.
            Select Case LCase(tmpIam)
                Case "working"
                    Iam_Working.Checked = True
                Case "nsf"
                    Iam_NSF.Checked = True
                Case "student"
                    Iam_Student.Checked = True
                Case "retired"
                    Iam_Retired.Checked = True
                Case Else
                    If Len(tmpIam) > 0 Then
                        Iam_Others.Checked = True : Iam_OthersTxt.Text = tmpIam
                    End If
            End Select

            Iam_WorkingAt.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\Working At' AND RoleID=" & RoleID, 240, False, ""), "")
            Iam_WorkingAs.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\Working As' AND RoleID=" & RoleID, 240, False, ""), "")

            Iam_CurrentSchool.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\Current School' AND RoleID=" & RoleID, 240, False, ""), "")
            tmpStr = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\Level of Education' AND RoleID=" & RoleID, 240, False, ""), "")
            ' AssignDDL is given the stored education level as text to select in the list.
            AssignDDL(tmpStr, Iam_SchoolLevel, True, "", 0, True)
        Else
            ' With no existing person, every profile option and field is cleared.
            MS_Single.Checked = False : MS_Married.Checked = False
            MS_Divorced.Checked = False : MS_Others.Checked = False
            Iam_Working.Checked = False : Iam_NSF.Checked = False
            Iam_Student.Checked = False : Iam_Retired.Checked = False
            Iam_Others.Checked = False
            Iam_WorkingAt.Text = "" : Iam_WorkingAs.Text = ""
            Iam_CurrentSchool.Text = "" : Iam_SchoolLevel.ClearSelection()
        End If

        'Load Language - this is a checkbox list
        tmpStr = ""
        If RoleID > 0 Then
            tmpStr = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE " & _
                    "FieldName='Profile\Language' AND RoleID=" & RoleID, 240, False, ""), "")
        End If
        For Each LI In Language.Items
            ' An item is ticked when its text appears anywhere in the stored string, ignoring
            ' case. On save the selected values are joined with ";".
            LI.Selected = InStr(tmpStr, LI.Text, CompareMethod.Text) > 0 'case immaterial
        Next

        If Category.Items.Count > 0 Then
            ' The first category for which IsInGroup2 returns true is selected, and the loop stops
            ' there.
            For nInt = 0 To Category.Items.Count - 1
                If iContact.iCtcGroups.IsInGroup2(NZInt(Category.Items(nInt).Value, 0), False) Then
                    Category.Items(nInt).Selected = True : Exit For
                End If
            Next
        End If

        Call MakeUIConsistent()
    End Sub

    Private Sub LoadEventDetails(ByVal TryAssignEventQS As Boolean)
        Dim dtTmp As DataTable = Nothing

        ' True only on the first request, so the query-string event fills the controls once and
        ' later refreshes keep the user's edits.
        If TryAssignEventQS Then 'These are Event details
            Attendance.SetRadComboValueOrText(Subject, EventName)
            dtFrom.SelectedDate = CDate(NZDate(EventDate, Today))
            dtTo.SelectedDate = CDate(NZDate(EventDateTo, Today))
        End If

        ' GetRadComboValueOrText is given "-Select Event-" as the placeholder; an empty result
        ' means no event is chosen, and the fallback title is used.
        lblTitle.Text = Attendance.GetRadComboValueOrText(Subject, "-Select Event-")
        If Len(lblTitle.Text) > 0 Then
            lblTitle.Text = "Non-CG " & Category.SelectedItem.Text & " Pre-Att (" & lblTitle.Text & ", " & Format(dtFrom.SelectedDate, "ddd d MMM yyyy") & ")"
        Else : lblTitle.Text = "Non-CG " & Category.SelectedItem.Text & " Pre-Event Attendance"
        End If

        ' An explicit CID always wins. Otherwise an existing attendance record for the category,
        ' event and start date is looked up, and a value of 0 or less means a new event. The
        ' result goes to ViewState for the next Page_Load.
        ContactID = NZInt(Request.QueryString("CID"), 0)
        If ContactID <= 0 Then
            ContactID = Attendance.CheckAttendanceExist(NZInt(Category.SelectedValue, 0), Attendance.GetRadComboValueOrText(Subject, "-Select Event-"), dtFrom.SelectedDate)
        End If
        ViewState("CID") = ContactID

        lblEventInfo.Text = IIf(ContactID > 0, "(" & ContactID & ")", "(New)")

        If ContactID > 0 Then
            dtTmp = Nothing
            ' When an attendance record exists, its stored subject and dates replace whatever the
            ' controls showed.
            If Attendance.GetAttendanceEventDetails(ContactID, dtTmp) Then
                Attendance.SetRadComboValueOrText(Subject, NZStr(dtTmp.Rows(0).Item("Subject"), ""))
                dtFrom.DbSelectedDate = dtTmp.Rows(0).Item("TargetDate")
                dtTo.DbSelectedDate = dtTmp.Rows(0).Item("EndDate")
            End If
        End If

        dtTmp = Nothing
        ' Only the impression for this contact and this person is loaded. With none, ImpID is set
        ' to -1, which tells the save to insert a new row.
        If ExecSQLDR("SELECT TOP 1 ImpressionID,InvitedbyRoleID,FirstVisit,Openness,BeforeChurch," & _
                  "OverallImpression,WhatILikeAbtMtg,WhatILikeAbtMtgOthers," & _
                  "PeopleImpression,LikeTo,LikeToOthers," & _
                  "IamChristian,IamChristianChurch,GodWantsMe,PrayFor,ReasonsForVisit,VisitRemarks " & _
                  "FROM tblCtcEventImpression WHERE ContactID=" & ContactID & " AND RoleID=" & RoleID, dtTmp, 240, False, "") > 0 Then

            ViewState("ImpID") = NZInt(dtTmp.Rows(0).Item("ImpressionID"), 0)
            InvitedBy.RoleID = NZInt(dtTmp.Rows(0).Item("InvitedbyRoleID"), 0)
            ' The inviter is set first so CheckRelationship can pick the matching relationship
            ' from TblRels.
            Call CheckRelationship(True)

            AssignDDL(NZInt(dtTmp.Rows(0).Item("FirstVisit"), 0), FirstVisit, False, "", 0, True)
            AssignDDL(NZInt(dtTmp.Rows(0).Item("Openness"), 0), Openness, False, "", 0, True)
            AssignDDL(NZStr(dtTmp.Rows(0).Item("BeforeChurch"), ""), BeforeChurch, False, "", 0, True)

            ReasonsForVisit.Text = NZStr(dtTmp.Rows(0).Item("ReasonsForVisit"), "")
            VisitRemarks.Text = NZStr(dtTmp.Rows(0).Item("VisitRemarks"), "")
        Else
            ViewState("ImpID") = -1
            InvitedBy.RoleID = 0 : Call CheckRelationship(True)
            FirstVisit.ClearSelection() : Openness.ClearSelection() : BeforeChurch.ClearSelection()
            ReasonsForVisit.Text = "" : VisitRemarks.Text = ""
        End If

        Call MakeUIConsistent()
    End Sub

    Private Sub MakeUIConsistent()
        Subject.Enabled = CanChangeEvent

        ' The estimated-age list is shown unless BirthdayYY holds a year between 1901 and 9998.
        ' "Year" or "85" keeps it visible, while "1985" hides it.
        EstBirthdayYY.Visible = (Not (NZInt(BirthdayYY.Text, 0) > 1900 And NZInt(BirthdayYY.Text, 0) < 9999))
        EstAgeLbl.Visible = EstBirthdayYY.Visible
        ' These PIE markers match the extra mandatory checks made in CheckAndSaveData.
        If Category.SelectedItem.Text = "PIE" Then
            lblOpennessMnd.Visible = True
            lblBeforeChurchMnd.Visible = True
            lblPIERemarks.Visible = True
        Else
            lblOpennessMnd.Visible = False
            lblBeforeChurchMnd.Visible = False
            lblPIERemarks.Visible = False
        End If

        ' The date line appears only when an event and a start date are both set, and it is tagged
        ' Today, Upcoming or Past by comparing calendar days only.
        If Len(Attendance.GetRadComboValueOrText(Subject, "-Select Event-")) > 0 And dtFrom.IsEmpty = False Then
            lblEventDateChkMsg.Visible = True : lblEventDateView.Visible = True
            lblEventDateView.Text = Format(dtFrom.SelectedDate, "dddd d MMM yyyy")
            If Now.Date = dtFrom.SelectedDate.Value.Date Then
                lblEventDateView.Text &= " (Today)"
            ElseIf Now.Date < dtFrom.SelectedDate.Value.Date Then
                lblEventDateView.Text &= " (Upcoming event)"
            ElseIf Now.Date > dtFrom.SelectedDate.Value.Date Then
                lblEventDateView.Text &= " (Past event)"
            End If
        Else : lblEventDateChkMsg.Visible = False : lblEventDateView.Visible = False
        End If
    End Sub

    Private Sub CheckRelationship(ByVal ResetToBlank As Boolean)
        Dim rwNew As DataRow
        Dim LI As ListItem

        ' True clears the list to "-Select Relationship-" before any matching, for when the
        ' inviter has just been reloaded.
        If ResetToBlank Then
            AssignDDL("-Select Relationship-", RelationshipWGuest, True, "-Select Relationship-", 0, True)
        End If

        If TblRels Is Nothing Then TblRels = CType(ViewState("TblRels"), DataTable)
        If Not (TblRels Is Nothing) Then
            For Each rwNew In TblRels.Rows
                ' The first row for the inviter decides the result. Its CmbSelText is matched
                ' against item text, and when no item matches, the list is left as it is.
                If NZInt(rwNew.Item("RoleID_A"), 0) = InvitedBy.RoleID Then
                    LI = RelationshipWGuest.Items.FindByText(NZStr(rwNew.Item("CmbSelText"), ""))
                    If LI Is Nothing Then
                        Exit For '-Select Relationship- is added but hidden
                    Else
                        AssignDDL(LI.Value, RelationshipWGuest, False, "", 0, True)
                        Exit Sub
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub CheckAndSaveData(ByVal DoDupCheckOnly As Boolean, ByVal ForceSaveDuplicate As Boolean)
        Dim dtTmp As DataTable
        Dim nInt, nYY, nYY1 As Integer
        Dim sqld, tmpFirstName, tmpStr, tmpMS As String
        Dim rwThis As DataRow
        Dim LI As ListItem

        ' Both validations always run, so the page validators and FormValidate both report before
        ' the method exits.
        Me.Validate() : Dim bIsPageValid As Boolean = Page.IsValid
        Dim bFormIsOK As Boolean = Me.FormValidate(True, lblError.Text)
        If bIsPageValid = False Or bFormIsOK = False Then Exit Sub

        Dim NoDuplicate As Boolean = False
        hdDuplicates.Value = "0"
        ' The duplicate search runs only for a new person who has not been forced through. Matches
        ' are shown, cached for paging, and stop the save.
        If RoleID <= 0 And ForceSaveDuplicate = False Then
            dtTmp = Impression.GetDuplicatesDT(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text, Nothing)
            If dtTmp.Rows.Count > 0 Then
                hdDuplicates.Value = "1"
                NoDuplicate = True
                dgDuplicates.DataSource = dtTmp : dgDuplicates.DataBind()
                ViewState("Dt_Data") = dtTmp
                Exit Sub
            Else
                If DoDupCheckOnly Then lblError.Text = "No duplicates found."
            End If
        End If
        ' The check-only button ends here, whether or not duplicates were found.
        If DoDupCheckOnly Then Exit Sub

        ' lblError is cleared so that the PIE messages below add up, each on its own line.
        lblError.Text = ""
        If Category.SelectedItem.Text = "PIE" Then
            If Openness.SelectedIndex < 0 Then
                lblError.Text &= IIf(Len(lblError.Text) > 0, "<br />", "") & "For PIE, Openness is a compulsory field, please fill it in."
            End If
            If BeforeChurch.SelectedIndex < 0 Then
                lblError.Text &= IIf(Len(lblError.Text) > 0, "<br />", "") & "For PIE, Before Church is a compulsory field, please fill it in."
            End If
            ' Openness 3 or more needs remarks; Openness 4 with blank remarks fails, while
            ' Openness 2 does not.
            If (NZInt(Openness.SelectedValue, 0) >= 3 And Len(Trim(VisitRemarks.Text)) = 0) Then
                lblError.Text &= IIf(Len(lblError.Text) > 0, "<br />", "") & "For PIE, If Openness is between 3 to 5, please fill in Remarks."
            End If
        End If

        If Len(lblError.Text) > 0 Then Exit Sub

        ' A login id is needed because it is written to the ModifiedBy and CreatedBy columns
        ' below.
        Dim CurrentLoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()
        If CurrentLoginID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - you have to be logged in to save Impression.');</script>", False) : Exit Sub
        End If

        ' With no attendance record yet, the event is saved first; the check below stops if
        ' ContactID is still not positive. ViewState keeps the value so a retry reuses the event.
        If ContactID <= 0 Then
            Attendance.SaveEvent(ContactID, Attendance.GetRadComboValueOrText(Subject, "-Select Event-"),
                    dtFrom.SelectedDate, dtTo.SelectedDate, "", "", NZInt(Category.SelectedValue, 0), 0, 0, 0, 0, lblError.Text)
            ViewState("CID") = ContactID
        End If

        If ContactID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>", False) : Exit Sub
        End If

        ' The display name is Last, First, Middle with double spaces collapsed; Last "L", First
        ' "F" and an empty Middle give "L F".
        tmpFirstName = Replace(Trim(LastName.Text & IIf(Len(FirstName.Text) > 0, " " & FirstName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "")), "  ", " ")

        If RoleID <= 0 Then
            ' A new person, role and contact are created, and the RoleID is returned. Keeping it
            ' in ViewState makes a repeated save update this person instead of creating another.
            RoleID = NZInt(iContact.iContact.CreatePersonRoleContact3(NZStr(rblTitle.SelectedValue, ""), FirstName.Text, MiddleName.Text, LastName.Text, Nothing, tmpFirstName, _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Default", _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                lblError.Text, iContact.iContact.PersonRoleContactReturn.RoleID), 0)
            ViewState("RoleID") = RoleID
        End If

        'Get personID
        Dim PersonID As Integer = NZInt(ExecSQLScalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & RoleID, 240, False, ""), 0)
        If PersonID <= 0 Or RoleID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>", False) : Exit Sub
        End If

        tmpStr = String.Empty
        ' A real birth year wins and clears the estimate. Otherwise the estimate is the current
        ' year minus the part after the bar, so "25-34|30" gives 30 years back. With neither,
        ' tmpStr stays empty and the birth-year columns are left untouched.
        If NZInt(BirthdayYY.Text, 0) > 1900 And NZInt(BirthdayYY.Text, 0) < 9999 Then
            tmpStr = "BirthdayYY=" & NZInt(BirthdayYY.Text, 0) & ",EstBirthdayYY=NULL,"
        ElseIf Len(EstBirthdayYY.SelectedValue) > 0 Then
            nYY1 = NZInt(Split(EstBirthdayYY.SelectedValue, "|")(1), 0)
            nYY = Now.Year - nYY1
            If nYY > 1900 And nYY < 9999 Then
                tmpStr = "BirthdayYY=NULL,EstBirthdayYY=" & nYY & ","
            Else
                tmpStr = "BirthdayYY=NULL,EstBirthdayYY=NULL,"
            End If

        End If

        ' PG_GetUpdateSQL is given the "Person" key, the table and the row filter, plus the extra
        ' assignments built here. An empty result means there is nothing to run.
        sqld = PG_GetUpdateSQL(Me.Controls, "Person", "tblCtcPersons", "PersonID=" & PersonID, "", _
                    tmpStr & "DisplayName=" & SQLQuotes(tmpFirstName, DBType.DBStringN) & ",ModifiedDate=GETDATE(), ModifiedBy=" & IGWebAppSecure.Main.GetCurrentLoginID)
        If Len(sqld) > 0 Then ExecSQLNonQuery(sqld, 240, False, "")

        sqld = PG_GetUpdateSQL(Me.Controls, "Role", "tblCtcRoles", "RoleID=" & RoleID, "", _
                    "ModifiedDate=GETDATE(), ModifiedBy=" & IGWebAppSecure.Main.GetCurrentLoginID)
        If Len(sqld) > 0 Then ExecSQLNonQuery(sqld, 240, False, "")

        tmpMS = ""
        ' Each check overwrites tmpMS, so the last ticked option in this order wins, and none
        ' ticked stores an empty value.
        If MS_Single.Checked Then tmpMS = "Single"
        If MS_Married.Checked Then tmpMS = "Married"
        If MS_Divorced.Checked Then tmpMS = "Divorced"
        If MS_Others.Checked Then tmpMS = MS_OthersTxt.Text
        Impression.UpsertCtcFieldData(RoleID, "Profile\Marital Status", tmpMS)

        Impression.UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)

        'Language
        tmpStr = ""
        For Each LI In Language.Items
            If LI.Selected Then
                tmpStr &= IIf(Len(tmpStr) > 0, ";", "") & LI.Value
            End If
        Next
        Impression.UpsertCtcFieldData(RoleID, "Profile\Language", tmpStr)

        'RELATIONSHIP (removals)
        Dim Relinfo() As String = Split(ViewState("RelDel"), "|") : tmpFirstName = ""
        For nInt = LBound(Relinfo) To UBound(Relinfo)
            If Len(Relinfo(nInt)) > 0 Then iContact.iContact.RelationshipRemove(Relinfo(nInt), Nothing)
        Next
        ' The inviter's relationship goes into the table like a manual addition, and is skipped
        ' when that person already has a row.
        Call AddRelationship(InvitedBy.RoleID, InvitedBy.Text, RelationshipWGuest.SelectedItem.Text, RelationshipWGuest.SelectedValue)

        If TblRels Is Nothing Then TblRels = CType(ViewState("TblRels"), DataTable)
        ' Only rows with a RelLookUpID are written; rows loaded from the database have '' here and
        ' are not added again.
        For Each rwThis In TblRels.Rows
            If Len(NZStr(rwThis("RelLookUpID"), "")) > 0 And RoleID > 0 And NZInt(rwThis.Item("RoleID_A"), 0) > 0 Then
                iContact.iContact.RelationshipAdd(RoleID, NZInt(rwThis.Item("RoleID_A"), 0), NZInt(rwThis.Item("RelLookUpID"), 0), Nothing, Nothing, Nothing)
            End If
        Next

        'Working Adult! ("Working", "NSF", "Student", "Retired", "Others")
        tmpStr = ""
        If Iam_Working.Checked Then
            tmpStr = "Working"
        ElseIf Iam_NSF.Checked Then
            tmpStr = "NSF"
        ElseIf Iam_Student.Checked Then
            tmpStr = "Student"
        ElseIf Iam_Retired.Checked Then
            tmpStr = "Retired"
        ElseIf Iam_Others.Checked Then
            tmpStr = Iam_OthersTxt.Text
        End If
        Impression.UpsertCtcFieldData(RoleID, "Profile\I am", tmpStr)
        Impression.UpsertCtcFieldData(RoleID, "Profile\Working At", Iam_WorkingAt.Text)
        Impression.UpsertCtcFieldData(RoleID, "Profile\Working As", Iam_WorkingAs.Text)
        Impression.UpsertCtcFieldData(RoleID, "Profile\Current School", Iam_CurrentSchool.Text)
        Impression.UpsertCtcFieldData(RoleID, "Profile\Level of Education", Iam_SchoolLevel.SelectedValue)

        Dim ImpressionID As Integer = NZInt(ViewState("ImpID"), 0)
        ' With no impression yet (ImpID -1 or 0), an empty row is inserted and SCOPE_IDENTITY
        ' returns its id. Storing the id means a retry updates that row instead of inserting
        ' another.
        If ImpressionID <= 0 Then
            ImpressionID = NZInt(ExecSQLScalar("INSERT INTO tblCtcEventImpression (RoleID,CreatedBy,ModifiedBy,CreatedDate,ModifiedDate) " & _
                        "SELECT " & RoleID & "," & IGWebAppSecure.Main.GetCurrentLoginID & "," & IGWebAppSecure.Main.GetCurrentLoginID & ",GETDATE(),GETDATE(); " & _
                        "SELECT SCOPE_IDENTITY() AS ImpressionID;", 240, False, ""), 0)
            ViewState("ImpID") = ImpressionID
        End If
        If ImpressionID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Pre-event information BUT Person details have been updated - please try again and check with support if this happens again.');</script>", False) : Exit Sub
        End If

        ' The SET list is built from the form, and the text fields are quoted through SQLQuotes.
        sqld = "ContactID=" & ContactID & _
            ",InvitedbyRoleID=" & InvitedBy.RoleID & _
            ",FirstVisit=" & NZInt(FirstVisit.SelectedValue, 0) & _
            ",Openness=" & NZInt(Openness.SelectedValue, 0) & _
            ",BeforeChurch=" & SQLQuotes(BeforeChurch.SelectedValue, DBType.DBStringN)

        sqld &= ",ReasonsForVisit=" & SQLQuotes(ReasonsForVisit.Text, DBType.DBStringN) & _
            ",VisitRemarks=" & SQLQuotes(VisitRemarks.Text, DBType.DBStringN)

        sqld = "UPDATE tblCtcEventImpression SET " & sqld & _
                    ",ModifiedBy=" & IGWebAppSecure.Main.GetCurrentLoginID & _
                    ",ModifiedDate=GETDATE() WHERE ImpressionID=" & ImpressionID
        ' Success is judged by at least one updated row; zero rows gives the failure alert, even
        ' though the person details were already saved.
        If ExecSQLNonQuery(sqld, 240, False, "") > 0 Then
            Dim myCatRole As Integer
            If NZInt(Category.SelectedValue, 0) > 0 Then
                myCatRole = NZInt(Category.SelectedValue, 0)
                ' A person outside the category's group is added with the new-friend role.
                ' Otherwise their status is set by the first role they hold, checked in the order
                ' integration, guest, KIV, new friend; holding none of these is reported as an
                ' error.
                If Not iContact.iCtcGroups.IsInGroupByPersonID(PersonID, myCatRole, False) Then
                    Call iContact.iCtcGroups.AddPersonToGroupRole(RoleID, myCatRole, Attendance.NewFriendRole, lblError.Text)
                    Attendance.SetAttendeeStatus(ContactID, RoleID, Attendance.NewFriendRole, "P", "0", "0", "0")
                ElseIf iContact.iCtcGroups.IsInGroupAndRole(PersonID, myCatRole, Attendance.IntegrationRole) Then
                    Attendance.SetAttendeeStatus(ContactID, RoleID, Attendance.IntegrationRole, "P", "0", "0", "0")
                ElseIf iContact.iCtcGroups.IsInGroupAndRole(PersonID, myCatRole, Attendance.GuestRole) Then
                    Attendance.SetAttendeeStatus(ContactID, RoleID, Attendance.GuestRole, "P", "0", "0", "0")
                ElseIf iContact.iCtcGroups.IsInGroupAndRole(PersonID, myCatRole, Attendance.KIVRole) Then
                    Attendance.SetAttendeeStatus(ContactID, RoleID, Attendance.KIVRole, "P", "0", "0", "0")
                ElseIf iContact.iCtcGroups.IsInGroupAndRole(PersonID, myCatRole, Attendance.NewFriendRole) Then
                    Attendance.SetAttendeeStatus(ContactID, RoleID, Attendance.NewFriendRole, "P", "0", "0", "0")
                Else
                    lblError.Text = "Error in updating person's pre-attendance data - please check with support!"
                End If
                ' Reports are recalculated whatever the status outcome was.
                Call Attendance.RecalculateReports(ContactID, myCatRole)
            End If

            ' Any text in lblError, including messages written by the calls above, suppresses the
            ' success alert and keeps the window open.
            If Len(lblError.Text) <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Pre-event information successfully saved'); self.close();</script>", False)
            End If

        Else
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Pre-event information BUT Person details have been updated - please try again and check with support if this happens again.');</script>", False) : Exit Sub
        End If
    End Sub

#End Region

End Class
