Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Visitor cards and impressions: an usher who leads a cell group, and a friend of the visitors.</summary>
Public Class VisitorCardTests
    ''' <summary>
    ''' A new cell group is created for each test, since xUnit builds a new instance per test.
    ''' </summary>
    Private ReadOnly GroupID As Integer
    ''' <summary>
    ''' Unique suffix added to every visitor name, so NewRole's lookup by first name finds only this
    ''' test's person.
    ''' </summary>
    Private ReadOnly Name As String = Db.Unique("Card")
    Private ReadOnly PalRole As Integer
    Private ReadOnly Usher As Site
    ''' <summary>
    ''' Event dates go into the card URLs in day, short month, year form.
    ''' </summary>
    Private ReadOnly Today As String = Date.Today.ToString("d MMM yyyy")

    Public Sub New()
        Dim Login = Db.NewLoginID()
        GroupID = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName, GroupType) VALUES (@p0, 'Cell'); SELECT SCOPE_IDENTITY();", Name))
        ' Creates two roles. Leader (bitmask 4) is tagged Name-L for the usher. Non Member
        ' (bitmask 0) is tagged Name-NM, and one customer card is expected to give it to a
        ' visitor.
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Leader', 4), (@p2, @p0, 'Non Member', 0)", GroupID, Name & "-L", Name & "-NM")
        Db.Scalar("INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p1)", Db.NewPerson("Usher " & Name, Login), Name & "-L")
        ' The pal has no login and serves only as the other side of a relationship.
        PalRole = Db.NewPerson("Pal " & Name)
        Usher = New Site(Login)
    End Sub

    Private Shared Function Html(ByVal Response As HttpResponseMessage) As String
        Return Response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Builds a card address for a cell group meeting today from 19:30 to 21:30. A RoleID adds RID
    ''' to reopen an existing visitor. The times are escaped because they contain spaces and colons.
    ''' </summary>
    Private Function CardUrl(ByVal Page As String, Optional ByVal RoleID As Integer = 0) As String
        Return Page & ".aspx?GID=" & GroupID & If(RoleID > 0, "&RID=" & RoleID, "") & "&EN=Cell+Group+Meeting&ED=" & Uri.EscapeDataString(Today & " 19:30") & "&EDT=" & Uri.EscapeDataString(Today & " 21:30")
    End Function

    ''' <summary>
    ''' Highest RoleID with this first name, which is the person the latest save created.
    ''' </summary>
    Private Function NewRole(ByVal FirstName As String) As Integer
        Return CInt(Db.Scalar("SELECT MAX(RoleID) FROM vwCtcPRoles WHERE FirstName=@p0", FirstName))
    End Function

    <Fact>
    Public Sub ImpressionCard_SavesAVisitorWithARelationshipAndImpression_AndShowsThemOnReopen()
        Dim Url = CardUrl("ImpressionCard")
        Dim FriendID = CInt(Db.Scalar("SELECT RelLookupID FROM tblCtcRelationSetUp WHERE RelKeyAB='Friend'"))
        ' The autocomplete control is posted as both its value and its $Text. Clicking Add puts
        ' the pal on the page before anything is saved.
        Dim Page = Html(Usher.PostBack(Url, New Dictionary(Of String, String) From {{"actbPerson", CStr(PalRole)}, {"actbPerson$Text", "Pal " & Name}, {"Relationship", CStr(FriendID)}, {"btnAddRelation", "Add"}}))
        Assert.Contains("Pal " & Name, Page)
        ' A fresh value from Db.NewLoginID serves as the mobile number.
        Dim Fields As New Dictionary(Of String, String) From {{"FirstName", "Vera" & Name}, {"LastName", "Lim"}, {"Mobile", CStr(Db.NewLoginID())}, {"Sex", "F"},
            {"FirstVisit", "1"}, {"ILike_Worship", "on"}, {"ReasonsForVisit", "Invited by a friend"}, {"btnSave", "Save"}}
        ' Passing Page posts back the page that already holds the added relationship instead of a
        ' fresh copy, so the save carries the relationship.
        Dim Saved = Html(Usher.PostBack(Url, Fields, Page))
        Dim RoleID = NewRole("Vera" & Name)
        ' The reply script passes the new RoleID to refreshParent.
        Assert.Contains("alert('Impression successfully saved'); refreshParent('" & RoleID & "')", Saved)
        ' The visitor is role B of the relationship, and the pal is role A.
        Assert.Equal("Friend", CStr(Db.Scalar("SELECT RelKeyAB FROM tblCtcRelationships WHERE RoleID_B=@p0 AND RoleID_A=@p1", RoleID, PalRole)))
        Dim Reopened = Usher.GetText(CardUrl("ImpressionCard", RoleID))
        Assert.Contains("value=""Vera" & Name & """", Reopened)
        Assert.Contains("Pal " & Name, Reopened)
        Assert.Contains("Invited by a friend", Reopened)
        ' Either rendering of the liked item is accepted: a Worship value or a checked checkbox.
        Assert.Matches("value=""Worship""|id=""ILike_Worship"" type=""checkbox"" name=""ILike_Worship"" checked=""checked""", Reopened)
    End Sub

    <Fact>
    Public Sub ImpressionCard_WarnsOfLikelyDuplicates_AndCanUseTheExistingPerson()
        Dim Twin = Db.NewPerson("Twin " & Name)
        ' Gives the twin the first name used below and a stored mobile with no spaces.
        Db.Scalar("UPDATE tblCtcPersons SET FirstName=@p1 WHERE PersonID=(SELECT PersonID FROM tblCtcRoles WHERE RoleID=@p0); UPDATE tblCtcRoles SET Mobile='98887777' WHERE RoleID=@p0", Twin, "Twin" & Name)
        Dim Url = CardUrl("ImpressionCard")
        ' The mobile is posted with a space, so the duplicate check must match across that
        ' formatting.
        Dim Page = Html(Usher.PostBack(Url, New Dictionary(Of String, String) From {{"FirstName", "Twin" & Name}, {"Mobile", "9888 7777"}, {"btnSave", "Save"}}))
        Assert.Matches("id=""hdDuplicates""[^>]*value=""1""", Page)
        Assert.Contains("Twin" & Name, Page)
        ' Raises btnUse on the first duplicate row of the warning page. This loads the existing
        ' person into the form, stored mobile included.
        Page = Html(Usher.PostBack(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "dgDuplicates$i0$btnUse"}}, Page))
        Assert.Contains("value=""98887777""", Page)
    End Sub

    <Fact>
    Public Sub CustomerCards_SaveTheVisitorTheirWay()
        Dim Saved = Html(Usher.PostBack(CardUrl("ImpressionCard_SELDETIA"), New Dictionary(Of String, String) From {{"FirstName", "Sel" & Name}, {"LastName", "Tan"}, {"Mobile", CStr(Db.NewLoginID())}, {"btnSave", "Save"}}))
        ' This card saves the person without an event impression. It builds the display name as
        ' first name, then last name.
        Assert.Contains("Visitor information successfully saved (no Event Impression)", Saved)
        Assert.Equal("Sel" & Name & " Tan", CStr(Db.Scalar("SELECT DisplayName FROM vwCtcPRoles WHERE RoleID=@p0", NewRole("Sel" & Name))))
        ' No mobile is posted here. The card should still save and tag the visitor with the
        ' group's Non Member role.
        Saved = Html(Usher.PostBack(CardUrl("ImpressionCard_ZALVETRO_"), New Dictionary(Of String, String) From {{"FirstName", "Zal" & Name}, {"LastName", "Ong"}, {"Church", "Grace"}, {"btnSave", "Save"}}))
        Assert.Contains("Visitor information successfully saved (no Event Impression)", Saved)
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags WHERE RoleID=@p0 AND TagName=@p1", NewRole("Zal" & Name), Name & "-NM")))
    End Sub

    <Fact>
    Public Sub PostalCode_FillsTheAddressFromTheLookup()
        ' A fresh number doubles as the postal code, so the lookup finds only the row inserted
        ' here.
        Dim Code = CStr(Db.NewLoginID())
        Db.Scalar("INSERT INTO tblCtcAddrLookup (Country, PostalCode, AddrP1, AddrP3) VALUES ('Singapore', @p0, '12 Grace Road', 'Singapore')", Code)
        For Each Card In {"ImpressionCard", "ImpressionCard_SELDETIA"}
            ' Setting __EVENTTARGET to PostalCode replays that field's auto-postback, which should
            ' fill in the address line from the lookup.
            Dim Page = Html(Usher.PostBack(CardUrl(Card), New Dictionary(Of String, String) From {{"__EVENTTARGET", "PostalCode"}, {"Country", "Singapore"}, {"PostalCode", Code}}))
            Assert.Contains("value=""12 Grace Road""", Page)
        Next
    End Sub

    <Fact>
    Public Sub PreEventCard_RegistersTheVisitorAsANewFriendOfTheCategoryPresentBefore()
        ' A Pre-Event group named PIE must already exist.
        Dim Pie = CInt(Db.Scalar("SELECT GroupID FROM tblCtcGroups WHERE GroupName='PIE' AND GroupType='Pre-Event'"))
        Dim Url = "PreEventVisitorCard.aspx?Cat=" & Pie & "&EN=Sunday+Service&ED=" & Uri.EscapeDataString(Today & " 10:00") & "&EDT=" & Uri.EscapeDataString(Today & " 12:00")
        Dim Fields As New Dictionary(Of String, String) From {{"FirstName", "Pia" & Name}, {"Mobile", CStr(Db.NewLoginID())}, {"Category", CStr(Pie)}, {"Openness", "3"}, {"BeforeChurch", "Never"}, {"btnSave", "Save"}}
        ' Openness 3 without remarks is refused with the PIE message. The same fields with remarks
        ' added then save.
        Assert.Contains("For PIE, If Openness is between 3 to 5, please fill in Remarks.", Html(Usher.PostBack(Url, Fields)))
        Fields("VisitRemarks") = "Keen"
        Assert.Contains("Pre-event information successfully saved", Html(Usher.PostBack(Url, Fields)))
        Dim RoleID = NewRole("Pia" & Name)
        ' Saving tags the visitor PIE-NewFriend and gives the visitor a contact info row with
        ' status P0IN.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags WHERE RoleID=@p0 AND TagName='PIE-NewFriend'", RoleID)))
        Assert.Equal("P0IN", CStr(Db.Scalar("SELECT Status FROM tblCtcContactInfo WHERE RoleID=@p0", RoleID)))
    End Sub

    <Fact>
    Public Sub ContactImpression_SavesTheLatestImpression_AndRefusesNoEvent()
        Dim RoleID = Db.NewPerson("Imp " & Name)
        Dim PersonID = CInt(Db.Scalar("SELECT PersonID FROM tblCtcRoles WHERE RoleID=@p0", RoleID))
        ' With no impressions yet, the page answers with this message.
        Assert.StartsWith("No Impression records found", Usher.GetText("ContactImpression.aspx?PID=" & PersonID))
        For Each Reason In {"First reason", "Second reason"}
            ' Each impression hangs off its own new contact, so the second impression has the
            ' higher ContactID.
            Dim CID = Db.Scalar("INSERT INTO tblCtcContact (Subject, TargetDate, Category) VALUES ('Sunday Service', GETDATE(), 'Attendance'); SELECT SCOPE_IDENTITY();")
            Db.Scalar("INSERT INTO tblCtcEventImpression (RoleID, ContactID, ReasonsForVisit) VALUES (@p0, @p1, @p2)", RoleID, CID, Reason)
        Next
        Dim Url = "ContactImpression.aspx?PID=" & PersonID
        Dim Page = Usher.GetText(Url)
        ' The page shows the impression with the highest ContactID.
        Assert.Contains("Second reason", Page)
        Html(Usher.PostBack(Url, New Dictionary(Of String, String) From {{"ReasonsForVisit", "Changed reason"}, {"btnSave", "Save"}}, Page))
        ' The edit lands on that latest impression.
        Assert.Equal("Changed reason", CStr(Db.Scalar("SELECT ReasonsForVisit FROM tblCtcEventImpression WHERE RoleID=@p0 AND ContactID=(SELECT MAX(ContactID) FROM tblCtcEventImpression WHERE RoleID=@p0)", RoleID)))
        ' Choosing the placeholder event is refused, and no impression with this reason is stored.
        Dim Saved = Html(Usher.PostBack(Url, New Dictionary(Of String, String) From {{"Subject", "-Select Event-"}, {"ReasonsForVisit", "Not saved"}, {"btnSave", "Save"}}, Page))
        Assert.Contains("Please select an Event", Saved)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcEventImpression WHERE RoleID=@p0 AND ReasonsForVisit='Not saved'", RoleID)))
    End Sub
End Class
