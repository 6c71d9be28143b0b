<Collection("Program")>
Public Class StartTests
    <Fact>
    Public Sub DefaultPortfolioIsSavedAndLoadedBack()
        StartBehindTrial()
        LoadDefaultPortfolio()
        SaveStocksAndPortfolios()
        InitStocksAndPortfolios()
        Assert.Equal(1, gPortfolios.Count)
        Assert.Equal(16, gPortfolios(1).Stocks.Count)
    End Sub
End Class
