Imports Xunit

''' <summary>E-mail and SMS blasts to a group's roles: queued messages and their recipients.</summary>
Public Class MessagingTests

    ''' <summary>A group whose role Member has Ann (e-mail, no mobile) and Ben (both); returns (GroupID, TagName, admin login).</summary>
    Private Shared Function NewGroup() As (GroupID As Integer, Tag As String, Login As Integer)
        ' One unique value serves as group name and role tag, tying the group, its role and the
        ' recipient queries together.
        Dim Tag As String = Db.Unique("MEM")
        Dim GroupID As Integer = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName) VALUES (@p0); SELECT SCOPE_IDENTITY();", Tag))
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Member', 2)", GroupID, Tag)
        ' Neither person gets a login. Ann gets only Email1 below; Ben gets Email2 and a mobile,
        ' so his mail must go to Email2.
        Dim Ann As Integer = Db.NewPerson("Ann " & Tag), Ben As Integer = Db.NewPerson("Ben " & Tag)
        Db.Scalar("UPDATE tblCtcRoles SET Email1=@p2 WHERE RoleID=@p0; UPDATE tblCtcRoles SET Email2=@p3, Mobile='91110000' WHERE RoleID=@p1; " &
            "INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p4), (@p1, @p4)", Ann, Ben, "ann@example.org", "ben@example.org", Tag)
        Dim Login As Integer = Db.NewLoginID()
        ' The admin has a login, an e-mail and a mobile but no tag, so is not a recipient; every
        ' blast counts two.
        Dim Admin As Integer = Db.NewPerson("Admin " & Tag, Login)
        Db.Scalar("UPDATE tblCtcRoles SET Email1='admin@example.org', Mobile='98887777' WHERE RoleID=@p0", Admin)
        Return (GroupID, Tag, Login)
    End Function

    Private Shared Function Send(ByVal Page As String, ByVal Target As String, ByVal G As (GroupID As Integer, Tag As String, Login As Integer), ByVal Extra As Dictionary(Of String, String)) As String
        Dim Site As New Site(G.Login)
        Dim Url As String = Page & "?GroupID=" & G.GroupID
        ' __EVENTTARGET names the button and ChkRecipient$0 carries the tag as the first
        ' recipient. The subject is sent percent-encoded, and the stored subject is expected to
        ' read "Hello all".
        Dim Fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", Target}, {"ChkRecipient$0", G.Tag}, {"txtSubject", "Hello%20all"}}
        ' Runs after the defaults, so Extra can replace them.
        For Each F In Extra
            Fields(F.Key) = F.Value
        Next
        Return Site.PostBack(Url, Fields).Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub EmailBlastQueuesOneMessageForEveryMember()
        Dim G = NewGroup()
        ' rbnExURL selects the linked-URL message, whose address is txtUrlMsg.
        Dim Page As String = Send("EventCourseEmail.aspx", "btnSend", G, New Dictionary(Of String, String) From {{"Msg", "rbnExURL"}, {"txtUrlMsg", "http://example.org/news"}, {"txtReplyAdd", "admin@example.org"}})
        Assert.Contains("Your request is being processed", Page)
        ' Ordered by address, so Ann's row comes before Ben's.
        Dim Rows = Db.Table("SELECT C.Subject, C.URL, C.RecCount, I.ContactedVia FROM tblCtcContact C INNER JOIN tblCtcContactInfo I ON C.ContactID=I.ContactID " &
            "WHERE C.Medium='Email' AND I.RoleID IN (SELECT RoleID FROM tblCtcRoleTags WHERE TagName=@p0) ORDER BY I.ContactedVia", G.Tag)
        Assert.Equal(2, Rows.Rows.Count)
        Assert.Equal("Hello all", CStr(Rows.Rows(0)("Subject")))
        ' RecCount on the message is 2, one per tagged member.
        Assert.Equal(2, CInt(Rows.Rows(0)("RecCount")))
        Assert.Equal("ann@example.org", CStr(Rows.Rows(0)("ContactedVia")))
        Assert.Equal("ben@example.org", CStr(Rows.Rows(1)("ContactedVia")))
    End Sub

    <Fact>
    Public Sub EmailTestGoesToTheGivenAddresses()
        Dim G = NewGroup()
        Dim T1 As String = Db.Unique("t1") & "@example.org", T2 As String = Db.Unique("t2") & "@example.org"
        Send("EventCourseEmail.aspx", "btnTestSend", G, New Dictionary(Of String, String) From {{"Msg", "rbnExURL"}, {"txtUrlMsg", "http://example.org/news"}, {"txtTestSend", T1 & "," & T2}})
        ' Both addresses in the comma list are queued as P. The page reply is not checked.
        Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcContactInfo WHERE ContactedVia IN (@p0, @p1) AND Status='P'", T1, T2)))
    End Sub

    <Fact>
    Public Sub SmsBlastMarksMembersWithoutAMobile()
        Dim G = NewGroup()
        Assert.Contains("Your request is being processed", Send("EventCourseSMS.aspx", "btnSend", G, New Dictionary(Of String, String) From {{"txtmsg", "Meeting moved"}}))
        Dim Rows = Db.Table("SELECT I.Status, I.ContactedVia FROM tblCtcContact C INNER JOIN tblCtcContactInfo I ON C.ContactID=I.ContactID " &
            "WHERE C.Medium='SMS' AND C.Message='Meeting moved' AND I.RoleID IN (SELECT RoleID FROM tblCtcRoleTags WHERE TagName=@p0) ORDER BY I.Status", G.Tag)
        ' Ordered by Status, F sorts before P, so row 0 is Ann without a mobile and row 1 is Ben.
        Assert.Equal("F", CStr(Rows.Rows(0)("Status")))
        Assert.Equal("P", CStr(Rows.Rows(1)("Status")))
        Assert.Equal("91110000", CStr(Rows.Rows(1)("ContactedVia")))
    End Sub

    <Fact>
    Public Sub SubjectTypedInTheBrowserIsStoredAsTyped()
        Dim G = NewGroup()
        Dim Message As String = Db.Unique("Agenda ")
        Using Browser As New Browser(G.Login)
            Browser.Open("EventCourseSMS.aspx?GroupID=" & G.GroupID)
            ' Clicking the tag's checkbox posts the page back, so this waits until the old page is
            ' replaced.
            Browser.PostBack("input[value='" & G.Tag & "']")
            ' The plus, percent and ampersand would be changed if the form were not encoded
            ' properly; the stored subject must match exactly.
            Browser.Type("txtSubject", "C++ meetup: 100% free & open")
            Browser.Type("txtmsg", Message)
            Browser.Click("#btnSend")
            ' Accepts the confirm dialog, whose text gives the recipient count as the page spells
            ' it.
            Assert.Contains("sent out to 2 recepients", Browser.Answer())
            ' Waits for the reply page before the browser closes, so the send has finished when
            ' the database is read.
            Browser.WaitFor(Function(D) D.PageSource.Contains("Your request is being processed"))
        End Using
        ' The unique message finds this test's row.
        Assert.Equal("C++ meetup: 100% free & open", CStr(Db.Scalar("SELECT Subject FROM tblCtcContact WHERE Medium='SMS' AND Message=@p0", Message)))
    End Sub

    <Fact>
    Public Sub PagesNeedAGroup()
        ' Without GroupID the whole body is the message.
        Assert.Equal("Missing GroupID - cannot continue.", New Site().GetText("EventCourseSMS.aspx"))
    End Sub

End Class
