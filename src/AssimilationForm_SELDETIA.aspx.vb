Imports System.Web.UI
Imports iControls
Imports Telerik.Web.Ui
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient.SqlDataAdapter
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.HttpContext
Imports System.Security.Permissions
Imports iContact
Imports IGWebAppSecure

''' <summary>
''' Code-behind for the assimilation (follow-up) form. It loads a person role and its
''' tblAsmAssimilation row into the controls, checks new entries for duplicate contacts, and saves
''' changes to the person, role, relationship, group and assimilation tables. It also writes
''' follow-up log entries and can delete the record.
''' </summary>
Public Class AssimilationForm_SELDETIA
    Inherits System.Web.UI.Page

#Region "Global Vars"
    ''' <summary>
    ''' AsmID of 0 or less means a new assimilation record, and RoleID of 0 or less means no contact
    ''' yet. Both are rebuilt from ViewState on every request, because page fields do not survive
    ''' postbacks.
    ''' </summary>
    Dim AsmID, RoleID As Integer
    Public TblPRoles, TblAsm As DataTable
#End Region

#Region "Event Handlers"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' ViewState wins once it holds a positive id, so a record inserted during a postback keeps
        ' its id. Otherwise the id comes from the query string, and a missing or non-numeric value
        ' gives 0.
        AsmID = IIf(NZInt(ViewState("AsmID"), 0) > 0, NZInt(ViewState("AsmID"), 0), NZInt(Request.QueryString("AsmID"), 0))
        RoleID = IIf(NZInt(ViewState("RoleID"), 0) > 0, NZInt(ViewState("RoleID"), 0), -1)

        If RoleID <= 0 And AsmID > 0 Then
            ' For an existing assimilation with no known role, the role is taken from the stored
            ' record. It is cached in ViewState only when the lookup finds one.
            RoleID = NZInt(ExecSQLScalar("SELECT RoleID FROM tblAsmAssimilation WHERE AssimilationID=" & CStr(AsmID), 240, False, ""), 0)
            If RoleID > 0 Then ViewState("RoleID") = RoleID
        End If

        lblError.Text = ""
        ' Lookups and data binding run only on the first request. On postbacks the controls keep
        ' the user's edits.
        If Not Page.IsPostBack Then
            ViewState("AsmID") = AsmID
            ViewState("RoleID") = RoleID
            InitLookupValues()
            LoadDetails()
        End If
    End Sub

    Private Sub InitLookupValues()
        PG_PopulateListItems(Controls)
    End Sub

    ''' <summary>
    ''' The three buttons share one routine. Save searches for duplicates and then saves, Check
    ''' Duplicates only searches, and Save Anyway skips the search and saves.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        CheckAndSaveData(False, False)
    End Sub

    Protected Sub btnChkDuplicates_Click(sender As Object, e As EventArgs) Handles btnChkDuplicates.Click
        CheckAndSaveData(True, False)
    End Sub
    Protected Sub btnSaveAnyway_Click(sender As Object, e As EventArgs) Handles btnSaveAnyway.Click
        CheckAndSaveData(False, True)
    End Sub

    ''' <summary>
    ''' Paging the duplicates grid rebinds it from the table cached in ViewState, so the duplicate
    ''' search is not repeated.
    ''' </summary>
    Protected Sub dgDuplicates_PageIndexChanged(ByVal source As Object, ByVal e As GridPageChangedEventArgs) Handles dgDuplicates.PageIndexChanged
        Pre_LoadDuplicates()
    End Sub

    Protected Sub dgDuplicates_PageSizeChanged(ByVal source As Object, ByVal e As GridPageSizeChangedEventArgs) Handles dgDuplicates.PageSizeChanged
        Pre_LoadDuplicates()
    End Sub

    ''' <summary>
    ''' Picking a row in the duplicates grid adopts that existing contact's RoleID and reloads the
    ''' form from it. Because RoleID is then positive, the next save skips the duplicate search and
    ''' updates that contact instead of creating one.
    ''' </summary>
    Protected Sub dgDuplicates_UpdateCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles dgDuplicates.UpdateCommand
        hdDuplicates.Value = "0" 'indicate close overlay
        RoleID = CInt(CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex), System.Collections.Hashtable)("RoleID"))
        ViewState("RoleID") = RoleID
        LoadDetails()
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, so the caller only ever gets one message.
    ''' When every check passes, ErrorMsg is left as it was.
    ''' </summary>
    Private Function FormValidate(ByRef ErrorMsg As String) As Boolean
        '1) At least 1 name field is required; 
        If Not (Len(LastName.Text) > 0 Or Len(FirstName.Text) > 0 Or Len(MiddleName.Text) > 0 Or Len(OtherName.Text) > 0) Then
            ErrorMsg = "Please fill in at least 1 name field<br />"
            Return False
        End If

        '2) Event date must be entered; 
        If dtTo.IsEmpty Then
            ErrorMsg = "Please enter the Event Date<br />"
            Return False
        End If

        '3) Entry Point must be selected; 
        If Len(EntryPoint.SelectedValue) <= 0 Then
            ErrorMsg = "Please select the Entry Point<br />"
            Return False
        End If

        '4) Category must be selected; 
        If Len(Category.SelectedValue) <= 0 Then
            ErrorMsg = "Please select a Category <br />"
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' If no duplicate table has been cached, the grid is left untouched.
    ''' </summary>
    Private Sub Pre_LoadDuplicates()
        If Not ViewState("Dt_Data") Is Nothing Then
            dgDuplicates.DataSource = DirectCast(ViewState("Dt_Data"), DataTable)
            dgDuplicates.DataBind()
        End If
    End Sub

    Private Sub LoadDetails()
        ' For a new contact RoleID is -1, so the query returns no rows. A blank row with Country
        ' preset to "Singapore" is then added, so that binding and the Rows(0) reads below always
        ' have a row.
        TblPRoles = PG_GetSelectDataTable(Controls, "pRoles", "vwCtcPRoles", "RoleID=" & CStr(RoleID), "EstBirthdayYY,Age")
        Dim dR As DataRow
        If TblPRoles.Rows.Count = 0 Then
            dR = TblPRoles.NewRow
            dR.Item("Country") = "Singapore"
            TblPRoles.Rows.Add(dR)
        End If

        ' The same fallback applies to the assimilation row when AsmID is 0.
        TblAsm = PG_GetSelectDataTable(Controls, "Asm", "tblAsmAssimilation", "AssimilationID=" & CStr(AsmID), "InvitedByRoleID,CounsellorRoleID,FollowupRoleID,AssignedGroupID")
        If TblAsm.Rows.Count = 0 Then
            dR = TblAsm.NewRow
            TblAsm.Rows.Add(dR)
        End If

        ' Binding runs after both tables hold a row 0. The role pickers and list selections are
        ' set afterwards, so binding does not overwrite them.
        Page.DataBind()
        PG_TryAssignListItems(Controls)

        InvitedByRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("InvitedByRoleID"), 0)
        FollowupRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("FollowupRoleID"), 0)
        CounsellorRoleID.RoleID = NZInt(TblAsm.Rows(0).Item("CounsellorRoleID"), 0)
        AssignedGroupID.GroupID = NZInt(TblAsm.Rows(0).Item("AssignedGroupID"), 0)

        ' A stored entry point that matches no list value was typed free-form. It is shown in the
        ' OthEntryPoint box with "Others" selected, which mirrors how the save routine turns
        ' "Others" back into that text.
        Dim EntryPointVal As String = NZStr(TblAsm.Rows(0).Item("EntryPoint"), "")
        EntryPoint.ClearSelection()
        Dim li As ListItem = EntryPoint.Items.FindByValue(EntryPointVal)
        If li Is Nothing Then
            OthEntryPoint.Text = EntryPointVal
            li = EntryPoint.Items.FindByValue("Others")
        End If
        If Not li Is Nothing Then li.Selected = True

        EstAge.Text = ""
        ' When no age is stored, the age is estimated as the current year minus EstBirthdayYY. It
        ' is shown only if it falls between 1 and 149, so a missing birth year leaves the box
        ' empty.
        If IsDBNull(TblPRoles.Rows(0).Item("Age")) Then
            Dim YOB As Integer = NZInt(TblPRoles.Rows(0).Item("EstBirthdayYY"), 0)
            ' This local variable hides the EstAge textbox, which is why the textbox is reached
            ' through Me in the next lines.
            Dim EstAge As Integer
            If YOB > 0 Then EstAge = DateAndTime.Now.Year - YOB
            If EstAge > 0 And EstAge < 150 Then Me.EstAge.Text = CStr(EstAge)
        Else
            EstAge.Text = CStr(NZInt(TblPRoles.Rows(0).Item("Age"), 0))
        End If

        'Load MS
        Dim MSVal As String
        MS_OthersTxt.Text = ""
        NoOfChildren.Text = ""
        If RoleID > 0 Then
            ' Marital status and number of children live in tblCtcRoleData as named fields rather
            ' than as columns, so each one is read with its own query.
            MSVal = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\Marital Status' AND RoleID=" & CStr(RoleID), 240, False, ""), "")
            ' The comparison ignores case. An empty value leaves the radio buttons as they are,
            ' and any unrecognised text selects Others and shows that text.
            Select Case LCase(MSVal)
                Case "single" : MS_Single.Checked = True
                Case "married" : MS_Married.Checked = True
                Case "divorced" : MS_Divorced.Checked = True
                Case ""
                Case Else : MS_Others.Checked = True : MS_OthersTxt.Text = MSVal
            End Select
            NoOfChildren.Text = NZStr(ExecSQLScalar("SELECT TOP 1 FieldData FROM tblCtcRoleData WHERE FieldName='Profile\No of Children' AND RoleID=" & CStr(RoleID), 240, False, ""), "")
        Else
            MS_Single.Checked = False
            MS_Married.Checked = False
            MS_Divorced.Checked = False
            MS_Others.Checked = False
        End If

        'Load RelationshipWGuest field
        Dim SqlCmd As String, CmdSelText As String
        If InvitedByRoleID.RoleID > 0 Then
            ' Finds the relationship row from the inviter (RoleID_A) to this contact (RoleID_B)
            ' and joins its partner row through the shared LinkID. The result has the form
            ' "partnerKey/thisKey", for example "Friend/Friend", and is matched against the
            ' dropdown's item text.
            SqlCmd = "SELECT TOP 1 ISNULL(Rel2.RelKeyAB,'')+'/'+tblCtcRelationships.RelKeyAB AS CmbSelText FROM tblCtcRelationships INNER JOIN tblCtcRelationships AS Rel2 ON tblCtcRelationships.LinkID = Rel2.LinkID AND tblCtcRelationships.RoleID_A <> Rel2.RoleID_A WHERE tblCtcRelationships.RoleID_B =" & RoleID & " AND tblCtcRelationships.RoleID_A = " & InvitedByRoleID.RoleID
            CmdSelText = NZStr(ExecSQLScalar(SqlCmd, 240, False, ""), "")
            If Len(CmdSelText) > 0 Then
                li = RelationshipWGuest.Items.FindByText(CmdSelText)
                If Not li Is Nothing Then li.Selected = True
            End If
        End If

        MakeUIConsistent()
    End Sub

    Private Sub MakeUIConsistent()
    End Sub
    ''' <summary>
    ''' DoDupCheckOnly stops after the duplicate search. ForceSaveDuplicate skips the search so that
    ''' a new contact is created anyway.
    ''' </summary>
    Private Sub CheckAndSaveData(DoDupCheckOnly As Boolean, ForceSaveDuplicate As Boolean)
        Page.Validate() : Dim PageIsValid As Boolean = Page.IsValid

        ' lblError.Text is passed ByRef, so any validation message is written straight to the
        ' label.
        Dim DataIsValid As Boolean = FormValidate(lblError.Text)


        If Not (PageIsValid And DataIsValid) Then Exit Sub
        Dim blnDupsFound As Boolean = False
        ' The overlay is hidden by default and shown again only when duplicates are found below.
        hdDuplicates.Value = "0" 'indicate close overlay
        ' Only new contacts are searched for duplicates. An adopted or existing RoleID goes
        ' straight to saving.
        If Not (RoleID > 0 Or ForceSaveDuplicate) Then
            'Search for duplicates
            Dim DtDups As DataTable = Impression.GetDuplicatesDT(FirstName.Text, MiddleName.Text, LastName.Text, Mobile.Text, Email1.Text, Nothing)
            If DtDups.Rows.Count > 0 Then
                hdDuplicates.Value = "1" 'indicate trigger show overlay
                blnDupsFound = True
                dgDuplicates.DataSource = DtDups
                dgDuplicates.DataBind()
                ' The duplicate table is cached so that grid paging can rebind without searching
                ' again.
                ViewState("Dt_Data") = DtDups
                Exit Sub
            End If
            If DoDupCheckOnly Then lblError.Text = "No duplicates found."
        End If

        ' From here the page is saving, so any earlier message is cleared. An error left in
        ' lblError by the contact creation below will block the final success alert.
        If DoDupCheckOnly Then Exit Sub
        lblError.Text = ""

        Dim CurLoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID() : If CurLoginID <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up - you have to be logged in to save Assimilation.');</script>") : Exit Sub

        Dim FinalEntryPoint As String = "", DisplayName As String, PersonID As Integer, strSQL As String
        'Load EntryPoint SQL (before creating Person contact)
        If LCase(EntryPoint.SelectedValue) = "others" Then FinalEntryPoint = OthEntryPoint.Text Else FinalEntryPoint = EntryPoint.SelectedValue
        If Len(FinalEntryPoint) <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up - Entry Point required.');</script>") : Exit Sub

        'Add person
        DisplayName = Trim(Replace(Replace(Trim(FirstName.Text & IIf(Len(LastName.Text) > 0, " " & LastName.Text, "") & IIf(Len(MiddleName.Text) > 0, " " & MiddleName.Text, "") & IIf(Len(OtherName.Text) > 0, " " & OtherName.Text, "")), "  ", " "), "  ", " "))

        ' A person contact is created only when none was chosen, and the call returns its RoleID.
        ' Any error text from it goes into lblError.
        If RoleID <= 0 Then RoleID = NZInt(iContact.iContact.CreatePersonRoleContact3(rblTitle.SelectedValue, FirstName.Text, MiddleName.Text, LastName.Text, Nothing, DisplayName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "Default", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, lblError.Text, iContact.iContact.PersonRoleContactReturn.RoleID), 0)

        If RoleID > 0 Then ViewState("RoleID") = RoleID
        ' The person row is found through the role. Both ids must be positive before any table is
        ' updated.
        PersonID = NZInt(ExecSQLScalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=" & CStr(RoleID), 240, False, ""), 0)
        If PersonID <= 0 Or RoleID <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up - please try again and check with support if this happens again.');</script>") : Exit Sub

        Dim EstAgeStr As String = String.Empty : Dim YOB As Integer
        ' This reverses the load-time estimate: an age of 30 stores EstBirthdayYY as the current
        ' year minus 30. Ages outside 1 to 149 clear the birth year to NULL.
        If NZInt(EstAge.Text, 0) > 0 And NZInt(EstAge.Text, 0) < 150 Then
            YOB = DateAndTime.Now.Year - NZInt(EstAge.Text, 0)
            EstAgeStr = ",EstBirthdayYY=" & CStr(YOB)
        Else
            EstAgeStr = ",EstBirthdayYY=NULL"
        End If


        ' The update is built from the Person-tagged controls, plus extra assignments for the
        ' display name, birth year and audit columns.
        strSQL = PG_GetUpdateSQL(Controls, "Person", "tblCtcPersons", "PersonID=" & PersonID, "", "DisplayName=" & SQLQuotes(DisplayName, DBType.DBStringN) & EstAgeStr & ",ModifiedDate=GETDATE(), ModifiedBy=" & CurLoginID)
        ModuleLog("Update Person strSQL:" & strSQL, modLogging.SeverityLvl.ErrorNotify, False, False)
        ' The update runs only when SQL was built. An update that affects no rows counts as a
        ' failure and stops the save.
        If Len(strSQL) > 0 Then If ExecSQLNonQuery(strSQL, 240, False, "") <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Person) - please try again and check with support if this happens again.');</script>") : Exit Sub

        strSQL = PG_GetUpdateSQL(Controls, "Role", "tblCtcRoles", "RoleID=" & CStr(RoleID), "", "ModifiedDate=GETDATE(), ModifiedBy=" & CurLoginID)
        ModuleLog("Update Role strSQL:" & strSQL, modLogging.SeverityLvl.ErrorNotify, False, False)
        If Len(strSQL) > 0 Then If ExecSQLNonQuery(strSQL, 240, False, "") <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Role) - please try again and check with support if this happens again.');</script>") : Exit Sub

        'Update Marital status and # of children info to CtcRoleData
        Dim MSVal As String = ""
        ' The first checked option wins. If none is checked, an empty status is still written.
        If MS_Single.Checked Then
            MSVal = "Single"
        ElseIf MS_Married.Checked Then
            MSVal = "Married"
        ElseIf MS_Divorced.Checked Then
            MSVal = "Divorced"
        ElseIf MS_Others.Checked Then
            MSVal = MS_OthersTxt.Text
        End If
        Impression.UpsertCtcFieldData(RoleID, "Profile\Marital Status", MSVal)
        Impression.UpsertCtcFieldData(RoleID, "Profile\No of Children", NoOfChildren.Text)

        'Add Relationship
        If RoleID > 0 And InvitedByRoleID.RoleID > 0 Then
            'First wipe the 2 sides
            strSQL = "DELETE FROM tblCtcRelationships WHERE (tblCtcRelationships.RoleID_B=" & RoleID & " AND tblCtcRelationships.RoleID_A=" & InvitedByRoleID.RoleID & ") OR (tblCtcRelationships.RoleID_A=" & RoleID & " AND tblCtcRelationships.RoleID_B=" & InvitedByRoleID.RoleID & ")"
            ' Relationship rows in both directions between the contact and the inviter are removed
            ' first, so that only the newly chosen relationship remains.
            ExecSQLNonQuery(strSQL, 240, False, "")
            AddRelationship(RoleID, InvitedByRoleID.RoleID, RelationshipWGuest.SelectedValue)
        End If

        'add to group (if required)
        If AssignedGroupID.GroupID > 0 AndAlso Not iCtcGroups.IsInGroup2(AssignedGroupID.GroupID, False) Then
            Dim GroupTagName As String
            GroupTagName = iCtcGroups.GetGroupRoleTagName(AssignedGroupID.GroupID, "Integration", Nothing)
            If Len(GroupTagName) > 0 Then iCtcGroups.AddPersonToGroupRole(RoleID, AssignedGroupID.GroupID, "Integration", Nothing)
        End If

        'create/update Asm
        Dim NewEntry As Boolean = (AsmID <= 0)
        If NewEntry Then
            ' SCOPE_IDENTITY is appended so that the scalar call returns the new AssimilationID.
            ' New records start with Status 'Open'.
            strSQL = PG_GetInsertSQL(Controls, "Asm", "tblAsmAssimilation", "Status,RoleID,PersonID,EntryPoint,InvitedbyRoleID,CounsellorRoleID,FollowupRoleID,AssignedGroupID,CreatedDate,ModifiedDate,CreatedBy,ModifiedBy", "'Open'," & RoleID & "," & PersonID & "," & SQLQuotes(FinalEntryPoint, DBType.DBStringN) & "," & InvitedByRoleID.RoleID & "," & CounsellorRoleID.RoleID & "," & FollowupRoleID.RoleID & "," & AssignedGroupID.GroupID & ",GETDATE(),GETDATE()," & CurLoginID & "," & CurLoginID) : strSQL &= "; SELECT SCOPE_IDENTITY();"
            AsmID = NZInt(ExecSQLScalar(strSQL, 240, False, ""), 0)
            If AsmID <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Asm) - please try again and check with support if this happens again.');</script>") : Exit Sub
            ViewState("AsmID") = AsmID
        Else
            strSQL = PG_GetUpdateSQL(Controls, "Asm", "tblAsmAssimilation", "AssimilationID=" & AsmID, "", "EntryPoint=" & SQLQuotes(FinalEntryPoint, DBType.DBStringN) & ",InvitedbyRoleID=" & InvitedByRoleID.RoleID & ",CounsellorRoleID=" & CounsellorRoleID.RoleID & ",FollowupRoleID=" & FollowupRoleID.RoleID & ",AssignedGroupID=" & AssignedGroupID.GroupID & ",ModifiedDate=GETDATE(), ModifiedBy=" & CurLoginID)
            ' An update that affects no rows is treated as a failure.
            If ExecSQLNonQuery(strSQL, 240, False, "") <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up (Asm) - please try again and check with support if this happens again.');</script>") : Exit Sub
        End If

        'create a ContactID (aka FollowupContactID) for the Asm (if not already present) - this is to provide visibility in the Followup System of the Church
        Dim FollowupContactID As Integer = EnsureFollowupContactID()
        If FollowupContactID <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up information - please check with support if this happens again.');</script>") : Exit Sub

        'Make permanent link visible (via ContactLogID) from the Followup System to Asm (since Asm is not changed frequently)
        If NewEntry Then
            'If tblAsm is newly created (and hence when new tblCtcRoleData is also created) will create the permanent links to Asm
            Dim LogID As Integer = iContact.iContact.CreateContactFollowup(iContact.iContact.GetCurrentRoleID, FollowupContactID, DateAndTime.Now, "Assimilation created", "", "", "")
            If LogID > 0 Then
                iContact.iContact.CreateContactFollowup(iContact.iContact.GetCurrentRoleID, FollowupContactID, DateAndTime.Now, "Change Status", "Status changed to Open", "", "Open")
            Else
                'Error
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up followup log - please try again and check with support if this happens again.');</script>") : Exit Sub
            End If
        Else
            Dim LogID As Integer = iContact.iContact.CreateContactFollowup(iContact.iContact.GetCurrentRoleID, FollowupContactID, DateAndTime.Now, "Assimilation updated", "", "", "")
            If LogID <= 0 Then
                'Error
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Follow-up followup log - please try again and check with support if this happens again.');</script>") : Exit Sub
            End If
        End If

        ' Success is reported, and the window closed, only when no step left a message in
        ' lblError.
        If Len(lblError.Text) <= 0 Then Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script language='javascript'>alert('Follow-up information successfully saved'); self.close();</script>")
    End Sub

    ''' <summary>
    ''' The relationship is skipped when either id is missing, when both ids are the same, or when
    ''' the value is empty or the placeholder text. Otherwise RelVal must be numeric for CInt.
    ''' </summary>
    Private Sub AddRelationship(ByVal RoleID As Integer, ByVal OthRoleID As Integer, ByVal RelVal As String)
        If RoleID > 0 AndAlso OthRoleID > 0 AndAlso OthRoleID <> RoleID AndAlso RelVal <> "-Select Relationship-" AndAlso Len(RelVal) > 0 Then
            iContact.iContact.RelationshipAdd(RoleID, OthRoleID, CInt(RelVal), Nothing, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A batch reads the stored FollowupContactID. Only when it is null or 0 does the batch insert
    ''' a tblCtcContact row (Misc = AsmID, Category 'Assimilation') and write the new id back. It
    ''' returns the existing or new id, or 0 on failure.
    ''' </summary>
    Private Function EnsureFollowupContactID() As Integer
        Dim SQL As String = "DECLARE @FollowupContactID int; SELECT @FollowupContactID=FollowupContactID FROM tblAsmAssimilation WHERE AssimilationID=" & CStr(AsmID) & ";
IF NOT ISNULL(@FollowupContactID,0)>0 BEGIN INSERT INTO tblCtcContact (TargetDate,Medium,Misc,Category) SELECT GETDATE(),'Followup','" & CStr(AsmID) & "','Assimilation'; SELECT @FollowupContactID=SCOPE_IDENTITY(); UPDATE tblAsmAssimilation SET FollowupContactID=ISNULL(@FollowupContactID,0) WHERE AssimilationID=" & CStr(AsmID) & " END;
SELECT @FollowupContactID;"
        Return NZInt(ExecSQLScalar(SQL, 240, False, ""), 0)
    End Function
#End Region

    Protected Sub PostalCode_TextChanged(sender As Object, e As EventArgs) Handles PostalCode.TextChanged
        ' The country, postal code and the four address boxes are passed to the lookup. Focus then
        ' moves to the second address line.
        Impression.GetAddressFromCountryPostalCode(Country.SelectedValue, PostalCode.Text, AddrP1.Text, AddrP2.Text, AddrP3.Text, AddrP4.Text, "")
        AddrP2.Focus()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim dt As DataTable = Nothing
        ' Deletion runs in two steps: first the follow-up contact, then the assimilation record.
        ' The second step runs only when the first reports success, and each step's message is
        ' shown in lblError.
        If ExecSQLDR("DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spAsm_DeleteCtcContactFollowup " & AsmID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;", dt, 240, False, "") > 0 Then
            lblError.Text = NZStr(dt.Rows(0).Item("RetMsg"), "")
            If Not NZBool(dt.Rows(0).Item("Success"), False) Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                Exit Sub
            Else
                If ExecSQLDR("DECLARE @Success bit, @RetMsg nvarchar(800); EXEC dbo.spAsm_DeleteAsmRecord " & AsmID & "," & IGWebAppSecure.Main.GetCurrentLoginID() & ",@Success OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success,@RetMsg AS RetMsg;", dt, 240, False, "") > 0 Then
                    lblError.Text = NZStr(dt.Rows(0).Item("RetMsg"), "")
                    If Not NZBool(dt.Rows(0).Item("Success"), False) Then
                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Unable to delete record');</script>")
                        Exit Sub
                    Else
                        ' If the procedure returns no message, a default confirmation is shown
                        ' before the window closes.
                        If Len(lblError.Text) = 0 Then lblError.Text = "Record deleted successfully."
                        Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script type='text/javascript'>alert('Record deleted successfully');self.close();</script>")
                    End If
                End If
            End If
        End If

    End Sub
End Class
