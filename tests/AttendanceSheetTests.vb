Imports System.Text.Json
Imports System.Text.Json.Nodes
Imports Xunit

''' <summary>Attendance v3: a group with a leader, a member and an attendance type with two role groups.</summary>
Public Class AttendanceSheetTests
    Private ReadOnly GroupID As Integer
    Private ReadOnly RefID As Integer
    Private ReadOnly Name As String = Db.Unique("Sheet ")
    Private ReadOnly Leader As Site

    Public Sub New()
        Dim LeaderLogin = Db.NewLoginID()
        ' GroupType is set to Name, the same value the setup row below stores as ForGroupType.
        ' This links the attendance type to this group only.
        GroupID = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName, GroupType) VALUES (@p0, @p0); SELECT SCOPE_IDENTITY();", Name))
        ' Each role has its own tag: -L for Leader, -M for Member and -V for the first-time
        ' visitor. Links to people are made through these tags.
        Db.Scalar("INSERT INTO tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask) VALUES (@p1, @p0, 'Leader', 4), (@p2, @p0, 'Member', 2), (@p3, @p0, '1st Time Visitor', 0)",
                  GroupID, Name & "-L", Name & "-M", Name & "-V")
        Dim LeaderRole = Db.NewPerson("Lee " & Name, LeaderLogin)
        Dim Ann = Db.NewPerson("Ann " & Name)
        ' The leader is linked to -L and Ann to -M. The -V tag starts with nobody, which the save
        ' test relies on when it counts exactly one visitor.
        Db.Scalar("INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p2), (@p1, @p3)", LeaderRole, Ann, Name & "-L", Name & "-M")
        RefID = CInt(Db.Scalar("INSERT INTO tblCtcContact (Subject, TargetDate, EndDate, Category, CreatedDate) VALUES (@p0, '5 Jan 2020 19:30', '5 Jan 2020 21:30', 'AttendanceSubject', GETDATE()); SELECT SCOPE_IDENTITY();", Name & " week"))
        ' The setup ties RefID to weeklyend dates and tick input. It locks a sheet 7 days after
        ' submission and allows 14 days of backdating. ConfigJSON gives two role groups: Leader
        ' plus Member, and the first-time visitor. Each group carries the items LG* and WS*.
        Db.Scalar("INSERT INTO tblAttSetupMain (RefAttContactID, DateSelectionType, AttInputType, AttType, LockAfterSubmitDays, MaxDaysBackdate, ConfigJSON, ForGroupType) VALUES (@p0, 'weeklyend', 'tick', 'Group', 7, 14, @p1, @p2)",
                  RefID, "{""RoleGroup"":[{""Roles"":[""Leader"",""Member""],""AttItems"":[{""Name"":""LG*""},{""Name"":""WS*""}]},{""Roles"":[""1st Time Visitor""],""AttItems"":[{""Name"":""LG*""},{""Name"":""WS*""}]}]}", Name)
        Leader = New Site(LeaderLogin)
    End Sub

    Private Function Load(Optional ByVal ContactID As Integer = 0) As JsonElement
        ' ContactID 0 asks for a new, unsaved sheet. Any other id loads that saved sheet.
        Return Leader.Json("JSON.ashx", "LoadAtt", "{""AttContactID"":" & ContactID & ",""GroupID"":" & GroupID & ",""RefAttContactID"":" & RefID & "}")
    End Function

    ''' <summary>Loads a new sheet, marks Ann at both items, adds a first-time visitor at the group meeting and saves it for AttDate.</summary>
    Private Function Save(Optional ByVal AttDate As String = Nothing) As JsonElement
        ' The Data object is reparsed as a mutable JsonNode so it can be edited and posted back
        ' whole to SaveAtt.
        Dim Sheet = JsonNode.Parse(Load().GetProperty("Data").GetRawText())
        For Each P In Sheet("RoleGroup")(0)("Persons").AsArray()
            ' In the first role group, Ann gets "PP" and everyone else gets null.
            P("Att") = If(P("Name").GetValue(Of String)().StartsWith("Ann"), "PP", Nothing)
        Next
        ' RID and PID are 0 for a visitor not yet on file. Save must therefore create the person
        ' and tag them -V.
        Sheet("RoleGroup")(1)("Persons").AsArray().Add(JsonNode.Parse("{""Role"":""1st Time Visitor"",""RID"":0,""PID"":0,""Name"":""Vic " & Name & """,""Surname"":""Vic"",""GivenName"":""Tor"",""Att"":""P0""}"))
        ' Without AttDate, the sheet keeps the date LoadAtt proposed.
        If AttDate IsNot Nothing Then Sheet("AttDate") = AttDate
        Return Leader.Json("JSON.ashx", "SaveAtt", Sheet.ToJsonString())
    End Function

    <Fact>
    Public Sub SheetPage_OffersTheGroupsAttendanceTypes()
        Dim Page = Leader.GetText("Attendance01.aspx?GID=" & GroupID)
        ' A new sheet is embedded in the page as window.Att, with AttContactID 0.
        Assert.Contains("window.Att={ ""AttContactID"":0,""GroupID"":" & GroupID, Page)
        Assert.Contains(">" & Name & " week</option>", Page)
        Assert.StartsWith("Invalid request", Leader.GetText("Attendance01.aspx"))
        ' The first column of each returned row is the reference contact id. Only one type exists
        ' for this group.
        Dim Types = Leader.Json("JSON.ashx", "GetCurAttTypes", "{""GroupID"":" & GroupID & "}").GetProperty("Data").GetProperty("Tbl").GetProperty("Rows")
        Assert.Equal(1, Types.GetArrayLength())
        Assert.Equal(RefID, Types(0)(0).GetInt32())
    End Sub

    <Fact>
    Public Sub LoadAtt_BuildsANewSheetFromTheGroupsRoles()
        Dim Data = Load().GetProperty("Data")
        Dim Members = Data.GetProperty("RoleGroup")(0).GetProperty("Persons")
        ' The first role group lists the leader first and Ann second.
        Assert.Equal(2, Members.GetArrayLength())
        Assert.Equal("Leader", Members(0).GetProperty("Role").GetString())
        Assert.Equal("Ann " & Name, Members(1).GetProperty("Name").GetString())
        Assert.False(Data.GetProperty("IsLocked").GetBoolean())
        ' DayOfWeek counts from Sunday as 0. On a Wednesday (3), for example, three days are
        ' subtracted to reach the week's Sunday.
        Dim Sunday = Date.Today.AddDays(-CInt(Date.Today.DayOfWeek))
        Assert.Equal(Sunday.ToString("d MMM yyyy"), Data.GetProperty("AttDate").GetString())
    End Sub

    <Fact>
    Public Sub SaveAtt_CreatesTheVisitor_WritesTheCounts_AndLoadsBack()
        Dim Reply = Save()
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        ' Data holds the new sheet's contact id as a string.
        Dim CID = CInt(Reply.GetProperty("Data").GetString())
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags RT INNER JOIN vwCtcPRoles P ON RT.RoleID=P.RoleID WHERE RT.TagName=@p0 AND P.DisplayName=@p1", Name & "-V", "Vic " & Name)))
        Dim Counts = Db.Table("SELECT TotalMembers, LGTotal, LGMember, LGFVI, WSTotal FROM tblCtcAttendanceReportSummary WHERE ContactID=@p0", CID).Rows(0)
        ' The counts are: TotalMembers 2 (Lee and Ann), LGTotal 2 (Ann and Vic), LGMember 1 (Ann),
        ' LGFVI 1 (Vic), WSTotal 1 (Ann). So "PP" counts at both items, while "P0" counts at the
        ' first only.
        Assert.Equal({2, 2, 1, 1, 1}, Counts.ItemArray.Select(Function(V) CInt(V)).ToArray())
        Dim Again = Load(CID).GetProperty("Data")
        Assert.Equal("PP", Again.GetProperty("RoleGroup")(0).GetProperty("Persons")(1).GetProperty("Att").GetString())
        ' The sheet was just saved, well inside the 7-day lock, so it must still be editable.
        Assert.False(Again.GetProperty("IsLocked").GetBoolean())
        ' No date option may show the default Date value.
        Assert.DoesNotContain("1 Jan 0001", Again.GetProperty("DateSelOpt").GetRawText())
        ' Saving the sheet again brings its summary row up to date.
        Db.Scalar("INSERT INTO tblCtcRoleTags (RoleID, TagName) VALUES (@p0, @p1)", Db.NewPerson("Lin " & Name), Name & "-L")
        ' The reloaded sheet is posted back unchanged. The summary's LeaderName must then include
        ' the leader tagged after the first save.
        Assert.Equal(0, Leader.Json("JSON.ashx", "SaveAtt", Again.GetRawText()).GetProperty("ResultCode").GetInt32())
        Assert.Contains("Lin " & Name, CStr(Db.Scalar("SELECT LeaderName FROM tblCtcAttendanceReportSummary WHERE ContactID=@p0", CID)))
    End Sub

    <Fact>
    Public Sub SaveAtt_OfAPersonMarkedDelete_RemovesThemFromTheGroup_InOneReply()
        Dim Sheet = JsonNode.Parse(Load().GetProperty("Data").GetRawText())
        Sheet("RoleGroup")(0)("Persons")(1)("Role") = "Delete"
        Dim Reply = Leader.Json("JSON.ashx", "SaveAtt", Sheet.ToJsonString())
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        ' A single SaveAtt call must both save the sheet and remove Ann's -M tag.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcRoleTags WHERE TagName=@p0", Name & "-M")))
    End Sub

    <Fact>
    Public Sub SaveAtt_RefusesADateTooFarBack()
        ' Thirty days back exceeds the setup's MaxDaysBackdate of 14, which the refusal message
        ' repeats.
        Dim Reply = Save(Date.Today.AddDays(-30).ToString("d MMM yyyy"))
        Assert.NotEqual(0, Reply.GetProperty("ResultCode").GetInt32())
        Assert.Equal("Attendance older than 14 days cannot be saved.", Reply.GetProperty("ResultMsg").GetString())
    End Sub

    <Fact>
    Public Sub History01_ListsTheSheet_AndDeleteArchivesItsCounts()
        Dim CID = CInt(Save().GetProperty("Data").GetString())
        Dim History = Leader.GetText("AttendanceHistory01.aspx?GroupID=" & GroupID)
        ' The link's ampersand appears as &amp; because the page renders it as HTML.
        Assert.Contains("Attendance01.aspx?GID=" & GroupID & "&amp;CID=" & CID, History)
        ' Item i0 is the first grid row, the only sheet of this fresh group.
        Dim Reply = Leader.PostBack("AttendanceHistory01.aspx?GroupID=" & GroupID, New Dictionary(Of String, String) From {{"__EVENTTARGET", "dgAttendanceHistory$i0$lbnDelete"}}).Content.ReadAsStringAsync().Result
        Assert.Contains("Record deleted successfully", Reply)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcAttendanceReportSummary WHERE ContactID=@p0", CID)))
        ' Deleting moves the summary row to the _Del table with DeletedBy filled, instead of only
        ' dropping it.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcAttendanceReportSummary_Del WHERE ContactID=@p0 AND DeletedBy IS NOT NULL", CID)))
    End Sub
End Class
