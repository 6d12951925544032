Imports System.Text.Json
Imports Xunit

''' <summary>Community outreach visits and the door-knocking survey sync, as their mobile callers post them.</summary>
Public Class OutreachTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test has its own code, volunteer and
    ''' visit.
    ''' </summary>
    Private ReadOnly Code As String = Db.Unique("Blk")
    Private ReadOnly VolID As String = Db.Unique("vol")
    ''' <summary>
    ''' Anonymous: these handlers check the volunteer's ID and AccessKey in the body instead.
    ''' </summary>
    Private ReadOnly App As New Site()

    Public Sub New()
        Dim RoleID = Db.NewPerson("Volunteer " & Code)
        Db.Scalar("INSERT INTO tblCOVolunteers (VolID, AccessKey, RoleID) VALUES (@p0, 'secret', @p1)", VolID, RoleID)
        ' The visit runs from yesterday to tomorrow around the server clock, so it is current
        ' whenever the test runs.
        Dim VisitID = Db.Scalar("INSERT INTO tblCOVisits (GroupingCode, ShortDescription, AddrPart, VisitFrom, VisitTo) VALUES (@p0, 'Christmas visit', 'Block 12', DATEADD(dd, -1, GETDATE()), DATEADD(dd, 1, GETDATE())); SELECT SCOPE_IDENTITY();", Code)
        ' Two units, both assigned to the volunteer's role.
        Db.Scalar("INSERT INTO tblCOVisitUnits (VisitID, UnitNo, AssignedRoleID) VALUES (@p0, '01-01', @p1), (@p0, '01-02', @p1)", VisitID, RoleID)
    End Sub

    Private Function Outreach(ByVal Action As String, ByVal Key As String, Optional ByVal More As String = "") As JsonElement
        ' More is pasted before the closing brace, so it must start with a comma.
        Return App.Json("CommOutreach_JSON.ashx", Action, "{""ID"":""" & VolID & """,""AccessKey"":""" & Key & """,""GroupingCode"":""" & Code & """" & More & "}")
    End Function

    ''' <summary>A unit's visit result as the app sends it: every field, most of them blank.</summary>
    Private Shared Function Unit(ByVal UnitNo As String, ByVal Result As String) As String
        Return "{""UnitNo"":""" & UnitNo & """,""Title"":"""",""FirstName"":""Mei"",""LastName"":""Lin"",""Sex"":""F"",""Race"":"""",""Religion"":"""",""ContactNo"":"""",""Email"":""""," &
            """SpokenLang"":"""",""FamilyGroup"":"""",""Responsiveness"":"""",""Remarks"":"""",""VisitResult"":""" & Result & """}"
    End Function

    <Fact>
    Public Sub VisitList_NeedsTheRightKey_AndShowsTheRecordedVisit()
        ' A wrong AccessKey is refused with 10010.
        Assert.Equal(10010, Outreach("GetVisitList", "wrong").GetProperty("ResultCode").GetInt32())
        Dim Updated = Outreach("UpdateVisit", "secret", ",""UnitInfo"":" & Unit("01-02", "Met family"))
        Assert.Equal(0, Updated.GetProperty("ResultCode").GetInt32())
        Dim List = Outreach("GetVisitList", "secret")
        Assert.Equal(0, List.GetProperty("ResultCode").GetInt32())
        Dim Data = List.GetProperty("Data")
        Assert.Equal("Christmas visit", Data.GetProperty("ShortDescription").GetString())
        Assert.Equal("Volunteer " & Code, Data.GetProperty("MyName").GetString())
        ' Both units are listed: 01-01 without a result and 01-02 with the one just sent.
        Dim Units = Data.GetProperty("UnitData").GetRawText()
        Assert.Contains("01-01", Units)
        Assert.Contains("Met family", Units)
        ' Unit 09-09 is not part of the visit and gets the same 10010 as a wrong key.
        Assert.Equal(10010, Outreach("UpdateVisit", "secret", ",""UnitInfo"":" & Unit("09-09", "x")).GetProperty("ResultCode").GetInt32())
    End Sub

    Private Function Sync(ByVal Ack As String) As JsonElement
        ' One unit and two persons keyed by this test's code. The relationship links the persons
        ' by PIdx 1 and 2, and every record carries the same AckPDPA value.
        Return App.Json("JSON_DK.ashx", "SyncBackData", "{""Units"":[{""ID"":""" & Code & """,""AddrP1"":""12 Lane"",""AckPDPA"":""" & Ack & """,""Update_NameOfUser"":""Sam"",""Update_SurveyDate"":""1 Dec 2026""}]," &
            """Persons"":[{""ID"":""" & Code & """,""PIdx"":1,""DisplayName"":""Pa " & Code & """,""AckPDPA"":""" & Ack & """,""NewFollowups"":[{""FLType"":""Visit"",""FLRemarks"":""Again""}]}," &
            "{""ID"":""" & Code & """,""PIdx"":2,""DisplayName"":""Ma " & Code & """,""AckPDPA"":""" & Ack & """,""NewFollowups"":[]}]," &
            """Relationships"":[{""ID"":""" & Code & """,""PIdx_A"":1,""PIdx_B"":2,""RelationshipAB"":""Spouse"",""AckPDPA"":""" & Ack & """}]}")
    End Function

    <Fact>
    Public Sub SurveySync_SavesAcknowledgedBatches_AndKeepsNothingOtherwise()
        Dim Reply = Sync("y")
        Assert.Equal("Data saved OK!", Reply.GetProperty("ResultMsg").GetString())
        ' Two persons saved under the unit.
        Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM tblDKPersons WHERE UnitID=@p0", Code)))
        Assert.Equal("Spouse", CStr(Db.Scalar("SELECT R.RelationshipAB FROM tblDKRelationships R INNER JOIN tblCtcPersons P ON R.PersonID_A=P.PersonID WHERE P.DisplayName=@p0", "Pa " & Code)))
        ' The followup takes its NameOfUser from the unit's Update_NameOfUser, Sam.
        Assert.Equal("Sam", CStr(Db.Scalar("SELECT F.NameOfUser FROM tblDKFollowups F INNER JOIN tblCtcPersons P ON F.PersonID=P.PersonID WHERE P.DisplayName=@p0", "Pa " & Code)))
        ' Clears the unit and persons so the second sync starts from none.
        Db.Scalar("DELETE FROM tblDKUnits WHERE UnitID=@p0; DELETE FROM tblDKPersons WHERE UnitID=@p0", Code)
        ' The reply claims success even when the acknowledgement is not "y".
        Assert.Equal("Data saved OK!", Sync("no").GetProperty("ResultMsg").GetString())
        ' Both counts must stay zero: nothing unacknowledged is kept.
        Assert.Equal(0, CInt(Db.Scalar("SELECT (SELECT COUNT(*) FROM tblDKUnits WHERE UnitID=@p0) + (SELECT COUNT(*) FROM tblDKPersons WHERE UnitID=@p0)", Code)))
    End Sub
End Class
