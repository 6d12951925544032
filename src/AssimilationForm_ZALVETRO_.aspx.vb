Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

''' <summary>
''' Page for editing one assimilation record and the contact role it belongs to. It can check for
''' duplicate people, save, and delete. AsmID and RoleID are copied into ViewState so they survive
''' postbacks, and every handler below reads them from these fields.
''' </summary>
Public Class AssimilationForm_ZALVETRO_
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Id of the tblAsmAssimilation row. A value of zero or less means Save inserts a new row.
    ''' </summary>
    Private AsmID As Integer
    ''' <summary>
    ''' Contact role being edited. A value of -1 or 0 means there is no role yet, so Save creates a
    ''' new person and role and skips nothing but the lookup.
    ''' </summary>
    Private RoleID As Integer
    ''' <summary>
    ''' Person/role row used by LoadDetails. After LoadDetails it always holds at least one row,
    ''' which may be blank.
    ''' </summary>
    Public TblPRoles As DataTable
    ''' <summary>
    ''' Assimilation row used by LoadDetails. Like TblPRoles, it always has at least one row after
    ''' LoadDetails.
    ''' </summary>
    Public TblAsm As DataTable

    ''' <summary>
    ''' Page fields are lost between requests, so both ids are rebuilt on every load. ViewState wins
    ''' over the query string, so an AsmID assigned by an insert is kept on later saves.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here

        AsmID = IIf(NZInt(ViewState("AsmID"), 0) > 0, NZInt(ViewState("AsmID"), 0), NZInt(Request.QueryString("AsmID"), 0))
        ' -1 marks the role as not yet known.
        RoleID = IIf(NZInt(ViewState("RoleID"), 0) > 0, NZInt(ViewState("RoleID"), 0), -1)


        ' An existing record opened without a known role takes its role from the assimilation row.
        ' If no row matches, RoleID stays 0 and the form behaves as a new person.
        If RoleID <= 0 And AsmID > 0 Then
            RoleID = NZInt(ExecSQLScalar("SELECT RoleID FROM tblAsmAssimilation WHERE AssimilationID=" & AsmID, 240, False, ""), 0)
            If RoleID > 0 Then ViewState("RoleID") = RoleID
        End If

        ' Cleared on each request so an old message does not carry over into this response.
        lblError.Text = ""

        ' Only the first request writes the ids and binds the form. On postbacks the controls keep
        ' the values the user posted, and binding again would overwrite them.
        If Not Page.IsPostBack Then
            ViewState("AsmID") = AsmID
            ViewState("RoleID") = RoleID

            InitLookupValues()
            LoadDetails()
        End If

    End Sub

    ''' <summary>
    ''' Runs before LoadDetails so the list controls already hold items when values are selected in
    ''' them.
    ''' </summary>
    Private Sub InitLookupValues()
        PG_PopulateListItems(Controls)
    End Sub

    ''' <summary>
    ''' Save runs the duplicate check for a new role first and then saves.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        CheckAndSaveData(False, False)
    End Sub

    ''' <summary>
    ''' Check only: no data is written, and the user sees the duplicate grid or a "No duplicates
    ''' found." message.
    ''' </summary>
    Protected Sub btnChkDuplicates_Click(sender As Object, e As EventArgs) Handles btnChkDuplicates.Click
        CheckAndSaveData(True, False)
    End Sub

    ''' <summary>
    ''' Save Anyway skips the duplicate check even when the role is new.
    ''' </summary>
    Protected Sub btnSaveAnyway_Click(sender As Object, e As EventArgs) Handles btnSaveAnyway.Click
        CheckAndSaveData(False, True)
    End Sub

    ''' <summary>
    ''' The grid's data source is not kept between requests, so paging rebinds from the table cached
    ''' in ViewState.
    ''' </summary>
    Protected Sub dgDuplicates_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_PageSizeChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Pre_LoadDuplicates()
    End Sub

    ''' <summary>
    ''' Picking a row from the duplicate grid switches the form to that existing role while AsmID
    ''' stays the same. Because RoleID is now positive, the next Save skips the duplicate check and
    ''' updates that role.
    ''' </summary>
    Protected Sub dgDuplicates_UpdateCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        hdDuplicates.Value = "0"
        RoleID = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex), Hashtable)("RoleID")
        ViewState("RoleID") = RoleID
        LoadDetails()
    End Sub

    ''' <summary>
    ''' Returns at the first failing rule, so only one message is shown. The caller passes
    ''' lblError.Text ByRef, so VB copies the message back into the label; on success the label is
    ''' left untouched.
    ''' </summary>
    Private Function FormValidate(ByRef ErrorMsg As String) As Boolean

        ' Fails only when all four name boxes are empty. Any single name is enough.
        If Len(LastName.Text) <= 0 And Len(FirstName.Text) <= 0 And Len(MiddleName.Text) <= 0 And Len(OtherName.Text) <= 0 Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            Return False
        End If

        If dtTo.IsEmpty Then
            ErrorMsg = "Please enter the Event Date<br />"
            Return False
        End If
        ' Checks only that something is selected. An "Others" choice with no text is caught later
        ' in CheckAndSaveData.
        If Len(EntryPoint.SelectedValue) <= 0 Then
            ErrorMsg = "Please select the Entry Point<br />"
            Return False
        End If
        If Len(Category.SelectedValue) <= 0 Then
            ErrorMsg = "Please select a Category <br />"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Does nothing until a duplicate check has cached a result table.
    ''' </summary>
    Private Sub Pre_LoadDuplicates()

        If Not ViewState("Dt_Data") Is Nothing Then
            dgDuplicates.DataSource = CType(ViewState("Dt_Data"), DataTable)
            dgDuplicates.DataBind()
        End If

    End Sub


    ''' <summary>
    ''' Loads the current RoleID and AsmID into the form. It binds the page from the two tables,
    ''' then sets by hand the pickers, the entry point, age, role field data, marital status and the
    ''' inviter relationship.
    ''' </summary>
    Private Sub LoadDetails()

        ' The Age and EstBirthdayYY columns of this table are read further down to fill EstAge.
        TblPRoles = PG_GetSelectDataTable(Controls, "pRoles", "vwCtcPRoles", "RoleID=" & RoleID, "EstBirthdayYY,Age")
        ' When no role matches (for example RoleID -1), a blank row with a default country is
        ' added. This gives the binding and the Rows(0) reads below a row to work on.
        If TblPRoles.Rows.Count = 0 Then
            Dim r As DataRow = TblPRoles.NewRow
            r("Country") = "Singapore"
            TblPRoles.Rows.Add(r)
        End If
        TblAsm = PG_GetSelectDataTable(Controls, "Asm", "tblAsmAssimilation", "AssimilationID=" & AsmID, "InvitedByRoleID,CounsellorRoleID,FollowupRoleID,AssignedGroupID")
        ' A blank row is added for the same reason for a new assimilation.
        If TblAsm.Rows.Count = 0 Then
            Dim r As DataRow = TblAsm.NewRow
            TblAsm.Rows.Add(r)
        End If

        ' Both tables are filled before this binding call, and the pickers and lists below are set
        ' after it.
        Page.DataBind()
        PG_TryAssignListItems(Controls)

        ' On a blank row these columns are empty, so each picker gets 0.
        InvitedByRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("InvitedByRoleID"), 0)
        FollowupRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("FollowupRoleID"), 0)
        CounsellorRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("CounsellorRoleID"), 0)
        AssignedGroupID.GroupID = NZInt(TblAsm.Rows(0).Item("AssignedGroupID"), 0)

        ' A stored entry point either matches a list value or is free text that was entered under
        ' Others. For example, a stored "Roadshow" that is not in the list selects Others and puts
        ' "Roadshow" into OthEntryPoint. This reverses the choice made when saving.
        Dim EntryPointVal As String = NZStr(TblAsm.Rows(0).Item("EntryPoint"), "")
        EntryPoint.ClearSelection()
        Dim li As ListItem = EntryPoint.Items.FindByValue(EntryPointVal)
        If Not li Is Nothing Then
            li.Selected = True
        Else
            OthEntryPoint.Text = EntryPointVal
            li = EntryPoint.Items.FindByValue("Others")
            If Not li Is Nothing Then li.Selected = True
        End If

        Dim CurrMs As String = ""
        Dim CurrAge As Integer
        Dim CurrBirthYr As Integer
        EstAge.Text = ""
        ' A stored Age is preferred. Otherwise the age comes from the estimated birth year: a
        ' birth year 40 years before the current year gives 40. Results outside 1..149 leave the
        ' box blank.
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) Then
            CurrBirthYr = NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"), 0)
            If CurrBirthYr > 0 Then CurrAge = Now.Year - CurrBirthYr
            If CurrAge > 0 And CurrAge < 150 Then EstAge.Text = CurrAge
        Else
            EstAge.Text = NZInt(TblPRoles.Rows(0).Item("Age"), 0)
        End If

        ' Reset first so values from a previously loaded role, such as one picked from the
        ' duplicate grid, do not remain.
        MS_OthersTxt.Text = ""
        NoOfChildren.Text = ""
        ' Church and Occupation are name/value rows in tblCtcRoleData keyed by RoleID. These are
        ' the same field names that Save writes through UpsertCtcFieldData.
        Church.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Attending_Church' AND RoleID=" & RoleID, 240, False, ""), "")
        Occupation.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Occupation' AND RoleID=" & RoleID, 240, False, ""), "")


        '================================================================
        'tblCtcRoledata

        If RoleID > 0 Then

            ' Marital status is stored as free text. Single, Married and Divorced tick their radio
            ' button whatever their case. Any other non-empty text ticks Others and shows that
            ' text, and an empty value ticks nothing.
            CurrMs = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Marital Status' AND RoleID=" & RoleID, 240, False, ""), "")

            Select Case LCase(CurrMs)
                Case ""
                Case "single"
                    MS_Single.Checked = True
                Case "married"
                    MS_Married.Checked = True
                Case "divorced"
                    MS_Divorced.Checked = True
                Case Else
                    MS_Others.Checked = True
                    MS_OthersTxt.Text = CurrMs
            End Select

            NoOfChildren.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\No of Children' AND RoleID=" & RoleID, 240, False, ""), "")

        Else

            ' With no role, every radio button is cleared, including any left checked from an
            ' earlier load.
            MS_Single.Checked = False
            MS_Married.Checked = False
            MS_Divorced.Checked = False
            MS_Others.Checked = False

        End If

        'Gt relationship of guest with orig invitor
        If InvitedByRoleID.RoleID > 0 Then

            'Master Relationship with existing db:
            Dim strRelFormula As String = "SELECT TOP 1 ISNULL(Rel2.RelKeyAB,'')+'/'+tblCtcRelationships.RelKeyAB AS CmbSelText FROM tblCtcRelationships INNER JOIN tblCtcRelationships AS Rel2 ON tblCtcRelationships.LinkID = Rel2.LinkID AND tblCtcRelationships.RoleID_A <> Rel2.RoleID_A WHERE tblCtcRelationships.RoleID_B =" & RoleID & " AND tblCtcRelationships.RoleID_A = " & InvitedByRoleID.RoleID
            ' The query pairs the guest-to-inviter row with its partner row under the same LinkID
            ' and joins their keys as "partnerKey/thisKey". The result is selected only when it
            ' exactly matches an item's text in RelationshipWGuest.
            Dim CurrSelRelDbVal As String = NZStr(ExecSQLScalar(strRelFormula, 240, False, ""), "")
            If Len(CurrSelRelDbVal) > 0 Then
                li = RelationshipWGuest.Items.FindByText(CurrSelRelDbVal)
                If Not li Is Nothing Then
                    li.Selected = True
                End If
            End If

        End If


        MakeUIConsistent()

    End Sub

    Private Sub MakeUIConsistent()
    End Sub

    ''' <summary>
    ''' Runs the steps in a fixed order: validation, duplicate check, login, entry point,
    ''' person/role, field data, relationship, group, assimilation row, follow-up contact, then log
    ''' entries. Each failure shows an alert and exits, and the writes made before it stay in the
    ''' database.
    ''' </summary>
    Private Sub CheckAndSaveData(DoDupCheckOnly As Boolean, ForceSaveDuplicate As Boolean)
        Page.Validate()
        Dim PageValid As Boolean = Page.IsValid
        ' FormValidate writes its message straight into lblError.Text.
        Dim FormValid As Boolean = FormValidate(lblError.Text)
        ' Both checks run before this test, so the page validators and the form message are shown
        ' together.
        If Not (PageValid And FormValid) Then Exit Sub

        Dim SQL As String
        Dim bNewAsm As Boolean
        Dim RC As Integer, PersonID As Integer
        Dim DisplayName As String, AddInfo As String
        Dim LoginID As Integer
        Dim NewFollowupContactID As Integer


        '====================================================================================

        'Check for Duplicates:

        bNewAsm = False
        ' The hidden flag tells the page whether the duplicate grid is showing, and it is reset on
        ' every attempt.
        hdDuplicates.Value = "0"   'Reset in case thats evaluated
        ' The check runs only for a new role when Save Anyway was not used. An existing role never
        ' runs it.
        If Not (RoleID > 0 Or ForceSaveDuplicate) Then
            'New Role and not a Save Anyway Event:
            Dim dt_Dup As DataTable
            dt_Dup = Impression.GetDuplicatesDT(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text, Nothing)

            ' When matches are found, the grid is shown and the table is cached for paging. The
            ' method then stops so the user can pick a match or choose Save Anyway.
            If dt_Dup.Rows.Count > 0 Then
                hdDuplicates.Value = "1"
                bNewAsm = True
                dgDuplicates.DataSource = dt_Dup
                dgDuplicates.DataBind()
                ViewState("Dt_Data") = dt_Dup
                Exit Sub

            End If

            If DoDupCheckOnly Then lblError.Text = "No duplicates found."

        End If

        ' Check-only requests end here whether or not duplicates were found.
        If DoDupCheckOnly Then Exit Sub


        '====================================================================================


        lblError.Text = ""
        ' A positive login id is required both for the audit columns and for the delete
        ' procedures.
        LoginID = IGWebAppSecure.Main.GetCurrentLoginID()
        If LoginID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up - you have to be logged in to save Assimilation.');</script>")
            Exit Sub
        End If


        Dim EntryPointVal As String = ""
        ' The value is compared in lower case, so an "Others"/"others" choice takes the free-text
        ' box instead.
        If LCase(EntryPoint.SelectedValue) = "others" Then
            EntryPointVal = OthEntryPoint.Text
        Else
            EntryPointVal = EntryPoint.SelectedValue
        End If
        ' This catches "Others" with an empty text box, which FormValidate lets through.
        If Len(EntryPointVal) <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up - Entry Point required.');</script>")
            Exit Sub
        End If

        ' Name order is last, first, middle. Last "Tan" with first "Mei" gives "Tan Mei". With
        ' only a first name, Trim removes the leading space, and Replace collapses one pass of
        ' double spaces.
        DisplayName = Replace(Trim(LastName.Text & IIf(Len(FirstName.Text) > 0, " " & FirstName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "")), "  ", " ")


        '================================================================================
        'Do Save
        '================================================================================

        If RoleID <= 0 Then
            'Create new person/role
            RoleID = NZInt(iContact.iContact.CreatePersonRoleContact3(rblTitle.SelectedValue, FirstName.Text, MiddleName.Text, LastName.Text, , DisplayName, , , , , , , "Default", , , , , , , , , , , , , , , , , , , lblError.Text, iContact.iContact.PersonRoleContactReturn.RoleID), 0)
            ViewState("RoleID") = RoleID
        End If

        ' The person id is looked up from the role, and both ids must be positive before any
        ' update runs.
        PersonID = NZInt(ExecSQLScalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & RoleID, 240, False, ""), 0)
        If Not (PersonID > 0 And RoleID > 0) Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up - please try again and check with support if this happens again.');</script>")
            Exit Sub
        End If


        'tblCtcPersons:

        AddInfo = String.Empty
        ' Age is stored as an estimated birth year, the current year minus the age. A blank or
        ' out-of-range age stores NULL.
        If NZInt(EstAge.Text, 0) > 0 And NZInt(EstAge.Text, 0) < 150 Then
            Dim CurrBirthYr As Integer = Now.Year - NZInt(EstAge.Text, 0)
            AddInfo = ",EstBirthdayYY=" & CurrBirthYr
        Else
            AddInfo = ",EstBirthdayYY=NULL"
        End If

        ' An empty SQL string skips this update. A non-empty one that touches no rows aborts the
        ' save.
        SQL = PG_GetUpdateSQL(Controls, "Person", "tblCtcPersons", "PersonID=" & PersonID, "", "DisplayName=" & SQLQuotes(DisplayName, modData.DBType.DBStringN) & AddInfo & ",ModifiedDate=GETDATE(), ModifiedBy=" & LoginID)
        If Len(SQL) > 0 Then
            RC = ExecSQLNonQuery(SQL, 240, False, "")
            If RC <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Person) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        'tblCtcRoles:

        SQL = PG_GetUpdateSQL(Controls, "Role", "tblCtcRoles", "RoleID=" & RoleID, "", "ModifiedDate=GETDATE(), ModifiedBy=" & LoginID)
        If Len(SQL) > 0 Then
            RC = ExecSQLNonQuery(SQL, 240, False, "")
            If RC <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Role) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        '================

        Impression.UpsertCtcFieldData(RoleID, "Attending_Church", Church.Text)

        Impression.UpsertCtcFieldData(RoleID, "Occupation", Occupation.Text)

        ' The first checked button wins. If none is checked, an empty value is stored.
        Dim MaritalStatusVal As String = ""

        If MS_Single.Checked Then
            MaritalStatusVal = "Single"
        ElseIf MS_Married.Checked Then
            MaritalStatusVal = "Married"
        ElseIf MS_Divorced.Checked Then
            MaritalStatusVal = "Divorced"
        ElseIf MS_Others.Checked Then
            MaritalStatusVal = MS_OthersTxt.Text
        End If

        Impression.UpsertCtcFieldData(RoleID, "Profile\Marital Status", MaritalStatusVal)

        Impression.UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)

        '================================================================================

        If RoleID > 0 And InvitedByRoleID.RoleID > 0 Then
            ' Any link in either direction between the guest and the inviter is deleted first, so
            ' re-saving replaces the relationship. If no relationship is selected, the link is
            ' only removed.
            SQL = "DELETE FROM tblCtcRelationships WHERE (tblCtcRelationships.RoleID_B=" & RoleID & " AND tblCtcRelationships.RoleID_A=" & InvitedByRoleID.RoleID & ") OR (tblCtcRelationships.RoleID_A=" & RoleID & " AND tblCtcRelationships.RoleID_B=" & InvitedByRoleID.RoleID & ")"
            ExecSQLNonQuery(SQL, 240, False, "")
            AddRelationship(RoleID, InvitedByRoleID.RoleID, RelationshipWGuest.SelectedValue)
        End If


        ' The person is added through the group's "Integration" role only when the IsInGroup2 call
        ' returns False and the group has a non-empty tag name for that role.
        If AssignedGroupID.GroupID > 0 Then
            If Not iContact.iCtcGroups.IsInGroup2(AssignedGroupID.GroupID, False) Then
                'Check if group is tagged to a group role
                Dim grTagName As String = iContact.iCtcGroups.GetGroupRoleTagName(AssignedGroupID.GroupID, "Integration", Nothing)
                If Len(grTagName) > 0 Then
                    iContact.iCtcGroups.AddPersonToGroupRole(RoleID, AssignedGroupID.GroupID, "Integration", Nothing)
                End If
            End If


        End If


        ' Recomputed here because any earlier value no longer matters. AsmID of zero or less means
        ' insert.
        bNewAsm = AsmID <= 0

        If bNewAsm Then

            ' A new row starts with Status 'Open'. Because SCOPE_IDENTITY is in the same batch, it
            ' returns the id of the row just inserted.
            SQL = PG_GetInsertSQL(Controls, "Asm", "tblAsmAssimilation", "Status,RoleID,PersonID,EntryPoint,InvitedbyRoleID,CounsellorRoleID,FollowupRoleID,AssignedGroupID,CreatedDate,ModifiedDate,CreatedBy,ModifiedBy", "'Open'," & RoleID & "," & PersonID & "," & SQLQuotes(EntryPointVal, modData.DBType.DBStringN) & "," & InvitedByRoleID.RoleID & "," & CounsellorRoleID.RoleID & "," & FollowupRoleID.RoleID & "," & AssignedGroupID.GroupID & ",GETDATE(),GETDATE()," & LoginID & "," & LoginID)
            SQL &= "; SELECT SCOPE_IDENTITY();"
            AsmID = NZInt(ExecSQLScalar(SQL, 240, False, ""), 0)
            If AsmID <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Asm) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
            ' Stored so that a later Save on this page updates the row instead of inserting a
            ' second one.
            ViewState("AsmID") = AsmID

        Else
            SQL = PG_GetUpdateSQL(Controls, "Asm", "tblAsmAssimilation", "AssimilationID=" & AsmID, "", "EntryPoint=" & SQLQuotes(EntryPointVal, modData.DBType.DBStringN) & ",InvitedbyRoleID=" & InvitedByRoleID.RoleID & ",CounsellorRoleID=" & CounsellorRoleID.RoleID & ",FollowupRoleID=" & FollowupRoleID.RoleID & ",AssignedGroupID=" & AssignedGroupID.GroupID & ",ModifiedDate=GETDATE(), ModifiedBy=" & LoginID)
            RC = ExecSQLNonQuery(SQL, 240, False, "")
            If RC <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Asm) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        '================================================================================

        NewFollowupContactID = EnsureFollowupContactID()

        If NewFollowupContactID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up information - please check with support if this happens again.');</script>")
            Exit Sub
        End If

        ' A new record gets two log entries, "Assimilation created" and then the status change to
        ' Open. The second is written only if the first returns a positive id, and its own result
        ' is not checked.
        If bNewAsm Then
            If iContact.iContact.CreateContactFollowup(iContact.iContact.GetCurrentRoleID(iContact.iContactPickerTextBox.PickerType.Contact),
                                    NewFollowupContactID,
                                    Now,
                                    "Assimilation created", "", "", "") > 0 Then
                iContact.iContact.CreateContactFollowup(iContact.iContact.GetCurrentRoleID(iContact.iContactPickerTextBox.PickerType.Contact),
                                      NewFollowupContactID,
                                      Now,
                                      "Change Status",
                                      "Status changed to Open",
                                      "",
                                      "Open")
            Else
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up followup log - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If

        ElseIf Not iContact.iContact.CreateContactFollowup(iContact.iContact.GetCurrentRoleID(iContact.iContactPickerTextBox.PickerType.Contact),
                                NewFollowupContactID,
                                Now,
                                "Assimilation updated", "", "", "") > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up followup log - please try again and check with support if this happens again.');</script>")
            Exit Sub
        End If

        ' The success alert and window close run only when lblError is still empty at this point.
        If Len(lblError.Text) <= 0 Then  'Not by message similar string, in warning condt as well
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script language='javascript'>alert('Follow-up information successfully saved'); self.close();</script>")
        End If

    End Sub

    ''' <summary>
    ''' RelVal is the selected list value and goes through CInt, so it must be numeric. The
    ''' placeholder text, an empty value and a self-link are all skipped.
    ''' </summary>
    Private Sub AddRelationship(RoleID As Integer, OthRoleID As Integer, RelVal As String)

        If RoleID > 0 AndAlso OthRoleID > 0 AndAlso OthRoleID <> RoleID AndAlso RelVal <> "-Select Relationship-" _
            AndAlso Len(RelVal) > 0 Then
            'Create RoleB-Member relationships
            iContact.iContact.RelationshipAdd(RoleID, OthRoleID, CInt(RelVal), Nothing, Nothing, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Runs as one batch. It reads the stored follow-up contact id, and if that is null or 0, it
    ''' inserts a tblCtcContact row with Misc set to the AsmID and stores the new id on the
    ''' assimilation row. Either way it returns the id, so repeated calls reuse the same contact.
    ''' </summary>
    Private Function EnsureFollowupContactID() As Integer
        'Get the contact ID:
        Dim strSQL As String = "DECLARE @FollowupContactID int; SELECT @FollowupContactID=FollowupContactID FROM tblAsmAssimilation WHERE AssimilationID=" & AsmID & ";" & vbCrLf &
          "IF NOT ISNULL(@FollowupContactID,0)>0 BEGIN INSERT INTO tblCtcContact (TargetDate,Medium,Misc,Category) SELECT GETDATE(),'Followup','" & AsmID & "','Assimilation'; SELECT @FollowupContactID=SCOPE_IDENTITY(); UPDATE tblAsmAssimilation SET FollowupContactID=ISNULL(@FollowupContactID,0) WHERE AssimilationID=" & AsmID & " END;" & vbCrLf &
          "SELECT @FollowupContactID;"
        EnsureFollowupContactID = NZInt(ExecSQLScalar(strSQL, 240, False, ""), 0)
    End Function

    ''' <summary>
    ''' Fills the address lines from the selected country and the postal code, then moves focus to
    ''' the second line.
    ''' </summary>
    Protected Sub PostalCode_TextChanged(sender As Object, e As EventArgs) Handles PostalCode.TextChanged
        Impression.GetAddressFromCountryPostalCode(Country.SelectedValue, PostalCode.Text, AddrP1.Text, AddrP2.Text, AddrP3.Text,
                                                 AddrP4.Text, "")

        AddrP2.Focus()
    End Sub

    ''' <summary>
    ''' Two stored procedures run in order: first the follow-up contact is deleted, then the
    ''' assimilation record. The second runs only when the first reports success, and each RetMsg is
    ''' shown in lblError.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        Dim dt_info As DataTable = Nothing
        Dim sqlSP As String = "DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spAsm_DeleteCtcContactFollowup " & AsmID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;"

        ' A positive result is needed before row 0 of dt_info, which holds the two output values,
        ' is read.
        If ExecSQLDR(sqlSP, dt_info, 240, False, "") > 0 Then

            lblError.Text = NZStr(dt_info.Rows(0).Item("RetMsg"), "")

            If Not NZBool(dt_info.Rows(0).Item("Success"), False) Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
            Else
                'Person Deletion:
                sqlSP = "DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spAsm_DeleteAsmRecord " & AsmID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;"

                If ExecSQLDR(sqlSP, dt_info, 240, False, "") > 0 Then

                    lblError.Text = NZStr(dt_info.Rows(0).Item("RetMsg"), "")

                    If Not NZBool(dt_info.Rows(0).Item("Success"), False) Then
                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                    Else
                        ' A successful delete that returns no message gets a default text.
                        If Len(lblError.Text) = 0 Then
                            lblError.Text = "Record deleted successfully."
                        End If
                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Record deleted successfully');self.close();</script>")
                    End If
                End If
            End If

        End If

    End Sub

End Class
