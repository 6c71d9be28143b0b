''' <summary>
''' Every test starts behind the trial check, as the program does, with a fresh set of stocks
''' and portfolios.
''' </summary>
Public Module TestSupport
    Public Sub StartBehindTrial()
        gReg = New cReg
        Assert.True(gReg.IsAccessGranted())
        gStocks = New CStocks
        gPortfolios = New Global.Microsoft.VisualBasic.Collection
    End Sub
End Module

<CollectionDefinition("Program", DisableParallelization:=True)>
Public Class ProgramCollection
End Class
