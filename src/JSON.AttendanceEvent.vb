Imports iContact.iContact
Imports System.Text.RegularExpressions
Imports iContact.CtcComms
Imports nsGroups
Imports FarPoint.Web.Spread
Imports FarPoint.Web.Spread.Model
Imports iContact.FieldPermissions
Imports IGWebAppSecure.Main
Imports iContact.CtcPerson
Imports System.Net.Mail
Imports iControls.TableManager
Imports IGWebAppSecure
Imports iControls
Imports iControls.modGlobalCode2
Imports System.Web.Script.Serialization
Imports Telerik.Web.UI
Imports System.Security.AccessControl
Imports JsonFx.Json
Imports JsonFx.Model
Imports JsonFx.Serialization

Partial Public Class JSON
    Implements System.Web.IHttpHandler, System.Web.SessionState.IReadOnlySessionState

    ''' <summary>
    ''' Saves one attendance event and returns its contact ID, or 0 with ErrorMsg set by reference.
    ''' It validates the input and creates the contact when ContactID is not positive, passing the
    ''' new ID back through the ByRef parameter. It then updates tblCtcContact and walks every
    ''' person in every RoleGroup of SubmittedJSON. That walk tallies attendance per item and adds
    ''' or re-roles people in the group. Finally it upserts a summary row and the tblAttendanceType
    ''' row, which holds the re-serialized JSON.
    ''' </summary>
    Private Function _SaveEvent(ByRef ContactID As Integer, RefAttContactID As Integer, EventFrom As Date, EventTo As Date, NoEventReason As String, EventRemarks As String, SubmittedJSON As String, Optional ByVal GroupID As Integer = -1, Optional ByVal AddnAtt1 As Integer = 0, Optional ByVal AddnAtt2 As Integer = 0, Optional ByVal AddnAtt3 As Integer = 0, Optional ByVal AddnAtt4 As Integer = 0, Optional ByRef ErrorMsg As String = "") As Integer
        ' Any run-time error, including a failed Integer.Parse below, jumps to the log at the end.
        ' The function then returns the Integer default of 0.
        On Error GoTo Err
        ' Validation messages gather in ErrorMsg, and nothing is written while any message exists.
        If RefAttContactID <= 0 Then ErrorMsg = "RefAttContactID is required. "
        Dim sSQL As String = "SELECT C.Subject FROM tblCtcContact C WHERE C.ContactID=" & RefAttContactID
        ' The reference contact's Subject becomes the new record's Subject; an empty result is
        ' treated as not found.
        Dim sAttName As String = ExecSQLScalar(sSQL)
        If Len(sAttName) <= 0 Then ErrorMsg = "Could not find RefAttContactID. "
        ' The text converts to a Date; an unset Date (year 1) and anything up to this cutoff fail
        ' the two checks below.
        Dim dMinDate As Date = "1 Jan 1950"
        If EventFrom <= dMinDate Then ErrorMsg &= "Event From date & time is required and has to be after 1 Jan 1950. "
        If EventTo <= dMinDate Then ErrorMsg &= "Event To date & time is required and has to be after 1 Jan 1950. "
        If EventFrom > EventTo Then ErrorMsg &= "Event Date Range Invalid. Event Date To should be greater than the Event Date From. "
        'Check if user can add/update attendance here
        Dim sError As String = ""
        ' A failed permission check replaces any earlier messages with sError.
        If CanSaveAttendance(GetCurrentLoginID(), RefAttContactID, ContactID, EventFrom, EventTo, sError) = False Then ErrorMsg = sError
        If Len(ErrorMsg) > 0 Then Return 0
        'Save
        If ContactID <= 0 Then   'POST has no ID so we will create a new event
            ' A new record is checked out and then checked in through CtcComms. If either step
            ' fails, ContactID stays non-positive and the Else branch returns 0.
            Dim CRID As Integer = CtcComms.CheckoutNewCR("DefaultEvent", iContact.iContact.ContactType.Attendance, ErrorMsg)
            If CRID > 0 Then ContactID = CtcComms.CheckinCR(CRID, ErrorMsg)
        End If

        If ContactID > 0 Then
            ' GroupID is stored as text in Misc, and Category is fixed to Attendance. If no row is
            ' affected, the save fails with a message.
            sSQL = "UPDATE tblCtcContact SET Subject=" & SQLQuotes(sAttName, DBType.DBStringN) & ",TargetDate=" & SQLQuotes(EventFrom, DBType.DBDateTime) & ",EndDate=" & SQLQuotes(EventTo, DBType.DBDateTime) & ",Misc=" & SQLQuotes(GroupID, DBType.DBStringN) & ",Category=N'Attendance',Message=" & SQLQuotes(EventRemarks, DBType.DBStringN) & ",ModifiedDate=GETDATE() WHERE ContactID=" & ContactID
            If ExecSQLNonQuery(sSQL) <= 0 Then
                ErrorMsg = "An unexpected error has occurred when saving attendance to tblCtcContact. The error has been logged. Please check with support for assistance & resolution."
                Return 0
            End If

            Dim jsonobj As Object = Nothing
            ' The JSON is parsed again here. The new RID, PID and Role values set below are
            ' written onto this object, and it is what gets stored at the end.
            jsonobj = JR.Read(SubmittedJSON)
            ' All counters start at zero. Prefixes follow the attendance item names (WS*, LG*,
            ' WFL, SHP and so on). The FVI, VI, VC, NB and AM suffixes split by 1st Time Visitor,
            ' Visitor, Visiting Christian, New Believer and Associate Member; Member counts the
            ' remaining roles.
            Dim TotalMembers As Integer
            Dim TotalAsscMembers As Integer
            Dim WSTotal As Integer
            Dim WSMember As Integer
            Dim WSFVI As Integer
            Dim WSVI As Integer
            Dim WSVC As Integer
            Dim WSNB As Integer
            Dim WSAM As Integer

            Dim LGTotal As Integer
            Dim LGMember As Integer
            Dim LGFVI As Integer
            Dim LGVI As Integer
            Dim LGVC As Integer
            Dim LGNB As Integer
            Dim LGAM As Integer
            Dim SHP As Integer

            Dim SHPPct As Double
            Dim SHPAM As Integer
            Dim FollowUP As Integer
            Dim DMMTotal As Integer
            Dim WFLTotal As Integer
            Dim WFLMember As Integer
            Dim WFLFVI As Integer
            Dim WFLVI As Integer
            Dim WFLVC As Integer
            Dim WFLNB As Integer
            Dim CVTot As Integer
            Dim AttDate As String
            Dim SOWTot As Integer
            Dim PMTot As Integer
            Dim RoleGroupCounter As Integer = 0

            ' RoleGroupCounter limits the member totals and the Delete handling to the first
            ' RoleGroup. Every RoleGroup feeds the attendance tallies.
            For Each JSONRoleGroup In jsonobj.RoleGroup
                ' AttItems is indexed by character position in each person's Att string, so Att
                ' must be no longer than the item list.
                Dim AttItems = JSONRoleGroup.AttItems
                'iterate thru ppl
                If RoleGroupCounter = 0 Then
                    For Each PersonItem In JSONRoleGroup.Persons
                        ' The four visitor-type roles count as associated members. Role "Delete"
                        ' removes the person from the group, when the user may delete them, and
                        ' counts in neither total. Every other role counts as a member.
                        If PersonItem.Role.Equals("1st Time Visitor") Or PersonItem.Role.Equals("Visitor") Or PersonItem.Role.Equals("Visiting Christian") Or PersonItem.Role.Equals("New Believer") Then
                            TotalAsscMembers = TotalAsscMembers + 1
                        ElseIf PersonItem.Role.Equals("Delete") Then
                            If CanAccessPerson(GetCurrentLoginID(), PersonItem.PID, Permission.CanDelete) Then DeletePerson(GroupID, PersonItem.RID)
                        Else
                            TotalMembers = TotalMembers + 1
                        End If
                    Next
                    RoleGroupCounter = RoleGroupCounter + 1
                End If

                For Each PersonItem In JSONRoleGroup.Persons
                    Dim Role As String = PersonItem.Role
                    Dim RID As Integer = PersonItem.RID
                    Dim Att As String = PersonItem.Att
                    Dim NewAddedPerson As String = Nothing
                    Dim PID As Integer = PersonItem.PID
                    ' Only a "P" at position e counts. With items WS*, LG*, SHP, an Att of "PxP"
                    ' tallies WS* and SHP only.
                    Dim chars() As Char = NZStr(Att).ToCharArray
                    Dim e As Integer
                    If Not String.IsNullOrEmpty(Att) Then
                        For e = 0 To chars.Length - 1
                            Dim AttItemName As String = AttItems(e).Name
                            If chars(e).ToString.Equals("P") Then    'Present
                                ' These cases compare whole strings, so the asterisk in "WS*" is a
                                ' literal character and not a pattern. A present mark on any
                                ' unlisted item name aborts the save.
                                Select Case AttItemName
                                    Case "WS*"
                                        ' RID 0 means the person is not yet in the group.
                                        ' AddNewPerson returns "PID;RID", which is split into both
                                        ' IDs. Because the local RID is updated, the same person
                                        ' goes through ChangeRole on later items of the same Att
                                        ' string instead of being added twice.
                                        If Role.Equals("1st Time Visitor") Or Role.Equals("Visitor") Or Role.Equals("Visiting Christian") Or Role.Equals("New Believer") Then
                                            Select Case Role
                                                Case "1st Time Visitor"
                                                    WSFVI = WSFVI + 1
                                                Case "Visitor"
                                                    WSVI = WSVI + 1
                                                Case "Visiting Christian"
                                                    WSVC = WSVC + 1
                                                Case "New Believer"
                                                    WSNB = WSNB + 1
                                            End Select
                                            If RID = 0 Then
                                                NewAddedPerson = AddNewPerson(PersonItem.Name, PersonItem.Surname, PersonItem.GivenName, PersonItem.Role, GroupID)
                                                RID = Integer.Parse(NewAddedPerson.Split(";")(1))
                                                PID = Integer.Parse(NewAddedPerson.Split(";")(0))
                                                If RID <= 0 Then     'Some error so RID not returned
                                                    Return 0
                                                Else
                                                    PersonItem.RID = RID
                                                    PersonItem.PID = PID 'If RID is valid, PID should be retunred too
                                                End If
                                            Else
                                                ' An existing person's role is passed to ChangeRole
                                                ' and its return value is stored back on the JSON.
                                                PersonItem.Role = ChangeRole(GroupID, PersonItem.RID, PersonItem.Role)
                                            End If
                                        ElseIf PersonItem.Role.Equals("Associate Member") Then
                                            WSAM = WSAM + 1
                                        Else
                                            WSMember = WSMember + 1
                                        End If
                                        WSTotal = WSTotal + 1
                                    Case "LG*"
                                        If Role.Equals("1st Time Visitor") Or Role.Equals("Visitor") Or Role.Equals("Visiting Christian") Or Role.Equals("New Believer") Then
                                            Select Case PersonItem.Role
                                                Case "1st Time Visitor"
                                                    LGFVI = LGFVI + 1
                                                Case "Visitor"
                                                    LGVI = LGVI + 1
                                                Case "Visiting Christian"
                                                    LGVC = LGVC + 1
                                                Case "New Believer"
                                                    LGNB = LGNB + 1
                                            End Select
                                            If RID = 0 Then
                                                NewAddedPerson = AddNewPerson(PersonItem.Name, PersonItem.Surname, PersonItem.GivenName, PersonItem.Role, GroupID)
                                                RID = Integer.Parse(NewAddedPerson.Split(";")(1))
                                                PID = Integer.Parse(NewAddedPerson.Split(";")(0))
                                                If RID <= 0 Then     'Some error so RID not returned
                                                    Return 0
                                                Else
                                                    PersonItem.RID = RID
                                                    PersonItem.PID = PID 'If RID is valid, PID should be retunred too
                                                End If
                                            Else
                                                PersonItem.Role = ChangeRole(GroupID, PersonItem.RID, PersonItem.Role)
                                            End If
                                        ElseIf PersonItem.Role.Equals("Associate Member") Then
                                            LGAM = LGAM + 1
                                        Else
                                            LGMember = LGMember + 1
                                        End If
                                        LGTotal = LGTotal + 1
                                    ' SHP counts every non-Associate Member, visitors included,
                                    ' while Associate Members go to SHPAM. No person record
                                    ' changes here.
                                    Case "SHP"
                                        If Not PersonItem.Role.Equals("Associate Member") Then
                                            SHP = SHP + 1
                                        Else
                                            SHPAM = SHPAM + 1
                                        End If
                                    ' A FU mark adds or re-roles the person whatever their role.
                                    Case "FU"
                                        FollowUP = FollowUP + 1
                                        If RID = 0 Then
                                            NewAddedPerson = AddNewPerson(PersonItem.Name, PersonItem.Surname, PersonItem.GivenName, PersonItem.Role, GroupID)
                                            RID = Integer.Parse(NewAddedPerson.Split(";")(1))
                                            PID = Integer.Parse(NewAddedPerson.Split(";")(0))
                                            If RID <= 0 Then     'Some error so RID not returned
                                                Return 0
                                            Else
                                                PersonItem.RID = RID
                                                PersonItem.PID = PID 'If RID is valid, PID should be retunred too
                                            End If
                                        Else
                                            PersonItem.Role = ChangeRole(GroupID, PersonItem.RID, PersonItem.Role)
                                        End If
                                    Case "DMM"
                                        DMMTotal = DMMTotal + 1
                                    ' Only a new 1st Time Visitor or Visitor can be converted;
                                    ' they are added straight in as New Believer. Any other role
                                    ' on a new person aborts. For an existing person, Visiting
                                    ' Christian and New Believer abort, and other roles go to
                                    ' ChangeRole with True.
                                    Case "CV*"
                                        CVTot = CVTot + 1
                                        If RID = 0 Then
                                            If Role.Equals("1st Time Visitor") Or Role.Equals("Visitor") Then
                                                NewAddedPerson = AddNewPerson(PersonItem.Name, PersonItem.Surname, PersonItem.GivenName, "New Believer", GroupID)
                                                PersonItem.Role = "New Believer"
                                            Else
                                                ErrorMsg = "Visiting Christian or New Believer cannot be converted."
                                                Return 0
                                            End If
                                            RID = Integer.Parse(NewAddedPerson.Split(";")(1))
                                            PID = Integer.Parse(NewAddedPerson.Split(";")(0))
                                            If RID <= 0 Then     'Some error so RID not returned
                                                Return 0
                                            Else
                                                PersonItem.RID = RID
                                                PersonItem.PID = PID 'If RID is valid, PID should be retunred too
                                            End If
                                        Else    'If member is updated and has changed role, only these 2 will be able to converted to
                                            If Role.Equals("New Believer") Or Role.Equals("Visiting Christian") Then
                                                ErrorMsg = "Visiting Christian or New Believer cannot be converted."
                                                Return 0
                                            End If
                                            PersonItem.Role = ChangeRole(GroupID, PersonItem.RID, PersonItem.Role, True)
                                        End If
                                    ' WFL has no Associate Member split, so Associate Members fall
                                    ' into WFLMember.
                                    Case "WFL"
                                        If Role.Equals("1st Time Visitor") Or Role.Equals("Visitor") Or Role.Equals("Visiting Christian") Or Role.Equals("New Believer") Then
                                            Select Case PersonItem.Role
                                                Case "1st Time Visitor"
                                                    WFLFVI = WFLFVI + 1
                                                Case "Visitor"
                                                    WFLVI = WFLVI + 1
                                                Case "Visiting Christian"
                                                    WFLVC = WFLVC + 1
                                                Case "New Believer"
                                                    WFLNB = WFLNB + 1
                                            End Select
                                            If RID = 0 Then
                                                NewAddedPerson = AddNewPerson(PersonItem.Name, PersonItem.Surname, PersonItem.GivenName, PersonItem.Role, GroupID)
                                                RID = Integer.Parse(NewAddedPerson.Split(";")(1))
                                                PID = Integer.Parse(NewAddedPerson.Split(";")(0))
                                                If RID <= 0 Then     'Some error so RID not returned
                                                    Return 0
                                                Else
                                                    PersonItem.RID = RID
                                                    PersonItem.PID = PID 'If RID is valid, PID should be retunred too
                                                End If
                                            Else
                                                PersonItem.Role = ChangeRole(GroupID, PersonItem.RID, PersonItem.Role)
                                            End If
                                        Else
                                            WFLMember = WFLMember + 1
                                        End If
                                        WFLTotal = WFLTotal + 1
                                    ' SOW, PM and DMM are plain counts with no effect on person
                                    ' records.
                                    Case "SOW"
                                        SOWTot = SOWTot + 1
                                    Case "PM"
                                        PMTot = PMTot + 1
                                    Case Else
                                        ErrorMsg = "Unexpected event type (" & AttItemName & ")"
                                        Return 0
                                End Select
                            End If
                        Next
                    Else    'If no attendance
                        ' Unmarked visitor-type people are still added or re-roled, so a new
                        ' visitor is saved even without attendance. Other roles with an empty Att
                        ' are left to UpdatePerson only.
                        If Role.Equals("1st Time Visitor") Or Role.Equals("Visitor") Or Role.Equals("Visiting Christian") Or Role.Equals("New Believer") Then
                            If RID = 0 Then
                                NewAddedPerson = AddNewPerson(PersonItem.Name, PersonItem.Surname, PersonItem.GivenName, PersonItem.Role, GroupID)
                                RID = Integer.Parse(NewAddedPerson.Split(";")(1))
                                PID = Integer.Parse(NewAddedPerson.Split(";")(0))
                                If RID <= 0 Then     'Some error so RID not returned
                                    Return 0
                                Else
                                    PersonItem.RID = RID
                                    PersonItem.PID = PID 'If RID is valid, PID should be retunred too
                                End If
                            Else    'Update role if person is updated directly in group
                                PersonItem.Role = ChangeRole(GroupID, PersonItem.RID, PersonItem.Role)
                            End If
                        End If
                    End If
                    ' Runs for each person in each group, marked or not, with the RID and role as
                    ' they stand after the steps above.
                    UpdatePerson(GroupID, PersonItem.RID, PersonItem.Role)  'Update person's details if they are updated when adding event
                Next
            Next
            ' The summary date is the text from the submitted JSON, not EventFrom.
            AttDate = jsonobj.AttDate

            ' SHPPct is SHP as a percentage of first-group members. With no members it divides by
            ' 1, so SHP 3 gives 300, while SHP 3 of 12 gives 25. Since SHP includes visitors, the
            ' value can exceed 100.
            If TotalMembers = 0 Then
                SHPPct = (SHP / 1) * 100
            Else
                SHPPct = (SHP / TotalMembers) * 100
            End If

            Dim dt As DataTable = Nothing
            Dim LeadersNames As String = String.Empty
            ' Leaders are group rows at Depth 0 with bit value 4 set in ConsolidatedBitMask. Their
            ' names are joined with commas, e.g. "A,B".
            Dim sSQLGetLeader As String = "SELECT DisplayName FROM tblCtcRoleGDA GDA INNER JOIN tblCtcPersons P ON GDA.PersonID = P.PersonID WHERE ConsolidatedBitMask & 4 = 4 AND GDA.Depth = 0 AND GroupID = " & GroupID
            If ExecSQLDR(sSQLGetLeader, dt) > 0 Then
                For Each row As DataRow In dt.Rows
                    LeadersNames &= row(0).ToString & ","
                Next
                ' This runs only when at least one row was read, so there is always a trailing
                ' comma to drop.
                LeadersNames = LeadersNames.Substring(0, LeadersNames.Length - 1)
            End If
            LeadersNames = Trim(LeadersNames)
            Dim sGroupType As String = ExecSQLScalar("SELECT GroupType FROM tblCtcGroups WHERE GroupID = " & GroupID)
            Dim sGroupName As String = ExecSQLScalar("SELECT GroupName FROM tblCtcGroups WHERE GroupID = " & GroupID)
            ' Insert-or-update: if the INSERT raises an error, such as a key conflict, the CATCH
            ' block updates the row for this ContactID. CreatedBy and CreatedDate are then left as
            ' they were, and Followup is set to an empty string in both paths.
            sSQL = "BEGIN TRY INSERT INTO tblCtcAttendanceReportSummary (ContactID, AttendanceDate, GroupID, GroupName, GroupType, LeaderName, TotalMembers, TotalAsscMembers, WSTotal, WSMember, WSFVI, WSVI, WSVC, WSNB, WSAM, LGTotal, LGMember, LGFVI, LGVI, LGVC, LGNB, LGAM, ConvertTotal, Followup, SHP, SHPPct, SHPAM, FollowUpTotal, WFLTotal, WFLMember, WFLFVI, WFLVI, WFLVC, WFLNB, DMMTotal, SOWTotal, PMTotal, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (" & ContactID & "," & SQLQuotes(AttDate, DBType.DBStringN) & "," & GroupID & "," & SQLQuotes(sGroupName, DBType.DBStringN) & "," & SQLQuotes(sGroupType, DBType.DBStringN) & "," & SQLQuotes(LeadersNames, DBType.DBStringN) & "," & TotalMembers & "," & TotalAsscMembers & "," & WSTotal & "," & WSMember & "," & WSFVI & "," & WSVI & "," & WSVC & "," & WSNB & "," & WSAM & "," & LGTotal & "," & LGMember & "," & LGFVI & "," & LGVI & "," & LGVC & "," & LGNB & "," & LGAM & "," & CVTot & ",'',"
            sSQL &= SHP & "," & SHPPct & "," & SHPAM & "," & FollowUP & "," & WFLTotal & "," & WFLMember & "," & WFLFVI & "," & WFLVI & "," & WFLVC & "," & WFLNB & "," & DMMTotal & "," & SOWTot & "," & PMTot & "," & GetCurrentLoginID() & ",getdate()," & GetCurrentLoginID() & ",getdate()); END TRY BEGIN CATCH IF @@ROWCOUNT=0 UPDATE tblCtcAttendanceReportSummary SET TotalMembers=" & TotalMembers & ",TotalAsscMembers=" & TotalAsscMembers & ",WSTotal=" & WSTotal & ",WSMember=" & WSMember & ",WSFVI=" & WSFVI & ",WSVI=" & WSVI & ",WSVC=" & WSVC & ",WSNB=" & WSNB & ",LGTotal=" & LGTotal & ",LGMember=" & LGMember & ",LGFVI=" & LGFVI & ", LGVI=" & LGVI & ",LGVC=" & LGVC & ",LGNB=" & LGNB & ",WSAM=" & WSAM & ",LGAM=" & LGAM & ",AttendanceDate=" & SQLQuotes(AttDate, DBType.DBStringN) & ",GroupID=" & GroupID & ",GroupName=" & SQLQuotes(sGroupName, DBType.DBStringN) & ",GroupType=" & SQLQuotes(sGroupType, DBType.DBStringN) & ",LeaderName=" & SQLQuotes(LeadersNames, DBType.DBStringN) & ",ConvertTotal=" & CVTot & ",Followup=''" & ",SHP=" & SHP & ",SHPPct=" & SHPPct & ",SHPAM=" & SHPAM & ",FollowUpTotal=" & FollowUP & ",WFLTotal=" & WFLTotal & ",WFLMember=" & WFLMember & ",WFLFVI=" & WFLFVI & ",WFLVI=" & WFLVI & ",WFLVC=" & WFLVC & ",WFLNB=" & WFLNB & ",DMMTotal=" & DMMTotal & ",SOWTotal=" & SOWTot & ",PMTotal=" & PMTot & ",ModifiedBy=" & GetCurrentLoginID() & ",ModifiedDate=getdate() WHERE ContactID=" & ContactID & " END CATCH"
            If ExecSQLNonQuery(sSQL) <= 0 Then
                ErrorMsg = "An unexpected error has occurred when saving attendance to tblCtcAttendanceReportSummary. The error has been logged. Please check with support for assistance & resolution."
                Return 0
            End If
            ' With a NoEventReason, the four additional counts are stored as 0; SaveAtt passes an
            ' empty reason.
            If Len(NoEventReason) > 0 Then
                AddnAtt1 = 0
                AddnAtt2 = 0
                AddnAtt3 = 0
                AddnAtt4 = 0
            End If
            ' Uses the same TRY/CATCH upsert. The stored JSON is jsonobj re-serialized, so it
            ' carries the RIDs, PIDs and roles assigned above. LoadAtt then returns it as the
            ' existing record.
            sSQL = "BEGIN TRY INSERT INTO tblAttendanceType (ContactID,RefContactID,GroupID,AddnAtt1,AddnAtt2,AddnAtt3,AddnAtt4,NoEventReason,SubmittedJSON) VALUES (" & ContactID & "," & RefAttContactID & "," & GroupID & "," & AddnAtt1 & "," & AddnAtt2 & "," & AddnAtt3 & "," & AddnAtt4 & "," & SQLQuotes(NoEventReason, DBType.DBStringN) & "," & SQLQuotes(GetJSONStr_Raw(jsonobj), DBType.DBStringN) & "); END TRY BEGIN CATCH IF @@ROWCOUNT=0 UPDATE tblAttendanceType SET GroupID=" & GroupID & ",AddnAtt1=" & AddnAtt1 & ",AddnAtt2=" & AddnAtt2 & ",AddnAtt3=" & AddnAtt3 & ",AddnAtt4=" & AddnAtt4 & ",NoEventReason=" & SQLQuotes(NoEventReason, DBType.DBStringN) & ",SubmittedJSON=" & SQLQuotes(GetJSONStr_Raw(jsonobj), DBType.DBStringN) & " WHERE ContactID=" & ContactID & " END CATCH"
            If ExecSQLNonQuery(sSQL) <= 0 Then
                ErrorMsg = "An unexpected error has occurred when saving attendance to tblAttendanceType. The error has been logged. Please check with support for assistance & resolution."
                Return 0
            End If
            If Len(ErrorMsg) > 0 Then Return 0 'Should not have gotten here if ErrorMsg is >0
            Return ContactID
        Else
            ' Reached when creating the record failed; ErrorMsg holds whatever CheckoutNewCR or
            ' CheckinCR left in it.
            Return 0
        End If
        Exit Function
' Logs the error number, description and raw JSON at urgent severity. No value is assigned, so the
' function returns 0 and ErrorMsg keeps only earlier messages, which may leave it empty.
Err:    ModuleLog("Err " & Err.Number & " in JSON.ashx _SaveEvent(): " & Err.Description & vbCrLf & "JSON:" & SubmittedJSON, SeverityLvl.ErrorNotifyUrgent)
    End Function
End Class
