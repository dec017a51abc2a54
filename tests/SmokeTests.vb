Public Class SmokeTests
    <Fact>
    Public Sub ModuleIsReachable()
        CommonInfo.ShortCut = False
        Assert.False(CommonInfo.ShortCut)
    End Sub
End Class
