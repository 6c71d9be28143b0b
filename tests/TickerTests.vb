''' <summary>
''' Tests the ticker details view and the chart view against the default portfolio, driving them as
''' the window system would through Raise. Each test begins with Start, which resets the trial
''' state, stocks and portfolios, disposes the views and fixes the culture so formatted numbers
''' compare as plain text, and each ends with DisposeViews. Values are changed on a CStock and then
''' pushed to a view with Notify or by assigning its Stock again. They are read back from the
''' details rows, the chart header and the chart axes. The Program collection keeps these tests from
''' running in parallel with others that share the same global state.
''' </summary>
<Collection("Program")>
Public Class TickerTests

    ''' <summary>
    ''' Returns the value column of the row whose label is name, or Nothing when no such row exists,
    ''' so a missing row fails the comparisons in the test.
    ''' </summary>
    Private Shared Function Row(ByVal d As frmTickerDetails, ByVal name As String) As String
        For Each item As ListViewItem In d.lvDetails.Items
            If item.Text = name Then Return item.SubItems(1).Text
        Next
        Return Nothing
    End Function

    Private Shared Sub Start()
        StartBehindTrial()
        DisposeViews()
        ' Invariant culture makes group separators and decimal points match the expected strings,
        ' such as "8,921.00".
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        LoadDefaultPortfolio()
    End Sub

    <Fact>
    Public Sub DetailsShowEveryFieldOfTheHoldingAndFollowItsQuotes()
        Start()
        gStocks.DemoMode = True
        gStocks.GetData()
        Dim ibm As CStock = gStocks.Item("IBM")
        Dim d As frmTickerDetails = TickerDetails
        d.Stock = ibm
        d.Show()
        Raise(d, "OnActivated", EventArgs.Empty)

        Assert.Equal("IBM", d.Text)
        ' The details list has one more row than FieldList has fields.
        Assert.Equal(FieldList.Length + 1, d.lvDetails.Items.Count)
        For Each name As String In FieldList
            Assert.NotEqual("", Row(d, name))
        Next
        Assert.Equal("IBM", Row(d, "Symbol"))
        Assert.Equal("100", Row(d, "Quantity"))
        ' 100 shares bought at 89.21 give a book value of 8,921.00. Bought today, the holding
        ' shows an ARR of 0.0%.
        Assert.Equal("8,921.00", Row(d, "B.Val"))
        Assert.Equal("0.0%", Row(d, "ARR"))
        Assert.Equal(Today.ToShortDateString, Row(d, "P.Date"))

        ibm.Net = -1.5
        ibm.Price = 123.45
        ' Moving the purchase two years back gives the ARR a holding period to annualise.
        CType(gPortfolios(1), CPortfolio).Stocks("IBM").PurchaseDate = Today.AddDays(-730)
        ibm.Notify()
        Assert.Equal("123.45", Row(d, "Price"))
        Assert.Equal("-1.50", Row(d, "Change"))
        ' The percentage follows the new price: -1.50 / 123.45 is -1.215%, which rounds to -1.22%.
        Assert.Equal("-1.22%", Row(d, "Ch.%"))
        Assert.Equal("12,345.00", Row(d, "Val."))
        ' 123.45 / 89.21 over two years is 17.64% a year.
        Assert.Equal("+17.64%", Row(d, "ARR"))

        d.MenuChart.PerformClick()
        Assert.True(TickerChart.Visible)
        d.MenuPortfolioDetails.PerformClick()
        Assert.True(PortfolioDetails.Visible)

        ' With no stock, the title falls back to a placeholder and the value cells are empty.
        d.Stock = Nothing
        Assert.Equal("<Symbol not selected>", d.Text)
        Assert.Equal("", Row(d, "Price"))
        DisposeViews()
    End Sub

    ''' <summary>
    ''' After its stock is sold the view, activated again, shows empty values.
    ''' </summary>
    <Fact>
    Public Sub DetailsOfASoldStockAreEmpty()
        Start()
        Dim d As frmTickerDetails = TickerDetails
        d.Stock = gStocks.Item("IBM")
        d.Show()
        ' The holding is removed while the view still refers to the stock, so the next activation
        ' finds nothing to show.
        CType(gPortfolios(1), CPortfolio).DelStock("IBM")
        Raise(d, "OnActivated", EventArgs.Empty)
        Assert.Equal("IBM", d.Text)
        Assert.Equal("", Row(d, "Price"))
        DisposeViews()
    End Sub

    <Fact>
    Public Sub ChartShowsHeaderInTheChangeColourAndTimeLabels()
        Start()
        Dim s As CStock = gStocks.Item("MSFT")
        ' Thirty quotes stamped 10:01 to 10:30 fill the last thirty slots, 70 to 99. Slot 72
        ' therefore holds 10:03 and slot 96 holds 10:27.
        For i As Integer = 1 To 30
            s.YahooDate = New Date(2024, 1, 2, 10, i, 0)
            s.Price = 20
        Next
        s.Net = 0.5
        Dim ch As frmChart = TickerChart
        ch.Stock = s
        ch.Show()

        ' The change percentage is taken from the price: 0.50 / 20.00 is +2.50%. A positive Net
        ' gives the header its lime colour.
        Assert.Equal("MSFT" & ControlChars.NewLine & "20.00 +0.50 (+2.50%)", ch.Chart.Header.Text)
        Assert.Equal(Color.Lime, ch.Chart.Header.Style.ForeColor)
        ' Only slots 70 to 99 hold prices, so of 0, 24, 48, 72 and 96 only the last two get a label.
        Dim labels = ch.Chart.ChartArea.AxisX.ValueLabels
        Assert.Equal(New Double() {72, 96}, labels.Select(Function(l) l.NumericValue))
        Assert.Equal(New String() {"10:03", "10:27"}, labels.Select(Function(l) l.Text))

        ' Seventy more quotes fill all 100 slots, so every label position now has a time.
        For i As Integer = 1 To 70
            s.YahooDate = New Date(2024, 1, 2, 11, i Mod 60, 0)
            s.Price = 20
        Next
        s.Net = -0.5
        ch.Stock = s
        Assert.Equal(Color.Red, ch.Chart.Header.Style.ForeColor)
        Assert.Equal(New Double() {0, 24, 48, 72, 96}, labels.Select(Function(l) l.NumericValue))
        DisposeViews()
    End Sub

    ''' <summary>
    ''' Each row gives high, low, price and the expected axis bounds. In the first row, a day range
    ''' of 20 is padded by 20 on each side, giving 70 to 130.
    ''' </summary>
    <Theory>
    <InlineData(110.0, 90.0, 100.0, 70.0, 130.0)>
    <InlineData(30.0, 10.0, 20.0, 0.0, 50.0)>
    <InlineData(0.0, 0.0, 50.0, 40.0, 56.0)>
    Public Sub ChartAxisPadsTheDayRange(ByVal high As Double, ByVal low As Double, ByVal price As Double, ByVal min As Double, ByVal max As Double)
        Start()
        Dim s As CStock = gStocks.Item("MSFT")
        s.Price = price
        s.High = high
        s.Low = low
        Dim ch As frmChart = TickerChart
        ch.Stock = s
        Assert.Equal(min, ch.Chart.ChartArea.AxisY.Min)
        Assert.Equal(max, ch.Chart.ChartArea.AxisY.Max)
        DisposeViews()
    End Sub

    ''' <summary>
    ''' Needs the main view's SelectNextStock, which moves the selection and wraps at the ends.
    ''' </summary>
    <Fact>
    Public Sub ChartArrowKeysStepThroughTheHoldings()
        Start()
        Dim holdings As Collection = CType(gPortfolios(1), CPortfolio).Stocks
        PortfolioDetails.Show()
        Dim ch As frmChart = TickerChart
        ch.Show()

        ' With no stock shown yet, Right selects a holding and keeps the main view's selection in
        ' step.
        Raise(ch.Chart, "OnKeyDown", New KeyEventArgs(Keys.Right))
        Dim first As CStock = ch.Stock
        Assert.NotNull(first)
        Assert.Same(first, PortfolioDetails.SelectedStock)
        Dim i As Integer
        For i = 1 To holdings.Count
            If holdings(i).Stock Is first Then Exit For
        Next
        Raise(ch.Chart, "OnKeyDown", New KeyEventArgs(Keys.Right))
        ' Index i Mod Count + 1 is the next holding. At the last index it wraps to 1.
        Assert.Same(holdings(i Mod holdings.Count + 1).Stock, ch.Stock)
        Assert.Equal(ch.Stock.Symbol, ch.Text)
        Raise(ch.Chart, "OnKeyDown", New KeyEventArgs(Keys.Left))
        Assert.Same(first, ch.Stock)
        ' Active, the chart follows the quotes of the stock it stepped to.
        Raise(ch, "OnActivated", EventArgs.Empty)
        ' The step happens after activation, so Notify on the new stock must reach the chart's
        ' header.
        Raise(ch.Chart, "OnKeyDown", New KeyEventArgs(Keys.Right))
        ch.Stock.Price = 12.34
        ch.Stock.Notify()
        Assert.Contains("12.34", ch.Chart.Header.Text)
        DisposeViews()
    End Sub
End Class
