' Records attendance for group events in a SQL database. An event is a tblCtcContact row plus a
' tblAttendanceType row, and each attendee is a tblCtcContactInfo row whose Status string holds,
' by position, pre-attendance, post-attendance, 'R' for regulars and a role letter. The loaders
' build attendee tables either from current group membership (new event) or from those Status rows
' (existing event). SaveEvent runs first to obtain the ContactID; SaveEventAttendees then replaces
' every attendee row for it, may move non-regulars into group roles, and ends with report
' recalculation. The Telerik helpers fill the event name and default dates on the page.
Imports IGWebAppSecure
Imports Telerik.Web.UI
Imports BizCubeMain.bizRecord

Public Module Attendance

    ''' <summary>
    ''' These role names are matched against RoleName values in tblCtcRoleTags and against the
    ''' RoleName column of attendee rows, and SetAttendeeStatus and the SQL CASE expressions map
    ''' each one to a status code, so changing a value changes which rows match.
    ''' </summary>
    Public RegularRole As String = "Regular"
    Public NewFriendRole As String = "New Friend"
    Public IntegrationRole As String = "Integration"
    Public GuestRole As String = "Guest"
    Public KIVRole As String = "KIV"
    Public NonMemRole As String = "Non Member"

    Friend HasPreAndPost As Boolean = True

    Friend SalvationText As String = "Salvation"
    Friend DecisionText As String = "Decision"

    Public Function CanTakeAttendance(GroupID As Integer, PersonID As Integer) As Boolean
        ' The scalar function's result is coerced with NZInt, and any non-zero value counts as
        ' permission; a NULL result becomes 0 and so denies.
        Dim SQL As String = "SELECT dbo.fnAtt_CanTakeAttendance(" & GroupID & "," & PersonID & ")"
        Return (0 <> NZInt(ExecSQLScalar(SQL)))
    End Function

    ''' <summary>
    ''' Returns the newest matching ContactID, or 0 when none exists or when the subject is empty or
    ''' still the "-Select Event-" placeholder.
    ''' </summary>
    Public Function CheckAttendanceExist(GroupID As Integer, Subject As String, FromDate As Date) As Integer 'ret ContactID
        If Len(Subject) > 0 AndAlso Subject <> "-Select Event-" Then
            'if any records exists return TOP 1 ContactID
            Dim SQL As String
            ' Misc holds the GroupID as a string, matching how SaveEvent writes it, and ORDER BY
            ' ContactID DESC makes TOP 1 pick the most recently created duplicate.
            SQL = "SELECT TOP 1 ContactID FROM tblCtcContact WHERE Misc=" & SQLQuotes(GroupID, DBType.DBStringN) & " AND Subject=" & SQLQuotes(Subject, DBType.DBStringN) & " AND TargetDate=" & SQLQuotes(FromDate, DBType.DBDateTime) & " ORDER BY ContactID DESC"
            Return NZInt(ExecSQLScalar(SQL))
        End If
        Return 0
    End Function

    Public Function GetAttendanceEventDetails(ContactID As Integer, ByRef CtcTbl As DataTable, ByRef AttTypeTbl As DataTable) As Boolean
        ' Loads the contact row first through the two-argument overload, so the result is True
        ' only when both the contact and its attendance-type row exist.
        If GetAttendanceEventDetails(ContactID, CtcTbl) Then
            '-> Subject, TargetDate, EndDate, Misc, Message
            'Get the 2nd tbl
            AttTypeTbl = Nothing
            Dim SQL As String = "SELECT TOP 1 RefContactID,GroupID,AddnAtt1,AddnAtt2,AddnAtt3,AddnAtt4,NoEventReason FROM tblAttendanceType WHERE ContactID=" & ContactID
            ' A positive count from ExecSQLDR is treated as a row found; AttTypeTbl is cleared
            ' beforehand so a failed lookup does not leave a previous table behind.
            If 0 < ExecSQLDR(SQL, AttTypeTbl) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function GetAttendanceEventDetails(ContactID As Integer, ByRef CtcTbl As DataTable) As Boolean
        Dim SQL As String = "SELECT TOP 1 Subject,TargetDate,EndDate,Misc,Message FROM tblCtcContact WHERE ContactID=" & ContactID
        CtcTbl = Nothing
        If 0 < ExecSQLDR(SQL, CtcTbl) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds a single-row table for one person in the same column layout as the loaders, with role
    ''' and attendance values supplied by the caller as literal columns; this lets a newly added
    ''' attendee be merged into an existing attendee table.
    ''' </summary>
    Public Sub GetNewAttendeeDetails(ByRef DT As DataTable, RoleID As String, RoleName As String, PreAtt As String, PostAtt As String, Salvation As String, Decision As String, Optional IncludeContactDetails As Boolean = False)
        Dim SQL As String = "SELECT P.DisplayName,P.RoleID," & SQLQuotes(RoleName, DBType.DBStringN) & " AS RoleName," & SQLQuotes(PreAtt, DBType.DBStringN) & " AS PreAtt," & SQLQuotes(PostAtt, DBType.DBStringN) & " AS PostAtt," & SQLQuotes(Salvation, DBType.DBStringN) & " AS Salvation," & SQLQuotes(Decision, DBType.DBStringN) & " AS Decision" & IIf(IncludeContactDetails, ",P.Sex,P.BirthdayDD,P.BirthdayMM,P.BirthdayYY,P.BirthDate,P.Age,P.Remarks,P.Tel1,P.Mobile,P.Email1,dbo.fnCtc_GetRelationships(P.RoleID) AS Relationships", "") & " FROM vwCtcPRoles P WHERE P.RoleID = " & SQLQuotes(RoleID, DBType.DBStringN)
        ExecSQLDR(SQL, DT)
    End Sub

    ''' <summary>
    ''' Regulars are people whose role tags are linked to the group with bit 2 set in
    ''' GroupRoleBitMask. Every one of them gets RoleName "Regular" and '0' for both attendance
    ''' flags. The two optional switches add columns so the shape matches
    ''' LoadAttendeesForGroup_ExistingEvent.
    ''' </summary>
    Public Function LoadAttendeesForGroup_NewEvent(GroupID As Integer, IsPartOfGroup As Boolean, Optional IncludeSalvationDecision As Boolean = False, Optional IncludeContactDetails As Boolean = False) As DataTable
        Dim DT As New DataTable
        Dim SQL1 As String
        Dim SQL2 As String
        Dim SQL3 As String
        If IsPartOfGroup Then
            SQL1 = "SELECT P.DisplayName,P.RoleID," & SQLQuotes(RegularRole, DBType.DBStringN) & " AS RoleName,'0' AS PreAtt,'0' AS PostAtt" & IIf(IncludeSalvationDecision, ",0 AS Salvation,0 AS Decision", "") & IIf(IncludeContactDetails, ",P.Sex,P.BirthdayDD,P.BirthdayMM,P.BirthdayYY,P.BirthDate,P.Age,P.Remarks,P.Tel1,P.Mobile,P.Email1,dbo.fnCtc_GetRelationships(P.RoleID) AS Relationships", "")
            SQL2 = " FROM vwCtcPRoles P"
            SQL3 = " WHERE P.RoleID IN (SELECT DISTINCT RT.RoleID FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName WHERE GroupRoleBitMask & 2 = 2 AND GroupID=" & GroupID & ")"
        Else
            'Bring in all members as KIV/NEW/GUEST/INT/NM
            '<-- get the max for every role name so that Pics do not get mixed up in the inner select
            SQL1 = "SELECT P.DisplayName,P.RoleID,Res.RoleName,'0' AS PreAtt,'0' AS PostAtt" & IIf(IncludeSalvationDecision, ",0 AS Salvation,0 AS Decision", "") & IIf(IncludeContactDetails, ",P.Sex,P.BirthdayDD,P.BirthdayMM,P.BirthdayYY,P.BirthDate,P.Age,P.Remarks,P.Tel1,P.Mobile,P.Email1,dbo.fnCtc_GetRelationships(P.RoleID) AS Relationships", "")
            ' Non-regulars come from tags linked with a bitmask of exactly 0 and one of four role
            ' names. MAX(RoleName) per RoleID keeps each person to one row: a person tagged both
            ' Guest and New Friend yields "New Friend", because it sorts later alphabetically.
            SQL2 = " FROM vwCtcPRoles P INNER JOIN (SELECT RT.RoleID, MAX(RoleName) AS RoleName FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName WHERE GroupRoleBitMask = 0 AND GroupID=" & GroupID & " AND RoleName IN (" & SQLQuotes(NewFriendRole, DBType.DBStringN) & "," & SQLQuotes(IntegrationRole, DBType.DBStringN) & "," & SQLQuotes(GuestRole, DBType.DBStringN) & "," & SQLQuotes(NonMemRole, DBType.DBStringN) & ") GROUP BY RT.RoleID) Res ON P.RoleID=Res.RoleID"
            SQL3 = ""
        End If
        Dim SQL As String = SQL1 & SQL2 & SQL3 & " ORDER BY P.DisplayName;"
        ExecSQLDR(SQL, DT)
        Return DT
    End Function

    ''' <summary>
    ''' Reads the saved Status rows for an event instead of current membership. Characters 1 and 2
    ''' become PreAtt and PostAtt, and character 3 being 'R' separates the regulars set from the
    ''' rest.
    ''' </summary>
    Public Function LoadAttendeesForGroup_ExistingEvent(ContactID As Integer, IsPartOfGroup As Boolean, Optional IncludeSalvationDecision As Boolean = False, Optional IncludeContactDetails As Boolean = False) As DataTable
        Dim DT As New DataTable
        Dim SQL1 As String
        Dim SQL2 As String
        Dim SQL3 As String
        If IsPartOfGroup Then
            'And their PreAttn & PostAttn in tblCtcContactInfo Status if they have any...
            SQL1 = "SELECT P.DisplayName,P.RoleID," & SQLQuotes(RegularRole, DBType.DBStringN) & " AS RoleName,SUBSTRING(CI.Status,1,1) AS PreAtt,SUBSTRING(CI.Status,2,1) AS PostAtt" & IIf(IncludeSalvationDecision, ",CASE WHEN ISNULL(SD.Salvation,0)=0 THEN '0' ELSE 'P' END AS Salvation, CASE WHEN ISNULL(SD.Decision, 0)=0 THEN '0' ELSE 'P' END AS Decision", "") & IIf(IncludeContactDetails, ",P.Sex,P.BirthdayDD,P.BirthdayMM,P.BirthdayYY,P.BirthDate,P.Age,P.Remarks,P.Tel1,P.Mobile,P.Email1,dbo.fnCtc_GetRelationships(P.RoleID) AS Relationships", "")
            SQL2 = " FROM vwCtcPRoles P INNER JOIN tblCtcContactInfo CI ON P.RoleID=CI.RoleID" & IIf(IncludeSalvationDecision, " LEFT OUTER JOIN tblAttendanceSD SD ON CI.ContactID=SD.ContactID AND CI.RoleID=SD.RoleID", "")
            SQL3 = " WHERE CI.ContactID=" & ContactID & " AND SUBSTRING(CI.Status,3,1)='R'"
        Else
            'Regulars table is off the non group attendance and threatening to come into the group
            SQL1 = "SELECT P.DisplayName,P.RoleID,CASE SUBSTRING(CI.Status,4,1) WHEN 'G' THEN " & SQLQuotes(GuestRole, DBType.DBStringN) & " WHEN 'I' THEN " & SQLQuotes(IntegrationRole, DBType.DBStringN) & " WHEN 'N' THEN " & SQLQuotes(NewFriendRole, DBType.DBStringN) & " WHEN 'M' THEN " & SQLQuotes(NonMemRole, DBType.DBStringN) & " ELSE " & SQLQuotes(KIVRole, DBType.DBStringN) & " END AS RoleName,SUBSTRING(CI.Status,1,1) AS PreAtt,SUBSTRING(CI.Status,2,1) AS PostAtt" & IIf(IncludeSalvationDecision, ",CASE WHEN ISNULL(SD.Salvation,0)=0 THEN '0' ELSE 'P' END AS Salvation, CASE WHEN ISNULL(SD.Decision, 0)=0 THEN '0' ELSE 'P' END AS Decision", "") & IIf(IncludeContactDetails, ",P.Sex,P.BirthdayDD,P.BirthdayMM,P.BirthdayYY,P.BirthDate,P.Age,P.Remarks,P.Tel1,P.Mobile,P.Email1,dbo.fnCtc_GetRelationships(P.RoleID) AS Relationships", "")
            SQL2 = " FROM vwCtcPRoles P INNER JOIN tblCtcContactInfo CI ON P.RoleID=CI.RoleID" & IIf(IncludeSalvationDecision, " LEFT OUTER JOIN tblAttendanceSD SD ON CI.ContactID=SD.ContactID AND CI.RoleID=SD.RoleID", "")
            SQL3 = " WHERE CI.ContactID=" & ContactID & " AND SUBSTRING(CI.Status,3,1)<>'R'"
        End If
        Dim SQL As String = SQL1 & SQL2 & SQL3 & " ORDER BY P.DisplayName;"
        ExecSQLDR(SQL, DT)
        Return DT
    End Function

    ''' <summary>
    ''' Adds Status rows for people who belong to the group now but have no row for this event yet.
    ''' Existing rows are never touched, so a second run inserts 0 rows. Returns -1 without touching
    ''' the database unless both IDs are positive.
    ''' </summary>
    Public Function ResyncAttendeesForGroup_ExistingEvent(ContactID As Integer, GroupID As Integer) As Integer 'number of rows inserted
        ModuleLog("Attendance.vb ResyncAttendeesForGroup_ExistingEvent ContactID:" & ContactID & ", GroupID:" & GroupID)
        If ContactID > 0 And GroupID > 0 Then
            ' Initial Status is '00' (no pre or post attendance) plus a two-letter role code. For
            ' example, a Regular gets '00RR', whose third character 'R' puts them in the regulars
            ' set of LoadAttendeesForGroup_ExistingEvent, and a New Friend gets '00IN'.
            Dim SQL As String = "DECLARE @ContactID int, @GroupID int; SELECT @ContactID=" & ContactID & ", @GroupID=" & GroupID & ";" &
                "INSERT INTO tblCtcContactInfo (RoleID, ContactID, [Status]) SELECT DISTINCT RoleID, @ContactID, CASE RoleName WHEN " & SQLQuotes(RegularRole, DBType.DBStringN) & " THEN '00RR' WHEN " & SQLQuotes(IntegrationRole, DBType.DBStringN) & " THEN '00II' WHEN " & SQLQuotes(NewFriendRole, DBType.DBStringN) & " THEN '00IN' WHEN " & SQLQuotes(NonMemRole, DBType.DBStringN) & " THEN '00IM' ELSE '00IG' END FROM (SELECT P.RoleID,'Regular' AS RoleName FROM vwCtcPRoles P WHERE P.RoleID IN (SELECT DISTINCT RT.RoleID FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName WHERE GroupRoleBitMask & 2 = 2 AND GroupID=@GroupID) " &
                "UNION SELECT P.RoleID,Res.RoleName FROM vwCtcPRoles P INNER JOIN (SELECT RT.RoleID, MAX(RoleName) AS RoleName FROM tblCtcRoleTags RT INNER JOIN tblCtcGroupRoles GR ON RT.TagName=GR.TagName WHERE GroupRoleBitMask = 0 AND GroupID=@GroupID AND RoleName IN (" & SQLQuotes(IntegrationRole, DBType.DBStringN) & "," & SQLQuotes(NewFriendRole, DBType.DBStringN) & "," & SQLQuotes(GuestRole, DBType.DBStringN) & "," & SQLQuotes(NonMemRole, DBType.DBStringN) & ") GROUP BY RT.RoleID) Res ON P.RoleID=Res.RoleID) " &
                "Results WHERE Results.RoleID NOT IN (SELECT RoleID FROM tblCtcContactInfo WHERE ContactID=@ContactID);"
            Return ExecSQLNonQuery(SQL)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Validates the event, creates a contact record when ContactID is not positive, and writes the
    ''' new ID back through the ByRef parameter. It then updates tblCtcContact and upserts
    ''' tblAttendanceType. Returns True only after both writes report affected rows.
    ''' </summary>
    Public Function SaveEvent(ByRef ContactID As Integer, EventName As String, EventFrom As Date, EventTo As Date,
                              NoEventReason As String, EventRemarks As String,
                              Optional GroupID As Integer = -1,
                              Optional AddnAtt1 As Integer = 0, Optional AddnAtt2 As Integer = 0, Optional AddnAtt3 As Integer = 0, Optional AddnAtt4 As Integer = 0,
                              Optional ByRef ErrorMsg As String = "") As Boolean
        ModuleLog("Attendance.vb SaveEvent ContactID:" & ContactID & ", EventName:" & EventName & ", EventFrom:" & Format(EventFrom, "d MMM yyyy") & ", GroupID:" & GroupID)
        'check validity
        If Len(EventName) <= 0 Then ErrorMsg = "Event Name is required. "
        ' The string literal is converted to a Date here, and dates on or before it are treated as
        ' not entered.
        Dim ValidDate As Date = "1 Jan 1950"
        If EventFrom <= ValidDate Then ErrorMsg &= "Event From date & time is required and has to be after 1 Jan 1950. "
        If EventTo <= ValidDate Then ErrorMsg &= "Event To date & time is required and has to be after 1 Jan 1950. "
        If EventFrom > EventTo Then ErrorMsg &= "Event Date Range Invalid. Event Date To should be greater than the Event Date From. "
        If EventName = "-Select Event-" Then ErrorMsg &= "Please select an Event Name from the drop down selection. "
        ' Permission depends on the current login and the event start, so an old event can be
        ' refused even when every other field is valid.
        If Not CanSaveAttendance(GetCurrentLoginID, EventFrom) Then ErrorMsg = "You cannot save an event that is too long ago - please check with your administrator"

        If Len(ErrorMsg) > 0 Then Return False

        If (ContactID <= 0) Then
            ' A new record is checked out and then checked in. Only a positive checkout result is
            ' checked in, and a failure leaves ContactID non-positive, so the function falls
            ' through to return False.
            Dim NewCR As Integer = iContact.CtcComms.CheckoutNewCR("DefaultEvent", 5, ErrorMsg)
            If (NewCR > 0) Then
                ContactID = iContact.CtcComms.CheckinCR(NewCR, ErrorMsg)
            End If
        End If

        If ContactID > 0 Then
            'update contact details
            Dim SQL As String = "UPDATE tblCtcContact SET " &
                "Subject=" & SQLQuotes(EventName, DBType.DBStringN) &
                ",TargetDate=" & SQLQuotes(EventFrom, DBType.DBDateTime) &
                ",EndDate=" & SQLQuotes(EventTo, DBType.DBDateTime) &
                ",Misc=" & SQLQuotes(GroupID, DBType.DBStringN) &
                ",Category=N'Attendance',Message=" & SQLQuotes(EventRemarks, DBType.DBStringN) & ",ModifiedDate=GETDATE() WHERE ContactID=" & ContactID
            ' Zero affected rows means no contact row has this ContactID, and the save stops
            ' before the attendance-type row is written.
            If ExecSQLNonQuery(SQL) <= 0 Then
                ErrorMsg = "An unexpected error has occurred when saving attendance to tblCtcContact. The error has been logged. Please check with support for assistance & resolution."
                Return False
            End If

            'Update attendance type table
            Dim RefContactID As Integer = NZInt(ExecSQLScalar("SELECT TOP 1 ContactID FROM vwAttendanceSubject WHERE Subject=" & SQLQuotes(EventName, DBType.DBStringN)))
            ' A no-event reason means the event did not take place, so all four additional
            ' attendance counts are stored as zero whatever the caller passed.
            If Len(NoEventReason) > 0 Then
                AddnAtt1 = 0
                AddnAtt2 = 0
                AddnAtt3 = 0
                AddnAtt4 = 0
            End If
            ' The INSERT is tried first. When it raises an error, the CATCH block updates the
            ' existing row for this ContactID instead; RefContactID is only written on insert.
            SQL = "BEGIN TRY INSERT INTO tblAttendanceType (ContactID,RefContactID,GroupID,AddnAtt1,AddnAtt2,AddnAtt3,AddnAtt4,NoEventReason) VALUES (" & ContactID & "," & RefContactID & "," & GroupID & "," & AddnAtt1 & "," & AddnAtt2 & "," & AddnAtt3 & "," & AddnAtt4 & "," & SQLQuotes(NoEventReason, DBType.DBStringN) & "); END TRY BEGIN CATCH IF @@ROWCOUNT=0 UPDATE tblAttendanceType SET GroupID=" & GroupID & ",AddnAtt1=" & AddnAtt1 & ",AddnAtt2=" & AddnAtt2 & ",AddnAtt3=" & AddnAtt3 & ",AddnAtt4=" & AddnAtt4 & ",NoEventReason=" & SQLQuotes(NoEventReason, DBType.DBStringN) & " WHERE ContactID=" & ContactID & " END CATCH"
            If ExecSQLNonQuery(SQL) <= 0 Then
                ErrorMsg = "An unexpected error has occurred when saving attendance to tblAttendanceType. The error has been logged. Please check with support for assistance & resolution."
                Return False
            End If

            ' A message left in ErrorMsg by the checkout or checkin calls still makes the result
            ' False, even after both writes succeeded.
            If Len(ErrorMsg) > 0 Then Return False
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Rewrites all attendance for an event from TblAttn, which must contain the columns read
    ''' below. Rows are processed in table order, and report recalculation runs once after the loop
    ''' even when some rows were rejected.
    ''' </summary>
    Public Function SaveEventAttendees(ContactID As Integer, ByRef TblAttn As DataTable, Optional ByVal GroupID As Integer = -1, Optional ByRef ErrorMsg As String = "") As Boolean
        ModuleLog("Attendance.vb SaveEventAttendees ContactID:" & ContactID & ", GroupID:" & GroupID)
        If ContactID <= 0 Then ErrorMsg = "An exisiting ContactID is required."
        If Len(ErrorMsg) > 0 Then Return False

        Dim RecalculateGroupRoles As Integer = -1

        ' Every existing status and salvation/decision row for the event is deleted first, so the
        ' table passed in is the complete new attendance; a rejected row ends up with no record at
        ' all.
        ExecSQLNonQuery("DELETE FROM tblCtcContactInfo WHERE ContactID=" & ContactID & "; DELETE FROM tblAttendanceSD WHERE ContactID=" & ContactID & ";")

        For Each dr As DataRow In TblAttn.Rows
            ' A KIV person marked present in either column is skipped and the error is kept. The
            ' loop still saves the remaining rows, and the function returns False at the end.
            If (dr("PreAttn") <> "0" Or dr("PostAttn") <> "0") And dr("RoleName") = "KIV" Then
                ErrorMsg = "Attendance taking for KIV Type is not allowed."
            Else
                SetAttendeeStatus(ContactID, NZInt(dr("RoleID"), 0), dr("RoleName"), dr("PreAttn"), dr("PostAttn"), dr("Salvation"), dr("Decision"))

                ' The recalculation permission is queried once, on the first saved row, and
                ' cached; -1 means not yet asked, so the per-row checks below reuse one database
                ' result.
                If RecalculateGroupRoles < 0 Then
                    RecalculateGroupRoles = ExecSQLScalar("SELECT dbo.fnAtt_CanRecalcGroupRoles(" & ContactID & ");")
                    ModuleLog("Attendance.vb fnAtt_CanRecalcGroupRoles ContactID:" & ContactID & ", GroupID:" & GroupID & ", RecalculateGroupRoles:" & RecalculateGroupRoles)
                End If

                If RecalculateGroupRoles > 0 Then
                    'check if GroupID exists. And .. If RoleName <> IntegrationGroup
                    If LCase(dr("RoleName")) <> "regular" And GroupID > 0 Then
                        SetPersonGroupRoleMembershipNonRegulars(GroupID, NZInt(dr("RoleID"), 0), dr("RoleName"), ErrorMsg)
                    Else
                        ModuleLog("Attendance.vb NOT UPDATING Person ContactID:" & ContactID & ", GroupID:" & GroupID & ", RecalculateGroupRoles:" & RecalculateGroupRoles & ", RoleID:" & NZInt(dr("RoleID"), 0) & ", RoleName:" & NZStr(dr("RoleName")))
                    End If
                End If
            End If
        Next

        ModuleLog("Attendance.vb RecalculateReports ContactID:" & ContactID & ", GroupID:" & GroupID)
        RecalculateReports(ContactID, GroupID)

        If Len(ErrorMsg) > 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Moves a non-regular into the group under RoleName by removing and then re-adding them,
    ''' unless tblCtcRoleGDA already shows a direct (Depth=0) membership with a positive
    ''' consolidated bitmask. Both IDs must be positive, or nothing happens.
    ''' </summary>
    Friend Sub SetPersonGroupRoleMembershipNonRegulars(GroupID As Integer, RoleID As Integer, RoleName As String, ByRef ErrMsg As String)
        ModuleLog("Attendance.vb SetPersonGroupRoleMembershipNonRegulars GroupID:" & GroupID & ", RoleID:" & RoleID & ", RoleName:" & RoleName)
        If GroupID > 0 And RoleID > 0 Then

            Dim SQL As String = "SELECT 1 FROM tblCtcRoleGDA WHERE GroupID=" & GroupID & " AND RoleID=" & RoleID & " AND Depth=0 AND ConsolidatedBitMask>0"
            If NZInt(ExecSQLScalar(SQL)) = 0 Then
                ModuleLog("Attendance.vb SetPersonGroupRoleMembershipNonRegulars Remove & Add GroupID:" & GroupID & ", RoleID:" & RoleID & ", RoleName:" & RoleName)
                iContact.iCtcGroups.RemovePersonFromGroup(RoleID, GroupID, ErrMsg, Nothing) 'only removes if not regular
                ' A removal error is logged but does not stop the add; ErrMsg is passed on to the
                ' add call and back to SaveEventAttendees, where any text makes the save return
                ' False.
                If Len(ErrMsg) > 0 Then ModuleLog("!!! Attendance.vb SetPersonGroupRoleMembershipNonRegulars RemovePersonFromGroup GroupID:" & GroupID & ", RoleID:" & RoleID & ", Err:" & ErrMsg)
                iContact.iCtcGroups.AddPersonToGroupRole(RoleID, GroupID, RoleName, ErrMsg)
                If Len(ErrMsg) > 0 Then ModuleLog("!!! Attendance.vb SetPersonGroupRoleMembershipNonRegulars AddPersonToGroupRole GroupID:" & GroupID & ", RoleID:" & RoleID & ", RoleName:" & RoleName & ", Err:" & ErrMsg)
            Else
                ModuleLog("!!! Attendance.vb SetPersonGroupRoleMembershipNonRegulars - Err - should not shift role as person is already a regular - SetPersonGroupRoleMembership GroupID:" & GroupID & " RoleID:" & RoleID & " RoleName:" & RoleName, SeverityLvl.InfoOnly, False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalises the row values and passes them to the stored procedure. Any attendance value that
    ''' is not exactly one character becomes "0". For example, a Guest with PreAtt "" and PostAtt
    ''' "1" is sent as 'IG','0','1'.
    ''' </summary>
    Public Sub SetAttendeeStatus(ContactID As Integer, RoleID As Integer, RoleName As String, PreAtt As String, PostAtt As String, Salvation As String, Decision As String)
        If Len(PreAtt) <> 1 Then PreAtt = "0"
        If Len(PostAtt) <> 1 Then PostAtt = "0"
        Dim RTyp As String
        Select Case RoleName
            ' The two-letter codes match the Status suffixes written by
            ' ResyncAttendeesForGroup_ExistingEvent; unknown role names, KIV included, get "IK".
            Case RegularRole : RTyp = "RR"
            Case IntegrationRole : RTyp = "II"
            Case NewFriendRole : RTyp = "IN"
            Case GuestRole : RTyp = "IG"
            Case NonMemRole : RTyp = "IM"
            Case Else : RTyp = "IK"
        End Select

        Dim CheckSal As Boolean
        ' Salvation and Decision are sent as 1 only when they hold something other than empty or
        ' "0", so the 'P' produced by the loaders counts as set.
        CheckSal = Salvation <> "0" And Len(Salvation) > 0
        Dim CheckDec As Boolean
        CheckDec = Decision <> "0" And Len(Decision) > 0

        'call SetAttendeeStatus UsersContactID, ContactID,RoleBitMask,RoleName, PreAtt, PostAtt, Salv?, Dec?
        Dim SQL As String = "DECLARE @ReturnValue int; EXEC @ReturnValue = dbo.spAtt_SetAttendeeStatus " & GetCurrentLoginID() & "," & ContactID & "," & RoleID & "," & SQLQuotes(RTyp, DBType.DBString) & "," & SQLQuotes(PreAtt, DBType.DBString) & "," & SQLQuotes(PostAtt, DBType.DBString) & "," & IIf(CheckSal, "1", "0") & "," & IIf(CheckDec, "1", "0") & "; SELECT @ReturnValue;"
        ' The procedure's return value is selected back. Anything other than 1 is logged as an
        ' urgent error but not reported to the caller, so SaveEventAttendees continues with the
        ' next row.
        If NZInt(ExecSQLScalar(SQL)) <> 1 Then
            ModuleLog("Error saving attendance! SQL:" & SQL, SeverityLvl.ErrorNotifyUrgent, False, False)
        End If
    End Sub

    Public Sub RecalculateReports(ContactID As Integer, Optional GroupID As Integer = -1)
        ' GroupID defaults to -1 and is passed through unchanged, so the procedure receives -1
        ' when no group is known.
        ExecSQLNonQuery("EXEC [dbo].[spAtt_Recalculate] " & ContactID & "," & GroupID)
    End Sub

    ''' <summary>
    ''' Prefers the selected value and falls back to the typed text when nothing is selected or the
    ''' value equals ExcludeVal, compared without case. For example, with value "-select event-" and
    ''' text "Sunday", excluding "-Select Event-" returns "Sunday"; if the text is also the
    ''' placeholder, it returns "".
    ''' </summary>
    Public Function GetRadComboValueOrText(ByRef RadComboCtrl As RadComboBox, Optional ExcludeVal As String = "") As String
        Dim RetVal As String = RadComboCtrl.SelectedValue
        ExcludeVal = LCase(ExcludeVal)
        If Len(RetVal) = 0 Or LCase(RetVal) = ExcludeVal Then RetVal = RadComboCtrl.Text
        If LCase(RetVal) = ExcludeVal Then RetVal = ""
        Return RetVal
    End Function

    Public Sub SetRadComboValueOrText(ByRef RadComboCtrl As RadComboBox, Val As String)
        ' Errors from the database or the control are ignored, so a failed lookup leaves the combo
        ' as it was.
        On Error Resume Next
        Dim SQL As String = "SELECT TOP (1) 1 FROM vwAttendanceSubject WHERE Subject=" & SQLQuotes(Val, DBType.DBStringN)
        ' A known subject is selected as an existing item; an unknown one is added as a new item
        ' so free-typed names stay visible after postback.
        If ExecSQLScalar(SQL) Then
            RadComboCtrl.SelectedValue = Val
            RadComboCtrl.Text = Val
        Else
            RadComboCtrl.Items.Add(New RadComboBoxItem(Val))
            RadComboCtrl.Text = Val
        End If
    End Sub

    ''' <summary>
    ''' Sets default event dates when the subject changes. Times come from the group's latest event
    ''' of that subject, otherwise from the reference subject itself. AttendanceDateLock decides
    ''' whether the date is offset and whether the pickers stay editable.
    ''' </summary>
    Friend Sub SubjectChanged(GroupID As Integer, ByRef SubjectCtrl As RadComboBox, ByRef DateFrom As RadDateTimePicker, ByRef DateTo As RadDateTimePicker)
        Dim Val As String = GetRadComboValueOrText(SubjectCtrl, "-Select Event-")
        SetRadComboValueOrText(SubjectCtrl, Val)
        If Len(Val) > 0 Then
            Dim RefContactTbl As New DataTable
            Dim SQL As String = "SELECT TOP 1 ContactID, TargetDate, EndDate, AttendanceDateLock FROM vwAttendanceSubject WHERE Subject=" & SQLQuotes(Val, DBType.DBStringN)
            If ExecSQLDR(SQL, RefContactTbl) > 0 Then
                'check if any other events have taken place for the same group
                SQL = "SELECT TOP 1 TargetDate, EndDate FROM tblAttendanceType INNER JOIN tblCtcContact ON tblAttendanceType.ContactID = tblCtcContact.ContactID WHERE RefContactID=" & NZInt(RefContactTbl.Rows(0)("ContactID")) & " AND GroupID=" & GroupID & " ORDER BY tblCtcContact.ContactID DESC"
                Dim ResContactTbl As New DataTable
                Dim CanUseResContactDetails As Boolean = (0 < ExecSQLDR(SQL, ResContactTbl))

                Dim AttnStartDate, AttnEndDate, NewOffsetDate As Date
                If CanUseResContactDetails Then
                    AttnStartDate = NZDate(ResContactTbl.Rows(0)("TargetDate"), Now)
                    AttnEndDate = NZDate(ResContactTbl.Rows(0)("EndDate"), Now)
                Else
                    AttnStartDate = NZDate(RefContactTbl.Rows(0)("TargetDate"), Now)
                    AttnEndDate = NZDate(RefContactTbl.Rows(0)("EndDate"), Now)
                End If

                ' Unlocked subjects take their date from the database function, based on the
                ' previous start, while keeping the previous start and end times. For example, a
                ' previous 10:00–12:00 event gives 10:00 and 12:00 on the returned date.
                If Not NZBool(RefContactTbl.Rows(0)("AttendanceDateLock"), False) Then
                    SQL = "SELECT dbo.fnAtt_GetDefaultNonLockEventDate(" & SQLQuotes(AttnStartDate, DBType.DBDate) & ")"
                    NewOffsetDate = NZDate(ExecSQLScalar(SQL), Now)
                    ' The date and time are joined as text and parsed back with CDate, so seconds
                    ' are dropped.
                    DateFrom.SelectedDate = CDate(Format(NewOffsetDate, "d MMM yyyy") & " " & AttnStartDate.ToString("HH:mm"))
                    DateTo.SelectedDate = CDate(Format(NewOffsetDate, "d MMM yyyy") & " " & AttnEndDate.ToString("HH:mm"))
                Else
                    ' Locked subjects keep the start date itself, and both pickers use that date,
                    ' so the end time is placed on the start day even if the earlier event ended
                    ' on a later day.
                    DateFrom.SelectedDate = CDate(Format(NZDate(AttnStartDate.Date, Now), "d MMM yyyy") & " " & AttnStartDate.ToString("HH:mm"))
                    DateTo.SelectedDate = CDate(Format(NZDate(AttnStartDate.Date, Now), "d MMM yyyy") & " " & AttnEndDate.ToString("HH:mm"))
                End If

                DateFrom.Enabled = Not NZBool(RefContactTbl.Rows(0)("AttendanceDateLock"), False)
                DateTo.Enabled = Not NZBool(RefContactTbl.Rows(0)("AttendanceDateLock"), False)
            Else
                ' A subject with no reference row gets the current time in both pickers, which
                ' stay editable.
                DateFrom.SelectedDate = Now()
                DateTo.SelectedDate = Now()
                DateFrom.Enabled = True
                DateTo.Enabled = True
            End If
        Else
            DateFrom.SelectedDate = Now()
            DateTo.SelectedDate = Now()
            DateFrom.Enabled = True
            DateTo.Enabled = True
        End If
    End Sub

End Module
