Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>An event with priced room options and a promo code, as its set-up would hold it.</summary>
Public Class EventFixture
    ''' <summary>
    ''' Identity of the event group. It is set once when xUnit builds the fixture and is used by
    ''' every test of the class that takes it.
    ''' </summary>
    Public ReadOnly EventGID As Integer

    Public Sub New()
        ' SCOPE_IDENTITY returns the new group's id from the same batch.
        EventGID = CInt(Db.Scalar("INSERT INTO tblCtcGroups (GroupName, GroupType) VALUES (@p0, 'Event'); SELECT SCOPE_IDENTITY();", Db.Unique("Camp ")))
        ' Each option carries two prices: RegOpenPrice applies from the open date, and
        ' RegDate1Price applies from RegDate1 until close. The PromoCode row's price acts as the
        ' discount: 20 in the opening period and 0 after it.
        Db.Scalar("INSERT INTO tblEvtSetup (EventGID, EventType, LongDesc, RegOpenDate, RegDate1, RegCloseDate) VALUES (@p0, 'Event', 'Family Camp', '1 Jan 2020', '1 Jan 2090', '1 Jan 2099'); " &
            "INSERT INTO tblEvtSetupOptions (EventGID, FieldName, FieldVal, Description, DispOrder, RegOpenPrice, RegDate1Price) VALUES " &
            "(@p0, 'RoomType', 'adultsingle', 'Adult', 1, 100, 120), (@p0, 'RoomType', 'childless12', 'Child', 2, 50, 60), (@p0, 'PromoCode', 'EARLY', 'Early bird', 3, 20, 0), " &
            "(@p0, 'GRP_GrpMatrix', 'grp_Family of 2', 'Family', 4, 180, 200)", EventGID)
    End Sub

    ''' <summary>Posts a registration of Ann and Ben Lee (with the given extra fields) and returns the reply.</summary>
    Public Function Register(ByVal Site As Site, Optional ByVal Extra As String = "", Optional ByVal Action As String = "RegEvent") As JsonElement
        ' Extra is appended after participant 2's last pair, so it must start with a comma. Action
        ' lets the same payload go to the quote action instead of the submission.
        Return Site.Json("JSON.ashx", Action, "{""EGID"":" & EventGID & ",""PromoCode"":""EARLY"",""RegDetails"":[[""GivenName|1"",""Ann""],[""FamilyName|1"",""Lee""],[""RoomType|1"",""adultsingle""]," &
            "[""GivenName|2"",""Ben""],[""FamilyName|2"",""Lee""],[""RoomType|2"",""childless12""]" & Extra & "]}")
    End Function
End Class

''' <summary>Registration v2: set-up, options, quotes, submission and the pages a registrant opens.</summary>
Public Class RegistrationTests
    Implements IClassFixture(Of EventFixture)

    Private ReadOnly Evt As EventFixture

    Public Sub New(ByVal Evt As EventFixture)
        Me.Evt = Evt
    End Sub

    <Fact>
    Public Sub EventSetupIsReadAndNeedsAnEvent()
        Dim Site As New Site
        Dim Reply = Site.Json("JSON.ashx", "GetEventSetup", "{""EGID"":" & Evt.EventGID & "}")
        Assert.Contains("Family Camp", Reply.GetProperty("Data").GetProperty("Tbl").GetProperty("Rows")(0).ToString())
        Assert.NotEqual(0, Site.Json("JSON.ashx", "GetEventSetup", "{}").GetProperty("ResultCode").GetInt32())
    End Sub

    <Fact>
    Public Sub OptionsArePricedForTheRegistrationPeriod()
        Dim Site As New Site
        ' "Room%" is a LIKE pattern that matches only the two RoomType rows, so the count is 2. A
        ' RegDate after RegDate1 selects the second price, so adultsingle (column 1) is quoted at
        ' 120 in column 4 rather than 100.
        Dim Rows = Site.Json("JSON.ashx", "GetEventOptions", "{""EGID"":" & Evt.EventGID & ",""FieldName"":""Room%"",""RegDate"":""1 Mar 2095""}").GetProperty("Data").GetProperty("Tbl").GetProperty("Rows")
        Assert.Equal(2, Rows.GetArrayLength())
        Assert.Equal("adultsingle", Rows(0)(1).GetString())
        Assert.Equal(120D, Rows(0)(4).GetDecimal())
    End Sub

    <Fact>
    Public Sub QuoteGivesRowTotalsAndThePromoPrice()
        ' Registering now falls in the opening period. Adult 100 plus child 50 gives 150, and the
        ' EARLY promo's 20 brings the total to 130. Row 0 is expected at 80, which is 100 less
        ' that 20.
        Dim Data = Evt.Register(New Site, Action:="GetEventOptionPricingRow").GetProperty("Data")
        Assert.Equal(150D, Data.GetProperty("BeforePromoTotalAmt").GetDecimal())
        Assert.Equal(130D, Data.GetProperty("RegTotalAmt").GetDecimal())
        Assert.Equal(80D, Data.GetProperty("Tbl").GetProperty("Rows")(0)(1).GetDecimal())
    End Sub

    <Fact>
    Public Sub SubmittedRegistrationOpensItsConfirmation()
        Dim Site As New Site
        Dim Reply = Evt.Register(Site)
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        ' A successful submission returns the relative confirmation URL in Data.
        Dim Page As String = Site.GetText(Reply.GetProperty("Data").GetString())
        Assert.Contains("Ann Lee", Page)
        ' The confirmation writes the second participant with the family name first.
        Assert.Contains("Lee Ben", Page)
        Assert.Contains("130.00", Page)
        Dim RegID As Integer = CInt(Db.Scalar("SELECT MAX(RegID) FROM tblEvtRegistration WHERE EventGID=@p0", Evt.EventGID))
        ' GetDetailByID is expected to return one row per participant.
        Assert.Equal(2, Site.Json("JSON.ashx", "GetDetailByID", "{""RID"":" & RegID & "}").GetProperty("Data").GetProperty("Tbl").GetProperty("Rows").GetArrayLength())
    End Sub

    <Fact>
    Public Sub UnknownPromoCodeStopsTheRegistration()
        ' Posts a single participant with a promo code the event does not have. The test pins
        ' result code 10008 and expects the code to be echoed in the message.
        Dim Reply = New Site().Json("JSON.ashx", "RegEvent", "{""EGID"":" & Evt.EventGID & ",""PromoCode"":""NOPE"",""RegDetails"":[[""GivenName|1"",""Al""],[""RoomType|1"",""adultsingle""]]}")
        Assert.Equal(10008, Reply.GetProperty("ResultCode").GetInt32())
        Assert.Contains("NOPE", Reply.GetProperty("ResultMsg").GetString())
    End Sub

    <Fact>
    Public Sub StatusPageRefusesAnUnreadableRID()
        Assert.Contains("Err 01", New Site().GetText("RegStatus.aspx?RID=notarealid"))
    End Sub

    ''' <summary>Each receipt and confirmation page shows the main registrant of the emailed link.</summary>
    <Theory>
    <InlineData("RegCfm")>
    <InlineData("RegCfm_Hope_")>
    <InlineData("RegAck")>
    <InlineData("RegAck_WELDETOR_")>
    <InlineData("RegAckn_Hope_")>
    <InlineData("RegCancel")>
    <InlineData("CourseRegCfm")>
    <InlineData("CourseRegAck")>
    <InlineData("Confirmation_Hope")>
    <InlineData("ConfirmationEducation_Hope")>
    <InlineData("Confirmation_SYTEVIO_")>
    <InlineData("Confirmation_PRIBEVAN")>
    Public Sub ReceiptPagesShowTheRegistrant(ByVal Page As String)
        Dim Site As New Site
        ' The Group entry "1|2" puts both participants in one group, priced by the family matrix
        ' option.
        Dim Url As String = Evt.Register(Site, ",[""Group|1"",""1|2""],[""GRP_GrpMatrix|1"",""grp_Family of 2""]").GetProperty("Data").GetString()
        ' Keeps the query string of the returned URL and swaps in each page name, so every page
        ' opens the same registration.
        Dim Html As String = Site.GetText(Page & ".aspx" & Url.Substring(Url.IndexOf("?"c)))
        Assert.Contains("Ann Lee", Html)
        ' Equal counts of opening and closing table tags show that the page's tables are closed
        ' when it renders this registration.
        Assert.Equal(Regex.Matches(Html, "<table\b").Count, Regex.Matches(Html, "</table>").Count)
    End Sub

End Class
