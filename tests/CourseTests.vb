Imports System.IO
Imports System.Text.Json
Imports Xunit

''' <summary>A course group with a Participant and a Leader role, its leader signed in, and its set-up saved.</summary>
Public Class CourseFixture
    ''' <summary>
    ''' Set in the constructor below. xUnit builds one CourseFixture for the whole CourseTests
    ''' class, so every test there shares this group and any registrations the other tests add to
    ''' it.
    ''' </summary>
    Public ReadOnly GroupID As Integer
    ''' <summary>
    ''' Drawn from Db.NewLoginID, between 100000 and 900000000, so each fixture's leader signs in
    ''' under a login of its own.
    ''' </summary>
    Public ReadOnly LeaderLogin As Integer = Db.NewLoginID()
    ''' <summary>
    ''' "Alpha " plus ten hex digits. It serves as the group name and as the stem of the role tags
    ''' Title-P and Title-L. Pages, lists and exports are searched for it, so a Contains check finds
    ''' only this fixture's course.
    ''' </summary>
    Public ReadOnly Title As String = Db.Unique("Alpha ")

    Public Sub New()
        ' SCOPE_IDENTITY returns a numeric value, which CInt turns into the new group's id.
        GroupID = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName, GroupType) VALUES (@p0, 'Course'); SELECT SCOPE_IDENTITY();", Title))
        ' The Participant and Leader rows share GroupID (@p0) but get separate tags. The Leader
        ' tag, Title-L, is the one given to the leader's role next.
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Participant', 2), (@p2, @p0, 'Leader', 4)", GroupID, Title & "-P", Title & "-L")
        Dim Leader As Integer = Db.NewPerson("Leader " & Title, LeaderLogin)
        ' Gives the leader's role a unique Email1 and tags it Title-L. That makes this person the
        ' group's leader, whom GetGroupMembersByGroup and the sign-up mail are later checked
        ' against.
        Db.Scalar("UPDATE tblCtcRoles SET Email1=@p1 WHERE RoleID=@p0; INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p2)", Leader, Db.Unique("lead") & "@example.org", Title & "-L")
        ' Saved as the leader, and later tests depend on these values. MaxSize "2" is the capacity
        ' FullCourseTakesNoMore fills. StartDate 5 Jan 2090 comes back as "1/5/2090" and falls in
        ' the Jan 2090 search window. RegCloseDate 1 Jan 2090 shows as "1/1/2090". "Title
        ' evenings" is looked for on the details page and in mail.
        Dim Reply = New Site(LeaderLogin).Json("JSON.ashx", "UpdateDetails", "{""EventGID"":" & GroupID & ",""LongDesc"":""" & Title & " evenings"",""Duration"":""10 weeks"",""MoreDetailURL"":"""",""CustomSignupURL"":""""," &
            """MaxSize"":""2"",""StartDate"":""5 Jan 2090"",""EndDate"":""15 Mar 2090"",""RegOpenDate"":""1 Dec 2020"",""RegCloseDate"":""1 Jan 2090"",""FinCenter"":""Main"",""EventType"":""Course"",""WaitingListRole"":""""}")
        ' The whole reply goes into the exception, so a failed set-up stops every test in the
        ' class with the handler's own answer.
        If Reply.GetProperty("ResultMsg").GetString() <> "Update Successfully" Then Throw New InvalidOperationException(Reply.ToString())
    End Sub

    ''' <summary>
    ''' Posts CourseRegister as whoever Site is and returns the raw reply for the caller to check.
    ''' FirstName is pasted into the JSON and the e-mail address unescaped, so it must not contain
    ''' quotes or backslashes.
    ''' </summary>
    Public Function Register(ByVal Site As Site, ByVal FirstName As String) As JsonElement
        Return Site.Json("JSON.ashx", "CourseRegister", "{""GroupID"":" & GroupID & ",""UserName"":""u"",""FirstName"":""" & FirstName & """,""LastName"":""Tan"",""EmailAddress"":""" & FirstName & "@example.org""," &
            """ContactNumber"":""61234567"",""Mobile"":""91234567"",""EntityKey"":""S1234567D"",""RoleName"":""Participant""}")
    End Function
End Class

''' <summary>Event set-up, course sign-up, v1 registration and the CSV exports.</summary>
Public Class CourseTests
    Implements IClassFixture(Of CourseFixture)

    Private ReadOnly Course As CourseFixture

    Public Sub New(ByVal Course As CourseFixture)
        Me.Course = Course
    End Sub

    ''' <summary>
    ''' Unwraps Data.Tbl. GetProperty throws KeyNotFoundException when a reply has no table, so a
    ''' refusal fails the test at this point.
    ''' </summary>
    Private Function Tbl(ByVal Reply As JsonElement) As JsonElement
        Return Reply.GetProperty("Data").GetProperty("Tbl")
    End Function

    <Fact>
    Public Sub SetUpIsShownOnTheDetailsPage()
        Dim Page As String = New Site().GetText("EventDetails.aspx?GroupID=" & Course.GroupID)
        ' "1/1/2090" is RegCloseDate, 1 Jan 2090, written month first. The start date, 5 Jan,
        ' would read "1/5/2090".
        Assert.Contains(Course.Title & " evenings", Page)
        Assert.Contains("1/1/2090", Page)
        ' Asked anonymously, so the course details are readable without a login.
        Assert.Contains(Course.Title, Tbl(New Site().Json("JSON.ashx", "CourseDetails", "{""EventGID"":" & Course.GroupID & "}")).ToString())
    End Sub

    <Fact>
    Public Sub SetUpNeedsALogin()
        Dim Reply = New Site().Json("JSON.ashx", "UpdateDetails", "{""EventGID"":" & Course.GroupID & "}")
        ' A body holding only EventGID is enough. The refusal code 10001 comes back before
        ' anything is saved; HandlerTests pairs it with "Not logged in".
        Assert.Equal(10001, Reply.GetProperty("ResultCode").GetInt32())
    End Sub

    <Fact>
    Public Sub SetUpPageListsTheLookupsAndRoles()
        Dim Site As New Site(Course.LeaderLogin)
        Assert.Contains("Leader", Site.GetText("OverallRegisterDetails.aspx?GroupID=" & Course.GroupID))
        Assert.Contains("Main", Tbl(Site.Json("JSON.ashx", "FinCenter")).GetProperty("Rows").ToString())
        ' The second cell of the first row holds the group's name.
        Assert.Equal(Course.Title, Tbl(Site.Json("JSON.ashx", "GetGroupDesc", "{""EGID"":" & Course.GroupID & "}")).GetProperty("Rows")(0)(1).GetString())
    End Sub

    <Fact>
    Public Sub DatesAndFeesAreSavedPerRole()
        Dim Site As New Site(Course.LeaderLogin)
        Dim Url As String = "RegisterDateFees.aspx?GroupID=" & Course.GroupID
        Dim Page As String = Site.GetText(Url)
        ' The button's name and value are posted so the page treats this as a Save click.
        Dim Fields As New Dictionary(Of String, String) From {{"btnRegister", "Save"}}
        ' The grid's input names are taken from the fetched HTML rather than hard-coded. Only the
        ' first RegDate1 field is set, while the loop below gives every RegFees1 field, one per
        ' role row, the fee 35.
        Dim Header As String = System.Text.RegularExpressions.Regex.Match(Page, "name=""(dgRegDateFees[^""]*RegDate1)""").Groups(1).Value
        Fields(Header) = "1 Oct 2020"
        For Each M As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(Page, "name=""(dgRegDateFees[^""]*RegFees1)""")
            Fields(M.Groups(1).Value) = "35"
        Next
        ' The HTML fetched by the first GET is passed along with the fields.
        Assert.Contains("Register Successful", Site.PostBack(Url, Fields, Page).Content.ReadAsStringAsync().Result)
        ' Checks the Participant row for the first date sequence; RegSeq=1 matches the RegDate1
        ' and RegFees1 fields.
        Assert.Equal(35D, CDec(Db.Scalar("SELECT RegFees FROM tblCtcRegDateFees WHERE EventGID=@p0 AND RoleName='Participant' AND RegSeq=1", Course.GroupID)))
        Assert.Contains("Participant ($35", Site.GetText("EventSignup.aspx?GID=" & Course.GroupID))
        ' Reuses the same fields and the original page, so the only change in the second post is
        ' the bad date. The page must answer with its validation text.
        Fields(Header) = "not a date"
        Assert.Contains("is not a date", Site.PostBack(Url, Fields, Page).Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub AvailableCoursesAreFoundByDate()
        Dim Site As New Site
        ' The Jan 2090 window holds the 5 Jan start date. A 1990 window holds no course and gets
        ' code 10011 instead of an empty table.
        Assert.Contains(Course.Title, Site.Json("JSON.ashx", "GetAvailCourses", "{""DateFrom"":""1 Jan 2090"",""DateTo"":""31 Jan 2090""}").ToString())
        Assert.Equal(10011, Site.Json("JSON.ashx", "GetAvailCourses", "{""DateFrom"":""1 Jan 1990"",""DateTo"":""2 Jan 1990""}").GetProperty("ResultCode").GetInt32())
        ' Custom format under the current culture, e.g. 03-Feb-2025. The search page must show
        ' today's date.
        Assert.Contains(Now.ToString("dd-MMM-yyyy"), Site.GetText("EventSearch.aspx"))
    End Sub

    <Fact>
    Public Sub CourseSignUpRegistersAndMailsTheLeader()
        Dim Site As New Site
        Dim Name As String = Db.Unique("Amy")
        ' Registered anonymously; course sign-up needs no login.
        Assert.Contains("you are registered", Course.Register(Site, Name).GetProperty("ResultMsg").GetString())
        ' Status "C" is the list the new registration is expected in.
        Assert.Contains(Name, Site.Json("JSON.ashx", "EvtRegList", "{""EGID"":" & Course.GroupID & ",""Status"":""C""}").ToString())
        ' Four levels up from the test binaries. With the usual bin/configuration/framework output
        ' folders under tests, that is the folder holding src.
        Dim Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
        ' Any .eml file holding this course's long description passes. The title is unique, so
        ' mail from earlier runs cannot match, but mail from another test in this fixture can.
        Assert.Contains(Directory.GetFiles(Path.Combine(Root, "src", "App_Data", "Mail"), "*.eml"), Function(F) File.ReadAllText(F).Contains(Course.Title & " evenings"))
    End Sub

    <Fact>
    Public Sub NewVisitorSignsUpInTheBrowser()
        ' Uses a fixture of its own rather than the shared two-seat course, so this sign-up and
        ' the fill-up test cannot take each other's seats.
        Dim Own As New CourseFixture, Name As String = Db.Unique("Eve")
        Using Browser As New Browser
            Browser.Open("EventSignup.aspx?GID=" & Own.GroupID)
            ' Tuples of element id and text. Browser.Type clears each box before typing.
            For Each F In {("txtusername", Name & "@example.org"), ("txtfirstname", Name), ("txtlastname", "Tan"), ("txtnric", "S7654321A"), ("txtcontactno", "61234567"), ("txtmobile", "91234567"), ("txtemailaddress", Name & "@example.org")}
                Browser.Type(F.Item1, F.Item2)
            Next
            Browser.Click("button[onclick='signUp()']")
            ' The result is written by the page's script, so TextOf waits up to 30 seconds for the
            ' element to get text.
            Assert.Contains("you are registered", Browser.TextOf("result"))
        End Using
        ' Exactly one row, so the click registered once.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRegistration WHERE EventGID=@p0 AND FirstName=@p1", Own.GroupID, Name)))
        Dim Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
        Assert.Contains(Directory.GetFiles(Path.Combine(Root, "src", "App_Data", "Mail"), "*.eml"), Function(F) File.ReadAllText(F).Contains(Own.Title & " evenings"))
    End Sub

    <Fact>
    Public Sub FullCourseTakesNoMore()
        Dim Site As New Site
        ' The replies are not checked. Whatever other tests have already registered, after two
        ' more attempts the two-seat course is full either way.
        For i As Integer = 1 To 2
            Course.Register(Site, Db.Unique("Fill"))
        Next
        Assert.Equal("Sorry, this course is full.", Course.Register(Site, "Late").GetProperty("ResultMsg").GetString())
    End Sub

    <Fact>
    Public Sub PublicSignUpFormSavesAgainstTheEvent()
        Dim Site As New Site
        Dim Name As String = Db.Unique("Ben")
        ' The page is posted without being fetched first; the button's name and value mark it as
        ' the Save click.
        Dim Fields As New Dictionary(Of String, String) From {{"btnSave", "Sign up"}}
        For Each F In {"txtlastname", "txtorganisation", "txtdestination", "txtcontactno", "txtpostalcode", "txtbuildingname", "txtunitno", "txtblock", "txtcountry", "txtstreet"}
            ' Every other text field gets the placeholder "x".
            Fields(F) = "x"
        Next
        Fields("txtfirstname") = Name
        Fields("txtemailaddress") = "ben@example.org"
        Assert.Contains("Save successful", Site.PostBack("Event_Signup.aspx?ID=" & Course.GroupID, Fields).Content.ReadAsStringAsync().Result)
        ' The row is found by the unique first name; its EventGID must be the ID passed in the
        ' query string.
        Assert.Equal(Course.GroupID, CInt(Db.Scalar("SELECT EventGID FROM tblCtcRegistration WHERE FirstName=@p0", Name)))
    End Sub

    <Fact>
    Public Sub ConferenceRegistrationKeepsItsExtraFields()
        Dim Site As New Site(Course.LeaderLogin)
        ' Sent as the leader. Diet is not a standard field, which is why it is checked in the
        ' export.
        Dim Reply = Site.Json("JSON.ashx", "RegisterConference", "{""EGID"":" & Course.GroupID & ",""RegDetails"":[{""FieldName"":""given_name"",""FieldData"":""Cy""},{""FieldName"":""contact"",""FieldData"":""9123 4567""},{""FieldName"":""Diet"",""FieldData"":""Halal""}]}")
        ' Data carries the new RegID as a string.
        Dim RegID As Integer = CInt(Reply.GetProperty("Data").GetString())
        ' Spaces are stripped in the query, so "9123 4567" passes whether or not the server keeps
        ' the space it was sent with.
        Assert.Equal("91234567", CStr(Db.Scalar("SELECT REPLACE(Mobile,' ','') FROM tblCtcRegistration WHERE RegID=@p0", RegID)))
        Dim Csv As String = Site.GetText("ExportEventData.ashx?EGID=" & Course.GroupID)
        ' The export quotes every value, so the extra field's name and value both appear quoted.
        Assert.Contains("""Diet""", Csv)
        Assert.Contains("""Halal""", Csv)
    End Sub

    <Fact>
    Public Sub RegistrationWithoutALoginIsRefusedAndStoresNothing()
        Dim Name As String = Db.Unique("Anon")
        For Each Action As String In {"RegisterConference", "Register"}
            Dim Reply = New Site().Json("JSON.ashx", Action, "{""EGID"":" & Course.GroupID & ",""RegCat"":""Participant"",""RegDetails"":[{""FieldName"":""given_name"",""FieldData"":""" & Name & """},{""FieldName"":""Diet"",""FieldData"":""Halal""}]}")
            ' StartsWith allows text after the refusal.
            Assert.StartsWith("Login is required", Reply.GetProperty("ResultMsg").GetString())
        Next
        ' The shared unique name proves neither action stored a row before refusing.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRegistration WHERE FirstName=@p0", Name)))
    End Sub

    <Fact>
    Public Sub RegisteringAMemberRunsTheSignUpProcedure()
        Dim Login As Integer = Db.NewLoginID()
        Dim Name As String = Db.Unique("Dee")
        ' Adds a role with an empty Email1, so the lookups below also run with such a role
        ' present.
        Db.Scalar("UPDATE tblCtcRoles SET Email1='' WHERE RoleID=@p0", Db.NewPerson(Db.Unique("Blank")))
        Dim RoleID As Integer = Db.NewPerson(Name, Login)
        Dim Site As New Site(Login)
        ' The signed-in person's display name is expected in the second cell of the first row.
        Assert.Equal(Name, Tbl(Site.Json("JSON.ashx", "GetMembers")).GetProperty("Rows")(0)(1).GetString())
        Assert.Contains(Name, Site.Json("JSON.ashx", "GetVisitorInfo", "{""DisplayName"":""" & Name & """}").ToString())
        ' A Username of "nobody" and, next, an empty one still bring back the signed-in person.
        ' The answer follows the session's login, not the name sent.
        Assert.Contains(Name, Site.Json("JSON.ashx", "EvtLoginInfo", "{""Username"":""nobody""}").ToString())
        Assert.Contains(Name, Site.Json("JSON.ashx", "EventLogin", "{""Username"":""""}").ToString())
        ' The member field names the signed-in person; code 0 means the registration was accepted.
        Dim Reply = Site.Json("JSON.ashx", "Register", "{""EGID"":" & Course.GroupID & ",""RegCat"":""Participant"",""RegDetails"":[{""FieldName"":""full_name"",""FieldData"":""" & Name & """},{""FieldName"":""member"",""FieldData"":""" & Name & """}]}")
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        Dim RegID As Integer = CInt(Db.Scalar("SELECT RegID FROM tblCtcRegistration WHERE DisplayName=@p0", Name))
        ' The registration must carry the member's RoleID, linking it to the existing person
        ' rather than to a new one.
        Assert.Equal(RoleID, CInt(Db.Scalar("SELECT RoleID FROM tblCtcRegistration WHERE RegID=@p0", RegID)))
        Assert.Contains(Name, Site.GetText("ExportParticipantData.ashx?EGID=" & Course.GroupID))
        ' RID is sent as a string.
        Assert.Equal(0, Site.Json("JSON.ashx", "EvtConfirm", "{""EGID"":" & Course.GroupID & ",""RID"":""" & RegID & """}").GetProperty("ResultCode").GetInt32())
        ' After confirmation the registration appears in the "A" list as Confirmed.
        Assert.Contains("Confirmed", Site.Json("JSON.ashx", "EvtRegList", "{""EGID"":" & Course.GroupID & ",""Status"":""A""}").ToString())
        Assert.Contains("""A""", Site.Json("JSON.ashx", "GetEvtStatus", "{""EGID"":" & Course.GroupID & "}").ToString())
    End Sub

    <Fact>
    Public Sub RegistrationLookupsAnswerForTheEvent()
        Dim Site As New Site(Course.LeaderLogin)
        Assert.Equal("Course", Site.Json("JSON.ashx", "GetEventType", "{""EGID"":" & Course.GroupID & "}").GetProperty("Data").GetString())
        ' StartsWith, as the date may be followed by a time.
        Assert.StartsWith("1/5/2090", Site.Json("JSON.ashx", "GetEventDate", "{""EGID"":" & Course.GroupID & "}").GetProperty("Data").GetString())
        ' EGID 0 matches no event and is answered with code 10023.
        Assert.Equal(10023, Site.Json("JSON.ashx", "GetEventType", "{""EGID"":0}").GetProperty("ResultCode").GetInt32())
        Assert.Contains(Course.Title, Site.Json("JSON.ashx", "GetLoginGroups").ToString())
        Assert.Contains(Course.Title, Site.Json("JSON.ashx", "GetRegListing").ToString())
        Assert.Contains("English", Site.Json("JSON.ashx", "GetRegLang").ToString())
        ' An empty RegType with the EGID still lists the fixture's Leader role.
        Assert.Contains("Leader", Site.Json("JSON.ashx", "GetRegCategory", "{""RegType"":"""",""EGID"":" & Course.GroupID & "}").ToString())
        Assert.Contains("Leader " & Course.Title, Site.Json("JSON.ashx", "GetGroupMembersByGroup", "{""GroupID"":" & Course.GroupID & "}").ToString())
    End Sub

End Class
