Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Attendance v1 and v2: a group with a leader who takes attendance and two regulars.</summary>
Public Class AttendanceTests
    Private ReadOnly GroupID As Integer
    Private ReadOnly Name As String = Db.Unique("Cell ")
    ''' <summary>
    ''' Both login ids are made at field initialisation, which runs before the constructor body, so
    ''' the constructor can attach people to them.
    ''' </summary>
    Private ReadOnly LeaderLogin As Integer = Db.NewLoginID()
    Private ReadOnly MemberLogin As Integer = Db.NewLoginID()
    Private ReadOnly Leader As Site

    Public Sub New()
        GroupID = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName, GroupType) VALUES (@p0, 'Cell'); SELECT SCOPE_IDENTITY();", Name))
        ' There are three roles, each with its own tag: -L for Leader, -M for Member and -N for
        ' New Friend. The impression-card test expects a new friend to end up tagged -N.
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Leader', 4), (@p2, @p0, 'Member', 2), (@p3, @p0, 'New Friend', 0)", GroupID, Name & "-L", Name & "-M", Name & "-N")
        Dim LeaderRole = Db.NewPerson("Lee " & Name, LeaderLogin)
        Dim Ann = Db.NewPerson("Ann " & Name, MemberLogin)
        Dim Ben = Db.NewPerson("Ben " & Name)
        ' Ann and Ben share the -M tag. The save tests expect exactly two ticked regular entries.
        Db.Scalar("INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p3), (@p1, @p4), (@p2, @p4)", LeaderRole, Ann, Ben, Name & "-L", Name & "-M")
        ' Only the leader is signed in by default. MemberLogin is used separately in the read-only
        ' test.
        Leader = New Site(LeaderLogin)
    End Sub

    Private Shared Function Html(ByVal Response As Net.Http.HttpResponseMessage) As String
        Return Response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>The page after choosing the event name, as the Subject box posts back.</summary>
    Private Function ChooseEvent(ByVal Page As String) As String
        ' Posting Subject as __EVENTTARGET acts as the Subject box's own postback. The reply
        ' carries the regulars grid for that event, which later posts build on.
        Return Html(Leader.PostBack(Page & "?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"__EVENTTARGET", "Subject"}, {"Subject", "Cell Group Meeting"}}))
    End Function

    ''' <summary>Ticks everyone of the regulars grid as present after the meeting, counts 3 more and saves.</summary>
    Private Function SaveAllPresent(ByVal Page As String, ByVal Form As String) As String
        ' AddnAtt1 "3" records three further attendees. The history total therefore becomes 2
        ' ticked plus 3, which is 5.
        Dim Fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnSave"}, {"AddnAtt1", "3"}}
        ' The pattern finds each regulars-grid input named txtPost, optionally followed by one
        ' digit, whose rendered value is "0", and sets it to "P". Inputs holding any other value
        ' are not posted as changed.
        For Each M As Match In Regex.Matches(Form, "name=""(dgRegulars\$[^""]*\$txtPost\d?)""[^>]*value=""0""")
            Fields(M.Groups(1).Value) = "P"
        Next
        ' The chosen-event page is passed along so the save follows on from it.
        Return Html(Leader.PostBack(Page & "?GroupID=" & GroupID, Fields, Form))
    End Function

    Private Function EventID() As Integer
        ' MAX takes the highest ContactID for the group, which is the event saved last as long as
        ' later saves get higher ids.
        Return CInt(Db.Scalar("SELECT MAX(ContactID) FROM tblAttendanceType WHERE GroupID=@p0", GroupID))
    End Function

    <Fact>
    Public Sub TakeAttendance_SavesTheTickedRegulars_ShowsThemOnReopenAndInHistory()
        Dim Form = ChooseEvent("EventAttendance.aspx")
        Assert.Contains("Ann " & Name, Form)
        Assert.Contains("Ben " & Name, Form)
        Assert.Contains("Attendance successfully saved", SaveAllPresent("EventAttendance.aspx", Form))
        Dim CID = EventID()
        ' The two ticked regulars must give two rows whose Status ends in PRR; the underscore in
        ' LIKE matches any first character.
        Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcContactInfo WHERE ContactID=@p0 AND Status LIKE '_PRR'", CID)))
        ' The count of 3 must be stored with no reason for a meeting not held.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblAttendanceType WHERE ContactID=@p0 AND AddnAtt1=3 AND ISNULL(NoEventReason, '')=''", CID)))
        Dim Reopened = Leader.GetText("EventAttendance.aspx?GroupID=" & GroupID & "&CID=" & CID)
        ' Reopening the event must show both regulars' inputs as "P" again.
        Assert.Equal(2, Regex.Matches(Reopened, "name=""dgRegulars\$[^""]*\$txtPost\d?""[^>]*value=""P""").Count)
        Dim History = Leader.GetText("AttendanceHistory.aspx?GroupID=" & GroupID)
        Assert.Contains("EventAttendance.aspx?GroupID=" & GroupID & "&amp;CID=" & CID, History)
        ' The total cell must read 5, with an optional "0 / " before it.
        Assert.Matches("id=""dgAttendanceHistory_i0_lblTotal"">(0 / )?5<", History)
        Dim Visitor = Db.NewPerson("Vic " & Name)
        ' A 'Non Member' role with tag -X and one person on it is added only after the event was
        ' saved.
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Non Member', 0); INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p2, @p1)", GroupID, Name & "-X", Visitor)
        ' Posting Resync on the reopened event must bring that late-tagged person into the event
        ' with Status 00IM.
        Leader.PostBack("EventAttendance.aspx?GroupID=" & GroupID & "&CID=" & CID, New Dictionary(Of String, String) From {{"__EVENTTARGET", "Resync"}}, Reopened)
        Assert.Equal("00IM", CStr(Db.Scalar("SELECT Status FROM tblCtcContactInfo WHERE ContactID=@p0 AND RoleID=@p1", CID, Visitor)))
    End Sub

    <Fact>
    Public Sub MeetingNotHeld_SavesItsReasonWithoutCounts_AndShowsItOnReopen()
        Dim Reason = "No meeting - public holiday"
        ' A reason is posted together with AddnAtt1 3, but the stored AddnAtt1 must be 0. Giving a
        ' reason drops the count.
        Dim Saved = Html(Leader.PostBack("EventAttendance.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnSave"}, {"cmbNoEventReason", Reason}, {"AddnAtt1", "3"}}, ChooseEvent("EventAttendance.aspx")))
        Assert.Contains("Attendance successfully saved", Saved)
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblAttendanceType WHERE ContactID=@p0 AND AddnAtt1=0 AND NoEventReason=@p1", EventID(), Reason)))
        ' On reopen, the saved reason must be the selected option.
        Assert.Contains("<option value=""" & Reason & """ selected=""selected"">", Leader.GetText("EventAttendance.aspx?GroupID=" & GroupID & "&CID=" & EventID()))
    End Sub

    <Fact>
    Public Sub History_DeletesAnEvent()
        SaveAllPresent("EventAttendance.aspx", ChooseEvent("EventAttendance.aspx"))
        Dim CID = EventID()
        ' Item i0 is the only event of this fresh group.
        Dim Reply = Html(Leader.PostBack("AttendanceHistory.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"__EVENTTARGET", "dgAttendanceHistory$i0$lbnDelete"}}))
        Assert.Contains("Record deleted successfully", Reply)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcContactInfo WHERE ContactID=@p0", CID)))
        ' Deleting from history must remove both the attendance rows and the event's contact row.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcContact WHERE ContactID=@p0", CID)))
    End Sub

    <Fact>
    Public Sub MemberWhoMayNotTakeAttendance_SeesThePageReadOnly()
        Dim Member As New Site(MemberLogin)
        ' Ann signs in with her own login. She is tagged only -M, not -L.
        Dim Page = Html(Member.PostBack("EventAttendance.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"__EVENTTARGET", "Subject"}, {"Subject", "Cell Group Meeting"}}))
        Assert.Contains("Ann " & Name, Page)
        ' The page must render a Close button but no save button.
        Assert.DoesNotContain("name=""btnSave""", Page)
        Assert.Contains("value=""Close""", Page)
        Assert.DoesNotContain("New attendance", Member.GetText("AttendanceHistory.aspx?GroupID=" & GroupID))
        ' Without GroupID the page answers with exactly this text and no form.
        Assert.Equal("Missing GroupID - cannot continue.", Member.GetText("EventAttendance.aspx"))
    End Sub

    <Theory>
    <InlineData("EventAttendance.aspx")>
    <InlineData("EventAttendance3.aspx")>
    Public Sub NewFriendFromTheImpressionCard_IsAddedAndSavedAsNewFriend(ByVal Page As String)
        Dim Friend1 = Db.NewPerson("Fay " & Name)
        Dim Form = ChooseEvent(Page)
        ' The post carries no event target. Only __EVENTARGUMENT names the handler and the
        ' person's role id after the colon.
        Form = Html(Leader.PostBack(Page & "?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"__EVENTARGUMENT", "_LoadIntegrationGuest:" & Friend1}}, Form))
        Assert.Contains("New Friend Fay " & Name & " added/updated.", Form)
        ' dgIGNew$i0$txtPost is the input of the first row in the new-friend grid that the
        ' previous step filled.
        Dim Fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "btnSave"}, {"dgIGNew$i0$txtPost", "P"}}
        Dim Saved = Html(Leader.PostBack(Page & "?GroupID=" & GroupID, Fields, Form))
        Assert.Contains("Attendance successfully saved", Saved)
        Assert.Equal("0PIN", CStr(Db.Scalar("SELECT Status FROM tblCtcContactInfo WHERE ContactID=@p0 AND RoleID=@p1", EventID(), Friend1)))
        ' The guest must be saved with Status 0PIN and tagged -N exactly once, which makes them a
        ' member of the group as New Friend.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags WHERE RoleID=@p0 AND TagName=@p1", Friend1, Name & "-N")))
    End Sub

    <Fact>
    Public Sub ChangeEventDate_V1AndV2()
        ' The event is saved through EventAttendance3.aspx. Its history page, AttendanceHistory2,
        ' links to EventAttendanceDate2 instead.
        SaveAllPresent("EventAttendance3.aspx", ChooseEvent("EventAttendance3.aspx"))
        Dim CID = EventID()
        Dim History = Leader.GetText("AttendanceHistory2.aspx?GroupID=" & GroupID)
        Assert.Contains("EventAttendanceDate2.aspx?GroupID=" & GroupID & "&amp;CID=" & CID, History)
        Dim Day = Date.Today.AddDays(-3)
        Dim Page = "EventAttendanceDate.aspx?GroupID=" & GroupID & "&CID=" & CID
        ' The first date page also takes Subject, and the test checks that Subject is stored.
        Dim Reply = Html(Leader.PostBack(Page, New Dictionary(Of String, String) From {{"btnSave", "Save"}, {"Subject", "Sunday Service"}, {"dtFrom", Day.ToString("yyyy-MM-dd") & "T10:00"}, {"dtTo", Day.ToString("yyyy-MM-dd") & "T12:00"}}))
        Assert.Contains("Attendance details successfully updated", Reply)
        Assert.Equal("Sunday Service", CStr(Db.Scalar("SELECT Subject FROM tblCtcContact WHERE ContactID=@p0", CID)))
        Page = "EventAttendanceDate2.aspx?GroupID=" & GroupID & "&CID=" & CID
        ' An end at 18:00, before the 19:00 start, must be refused without saving.
        Reply = Html(Leader.PostBack(Page, New Dictionary(Of String, String) From {{"btnSave", "Save"}, {"dtFrom", Day.ToString("yyyy-MM-dd") & "T19:00"}, {"dtTo", Day.ToString("yyyy-MM-dd") & "T18:00"}}))
        Assert.Contains("Event Date Range Invalid", Reply)
        Reply = Html(Leader.PostBack(Page, New Dictionary(Of String, String) From {{"btnSave", "Save"}, {"dtFrom", Day.ToString("yyyy-MM-dd") & "T19:00"}, {"dtTo", Day.ToString("yyyy-MM-dd") & "T21:00"}}))
        Assert.Contains("Attendance date successfully updated", Reply)
        ' Date.Today has no time part, so AddHours(19) is exactly the posted 19:00 start.
        Assert.Equal(Day.AddHours(19), CDate(Db.Scalar("SELECT TargetDate FROM tblCtcContact WHERE ContactID=@p0", CID)))
        Reply = Html(Leader.PostBack("AttendanceHistory2.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {
            {"__EVENTTARGET", "dgAttendanceHistory$i0$lbnDelete"}, {"dteFrom", "2026-11-01"}}))
        Assert.Contains("Record deleted successfully", Reply)
    End Sub

    <Fact>
    Public Sub InitModule_ReadsHasPreAndPostFromTheLookupTable()
        ' Finally removes the lookup row even when an assertion fails, so later tests see the
        ' module without it.
        Try
            Db.Scalar("DELETE FROM tblAttLookup WHERE LookupCat='Attendance' AND LookupKey='HasPreAndPost'; INSERT INTO tblAttLookup (LookupCat, LookupKey, Description) VALUES ('Attendance', 'HasPreAndPost', '1')")
            ' InitModule.ashx must answer OK after rereading the lookup. Only then does the page
            ' show the pre-check buttons.
            Assert.Equal("OK", Leader.GetText("InitModule.ashx"))
            Assert.Contains("id=""chkPreRBtns""", ChooseEvent("EventAttendance.aspx"))
        Finally
            Db.Scalar("DELETE FROM tblAttLookup WHERE LookupCat='Attendance' AND LookupKey='HasPreAndPost'")
        End Try
        ' InitModule is called again after the row is gone, so the module drops the setting and
        ' the buttons disappear.
        Assert.Equal("OK", Leader.GetText("InitModule.ashx"))
        Assert.DoesNotContain("id=""chkPreRBtns""", ChooseEvent("EventAttendance.aspx"))
    End Sub
End Class
