Imports iControls
Imports iContact
Imports iKnowledgeBase
Imports iContactAE
Imports iContactIG
Imports System.Data
Imports System.Data.SqlClient
Imports IGWebAppSecure.Main
Imports System.Drawing
Imports System.Web.UI.Page
Imports BizCubeMain
Imports WBBiz


Partial Public Class AssimilationForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Zero or less means no assimilation record exists yet; CheckAndSaveData uses this to choose
    ''' between inserting and updating tblAsmAssimilation, and stores any new ID back into
    ''' ViewState.
    ''' </summary>
    Private AsmID As Integer 'tblAsmAssimilation.AssimilationID
    ''' <summary>
    ''' Zero or less means no person role is chosen yet; CheckAndSaveData then runs the duplicate
    ''' check and creates a new person role before saving anything else.
    ''' </summary>
    Private RoleID As Integer 'tblCtcRoles.RoleID
    ''' <summary>
    ''' Filled by LoadDetails just before the page is data-bound, and each is given a blank row when
    ''' the query finds nothing, so code reading Rows(0) always has a row.
    ''' </summary>
    Public TblPRoles, TblAsm As Data.DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' ViewState takes precedence over the query string, so an ID created by a save survives
        ' later postbacks. For example, with AsmID=0 in the URL and 57 stored after an insert,
        ' every later postback uses 57.
        AsmID = IIf(NZInt(ViewState("AsmID"), 0) > 0, NZInt(ViewState("AsmID"), 0), NZInt(Request.QueryString("AsmID"), 0))
        ' RoleID comes only from ViewState, and -1 marks it as not yet known.
        RoleID = IIf(NZInt(ViewState("RoleID"), 0) > 0, NZInt(ViewState("RoleID"), 0), -1)

        ' An existing assimilation record already names its person role, so the role is read from
        ' it. The role is cached only when one is found, which leaves new records at -1.
        If RoleID <= 0 And AsmID > 0 Then
            RoleID = NZInt(ExecSQLScalar("SELECT RoleID FROM tblAsmAssimilation WHERE AssimilationID=" & AsmID), 0)
            If RoleID > 0 Then
                ViewState("RoleID") = RoleID
            End If
        End If

        ' Cleared on every request so only messages from this request's validation or save are
        ' shown.
        lblError.Text = ""

        ' The IDs are stored and the form is filled only on the first request. On postbacks the
        ' controls keep the values the user posted, and reloading them here would overwrite those
        ' edits.
        If Not Me.Page.IsPostBack Then
            ViewState("AsmID") = AsmID
            ViewState("RoleID") = RoleID

            InitLookupValues()
            LoadDetails()
        End If
    End Sub

    Private Sub InitLookupValues()
        ' Runs before LoadDetails, which looks up items by value and text in the list controls and
        ' would find nothing in an empty list.
        PG_PopulateListItems(Me.Controls)
    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Plain Save runs the duplicate check for a new person and saves only when no duplicates
        ' are found.
        CheckAndSaveData(False, False)
    End Sub

    Protected Sub btnChkDuplicates_Click(sender As Object, e As EventArgs) Handles btnChkDuplicates.Click
        ' Runs the duplicate check only and never saves.
        CheckAndSaveData(True, False)
    End Sub

    Protected Sub btnSaveAnyway_Click(sender As Object, e As EventArgs) Handles btnSaveAnyway.Click
        ' Skips the duplicate check and always goes on to save, creating a new person if none was
        ' chosen.
        CheckAndSaveData(False, True)
    End Sub

    Protected Sub dgDuplicates_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        ' Paging rebinds from the duplicates table cached in ViewState rather than running the
        ' duplicate search again.
        Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_PageSizeChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Pre_LoadDuplicates()
    End Sub

    ''' <summary>
    ''' Picking a row in the duplicates grid adopts that existing person. Because RoleID is then
    ''' above zero, the next save skips the duplicate check and updates this person instead of
    ''' creating one. AsmID is left unchanged.
    ''' </summary>
    Protected Sub dgDuplicates_UpdateCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        hdDuplicates.Value = "0" 'hide DIV

        ' Requires RoleID to be one of the grid's data key names.
        RoleID = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex).Item("RoleID"), Integer)
        ViewState("RoleID") = RoleID
        LoadDetails()
    End Sub

    ''' <summary>
    ''' Reports only the first failing rule, in this order: name, event date, entry point, category.
    ''' The message goes back through ErrorMsg, which the caller passes as lblError.Text.
    ''' </summary>
    Private Function FormValidate(ByRef ErrorMsg As String) As Boolean

        ' Any one of the four name fields is enough. For example, a form with only OtherName
        ' filled passes this check.
        If Not (Len(LastName.Text) > 0 Or Len(FirstName.Text) > 0 Or Len(MiddleName.Text) > 0 Or Len(OtherName.Text) > 0) Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            Return False
        ElseIf dtTo.IsEmpty Then
            ErrorMsg = "Please enter the Event Date<br />"
            Return False

        ElseIf Len(EntryPoint.SelectedValue) <= 0 Then
            ErrorMsg = "Please select the Entry Point<br />"
            Return False
        ElseIf Len(Category.SelectedValue) <= 0 Then
            ErrorMsg = "Please select a Category <br />"
            Return False
        End If

        Return True
    End Function
    Private Sub Pre_LoadDuplicates()
        ' The cache is written only when CheckAndSaveData finds duplicates; without it, the grid
        ' is left as it is.
        If Not ViewState("Dt_Data") Is Nothing Then
            Me.dgDuplicates.DataSource = DirectCast(ViewState("Dt_Data"), Data.DataTable)
            Me.dgDuplicates.DataBind()
        End If
    End Sub

    Private Sub LoadDetails()
        ' A missing person role gets a blank row that defaults Country to Singapore, so a new
        ' entry starts with that country bound.
        TblPRoles = PG_GetSelectDataTable(Me.Controls, "pRoles", "vwCtcPRoles", "RoleID=" & RoleID, "EstBirthdayYY,Age")
        If TblPRoles.Rows.Count = 0 Then
            Dim NewRow As Data.DataRow = TblPRoles.NewRow
            NewRow("Country") = "Singapore"
            TblPRoles.Rows.Add(NewRow)
        End If

        TblAsm = PG_GetSelectDataTable(Me.Controls, "Asm", "tblAsmAssimilation", "AssimilationID=" & AsmID, "InvitedByRoleID,CounsellorRoleID,FollowupRoleID,AssignedGroupID")
        If TblAsm.Rows.Count = 0 Then
            Dim NewRow As Data.DataRow = TblAsm.NewRow
            TblAsm.Rows.Add(NewRow)
        End If

        ' The picker controls and list selections below are set after binding, from row 0 of the
        ' same tables.
        Me.Page.DataBind()
        PG_TryAssignListItems(Me.Controls)

        InvitedByRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("InvitedByRoleID"), 0)
        FollowupRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("FollowupRoleID"), 0)
        CounsellorRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("CounsellorRoleID"), 0)
        AssignedGroupID.GroupID = NZInt(TblAsm.Rows(0).Item("AssignedGroupID"), 0)

        ' The entry point is stored as free text. A value that matches a list item selects that
        ' item. Any other value is shown in OthEntryPoint with "Others" selected. An empty value
        ' goes the same way unless the list has an item whose value is empty.
        Dim EntryPointVal As String = NZStr(TblAsm.Rows(0).Item("EntryPoint"), "")
        EntryPoint.ClearSelection()
        Dim LI As ListItem = EntryPoint.Items.FindByValue(EntryPointVal)
        If Not LI Is Nothing Then
            LI.Selected = True
        Else
            OthEntryPoint.Text = EntryPointVal
            LI = EntryPoint.Items.FindByValue("Others")
            If Not LI Is Nothing Then
                LI.Selected = True
            End If
            LI = Nothing
        End If

        ' A stored Age is preferred. Without one, the age is the current year minus EstBirthdayYY;
        ' a birth year 30 years back gives 30. Results outside 1 to 149, including a missing year
        ' (0), leave the box blank. CheckAndSaveData reverses this sum when saving.
        EstAge.Text = ""
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) Then
            Dim BirthYY, CalculatedAge As Integer
            BirthYY = NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"), 0)
            CalculatedAge = IIf(BirthYY > 0, Now.Year - BirthYY, 0)
            If CalculatedAge > 0 And CalculatedAge < 150 Then
                EstAge.Text = CalculatedAge
            End If
        Else
            EstAge.Text = NZInt(TblPRoles.Rows(0).Item("Age"), 0)
        End If

        MS_OthersTxt.Text = ""
        NoOfChildren.Text = ""
        Dim MSVal, RelFrom, RelCmb As String
        ' Marital status is free text in tblCtcRoleData. "Single", "Married" and "Divorced" match
        ' in any letter case and check their radio button. Other non-empty text checks Others and
        ' shows the text. An empty value checks nothing.
        If RoleID > 0 Then
            MSVal = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Marital Status' AND RoleID=" & RoleID), "")
            Select Case LCase(MSVal)
                Case ""
                Case "single"
                    MS_Single.Checked = True
                Case "married"
                    MS_Married.Checked = True
                Case "divorced"
                    MS_Divorced.Checked = True
                Case Else
                    MS_Others.Checked = True
                    MS_OthersTxt.Text = MSVal
            End Select
            ' The child count is shown exactly as stored, or blank when the field is absent.
            NoOfChildren.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\No of Children' AND RoleID=" & RoleID), "")
        Else
            MS_Single.Checked = False
            MS_Married.Checked = False
            MS_Divorced.Checked = False
            MS_Others.Checked = False
        End If

        ' Each relationship row is joined to its paired row with the same LinkID and a different
        ' RoleID_A, giving the text "paired key/this key", for example "X/Y". That text is matched
        ' against item text, not values, in RelationshipWGuest. A null paired key yields "/Y".
        If InvitedByRoleID.RoleID > 0 Then
            RelCmb = "SELECT TOP 1 ISNULL(Rel2.RelKeyAB,'')+'/'+tblCtcRelationships.RelKeyAB AS CmbSelText FROM tblCtcRelationships INNER JOIN tblCtcRelationships AS Rel2 ON tblCtcRelationships.LinkID = Rel2.LinkID AND tblCtcRelationships.RoleID_A <> Rel2.RoleID_A WHERE tblCtcRelationships.RoleID_B =" & RoleID & " AND tblCtcRelationships.RoleID_A = " & InvitedByRoleID.RoleID
            RelFrom = NZStr(ExecSQLScalar(RelCmb), "")
            If Len(RelFrom) > 0 Then
                LI = RelationshipWGuest.Items.FindByText(RelFrom)
                If Not LI Is Nothing Then
                    LI.Selected = True
                    LI = Nothing
                End If
            End If
        End If

        MakeUIConsistent()
    End Sub

    Private Sub MakeUIConsistent()
        'No more action required
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: validate, check duplicates, check login, save person, role, role
    ''' data, relationship, group, assimilation, follow-up contact, and then log entries. Each step
    ''' is committed on its own and a failure exits at once. The steps already done stay saved, and
    ''' a retry reuses the RoleID and AsmID kept in ViewState.
    ''' </summary>
    Private Sub CheckAndSaveData(ByVal DoDupCheckOnly As Boolean, ByVal ForceSaveDuplicate As Boolean)

        Page.Validate()

        ' Or evaluates both sides, so FormValidate runs and writes its message into lblError.Text
        ' even when page validation has already failed.
        If Not (Page.IsValid) Or Not (FormValidate(lblError.Text)) Then
            Return
        End If

        'Check for duplicates
        Dim IsDuplicate, InsertedPersonRole As Boolean
        Dim DisplayName, EntryPointText, SQL As String
        Dim CurrentLoginID, AsmPersonID, FollowupContactID, EstBirthYY As Integer
        Dim Dt_Data As Data.DataTable
        Dim MarStat As String
        IsDuplicate = False
        hdDuplicates.Value = "0" 'hide DIV
        ' The duplicate search runs only for a person not yet chosen and when Save Anyway was not
        ' used. For example, a new person with two matching contacts shows the grid, saves
        ' nothing, and caches the matches for paging.
        If Not (RoleID > 0 Or ForceSaveDuplicate) Then
            Dt_Data = GetDuplicatesDT(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text)
            If Dt_Data.Rows.Count > 0 Then
                hdDuplicates.Value = "1" 'show duplicates DIV
                IsDuplicate = True
                Me.dgDuplicates.DataSource = Dt_Data
                Me.dgDuplicates.DataBind()
                ViewState("Dt_Data") = Dt_Data
                Exit Sub
            ElseIf DoDupCheckOnly Then
                lblError.Text = "No duplicates found."
            End If
        End If
        ' A check-only request stops here in every case. When a person is already chosen, no
        ' search runs and no message is set.
        If DoDupCheckOnly Then
            Exit Sub
        End If

        lblError.Text = ""
        CurrentLoginID = GetCurrentLoginID()
        If CurrentLoginID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up - you have to be logged in to save Assimilation.');</script>")
            Exit Sub
        End If

        'Perform data validation
        EntryPointText = ""
        If LCase(EntryPoint.SelectedValue) = "others" Then
            EntryPointText = OthEntryPoint.Text
        Else
            EntryPointText = EntryPoint.SelectedValue
        End If
        If Len(EntryPointText) <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up - Entry Point required.');</script>")
            Exit Sub
        End If
        ' Built as "Last First Middle" with empty parts skipped. For example, Last "L", First "F"
        ' and an empty Middle give "L F". Replace collapses double spaces in one pass.
        DisplayName = Replace(Trim(LastName.Text & IIf(Len(FirstName.Text) > 0, " " & FirstName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "")), "  ", " ")

        'Save the core records
        If RoleID <= 0 Then
            ' A person role is created only when none is chosen. It is cached in ViewState
            ' straight away so that a later failed step does not lead to a second person being
            ' created on retry. Messages from the creation call land in lblError.Text, which
            ' suppresses the success alert at the end.
            RoleID = NZInt(CreatePersonRoleContact3(rblTitle.SelectedValue, FirstName.Text, MiddleName.Text, LastName.Text, , DisplayName, , , , , , , "Default", , , , , , , , , , , , , , , , , , , lblError.Text, iContact.iContact.PersonRoleContactReturn.RoleID), 0)
            ViewState("RoleID") = RoleID
        End If

        ' Both the person and the role must resolve before anything else is written.
        AsmPersonID = NZInt(ExecSQLScalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & RoleID), 0)
        If AsmPersonID <= 0 Or RoleID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up - please try again and check with support if this happens again.');</script>")
            Exit Sub
        End If

        Dim EstBirthYYSQL As String = String.Empty
        ' Turns the age back into a birth year, for example 30 gives the current year minus 30.
        ' Blank or out-of-range ages write NULL, so clearing the age clears the stored year.
        If NZInt(EstAge.Text, 0) > 0 And NZInt(EstAge.Text, 0) < 150 Then
            EstBirthYY = Now.Year - NZInt(EstAge.Text, 0)
            EstBirthYYSQL = ",EstBirthdayYY=" & EstBirthYY
        Else
            EstBirthYYSQL = ",EstBirthdayYY=NULL"
        End If

        ' An empty statement means nothing to update and is skipped, but an update that affects
        ' zero rows is treated as a failure.
        SQL = PG_GetUpdateSQL(Me.Controls, "Person", "tblCtcPersons", "PersonID=" & AsmPersonID, "", "DisplayName=" & SQLQuotes(DisplayName, DBType.DBStringN) & EstBirthYYSQL & ",ModifiedDate=GETDATE(), ModifiedBy=" & CurrentLoginID)
        If Len(SQL) > 0 Then
            If ExecSQLNonQuery(SQL) <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up (Person) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        SQL = PG_GetUpdateSQL(Me.Controls, "Role", "tblCtcRoles", "RoleID=" & RoleID, "", "ModifiedDate=GETDATE(), ModifiedBy=" & CurrentLoginID)
        If Len(SQL) > 0 Then
            If ExecSQLNonQuery(SQL) <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up (Role) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        'save role data to tblctcroledata
        MarStat = ""
        ' The first checked button wins. When none is checked an empty string is saved, which
        ' LoadDetails reads back as no status.
        If MS_Single.Checked Then
            MarStat = "Single"
        ElseIf MS_Married.Checked Then
            MarStat = "Married"
        ElseIf MS_Divorced.Checked Then
            MarStat = "Divorced"
        ElseIf MS_Others.Checked Then
            MarStat = MS_OthersTxt.Text
        End If
        UpsertCtcFieldData(RoleID, "Profile\Marital Status", MarStat)
        UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)

        'save relationship to db
        If RoleID > 0 And InvitedByRoleID.RoleID > 0 Then
            SQL = "DELETE FROM tblCtcRelationships WHERE (tblCtcRelationships.RoleID_B=" & RoleID & " AND tblCtcRelationships.RoleID_A=" & InvitedByRoleID.RoleID & ") OR (tblCtcRelationships.RoleID_A=" & RoleID & " AND tblCtcRelationships.RoleID_B=" & InvitedByRoleID.RoleID & ")"
            ExecSQLNonQuery(SQL)
            AddRelationship(RoleID, InvitedByRoleID.RoleID, RelationshipWGuest.SelectedValue)
        End If

        If (AssignedGroupID.GroupID > 0) Then
            ' The role joins the group under the "Integration" tag only when IsInGroup2 returns
            ' False and the group has a non-empty tag name for it.
            If Not iCtcGroups.IsInGroup2(AssignedGroupID.GroupID, False) Then
                Dim RoleTagName As String = iCtcGroups.GetGroupRoleTagName(AssignedGroupID.GroupID, "Integration")
                If Len(RoleTagName) > 0 Then
                    iCtcGroups.AddPersonToGroupRole(RoleID, AssignedGroupID.GroupID, "Integration")
                End If
            End If
        End If

        'save data to database's tables
        InsertedPersonRole = (AsmID <= 0)
        ' A new record starts with Status 'Open'. Appending SCOPE_IDENTITY makes the scalar call
        ' return the new AssimilationID, which is cached before it is checked.
        If InsertedPersonRole Then
            SQL = PG_GetInsertSQL(Me.Controls, "Asm", "tblAsmAssimilation", "Status,RoleID,PersonID,EntryPoint,InvitedbyRoleID,CounsellorRoleID,FollowupRoleID,AssignedGroupID,CreatedDate,ModifiedDate,CreatedBy,ModifiedBy", "'Open'," & RoleID & "," & AsmPersonID & "," & SQLQuotes(EntryPointText, DBType.DBStringN) & "," & InvitedByRoleID.RoleID & "," & CounsellorRoleID.RoleID & "," & FollowupRoleID.RoleID & "," & AssignedGroupID.GroupID & ",GETDATE(),GETDATE()," & CurrentLoginID & "," & CurrentLoginID)
            SQL += "; SELECT SCOPE_IDENTITY();"

            AsmID = NZInt(ExecSQLScalar(SQL), 0)
            ViewState("AsmID") = AsmID
            If AsmID <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up (Asm) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        Else
            ' Updates only the fields this form edits. Zero affected rows, for example a record
            ' deleted meanwhile, counts as a failure.
            SQL = PG_GetUpdateSQL(Me.Controls, "Asm", "tblAsmAssimilation", "AssimilationID=" & AsmID, "", "EntryPoint=" & SQLQuotes(EntryPointText, DBType.DBStringN) & ",InvitedbyRoleID=" & InvitedByRoleID.RoleID & ",CounsellorRoleID=" & CounsellorRoleID.RoleID & ",FollowupRoleID=" & FollowupRoleID.RoleID & ",AssignedGroupID=" & AssignedGroupID.GroupID & ",ModifiedDate=GETDATE(), ModifiedBy=" & CurrentLoginID)
            If ExecSQLNonQuery(SQL) <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up (Asm) - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        'Main records saved, do the optional stuff now
        FollowupContactID = EnsureFollowupContactID()
        If FollowupContactID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up information - please check with support if this happens again.');</script>")
            Exit Sub
        End If

        ' A new record gets two log entries, creation and then the status change to Open, and the
        ' second is written only if the first returns an ID above zero. An update gets one entry.
        If InsertedPersonRole Then
            If CreateContactFollowup(GetCurrentRoleId(iContact.iContactPickerTextBox.PickerType.NewContactPicker), FollowupContactID, Now, "Assimilation created", "", "", "") > 0 Then
                CreateContactFollowup(GetCurrentRoleId(iContact.iContactPickerTextBox.PickerType.NewContactPicker), FollowupContactID, Now, "Change Status", "Status changed to Open", "", "Open")
            Else
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up followup log - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If

        Else
            If CreateContactFollowup(GetCurrentRoleId(iContact.iContactPickerTextBox.PickerType.NewContactPicker), FollowupContactID, Now, "Assimilation updated", "", "", "") <= 0 Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Err", "<script language='javascript'>alert('Failed to save Follow-up followup log - please try again and check with support if this happens again.');</script>")
                Exit Sub
            End If
        End If

        ' Any message left in lblError.Text, such as one from person creation, holds back the
        ' success alert and keeps the window open.
        If Len(lblError.Text) <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script language='javascript'>alert('Follow-up information successfully saved'); self.close();</script>")
        End If
    End Sub

    Private Sub AddRelationship(ByVal RoleID As Integer, ByVal OthRoleID As Integer, ByVal RelVal As String)
        ' Skips blanks, links to itself and the list's placeholder text. CInt then expects the
        ' selected value to be numeric.
        If RoleID > 0 AndAlso OthRoleID > 0 AndAlso OthRoleID <> RoleID AndAlso RelVal <> "-Select Relationship-" Then
            If Len(RelVal) > 0 Then
                RelationshipAdd(RoleID, OthRoleID, CInt(RelVal), Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One batch reads the linked follow-up contact. If there is none or it is 0, the batch inserts
    ''' a tblCtcContact row tagged with the AssimilationID and links it back. Repeat calls therefore
    ''' return the same ID, and 0 comes back when nothing could be linked.
    ''' </summary>
    Private Function EnsureFollowupContactID() As Integer
        Dim SQL As String

        SQL = "DECLARE @FollowupContactID int; SELECT @FollowupContactID=FollowupContactID FROM tblAsmAssimilation WHERE AssimilationID=" & AsmID & ";" & vbCrLf &
            "IF NOT ISNULL(@FollowupContactID,0)>0 BEGIN INSERT INTO tblCtcContact (TargetDate,Medium,Misc,Category) SELECT GETDATE(),'Followup','" & AsmID & "','Assimilation'; SELECT @FollowupContactID=SCOPE_IDENTITY(); UPDATE tblAsmAssimilation SET FollowupContactID=ISNULL(@FollowupContactID,0) WHERE AssimilationID=" & AsmID & " END;" & vbCrLf &
            "SELECT @FollowupContactID;"

        Return NZInt(ExecSQLScalar(SQL), 0)
    End Function

    Protected Sub PostalCode_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PostalCode.TextChanged

        ' Looks up the address from the selected country and the entered postal code.
        GetAddressFromCountryPostalCode(Country.SelectedValue, PostalCode.Text, AddrP1.Text, AddrP2.Text, AddrP3.Text, AddrP4.Text, "")

        ' Focus moves to the second address line after the lookup.
        AddrP2.Focus()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As System.EventArgs) Handles btnDelete.Click

        Dim TblDR As Data.DataTable = Nothing

        ' Runs two stored procedures in order, first the follow-up contact and then the
        ' assimilation record. The second runs only when the first reports Success. Each RetMsg is
        ' shown in lblError, and if the batch returns no rows nothing further happens.
        If ExecSQLDR("DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spAsm_DeleteCtcContactFollowup " & AsmID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;", TblDR) > 0 Then
            lblError.Text = NZStr(TblDR.Rows(0).Item("RetMsg"), "")
            If Not NZBool(TblDR.Rows(0).Item("Success"), False) Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                Exit Sub
            End If
            If ExecSQLDR("DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spAsm_DeleteAsmRecord " & AsmID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;", TblDR) > 0 Then
                lblError.Text = NZStr(TblDR.Rows(0).Item("RetMsg"), "")
                If Not NZBool(TblDR.Rows(0).Item("Success"), False) Then
                    Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                    Exit Sub
                End If

                ' A default text is used when the procedure returns no message, then the window
                ' closes after the alert.
                If Len(lblError.Text) = 0 Then
                    lblError.Text = "Record deleted successfully."
                End If

                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "OnClick", "<script type='text/javascript'>alert('Record deleted successfully');self.close();</script>")
            End If
        End If
    End Sub

End Class
