' Handles two jobs for the JSON handler class: changing a person's group roles and saving a
' submitted event registration. The person methods work on tblCtcRoleTags rows, which are matched
' to a group through tag names in tblCtcGroupRoles. ChangeRole moves a role name forward and
' rewrites the tag with _UpdatePerson. ParseBaseRegData saves a registration header first, because
' its new ID keys every detail row built with GetFieldValues. It then runs a post-process
' procedure, pricing and an optional promo code in that order, and returns the ID or -1 with ErrNo
' and ErrMsg set.
Imports Telerik.Web.UI
Imports System.Web.SessionState
Imports System.Web
Imports System.Data.SqlClient
Imports iKnowledgeBase.modKB
Imports iContact
Imports iControls.modSendEmail
Imports iControls.modMessaging
Imports System.Drawing.Color
Imports System.Web.UI.WebControls.WebControl
Imports FarPoint.Web.Spread
Imports IGWebAppSecure
Imports IGWebAppSecure.iaSecure


Partial Public Class JSON
	Implements System.Web.IHttpHandler, IReadOnlySessionState

	''' <summary>
	''' Creates the person entity, then a role entity for that person, then links the role to
	''' GroupID under RoleName. The result is "PersonID;RoleID;ErrorMsg", for example "123;45;" when
	''' no message was set, so callers must split on semicolons.
	''' </summary>
	Private Function AddNewPerson(DisplayName As String, Surname As String, GivenName As String, RoleName As String, GroupID As Integer, Optional ByRef ErrorMsg As String = "") As String
        Dim strSQL As String = String.Empty
        Dim cn As SqlConnection = Nothing
        Dim strDBConn As String = Nothing
        Dim intPersonID As Integer = 0
        Dim intRoleID As Integer = 0
        Dim rtn As String = String.Empty

        'First, add new person
        intPersonID = CreatePersonEntity(, , GivenName, , Surname, , , DisplayName)
        'Then, add person to the new specified group and role
        intRoleID = CreateRoleEntity(intPersonID)
        AddPersonToGroupRole(intRoleID, GroupID, RoleName, ErrorMsg) 'Assign the newly created Person to the selected role
        ' ErrorMsg is appended as it stands after AddPersonToGroupRole, so the IDs are returned
        ' even when that call reports a problem.
        rtn = intPersonID & ";" & intRoleID & ";" & ErrorMsg
        Return rtn
    End Function

    ''' <summary>
    ''' Removes only the role's tags that belong to GroupID; the join limits deletion to tags listed
    ''' for that group in tblCtcGroupRoles.
    ''' </summary>
    Private Sub DeletePerson(GroupID As Integer, RoleID As Integer)
        Dim strSQL As String = String.Empty
        Dim strDBConn As String = Nothing

        strSQL = "DELETE RT " &
                     "FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName = GR.TagName " &
                     "WHERE RT.RoleID = " & RoleID & " AND GroupID = " & GroupID

        Dim intUpdated As Integer = ExecSQLNonQuery(strSQL)
        ' A count of zero or less means nothing matched, which is logged at urgent severity rather
        ' than raised to the caller.
        If intUpdated <= 0 Then
            ModuleLog("Error in deleting person. The strSQL is " & strSQL, SeverityLvl.ErrorNotifyUrgent, False)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the role's tag in GroupID only when the role does not already hold RoleName there,
    ''' so repeating the same request changes nothing.
    ''' </summary>
    Private Sub UpdatePerson(GroupID As Integer, RoleID As Integer, RoleName As String)
        Dim strSQL As String = String.Empty
        Dim strTagName As String = Nothing

        'Check if the role exist on the table (a person can only have one role within a group)
        strSQL = "SELECT COUNT(*) " &
                 "FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName = GR.TagName " &
                 "WHERE GR.RoleName = " & SQLQuotes(RoleName) & " AND GR.GroupID = " & GroupID & " AND RT.RoleID = " & RoleID
        ' A count of 0 means RoleName is not yet assigned; the role's existing tags in the group
        ' are then cleared so it keeps a single role per group.
        If ExecSQLScalar(strSQL) = 0 Then
            'if not exist, delete all roles given to the person (just to avoid repetitions), and assign new role.
            strSQL = "DELETE RT FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName = GR.TagName " &
                      "WHERE GR.GroupID = " & GroupID & " AND RT.RoleID = " & RoleID
            Dim intUpdated As Integer = ExecSQLNonQuery(strSQL)
            ' The new tag is inserted only if something was deleted. A role with no tag in this
            ' group therefore gets no new tag from this method.
            If intUpdated > 0 Then
                'the record have been deleted (only one should be deleted). Let's add the new record
                strSQL = "SELECT TagName FROM tblCtcGroupRoles WHERE GroupID = " & GroupID & " AND RoleName = " & SQLQuotes(RoleName)
                ' The tag name is looked up by group and role name, and the insert stamps both
                ' creator and modifier with the current login.
                strTagName = ExecSQLScalar(strSQL)
                strSQL = "INSERT INTO tblCtcRoleTags (RoleID, TagName, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (" _
                         & RoleID & ", " & SQLQuotes(strTagName) & ", " & Main.GetCurrentLoginID() & ",getdate()," & Main.GetCurrentLoginID() & ",getdate())"
                ExecSQLNonQuery(strSQL)
            End If
        End If
    End Sub

	''' <summary>
	''' Does the same delete-then-insert as UpdatePerson but without the existence check, so it
	''' always rewrites the tag when the role has one in the group.
	''' </summary>
	Private Sub _UpdatePerson(GroupID As Integer, RoleID As Integer, RoleName As String)
		Dim strSQL As String = String.Empty
		Dim strTagName As String = Nothing

		strSQL = "DELETE RT FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName = GR.TagName " &
				  "WHERE GR.GroupID = " & GroupID & " AND RT.RoleID = " & RoleID
		Dim intUpdated As Integer = ExecSQLNonQuery(strSQL)
		If intUpdated > 0 Then
			'the record have been deleted (only one should be deleted). Let's add the new record
			strSQL = "SELECT TagName FROM tblCtcGroupRoles WHERE GroupID = " & GroupID & " AND RoleName = " & SQLQuotes(RoleName)
			strTagName = ExecSQLScalar(strSQL)
			strSQL = "INSERT INTO tblCtcRoleTags (RoleID, TagName, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (" _
					 & RoleID & ", " & SQLQuotes(strTagName) & ", " & Main.GetCurrentLoginID() & ",getdate()," & Main.GetCurrentLoginID() & ",getdate())"
			ExecSQLNonQuery(strSQL)
		End If
	End Sub

	''' <summary>
	''' Promotes a role name and returns the resulting name. "1st Time Visitor" becomes "Visitor",
	''' or "New Believer" when isCV is True. "Visitor" becomes "New Believer" only when isCV is
	''' True. Any other name comes back unchanged, and no database work is done for it.
	''' </summary>
	Private Function ChangeRole(GroupID As Integer, RoleID As Integer, RoleName As String, Optional isCV As Boolean = False) As Object
		Select Case RoleName
			Case "1st Time Visitor"
				If Not isCV Then
					RoleName = "Visitor"
					_UpdatePerson(GroupID, RoleID, RoleName)
				Else
					RoleName = "New Believer"
					_UpdatePerson(GroupID, RoleID, RoleName)
				End If
			Case "Visitor"
				If isCV Then
					RoleName = "New Believer"
					_UpdatePerson(GroupID, RoleID, RoleName)
				End If
		End Select
		Return RoleName
	End Function

    ''' <summary>
    ''' Data is read late-bound through the properties EGID, RegCat, RegDate, RegDetails and
    ''' PromoCode. ToTempTbl chooses between the temporary tables and the live tables. The return
    ''' value is the new registration ID, or -1 with ErrNo set from 1 to 8 to show which step
    ''' failed.
    ''' </summary>
    Private Function ParseBaseRegData(SubmittedJSON As String, Data As Object, ToTempTbl As Boolean,
                                       ByRef EventGID As Integer, ByRef RegDate As Date,
                                       ByRef RegCategory As String, ByRef RegTotalAmt As Decimal,
                                       ByRef PromoDesc As String, ByRef BeforePromoTotalAmt As Decimal, ByRef ErrMsg As String, ByRef ErrNo As Integer) As Integer
        Dim tbl As DataTable
        Dim RegID As Integer
        Dim x, fvi As Integer
        Dim PreProcessSubmitSP As String

        EventGID = NZInt(Data.EGID, 0)
        ErrNo = 0
        ErrMsg = ""
        ' A missing or non-positive EGID stops processing before anything is written.
        If EventGID <= 0 Then
            ErrMsg = "EGID (EventGID) is a mandatory field that needs to be specified (registration may not have been configured properly) - please check with support."
            ErrNo = 1
            Return -1
        End If

        ' The optional properties fall back to an empty category and to the current time for the
        ' date.
        If HasProperty(Data, "RegCat") Then RegCategory = NZStr(Data.RegCat, "") Else RegCategory = ""
        If HasProperty(Data, "RegDate") Then RegDate = NZDate(Data.RegDate, Now) Else RegDate = Now

        RegTotalAmt = 0

        'Save the main registration record and get its ID
		Dim fieldindex As Integer
		Dim SQLInsert As String

        ' Live registrations start with Status 'Pending'. SCOPE_IDENTITY in the same batch returns
        ' the ID that was just inserted.
        If ToTempTbl Then
            SQLInsert = "INSERT INTO tblEvtTempRegistration (EventGID,RawJson,RegDate,RegCategory,CreatedBy,CreatedDate) VALUES (" _
                & EventGID & "," & SQLQuotes(SubmittedJSON) & "," & SQLQuotes(RegDate, DBType.DBDateTime) & "," & SQLQuotes(RegCategory) & "," _
                & NZInt(Main.GetCurrentLoginID, 0) & ",GETDATE()); SELECT SCOPE_IDENTITY();"
        Else
            SQLInsert = "INSERT INTO tblEvtRegistration (Status,EventGID,RawJson,RegDate,RegCategory,CreatedBy,CreatedDate) VALUES ('Pending'," & EventGID & "," & SQLQuotes(SubmittedJSON) & "," & SQLQuotes(RegDate, DBType.DBDateTime) & "," & SQLQuotes(RegCategory) & "," _
                & NZInt(Main.GetCurrentLoginID, 0) & ",GETDATE()); SELECT SCOPE_IDENTITY();"
        End If
        RegID = NZInt(ExecSQLScalar(SQLInsert), 0)

        If RegID <= 0 Then
            ModuleLog("Err saving main registration data: " & SQLInsert, SeverityLvl.ErrorNotifyUrgent, False)
            ErrMsg = "Error saving main registration data - please check with support."
            ErrNo = 2
            Return -1
        End If

        Dim iCnt As Integer = 0
        SQLInsert = ""
        ' Each RegDetails entry is a name with an optional values string, and each value adds one
        ' UNION ALL SELECT row. For example, ("Shirt|2", "S|M") gives two rows (RegID, 2, 'Shirt',
        ' 'S') and (RegID, 2, 'Shirt', 'M'), and iCnt grows by 2.
        For x = 0 To UBound(Data.RegDetails)
            'Get the field names and values - or array of values
            fieldindex = 1
            Dim tmpFieldName As String = ""
            Dim tmpFieldValues() As String = {}
            'Note that if there is only one item then we'll treat it as no values provided
            If UBound(Data.RegDetails(x)) >= 1 Then
                GetFieldValues(Data.RegDetails(x)(0), Data.RegDetails(x)(1), fieldindex, tmpFieldName, tmpFieldValues)
            Else
                ' A one-item entry passes an empty string, and Split of "" yields one empty
                ' element, so one row with an empty value is still written.
                GetFieldValues(Data.RegDetails(x)(0), "", fieldindex, tmpFieldName, tmpFieldValues)
            End If

            For fvi = 0 To UBound(tmpFieldValues)
                SQLInsert &= " UNION ALL SELECT " & RegID & "," & fieldindex & "," & SQLQuotes(tmpFieldName) & "," & SQLQuotes(tmpFieldValues(fvi))
                iCnt += 1
            Next
        Next

        If Len(SQLInsert) > 0 Then
            ' Mid(..., 12) drops the leading " UNION ALL ", which is 11 characters, so the first
            ' SELECT starts the list. The table and ID column names switch together with
            ' ToTempTbl.
            SQLInsert = "INSERT INTO " & IIf(ToTempTbl, "tblEvtTempRegIndexAll", "tblEvtRegIndexAll") & " (" _
                & IIf(ToTempTbl, "TempRegID", "RegID") & ", RegIndex, FieldName, FieldVal) (" & Mid(SQLInsert, 12) & ")"
            ' The rows affected must equal iCnt; any shortfall is treated as failure number 3.
            If ExecSQLNonQuery(SQLInsert) <> iCnt Then
                ModuleLog("Err inserting additional data (Field Cnt:" & iCnt & "): " & SQLInsert, SeverityLvl.ErrorNotifyUrgent, False)
                ErrMsg = "Error saving other registration data - please check with support."
                ErrNo = 3
                Return -1
            End If
        End If

        'Finally, process any templated code to update registrant records after ALL reg data has been saved (eg. assigning ID#s)
        tbl = Nothing
        ' Only live registrations run the event type's template procedure, defaulting to
        ' spEvt_ProcessRegBuildData. It runs after all detail rows exist, so it can see the full
        ' data.
        If Not ToTempTbl Then
            SQLInsert = "SELECT ISNULL(T.PreProcessSubmitSP,'') FROM tblEvtSetup S INNER JOIN tblEvtSetupTemplates T ON S.EventType=T.EventType WHERE S.EventGID=" & EventGID
            PreProcessSubmitSP = NZStr(ExecSQLScalar(SQLInsert), "")
            If Len(PreProcessSubmitSP) = 0 Then PreProcessSubmitSP = "spEvt_ProcessRegBuildData"
            SQLInsert = "DECLARE @Success bit, @RetMsg nvarchar(500); EXEC [dbo]." & SanitizeField(PreProcessSubmitSP) & " " & RegID & ", " _
                & "@Success OUTPUT, @RetMsg OUTPUT; SELECT @Success AS Success, @RetMsg AS RetMsg;"
            If ExecSQLDR(SQLInsert, tbl) <= 0 Then
                ModuleLog("Err running " & PreProcessSubmitSP & ": " & SQLInsert, SeverityLvl.ErrorNotifyUrgent, False)
                ErrMsg = "Error saving other registration data (post-process) - please check with support."
                ErrNo = 4
                Return -1
            End If
        End If

        'Now, calculate pricing
        If ToTempTbl Then
            SQLInsert = "DECLARE @Success bit,@TotalAmount money,@RetMsg nvarchar(500); EXEC dbo.spEvt_ProcessTempRegPricing " & RegID & ",@Success OUTPUT,@TotalAmount OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success, @TotalAmount AS TotalAmount, @RetMsg AS RetMsg;"
        Else
            SQLInsert = "DECLARE @Success bit,@TotalAmount money,@RetMsg nvarchar(500); EXEC dbo.spEvt_ProcessRegPricing " & RegID & ",@Success OUTPUT,@TotalAmount OUTPUT,@RetMsg OUTPUT; SELECT @Success AS Success, @TotalAmount AS TotalAmount, @RetMsg AS RetMsg;"
        End If
        tbl = Nothing
        ' Pricing runs after the detail rows are saved; an empty result is failure 5 and a zero
        ' Success is failure 6, with the procedure's message.
        If ExecSQLDR(SQLInsert, tbl) <= 0 Then
            ModuleLog("Err calculating pricing info: " & SQLInsert, SeverityLvl.ErrorNotifyUrgent, False)
            ErrMsg = "Error saving other registration data (post-process) - please check with support."
            ErrNo = 5
            Return -1
        End If

        If NZInt(tbl.Rows(0)("Success"), 0) = 0 Then
            ModuleLog("Err calculating pricing info (" & NZStr(tbl.Rows(0)("RetMsg"), "") & "): " & SQLInsert, SeverityLvl.ErrorNotifyUrgent, False)
            ErrMsg = NZStr(tbl.Rows(0)("RetMsg"), "")
            ErrNo = 6
            Return -1
        End If

        ' BeforePromoTotalAmt keeps the pre-discount price. RegTotalAmt equals it unless a promo
        ' code below replaces it.
        BeforePromoTotalAmt = NZDec(tbl.Rows(0)("TotalAmount"), Decimal.Zero)
        RegTotalAmt = BeforePromoTotalAmt

        'If there is a promo code, now apply it
        Dim PromoCode As String = ""
        If HasProperty(Data, "PromoCode") Then PromoCode = NZStr(Data.PromoCode, "")
        If Len(PromoCode) > 0 Then
            tbl = Nothing
            ' spEvt_ApplyPromoCode takes the temporary ID in its first slot and the live ID in its
            ' second, with 0 passed for the unused one.
            If ToTempTbl Then
                SQLInsert = "DECLARE @PromoDesc NVARCHAR(500), @FinalPrice MONEY, @Success BIT, @RetMsg NVARCHAR(MAX)" _
                    & ";EXEC dbo.spEvt_ApplyPromoCode " & RegID & ", 0, " & SQLQuotes(PromoCode) _
                    & ", @PromoDesc OUTPUT, @FinalPrice OUTPUT, @Success OUTPUT, @RetMsg OUTPUT" _
                    & ";SELECT @PromoDesc AS PromoDesc,@FinalPrice AS FinalPrice,@Success AS Success,@RetMsg AS ResultMsg;"
            Else
                SQLInsert = "DECLARE @PromoDesc NVARCHAR(500), @FinalPrice MONEY, @Success BIT, @RetMsg NVARCHAR(MAX)" _
                    & ";EXEC dbo.spEvt_ApplyPromoCode 0, " & RegID & ", " & SQLQuotes(PromoCode) _
                    & ", @PromoDesc OUTPUT, @FinalPrice OUTPUT, @Success OUTPUT, @RetMsg OUTPUT" _
                    & ";SELECT @PromoDesc AS PromoDesc,@FinalPrice AS FinalPrice,@Success AS Success,@RetMsg AS ResultMsg;"
            End If
			ModuleLog("zzzPromoDesc strSQL:" & SQLInsert, SeverityLvl.ErrorNotifyUrgent, False)
			If ExecSQLDR(SQLInsert, tbl) <= 0 Then
                ErrMsg = "Error calculating promo code pricing - please check with support."
                ErrNo = 7
                Return -1
            End If
            ' A zero Success gives failure 8; a default text is used when the procedure returns no
            ' message.
            If NZInt(tbl.Rows(0)("Success"), 0) = 0 Then
                ErrMsg = NZStr(tbl.Rows(0)("ResultMsg"), "")
                If Len(ErrMsg) = 0 Then ErrMsg = "Error applying promo code"
                ErrNo = 8
                Return -1
            End If
            ' PromoDesc is only assigned here, so without a promo code the caller's value is left
            ' as it was.
            PromoDesc = NZStr(tbl.Rows(0)("PromoDesc"), "")
            RegTotalAmt = NZDec(tbl.Rows(0)("FinalPrice"), Decimal.Zero)
        End If

        Return RegID

    End Function

	''' <summary>
	''' Splits FN at its last "|" into a field name and a 1-based index. "Name|3" gives "Name" and
	''' 3. "Name" gives "Name" and 1. An index that comes back as zero or less becomes 1. FV is
	''' split on "|" into the value array.
	''' </summary>
	Private Sub GetFieldValues(FN As String, FV As String, ByRef RegIndex As Integer, ByRef FieldName As String, ByRef FieldVal() As String)
		Dim n As Integer = InStrRev(FN, "|")
		If n > 0 Then
			FieldName = Left(FN, n - 1)
			RegIndex = NZInt(Mid(FN, n + 1), 0)
			If RegIndex <= 0 Then RegIndex = 1
		Else
			FieldName = FN
			RegIndex = 1
		End If
		FieldVal = Split(FV, "|")
	End Sub

End Class
