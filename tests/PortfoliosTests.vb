''' <summary>
''' The Portfolios view as the program joins it: its menu items, with the input box and the
''' message boxes answered from a timer that finds the open modal form.
''' </summary>
<Collection("Program")>
Public Class PortfoliosTests
    Implements IDisposable

    Private mAnswered As New List(Of String)

    ''' <summary>
    ''' The next modal form that opens gets the reply; its caption is recorded.
    ''' </summary>
    Private Sub Answer(ByVal reply As Action(Of Form))
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim dialog As Form = Nothing
                               For Each f As Form In Application.OpenForms
                                   If f.Modal Then dialog = f
                               Next
                               If dialog Is Nothing Then Return
                               t.Dispose()
                               mAnswered.Add(dialog.Text)
                               reply(dialog)
                           End Sub
        t.Start()
    End Sub

    Private Sub AnswerInput(ByVal text As String)
        Answer(Sub(f)
                   Dim box As frmInputBox = CType(f, frmInputBox)
                   mAnswered.Add(box.txtInput.Text)
                   box.txtInput.Text = text
                   box.MenuDone.PerformClick()
               End Sub)
    End Sub

    Private Sub AnswerMsgBox(ByVal result As DialogResult)
        Answer(Sub(f) f.DialogResult = result)
    End Sub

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

        AnswerInput("Growth")
        v.MenuNew.PerformClick()
        Assert.Equal("Default portfolio;Growth;", Names())
        Assert.Equal("Growth", v.lvPortfolios.Items(1).Text)
        Assert.Equal("0.0%", v.lvPortfolios.Items(1).SubItems(1).Text)
        Assert.True(v.lvPortfolios.Items(0).Selected)

        AnswerInput("")
        v.MenuNew.PerformClick()
        Assert.Equal(2, gPortfolios.Count)

        v.lvPortfolios.Items(1).Selected = True
        AnswerInput("Value")
        v.MenuRename.PerformClick()
        Assert.Contains("Growth", mAnswered)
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
        AnswerMsgBox(DialogResult.No)
        v.MenuDelete.PerformClick()
        Assert.Equal(3, gPortfolios.Count)
        AnswerMsgBox(DialogResult.Yes)
        v.MenuDelete.PerformClick()
        Assert.Equal("X;Y;", Names())
        Assert.Same(y, gPortfolios(gSelectedPortfolio))

        ' The selected one, not the first: the one before it becomes selected.
        v.lvPortfolios.Items(1).Selected = True
        AnswerMsgBox(DialogResult.Yes)
        v.MenuDelete.PerformClick()
        Assert.Equal("X;", Names())
        Assert.Equal(1, gSelectedPortfolio)
        Assert.True(v.lvPortfolios.Items(0).Selected)

        ' The last one is refused with a message, whatever the answer.
        Dim shown As Integer = mAnswered.Count
        AnswerMsgBox(DialogResult.Yes)
        v.MenuDelete.PerformClick()
        Assert.Equal(shown + 1, mAnswered.Count)
        Assert.Equal(1, gPortfolios.Count)

        SaveStocksAndPortfolios()
        InitStocksAndPortfolios()
        Assert.Equal("X;", Names())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeViews()
    End Sub
End Class
