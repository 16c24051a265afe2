Public Class SmokeTests
    <Fact>
    Public Sub LibraryLoads()
        Assert.NotNull(GetType(ZENLELIX.ZenvoTia.QuickAnalysis.cJConst).Assembly)
    End Sub
End Class
