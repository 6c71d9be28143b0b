Module mMain
    ''' <summary>
    ''' The start: the trial or licence check, the saved portfolios (or the default one), the
    ''' saved decimals, the main view, then the save on exit.
    ''' </summary>
    Public Sub Main()
        gReg = New cReg
        If Not gReg.IsAccessGranted() Then
            ShowRegister()
            If Not gReg.IsAccessGranted() Then Return
        End If
        InitStocksAndPortfolios()
        SetDecimals(CInt(Val(GetSetting("Decimals", "2"))))
        If gPortfolios.Count = 0 Then
            LoadDefaultPortfolio()
        Else
            gSelectedPortfolio = 1
        End If
        Application.Run(PortfolioDetails)
        DisposeViews()
        DisposeStocksAndPortfolios()
    End Sub
End Module
