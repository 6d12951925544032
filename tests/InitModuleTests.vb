Imports Xunit

Public Class InitModuleTests

    <Fact>
    Public Sub InitModuleAnswersOK()
        ' The whole body must be exactly OK.
        Assert.Equal("OK", New Site().GetText("InitModule.ashx"))
    End Sub

End Class
