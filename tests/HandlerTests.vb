Imports Xunit

''' <summary>The JSON handlers' reply format and their refusals.</summary>
Public Class HandlerTests

    <Fact>
    Public Sub JsonReplyCarriesCodeMessageAndTable()
        Dim Reply = New Site().Json("JSON.ashx", "EventType")
        Assert.Equal(0, Reply.GetProperty("ResultCode").GetInt32())
        Dim Tbl = Reply.GetProperty("Data").GetProperty("Tbl")
        ' The first column of the lookup table is LookupKey.
        Assert.Equal("LookupKey", Tbl.GetProperty("Cols")(0).GetString())
        ' Some row's first cell must be "Course", the type the course tests rely on.
        Assert.Contains(Tbl.GetProperty("Rows").EnumerateArray(), Function(R) R(0).GetString() = "Course")
    End Sub

    <Fact>
    Public Sub ListingHandlerRefusesWithoutLogin()
        ' An empty action with an empty body; the handler refuses before looking at either.
        Dim Reply = New Site().Json("AssimilationListingHandler.ashx", "", "{}")
        Assert.Equal(10001, Reply.GetProperty("ResultCode").GetInt32())
        Assert.Equal("Not logged in", Reply.GetProperty("ResultMsg").GetString())
    End Sub

End Class
