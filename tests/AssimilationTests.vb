Imports System.Net.Http
Imports Xunit

''' <summary>Assimilation: a pastoral worker signed in, a counsellor, and a new person recorded for follow-up.</summary>
Public Class AssimilationTests
    ''' <summary>
    ''' Every first name and group name in this class ends with Name. Create's lookup by FirstName
    ''' and the listing assertions rely on that to find this instance's rows.
    ''' </summary>
    Private ReadOnly Name As String = Db.Unique("Asm")
    ''' <summary>
    ''' Counsellor is posted as CounsellorRoleID by Create, and the saved record must carry it back
    ''' unchanged.
    ''' </summary>
    Private ReadOnly Counsellor As Integer
    ''' <summary>
    ''' All requests in this class go through this Site, except where Handler is given another
    ''' caller.
    ''' </summary>
    Private ReadOnly Worker As Site

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own worker, counsellor and
    ''' Name. The worker's person is created on the same login id that the Site is built with.
    ''' </summary>
    Public Sub New()
        Dim Login = Db.NewLoginID()
        Db.NewPerson("Worker " & Name, Login)
        Counsellor = Db.NewPerson("Coach " & Name)
        Worker = New Site(Login)
    End Sub

    Private Shared Function Html(ByVal Response As HttpResponseMessage) As String
        Return Response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Saves a new person for follow-up on Page and returns the record's id.</summary>
    Private Function Create(ByVal FirstName As String, Optional ByVal Page As String = "AssimilationForm.aspx") As Integer
        ' Mobile takes a fresh login id only as a number that differs on each call. dtTo uses the
        ' yyyy-MM-ddTHH:mm form of a date-time input, set to today at 10:00.
        Dim Saved = Html(Worker.PostBack(Page, New Dictionary(Of String, String) From {
            {"FirstName", FirstName}, {"LastName", "Goh"}, {"Mobile", CStr(Db.NewLoginID())}, {"dtTo", Date.Today.ToString("yyyy-MM-dd") & "T10:00"},
            {"EntryPoint", "Sunday Service"}, {"Category", "Visitor"}, {"DecisionType", "Salvation"}, {"CounsellorRoleID", CStr(Counsellor)}, {"btnSave", "Save"}}))
        ' The success text is checked first, so a failed save fails here rather than later as a
        ' missing row.
        Assert.Contains("Follow-up information successfully saved", Saved)
        ' The record is found through the person's role by FirstName. CInt fails if no row
        ' matched.
        Return CInt(Db.Scalar("SELECT A.AssimilationID FROM tblAsmAssimilation A INNER JOIN vwCtcPRoles P ON A.RoleID=P.RoleID WHERE P.FirstName=@p0", FirstName))
    End Function

    ''' <summary>
    ''' Caller falls back to Worker. The reply text is parsed as JSON and its root element returned
    ''' for property checks.
    ''' </summary>
    Private Function Handler(ByVal Query As String, Optional ByVal Caller As Site = Nothing) As Text.Json.JsonElement
        Return Text.Json.JsonDocument.Parse(If(Caller, Worker).GetText("AssimilationListingHandler.ashx?" & Query)).RootElement
    End Function

    <Fact>
    Public Sub Form_CreatesTheRecordWithItsLog_AndListShowsIt()
        Dim AsmID = Create("New" & Name)
        Dim Row = Db.Table("SELECT Status, Category, DecisionType, EntryPoint, CounsellorRoleID, FollowupContactID FROM tblAsmAssimilation WHERE AssimilationID=@p0", AsmID).Rows(0)
        ' A new record must start as Open. The other three columns must echo the posted Category,
        ' DecisionType and EntryPoint.
        Assert.Equal({"Open", "Visitor", "Salvation", "Sunday Service"}, {CStr(Row(0)), CStr(Row(1)), CStr(Row(2)), CStr(Row(3))})
        Assert.Equal(Counsellor, CInt(Row(4)))
        ' Right after creation, exactly two log entries must exist under the record's follow-up
        ' contact.
        Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcContactFollowup WHERE ContactID=@p0", Row(5))))
        Dim Reopened = Worker.GetText("AssimilationForm.aspx?AsmID=" & AsmID)
        Assert.Contains("value=""New" & Name & """", Reopened)
        Assert.Contains("Goh New" & Name, Worker.GetText("AssimilationListing.aspx"))
        ' A search posted with Status Closed must leave out the new record, which is still Open.
        Dim Closed = Html(Worker.PostBack("AssimilationListing.aspx", New Dictionary(Of String, String) From {{"Status", "Closed"}, {"__EVENTTARGET", "btnSearch"}}))
        Assert.DoesNotContain("Goh New" & Name, Closed)
    End Sub

    <Fact>
    Public Sub Handler_UpdatesAnEditableCell_RefusesOthers_AndNeedsASignIn()
        Dim AsmID = Create("Edit" & Name)
        ' A Site built with no login id must get ResultCode 10001 for the same edit.
        Assert.Equal(10001, Handler("FN=Status&FD=Process&AsmID=" & AsmID, New Site()).GetProperty("ResultCode").GetInt32())
        Dim Reply = Handler("FN=Status&FD=Process&AsmID=" & AsmID)
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        Assert.Contains("""Process""", Reply.GetProperty("Data").GetProperty("Tbl").GetProperty("Rows").GetRawText())
        ' FD is escaped because the date text contains spaces. The stored EntryDate must then
        ' match that text as a date.
        Reply = Handler("FN=EntryDate&FD=" & Uri.EscapeDataString("3 Jan 2026") & "&AsmID=" & AsmID)
        Assert.Equal(New Date(2026, 1, 3), CDate(Db.Scalar("SELECT EntryDate FROM tblAsmAssimilation WHERE AssimilationID=@p0", AsmID)))
        ' DisplayName is refused with ResultCode 10004, and no change is expected.
        Reply = Handler("FN=DisplayName&FD=X&AsmID=" & AsmID)
        Assert.Equal(10004, Reply.GetProperty("ResultCode").GetInt32())
        ' The Process status written by the handler must be what the listing search filters on.
        Dim InProcess = Html(Worker.PostBack("AssimilationListing.aspx", New Dictionary(Of String, String) From {{"Status", "Process"}, {"__EVENTTARGET", "btnSearch"}}))
        Assert.Contains("Goh Edit" & Name, InProcess)
        Using Export = Worker.PostBack("AssimilationListing.aspx", New Dictionary(Of String, String) From {{"btnExportXLS", "Export to Excel"}})
            Assert.Contains("AssimilationExport.xls", Export.Content.Headers.ContentDisposition.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub FollowupLog_AddsAndDeletesEntries_AndRecountsThem()
        Dim AsmID = Create("Log" & Name)
        Dim Url = "AssimilationFollowupDetails.aspx?AsmID=" & AsmID
        Dim Form = Html(Worker.PostBack(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "RadGrid1$h$lnkAdd"}}))
        Assert.Contains("Coach " & Name & " (Counsellor)", Form)
        ' Each grid step passes the previous page as the third argument, so the post follows on
        ' from it.
        Dim Saved = Html(Worker.PostBack(Url, New Dictionary(Of String, String) From {{"RadGrid1$n$txtDetails", "Called, will visit"}, {"RadGrid1$n$btnUpdate", "Save"}}, Form))
        Assert.Contains("Called, will visit", Saved)
        Assert.Equal(1, CInt(Db.Scalar("SELECT FollowupCount FROM tblAsmAssimilation WHERE AssimilationID=@p0", AsmID)))
        Assert.Contains("Coach " & Name, CStr(Db.Scalar("SELECT CounsellorName FROM vwAsmAssimilationList WHERE AssimilationID=@p0 AND CounsellorFirstContactDate IS NOT NULL", AsmID)))
        ' The pattern captures the grid item id, such as i0, of the row holding the entry. It runs
        ' from that row's id attribute to the entry text without crossing a </tr>. Singleline lets
        ' the dot span line breaks.
        Dim Row = Text.RegularExpressions.Regex.Match(Saved, "id=""RadGrid1_(i\d+)""((?!</tr>).)*Called, will visit", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
        Form = Html(Worker.PostBack(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "RadGrid1$" & Row & "$btnEdit"}}, Saved))
        Saved = Html(Worker.PostBack(Url, New Dictionary(Of String, String) From {{"RadGrid1$e$btnUpdate", "Save"}}, Form))
        ' Opening the entry for edit and saving it unchanged must leave exactly one entry, dated
        ' today, rather than add a second.
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM tblCtcContactFollowup WHERE Message='Called, will visit' AND ContactDate=@p1 AND ContactID=(SELECT FollowupContactID FROM tblAsmAssimilation WHERE AssimilationID=@p0)", AsmID, Date.Today)))
        Html(Worker.PostBack(Url, New Dictionary(Of String, String) From {{"__EVENTTARGET", "RadGrid1$" & Row & "$btnDelete"}}, Saved))
        ' Deleting the entry must bring FollowupCount back from 1 to 0, so the count is
        ' recalculated on delete as well as on add.
        Assert.Equal(0, CInt(Db.Scalar("SELECT FollowupCount FROM tblAsmAssimilation WHERE AssimilationID=@p0", AsmID)))
    End Sub

    <Fact>
    Public Sub CustomerForms_SaveAndTheFormDeletesTheRecord()
        Create("Sel" & Name, "AssimilationForm_SELDETIA.aspx")
        Dim AsmID = Create("Zal" & Name, "AssimilationForm_ZALVETRO_.aspx")
        ' The record saved through the customer form is deleted from the standard form, opened by
        ' its AsmID.
        Dim Deleted = Html(Worker.PostBack("AssimilationForm.aspx?AsmID=" & AsmID, New Dictionary(Of String, String) From {{"btnDelete", "Delete"}}))
        Assert.Contains("Record deleted successfully", Deleted)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM tblAsmAssimilation WHERE AssimilationID=@p0", AsmID)))
    End Sub
End Class
