Imports System.Text.Json
Imports Xunit

''' <summary>Registration v2 administration: listings, payments, cancellation, participant edits and exports.</summary>
Public Class RegistrationAdminTests
    Implements IClassFixture(Of EventFixture)

    ''' <summary>
    ''' The event fixture is shared by every test in this class, so registrations pile up on one
    ''' event across tests instead of starting from an empty event.
    ''' </summary>
    Private ReadOnly Evt As EventFixture

    Public Sub New(ByVal Evt As EventFixture)
        Me.Evt = Evt
    End Sub

    ''' <summary>
    ''' Registers the fixture's two participants with a remark and returns the newest RegID for the
    ''' event. MAX(RegID) is correct only while no other registration lands on this event in
    ''' between.
    ''' </summary>
    Private Function RegisterOne(ByVal Site As Site) As Integer
        Dim Url As String = Evt.Register(Site, ",[""Remarks|1"",""vegetarian""]").GetProperty("Data").GetString()
        Return CInt(Db.Scalar("SELECT MAX(RegID) FROM tblEvtRegistration WHERE EventGID=@p0", Evt.EventGID))
    End Function

    ''' <summary>
    ''' Filter is spliced in as raw JSON members after EGID, so it must be well-formed name/value
    ''' pairs with no leading comma. The result is the listing's Rows array, and each row is read by
    ''' column position.
    ''' </summary>
    Private Function Listing(ByVal Site As Site, ByVal Filter As String) As JsonElement
        Return Site.Json("JSON.ashx", "GetEvtRegListing", "{""EGID"":""" & Evt.EventGID & """," & Filter & "}").GetProperty("Data").GetProperty("Tbl").GetProperty("Rows")
    End Function

    <Fact>
    Public Sub PaymentShowsInTheListingAndOnTheConfirmation()
        Dim Site As New Site
        Dim RegID As Integer = RegisterOne(Site)
        ' Invoices are addressed as "INV" followed by the RegID. Paying 50 of the quoted 130
        ' leaves the registration partly paid.
        Dim Reply = Site.Json("JSON.ashx", "UpdateRegPayment", "{""InvoiceRecID"":""INV" & RegID & """,""Amount"":""50"",""PayType"":""Cash"",""Title"":""t"",""Bank"":""DBS"",""ChequeNo"":"""",""ReceiptNo"":""R9""}")
        Assert.Equal("Receipt created for INV" & RegID, Reply.GetProperty("ResultMsg").GetString())
        ' Column 0 is the RegID and column 9 the amount still due. 130 less the 50 paid gives 80,
        ' which puts the row under the Partial filter.
        Assert.Contains(Listing(Site, """Status"":"""",""PayStats"":""Partial""").EnumerateArray(), Function(R) R(0).GetInt32() = RegID AND R(9).GetDecimal() = 80D)
        ' Searching the main listing by RegID brings this registration back as row 0. Column 16
        ' holds the RID string that the confirmation page takes.
        Dim Rid As String = Site.Json("JSON.ashx", "GetMainRegListing", "{""EGID"":""" & Evt.EventGID & """,""SearchTxt"":""" & RegID & """}").GetProperty("Data").GetProperty("Tbl").GetProperty("Rows")(0)(16).GetString()
        Dim Page As String = Site.GetText("RegCfm.aspx?RID=" & Rid)
        Assert.Contains("DBS", Page)
        Assert.Contains("80.00", Page)
    End Sub

    <Fact>
    Public Sub ReceiptNeedsAnOpenInvoice()
        ' "INV-NONE" matches no invoice, so the reply must refuse to make a receipt.
        Dim Reply = New Site().Json("JSON.ashx", "UpdateRegPayment", "{""InvoiceRecID"":""INV-NONE"",""Amount"":""5"",""PayType"":""Cash"",""Title"":"""",""Bank"":"""",""ChequeNo"":"""",""ReceiptNo"":""""}")
        Assert.Contains("no open invoice", Reply.GetProperty("ResultMsg").GetString())
    End Sub

    <Fact>
    Public Sub CancellingPaidAndUnpaidRegistrations()
        Dim Site As New Site
        Dim Unpaid As Integer = RegisterOne(Site)
        ' The second registration is settled in full (130) before cancelling, so one unpaid and
        ' one fully paid registration are cancelled.
        Dim Paid As Integer = RegisterOne(Site)
        Site.Json("JSON.ashx", "UpdateRegPayment", "{""InvoiceRecID"":""INV" & Paid & """,""Amount"":""130"",""PayType"":""Cash"",""Title"":"""",""Bank"":"""",""ChequeNo"":"""",""ReceiptNo"":""""}")
        For Each RegID In {Unpaid, Paid}
            Assert.Equal(0, Site.Json("JSON.ashx", "CancelRegistration", "{""InvoiceID"":""INV" & RegID & """,""Reason"":""Ill""}").GetProperty("ResultCode").GetInt32())
            Assert.Equal("Cancelled", CStr(Db.Scalar("SELECT Status FROM tblEvtRegistration WHERE RegID=@p0", RegID)))
        Next
        ' Cancelling the fully paid registration leaves a RecType 'C' record against its invoice
        ' for the whole 130.
        Assert.Equal(130D, CDec(Db.Scalar("SELECT Amount FROM tblBPRecMain WHERE RecType='C' AND InvoiceRecID=@p0", "INV" & Paid)))
        Assert.Equal("Cancelled", CStr(Db.Scalar("SELECT Status FROM tblBPRecMain WHERE RecID=@p0", "INV" & Paid)))
    End Sub

    <Fact>
    Public Sub ParticipantEditsReachTheParticipantList()
        Dim Site As New Site
        ' Field keys carry the participant index after the bar. These extras attach a remark to
        ' participant 1 and an email to participant 2.
        Evt.Register(Site, ",[""Remarks|1"",""vegetarian""],[""Email|2"",""ben@example.org""]")
        Dim RegID As Integer = CInt(Db.Scalar("SELECT MAX(RegID) FROM tblEvtRegistration WHERE EventGID=@p0", Evt.EventGID))
        ' Only participant 2's names are edited. The email check below shows that the edit leaves
        ' that participant's other stored fields alone.
        Site.Json("JSON.ashx", "UpdateParticipant", "{""RegID"":" & RegID & ",""RegIndex"":2,""EditData"":[{""FieldName"":""GivenName"",""FieldVal"":""Benny""},{""FieldName"":""FamilyName"",""FieldVal"":""Lee""}]}")
        Site.Json("JSON.ashx", "UpdateRegIndexAllRemarks", "{""RegID"":" & RegID & ",""FieldName"":""Remarks"",""Val"":""no pork""}")
        Dim Rows = Site.Json("JSON.ashx", "GetParticipantListing", "{""EGID"":""" & Evt.EventGID & """,""SearchTxt"":""" & RegID & """}").GetProperty("Data").GetProperty("Tbl").GetProperty("Rows")
        ' Column 2 of the participant listing is the display name, with the given name first.
        Assert.Contains(Rows.EnumerateArray(), Function(R) R(2).GetString() = "Benny Lee")
        Assert.Equal("no pork", CStr(Db.Scalar("SELECT FieldVal FROM tblEvtRegIndexAll WHERE RegID=@p0 AND FieldName='Remarks'", RegID)))
        Assert.Equal("ben@example.org", CStr(Db.Scalar("SELECT Email FROM tblEvtRegIndexMain WHERE RegID=@p0 AND RegIndex=2", RegID)))
    End Sub

    <Fact>
    Public Sub RenamingAParticipantInTheBrowserKeepsTheirOtherDetails()
        Evt.Register(New Site, ",[""Email|2"",""ben@example.org""],[""ContactNo|2"",""98765432""],[""NRIC|2"",""S1234567D""],[""Gender|2"",""M""],[""DOB|2"",""2001-02-03""],[""NOKName|2"",""Ann Lee""],[""NOKContactNo|2"",""91112222""]")
        Dim RegID As Integer = CInt(Db.Scalar("SELECT MAX(RegID) FROM tblEvtRegistration WHERE EventGID=@p0", Evt.EventGID))
        ' Snapshot of participant 2's contact and identity columns. It is compared after the
        ' browser edit to show that renaming overwrites only the name.
        Const Details As String = "SELECT Email, Mobile, EntityKey, Sex, BirthDate, NOKName, NOKContactNo FROM tblEvtRegIndexMain WHERE RegID=@p0 AND RegIndex=2"
        Dim Before = Db.Table(Details, RegID).Rows(0).ItemArray
        Using Browser As New Browser
            Browser.Open("ParticipantListing_Hope.aspx?GroupID=" & Evt.EventGID)
            ' The XPath picks the row whose first cell is the RegID and whose second cell is
            ' participant index 2. It clicks that row's Edit button once the button appears.
            Browser.WaitFor(Function(D) D.FindElement(OpenQA.Selenium.By.XPath("//tr[td[1]='" & RegID & "' and td[2]='2']//button[@data-do='Edit']"))).Click()
            Browser.Answer("Benny")
            Browser.Answer("Lee")
            ' The first two prompts take the new given and family names. The third is answered
            ' with no text.
            Browser.Answer()
        End Using
        Assert.Equal("Benny Lee", CStr(Db.Scalar("SELECT DisplayName FROM tblEvtRegIndexMain WHERE RegID=@p0 AND RegIndex=2", RegID)))
        ' xUnit compares the two item arrays element by element, so any changed column fails the
        ' test.
        Assert.Equal(Before, Db.Table(Details, RegID).Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub ConfirmationMailIsQueued()
        ' A unique address keeps the Status lookup to the one contact row this send creates.
        Dim Mail As String = Db.Unique("m") & "@example.org"
        Dim Reply = New Site().Json("JSON.ashx", "SendConfirmation", "{""MainEmail"":""" & Mail & """,""FromAddress"":""events@example.org"",""Subject"":""Your booking"",""URL"":""http://x/RegCfm.aspx""}")
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        Assert.Equal("P", CStr(Db.Scalar("SELECT Status FROM tblCtcContactInfo WHERE ContactedVia=@p0", Mail)))
    End Sub

    <Fact>
    Public Sub ListingPagesExportTheRegistrations()
        Dim Site As New Site
        Dim RegID As Integer = RegisterOne(Site)
        ' The postback carries the ExportCSV button, so the reply body is the CSV. A RegID
        ' followed by a comma shows that the row is in it.
        Dim Csv As String = Site.PostBack("RegListing.aspx?GroupID=" & Evt.EventGID, New Dictionary(Of String, String) From {{"ExportCSV", "Export CSV"}}).Content.ReadAsStringAsync().Result
        Assert.Contains(RegID & ",", Csv)
        Dim Xlsx = Site.PostBack("ParticipantListing_PRIBEVAN.aspx?GroupID=" & Evt.EventGID, New Dictionary(Of String, String) From {{"GroupingReport", "Grouping report"}})
        Assert.Equal("application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", Xlsx.Content.Headers.ContentType.MediaType)
        ' An xlsx file is a zip archive, and zip data begins with the byte for 'P'.
        Assert.Equal(CByte(AscW("P"c)), Xlsx.Content.ReadAsByteArrayAsync().Result(0))
        Dim Raw = Site.PostBack("RegListing_Hope.aspx?GroupID=" & Evt.EventGID, New Dictionary(Of String, String) From {{"ExportRaw", "Export raw data"}})
        ' The file name may arrive quoted in Content-Disposition, so the quotes are trimmed before
        ' comparing.
        Assert.Equal("Raw-RegistrationListing.xlsx", Raw.Content.Headers.ContentDisposition.FileName.Trim(""""c))
    End Sub

End Class
