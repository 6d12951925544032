Option Explicit On

Imports System.Linq
Imports JsonFx.Json
Imports JsonFx.Serialization
Imports Telerik.Web.UI
Imports System.Web.HttpContext
Imports System.Web.SessionState
Imports System.Web

Partial Public Class JSON
    Implements System.Web.IHttpHandler, IReadOnlySessionState


    ''' <summary>
    ''' Returning False makes ASP.NET create a new handler instance for every request instead of
    ''' reusing one.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            ' Return false in case your Managed Handler cannot be reused for another request.
            ' Usually this would be false in case you have some state information preserved per request.
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Attendance2.GetCurAttTypes fills tblAttTypes and ErrMsg by reference. On success the table
    ''' is wrapped in a JSONRetTbl and returned under a Tbl member. On failure only the error text
    ''' is sent, with the SQLError code.
    ''' </summary>
    Private Sub GetCurAttTypes(GroupID As Integer)
        Dim ErrMsg As String = ""
        Dim tblAttTypes As DataTable = Nothing
        If Attendance2.GetCurAttTypes(GroupID, tblAttTypes, ErrMsg) Then
            ' Result is typed Object, so the Tbl member is bound at run time and added to the
            ' ExpandoObject on first assignment.
            Dim Result As Object = New System.Dynamic.ExpandoObject
            Result.Tbl = New JSONRetTbl(tblAttTypes)
            SendJSON_Dynamic(ResultCodes.Success, "Successful", Result)
        Else
            SendJSON(ResultCodes.SQLError, ErrMsg)
        End If
    End Sub

    ''' <summary>
    ''' Builds the object the client uses to show or edit one attendance record. First it finds the
    ''' record, either by AttContactID or by searching at a given or derived date. If stored
    ''' SubmittedJSON exists, that JSON is returned with a lock flag. Otherwise the setup's
    ''' ConfigJSON is used as a template and filled with the group's people per role. Both paths end
    ''' by adding EarliestDate and the date options.
    ''' </summary>
    Private Sub LoadAtt(AttContactID As Integer, GroupID As Integer, RefAttContactID As Integer, AttDate As Date)
        Dim SQL As String = ""
        Dim JSON As Object = Nothing
        Dim tblSetup As DataTable = Nothing
        Dim tblRoleGroup As DataTable = Nothing
        Dim RefRow As DataRow = Nothing
        Dim EarliestDate As Date = Nothing
        Dim DateSelectionType As String = ""
        Dim AttInputType As String = ""
        Dim SubmittedJSON As String = ""

        'Setup
        SQL = "SELECT dbo.fnAtt_IsAttAdmin(" & GetCurrentLoginID() & "," & GroupID & ") AS AttAdmin, C.TargetDate AS StartDate, " &
                "C.EndDate, ASM.RefAttContactID, ASM.DateSelectionType, ASM.AttInputType, ASM.AttType, ASM.LockAfterSubmitDays, " &
                "ASM.MaxDaysBackdate, ASM.ConfigJSON " &
                "FROM tblAttSetupMain ASM INNER JOIN tblCtcContact C ON ASM.RefAttContactID=C.ContactID " &
                "WHERE ASM.RefAttContactID=" & RefAttContactID

        ' The setup row is joined to its reference contact, whose TargetDate is the start time
        ' used for daily sessions. No setup row ends the request here, before RefRow is read.
        ExecSQLDR(SQL, tblSetup)
        If tblSetup.Rows.Count = 0 Then
            SendJSON(ResultCodes.UnknownError, "Attendance setup not found")
            Exit Sub
        End If
        RefRow = tblSetup.Rows(0)

        ' When fnAtt_IsAttAdmin is nonzero, dates up to six months back are allowed; otherwise the
        ' limit is MaxDaysBackdate days, e.g. 14 gives two weeks ago. A null MaxDaysBackdate gives
        ' 0, so the earliest date is today. Formatting to "d MMM yyyy" and converting back to Date
        ' drops the time of day.
        If NZInt(RefRow("AttAdmin"), 0) Then
            EarliestDate = Format(Now.AddMonths(-6), "d MMM yyyy")
        Else
            EarliestDate = Format(Now.AddDays(NZInt(RefRow("MaxDaysBackdate"), 0) * -1), "d MMM yyyy")
        End If
        DateSelectionType = Trim(NZStr(RefRow("DateSelectionType"), ""))
        AttInputType = Trim(NZStr(RefRow("AttInputType"), ""))

        'Existing attendance record
        If AttContactID <= 0 Then
            ' With no record ID and no date, a default date is chosen by DateSelectionType. On a
            ' Wednesday, "weeklyend" steps back three days to Sunday and "weekly" steps back two
            ' days to Monday. Any other type uses today at the setup's start time.
            If AttDate = Nothing Then
                AttDate = Now
                Select Case LCase(DateSelectionType)
                    Case "weeklyend"
                        AttDate = _GetLastDayOfLastWeek(Format(AttDate, "d MMM yyyy"))
                    Case "weekly"
                        AttDate = _GetFirstDayOfWeek(Format(AttDate, "d MMM yyyy"))
                    Case Else
                        ' The concatenated text converts back to Date, combining today's date with
                        ' StartDate's hour and minute. A null StartDate gives 12:00 AM.
                        AttDate = Format(AttDate, "d MMM yyyy") & " " & Format(NZDate(RefRow("StartDate"), Nothing), "hh:mm tt")
                End Select
            End If

            ' A midnight AttDate, such as either weekly case, is matched on TargetDate exactly.
            ' Any other time also accepts a record within 59 minutes either side, so a 7:30 PM
            ' session finds one stored at 7:00 PM or 8:15 PM.
            If AttDate.Hour = 0 And AttDate.Minute = 0 Then
                SQL = "SELECT TOP 1 " &
                        "AT.ContactID, AT.SubmittedJSON " &
                        "FROM tblAttendanceType AS AT " &
                        "INNER JOIN tblCtcContact AS ATT ON AT.ContactID = ATT.ContactID " &
                        "WHERE AT.RefContactID=" & RefAttContactID & " AND " &
                        "AT.GroupID=" & GroupID & " AND " &
                        "ATT.TargetDate=" & SQLQuotes(AttDate, DBType.DBDate)
            Else
                SQL = "SELECT TOP 1 " &
                        "AT.ContactID, AT.SubmittedJSON " &
                        "FROM tblAttendanceType AS AT " &
                        "INNER JOIN tblCtcContact AS ATT ON AT.ContactID = ATT.ContactID " &
                        "WHERE AT.RefContactID=" & RefAttContactID & " AND " &
                        "AT.GroupID=" & GroupID & " AND " &
                        "((ATT.TargetDate=" & SQLQuotes(AttDate, DBType.DBDate) & ") OR " &
                        "((ATT.TargetDate>=" & SQLQuotes(AttDate.AddMinutes(-59), DBType.DBDateTime) & ") AND " &
                        "(ATT.TargetDate<=" & SQLQuotes(AttDate.AddMinutes(59), DBType.DBDateTime) & ")))"
            End If

            Dim tbl As DataTable = Nothing
            ' A found record's ID replaces AttContactID, so the lock check and the returned JSON
            ' refer to it. With no match, AttContactID keeps its non-positive input and the
            ' template path is taken.
            If ExecSQLDR(SQL, tbl) > 0 Then
                SubmittedJSON = NZStr(tbl.Rows(0)("SubmittedJSON"), "")
                AttContactID = NZInt(tbl.Rows(0)("ContactID"), 0)
            End If

        ElseIf AttContactID > 0 Then
            SQL = "SELECT SubmittedJSON FROM tblAttendanceType WHERE ContactID=" & AttContactID
            ' A null TargetDate on the record falls back to the current time.
            AttDate = NZDate(ExecSQLScalar("SELECT TargetDate FROM tblCtcContact WHERE ContactID=" & AttContactID), Now)
            SubmittedJSON = NZStr(ExecSQLScalar(SQL), "")
        End If

        'Return JSON
        If Len(SubmittedJSON) > 0 Then
            'Existing attendance record
            JSON = JR.Read(SubmittedJSON)
            JSON.AttContactID = AttContactID
            ' The same CanSaveAttendance test, with AttDate as both from and to, sets IsLocked in
            ' both branches.
            JSON.IsLocked = Not Attendance2.CanSaveAttendance(GetCurrentLoginID, RefAttContactID, AttContactID, AttDate, AttDate, "")

        Else
            'New attendance record from setup
            JSON = JR.Read(NZStr(RefRow("ConfigJSON"), ""))

            ' These member names are the ones SaveAtt reads back from the data it receives:
            ' AttContactID, RefAttContactID, AttDate and GroupID.
            JSON.AttContactID = AttContactID
            JSON.GroupID = GroupID
            JSON.RefAttContactID = RefAttContactID
            JSON.AttDate = Format(AttDate, "d MMM yyyy")
            JSON.DateSelectionType = DateSelectionType
            JSON.AttInputType = AttInputType
            JSON.IsLocked = Not Attendance2.CanSaveAttendance(GetCurrentLoginID, RefAttContactID, AttContactID, AttDate, AttDate, "")

            'Load Roles and their members
            Dim RolesList As String = ""
            tblRoleGroup = Nothing
            ' Every role of every RoleGroup is joined into one pipe-terminated list, so roles
            ' Leader and Member give "Leader|Member|" for a single stored procedure call.
            For Each Group In JSON.RoleGroup
                Dim Role As String
                For Each Role In Group.Roles
                    RolesList += Role & "|"
                Next
            Next

            SQL = "EXEC [dbo].[spAtt_GetPersonsInGroupRoles] " & GroupID & "," & SQLQuotes(RolesList, DBType.DBStringN)
            ExecSQLDR(SQL, tblRoleGroup)
            ' Rows are handed out from the top of tblRoleGroup in the order the roles appear in
            ' the JSON. For each role, leading rows are taken while their Role matches
            ' (case-insensitive), and the first mismatch moves on to the next role. Rows are
            ' therefore expected in that same role order; rows out of that order are never
            ' assigned.
            For Each Group In JSON.RoleGroup
                Dim g As New List(Of Dictionary(Of String, Object))
                Dim Role As String
                For Each Role In Group.Roles
                    Do While tblRoleGroup.Rows.Count > 0
                        Dim RoleRow As DataRow = tblRoleGroup.Rows(0)
                        If StrComp(RoleRow("Role"), Role, CompareMethod.Text) = 0 Then
                            ' Each person becomes a dictionary of every returned column plus an
                            ' empty Att string. _SaveEvent later reads that Att string one
                            ' character per attendance item.
                            Dim p As New Dictionary(Of String, Object)
                            Dim col As DataColumn
                            For Each col In tblRoleGroup.Columns
                                p.Add(col.ColumnName, RoleRow(col))
                            Next
                            p.Add("Att", "")
                            g.Add(p)
                            ' Removing the consumed row makes Rows(0) the next candidate, so each
                            ' returned row lands in at most one group.
                            tblRoleGroup.Rows.RemoveAt(0)
                        Else
                            Exit Do
                        End If
                    Loop
                Next
                Group.Persons = g
            Next

        End If

        'Add dates and return json
        JSON.EarliestDate = Format(EarliestDate, "d MMM yyyy")
        ' The resolved AttDate is passed in so it always appears among the options, even when it
        ' falls outside the generated range.
        JSON.DateSelOpt = _GetDateSelectionOptions(DateSelectionType, EarliestDate, AttDate, RefRow)
        SendJSON_Dynamic(ResultCodes.Success, "", JSON)
    End Sub

    ''' <summary>
    ''' Lists selectable dates newest first. It steps back from the current period by seven days
    ''' (weekly types) or one day (others) while the date is not before EarliestDate. Str starts
    ''' empty (upper bound -1), and the UBound &lt; 60 test stops at 61 generated entries. AttDate
    ''' is appended when no generated entry equals it exactly, time included.
    ''' </summary>
    Private Function _GetDateSelectionOptions(DateSelectionType As String, EarliestDate As Date, AttDate As Date, RefRow As DataRow) As String()
        Dim Str(-1) As String
        Dim CurDate As Date = Now()
        Dim AttDateFound As Boolean = False

        Select Case LCase(DateSelectionType)
            Case "weeklyend"
                CurDate = _GetLastDayOfLastWeek(Format(CurDate, "d MMM yyyy"))

                ' With an admin's six-month range, this yields about 26 Sundays. Weekly entries
                ' are at midnight, so an AttDate carrying a time of day never matches and gets
                ' appended.
                Do While CurDate >= EarliestDate And UBound(Str) < 60
                    ReDim Preserve Str(UBound(Str) + 1)
                    Str(UBound(Str)) = Format(CurDate, "d MMM yyyy")
                    If CurDate = AttDate Then AttDateFound = True
                    CurDate = CurDate.AddDays(-7)
                Loop

                If Not AttDateFound Then
                    ReDim Preserve Str(UBound(Str) + 1)
                    Str(UBound(Str)) = Format(AttDate, "d MMM yyyy")
                End If

            Case "weekly"
                CurDate = _GetFirstDayOfWeek(Format(CurDate, "d MMM yyyy"))

                Do While CurDate >= EarliestDate And UBound(Str) < 60
                    ReDim Preserve Str(UBound(Str) + 1)
                    Str(UBound(Str)) = Format(CurDate, "d MMM yyyy")
                    If CurDate = AttDate Then AttDateFound = True
                    CurDate = CurDate.AddDays(-7)
                Loop

                If Not AttDateFound Then
                    ReDim Preserve Str(UBound(Str) + 1)
                    Str(UBound(Str)) = Format(AttDate, "d MMM yyyy")
                End If

            Case Else
                ' Daily entries carry StartDate's time so they compare equal to an AttDate built
                ' the same way in LoadAtt. EarliestDate has no time, so the day equal to it is
                ' still included.
                CurDate = Format(CurDate, "d MMM yyyy") & " " & Format(NZDate(RefRow("StartDate"), Nothing), "hh:mm tt")

                Do While CurDate >= EarliestDate And UBound(Str) < 60
                    ReDim Preserve Str(UBound(Str) + 1)
                    Str(UBound(Str)) = Format(CurDate, "d MMM yyyy hh:mm tt")
                    If CurDate = AttDate Then AttDateFound = True
                    CurDate = CurDate.AddDays(-1)
                Loop

                If Not AttDateFound Then
                    ReDim Preserve Str(UBound(Str) + 1)
                    Str(UBound(Str)) = Format(AttDate, "d MMM yyyy hh:mm tt")
                End If

        End Select

        Return Str
    End Function

    ''' <summary>
    ''' Walks back one day at a time until the weekday equals LastDayOfWeek (Sunday by default). A
    ''' date already on that weekday is returned unchanged, so at most six steps are taken. Callers
    ''' pass formatted text, which converts to Date at midnight.
    ''' </summary>
    Private Function _GetLastDayOfLastWeek(Dt As Date, Optional LastDayOfWeek As DayOfWeek = DayOfWeek.Sunday) As Date
        Do While Dt.DayOfWeek <> LastDayOfWeek
            Dt = Dt.AddDays(-1)
        Loop
        Return Dt
    End Function

    ''' <summary>
    ''' Same walk as _GetLastDayOfLastWeek, stopping at Monday by default. A Monday input is
    ''' returned as is.
    ''' </summary>
    Private Function _GetFirstDayOfWeek(Dt As Date, Optional FirstDayOfWeek As DayOfWeek = DayOfWeek.Monday) As Date
        Do While Dt.DayOfWeek <> FirstDayOfWeek
            Dt = Dt.AddDays(-1)
        Loop
        Return Dt
    End Function

    ''' <summary>
    ''' AttDate is passed as both the event start and end, with empty reason and remarks and the
    ''' additional counts left at 0. A positive ID from _SaveEvent is success and is returned to the
    ''' client; anything else sends ErrMsg.
    ''' </summary>
    Private Sub SaveAtt(SubmittedJSON As String, Data As Object)
        Dim AttContactID As Integer
        Dim ErrMsg As String = ""

        AttContactID = _SaveEvent(Data.AttContactID, Data.RefAttContactID, Data.AttDate, Data.AttDate, "", "", SubmittedJSON, Data.GroupID, , , , , ErrMsg)

        If AttContactID > 0 Then
            SendJSON(ResultCodes.Success, "Attendance saved successfullly!", AttContactID)
        Else
            SendJSON(ResultCodes.UnknownError, ErrMsg)
        End If
    End Sub

End Class
