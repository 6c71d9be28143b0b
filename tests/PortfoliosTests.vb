''' <summary>
''' The Portfolios view as the program joins it: its menu items, with the input box and the
''' message boxes answered through AnswerDialogs.
''' </summary>
<Collection("Program")>
Public Class PortfoliosTests
    Implements IDisposable

    ''' <summary>
    ''' An answer that checks the input box holds prefilled, types text over it and taps Done.
    ''' </summary>
    Private Shared Function Input(ByVal text As String, Optional ByVal prefilled As String = "") As Action(Of Form)
        Return Sub(f)
                   Dim box As frmInputBox = CType(f, frmInputBox)
                   Assert.Equal(prefilled, box.txtInput.Text)
                   box.txtInput.Text = text
                   box.MenuDone.PerformClick()
               End Sub
    End Function

    Private Function Names() As String
        Dim s As String = ""
        For Each pr As CPortfolio In gPortfolios
            s &= pr.PortfolioName & ";"
        Next
        Return s
    End Function

    <Fact>
    Public Sub NewRenameOpenAreSaved()
        StartBehindTrial()
        LoadDefaultPortfolio()
        Dim v As frmPortfolios = PortfoliosView
        v.Show()
        Application.DoEvents()

        AnswerDialogs(AddressOf v.MenuNew.PerformClick, Input("Growth"))
        Assert.Equal("Default portfolio;Growth;", Names())
        Assert.Equal("Growth", v.lvPortfolios.Items(1).Text)
        Assert.Equal("0.0%", v.lvPortfolios.Items(1).SubItems(1).Text)
        Assert.True(v.lvPortfolios.Items(0).Selected)

        AnswerDialogs(AddressOf v.MenuNew.PerformClick, Input(""))
        Assert.Equal(2, gPortfolios.Count)

        v.lvPortfolios.Items(1).Selected = True
        ' Rename offers the current name.
        AnswerDialogs(AddressOf v.MenuRename.PerformClick, Input("Value", "Growth"))
        v.lvPortfolios.Items(1).Selected = True
        v.MenuOpen.PerformClick()
        Assert.Equal(2, gSelectedPortfolio)
        v.Show()
        Assert.Equal("Value", v.lvPortfolios.Items(1).Text)
        Assert.True(v.lvPortfolios.Items(1).Selected)

        SaveStocksAndPortfolios()
        InitStocksAndPortfolios()
        Assert.Equal("Default portfolio;Value;", Names())
    End Sub

    <Fact>
    Public Sub DeleteKeepsTheSelectionAndTheLastPortfolio()
        StartBehindTrial()
        LoadDefaultPortfolio()
        For Each name As String In New String() {"X", "Y"}
            Dim pr As New CPortfolio
            pr.PortfolioName = name
            gPortfolios.Add(pr)
        Next
        Dim y As Object = gPortfolios(3)
        gSelectedPortfolio = 3
        Dim v As frmPortfolios = PortfoliosView
        v.Show()
        Application.DoEvents()

        ' No keeps it; Yes deletes one before the selected portfolio, which stays selected.
        v.lvPortfolios.Items(0).Selected = True
        AnswerDialogs(AddressOf v.MenuDelete.PerformClick, Reply(DialogResult.No))
        Assert.Equal(3, gPortfolios.Count)
        AnswerDialogs(AddressOf v.MenuDelete.PerformClick, Reply(DialogResult.Yes))
        Assert.Equal("X;Y;", Names())
        Assert.Same(y, gPortfolios(gSelectedPortfolio))

        ' The selected one, not the first: the one before it becomes selected.
        v.lvPortfolios.Items(1).Selected = True
        AnswerDialogs(AddressOf v.MenuDelete.PerformClick, Reply(DialogResult.Yes))
        Assert.Equal("X;", Names())
        Assert.Equal(1, gSelectedPortfolio)
        Assert.True(v.lvPortfolios.Items(0).Selected)

        ' The last one is refused with a message (the one form answered), whatever the answer.
        AnswerDialogs(AddressOf v.MenuDelete.PerformClick, Reply(DialogResult.Yes))
        Assert.Equal(1, gPortfolios.Count)

        SaveStocksAndPortfolios()
        InitStocksAndPortfolios()
        Assert.Equal("X;", Names())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeViews()
    End Sub
End Class
