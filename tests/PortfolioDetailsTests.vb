Imports System.Globalization
Imports System.Threading

<Collection("Program")>
Public Class PortfolioDetailsTests
    ''' <summary>
    ''' View returns PortfolioDetails on each call, so every test reaches the same view object
    ''' through it.
    ''' </summary>
    Private Function View() As frmPortfolioDetails
        Return PortfolioDetails
    End Function

    ''' <summary>
    ''' The order matters. The trial check comes first, then the field list is reset so columns
    ''' saved by an earlier test do not carry over, then the default portfolio is loaded, and only
    ''' then is the view shown.
    ''' </summary>
    Private Sub Start()
        StartBehindTrial()
        SaveSetting("Fields", defaultFieldList)
        LoadDefaultPortfolio()
        ' The ListView keeps a selection only once the window exists, as in the program.
        View.Show()
    End Sub

    ''' <summary>
    ''' The answer fills the buy form and accepts it. A price of 150 and a quantity of 5 give the
    ''' 750 base value that BuyAddsRow expects.
    ''' </summary>
    Private Shared Function Buy(ByVal symbol As String) As Action(Of Form)
        Return Sub(f)
                   Dim b As frmBuyTicker = CType(f, frmBuyTicker)
                   b.Ticker = symbol
                   b.BasePrice = 150
                   b.Quantity = 5
                   b.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>
    ''' Column joins sub-item i of every row with a trailing semicolon, so a whole column compares
    ''' as one string. For example, prices 1.5 and 2 give "1.5;2;".
    ''' </summary>
    Private Function Column(ByVal i As Integer) As String
        Dim s As String = String.Empty
        For Each row As ListViewItem In View.lvStocks.Items
            s &= row.SubItems(i).Text & ";"
        Next
        Return s
    End Function

    ''' <summary>
    ''' Pump runs the message loop in 20 ms steps so timers can fire. It stops after ms
    ''' milliseconds, or earlier once column 1 no longer equals untilChangedFrom. Without that
    ''' argument it always waits the full time.
    ''' </summary>
    Private Sub Pump(ByVal ms As Integer, Optional ByVal untilChangedFrom As String = Nothing)
        Dim stopAt As Date = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < stopAt AndAlso (untilChangedFrom Is Nothing OrElse Column(1) = untilChangedFrom)
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub BuyAddsRow()
        Start()
        AnswerDialogs(AddressOf View.MenuBuy.PerformClick, Buy("aapl"))
        ' The default portfolio has 16 rows, so the bought stock becomes the 17th, at index 16,
        ' with its symbol upper-cased from "aapl".
        Assert.Equal(17, View.lvStocks.Items.Count)
        Assert.Equal("AAPL", View.lvStocks.Items(16).Text)
        Assert.Equal(750.0, gPortfolios(1).Stocks("AAPL").BaseValue)
    End Sub

    ''' <summary>
    ''' Right steps from the day to the year; a fifth digit 0 keeps the year that four gave. The
    ''' window is taller than the fields, which then need no scrolling.
    ''' </summary>
    <Fact>
    Public Sub PurchaseDateTakesTheTypedYear()
        StartBehindTrial()
        ' The invariant culture fixes the order of the date fields, so the Right press lands on
        ' the same part on every machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Using f As New frmBuyTicker
            f.ClientSize = New Size(176, 300)
            f.Show()
            Dim dt As BRAREREL.UI.CDateTimeInput = f.dtPurchaseDate
            dt.SelectedDate = New Date(2026, 12, 15)
            Press(dt, Keys.Right)
            For Each c As Char In "20250"
                ' Each digit reaches the control through its OnKeyPress, as typed characters
                ' would.
                Raise(dt, "OnKeyPress", New KeyPressEventArgs(c))
            Next
            Assert.Equal(New Date(2025, 12, 15), dt.SelectedDate)
        End Using
    End Sub

    <Fact>
    Public Sub BuyRefusesEmptyAndHeldSymbol()
        Start()
        ' Both refusals show a message box, answered with OK. The row count stays at 16, and MSFT
        ' keeps its base price of 27.89 instead of the 150 in the answer.
        AnswerDialogs(AddressOf View.MenuBuy.PerformClick, Buy(""), Reply(DialogResult.OK))
        AnswerDialogs(AddressOf View.MenuBuy.PerformClick, Buy("MSFT"), Reply(DialogResult.OK))
        Assert.Equal(16, View.lvStocks.Items.Count)
        Assert.Equal(27.89, gPortfolios(1).Stocks("MSFT").BasePrice)
    End Sub

    <Fact>
    Public Sub SellRemovesSelectedRow()
        Start()
        ' After Start the first row, MSFT, is selected, so stepping forward selects IBM, and the
        ' Yes answer sells it.
        View.SelectNextStock(True)
        AnswerDialogs(AddressOf View.MenuSell.PerformClick, Reply(DialogResult.Yes))
        Assert.Equal(15, View.lvStocks.Items.Count)
        Assert.False(gPortfolios(1).ContainsStock(gStocks.Item("IBM")))
    End Sub

    <Fact>
    Public Sub ColumnsKeepOnlyFieldListNames()
        Start()
        AnswerDialogs(AddressOf View.MenuColumns.PerformClick,
            Sub(f)
                ' "Bogus" is not in the field list and is dropped. " B.Val" is kept with its
                ' leading space removed, which leaves four columns.
                CType(f, frmInputBox).txtInput.Text = "Symbol;Quantity;Bogus; B.Val;P.Date"
                f.DialogResult = DialogResult.OK
            End Sub)
        Try
            Assert.Equal("Symbol;Quantity;B.Val;P.Date", GetSetting("Fields", ""))
            Assert.Equal(4, View.lvStocks.Columns.Count)
            Assert.Equal("P.Date", View.lvStocks.Columns(3).Text)
            Assert.Equal("100", View.lvStocks.Items(0).SubItems(1).Text)
        Finally
            ' The field list is restored even if an assert fails, so later tests get the default
            ' columns.
            SaveSetting("Fields", defaultFieldList)
        End Try
    End Sub

    <Fact>
    Public Sub DemoDownloadChangesPricesUntilStopped()
        Start()
        ' Demo mode makes prices change without any quote server; none runs in this test.
        View.MenuDemoMode.PerformClick()
        Assert.True(gStocks.DemoMode)
        AnswerDialogs(AddressOf View.MenuDownload.PerformClick,
            Sub(f)
                Dim g As frmGetInterval = CType(f, frmGetInterval)
                g.Interval = 2
                g.Decimals = 2
                g.DialogResult = DialogResult.OK
            End Sub)
        Assert.True(gStocks.Downloading)
        Assert.Equal("Stop Download", View.MenuDownload.Text)
        Dim prices As String = Column(1)
        ' Waiting up to 5 s, but only until the price column differs, keeps the test short when
        ' the timer fires early.
        Pump(5000, prices)
        Assert.NotEqual(prices, Column(1))

        ' A second click stops the download. The following 2.5 s of pumping must then leave every
        ' price unchanged.
        View.MenuDownload.PerformClick()
        Assert.False(gStocks.Downloading)
        Assert.Equal("Start Download", View.MenuDownload.Text)
        prices = Column(1)
        Pump(2500)
        Assert.Equal(prices, Column(1))
    End Sub

    <Fact>
    Public Sub ZeroIntervalStartsNothingAndSaysSo()
        Start()
        AnswerDialogs(AddressOf View.MenuDownload.PerformClick,
            Sub(f)
                ' "soon" is not a number, so the interval reads as zero. The second answer accepts
                ' the message that says nothing was started.
                CType(f, frmGetInterval).txtInterval.Text = "soon"
                f.DialogResult = DialogResult.OK
            End Sub, Reply(DialogResult.OK))
        Assert.False(gStocks.Downloading)
        Assert.Equal("Start Download", View.MenuDownload.Text)
    End Sub

    <Fact>
    Public Sub RowsShowEveryFieldFormattedTheAlertMarkAndTotals()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            StartBehindTrial()
            ' Saving every name in FieldList makes the row show one cell per field, 16 in all.
            SaveSetting("Fields", String.Join(";", FieldList))
            Dim s As CStock = gStocks.Item("MSFT")
            ' Net divided by Price gives the percent cell: -24.69 / 1234.5 = -0.02, shown as
            ' "-2.00%".
            s.Price = 1234.5 : s.Net = -24.69 : s.Bid = 1234.75 : s.Ask = 1234.25
            s.Open = 1250 : s.High = 1260.1 : s.Low = 1230 : s.Volume = 1234567
            ' The price alert is above 1000 points, and 1234.5 meets it. GetAlert runs with
            ' gEditAlerts off before the portfolio loads, and MSFT's row is then yellow while the
            ' next row is not.
            Dim a As New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 1000)
            s.Alerts.Add(a)
            gEditAlerts = False
            a.GetAlert(s)
            LoadDefaultPortfolio()

            Dim row As ListViewItem = View.lvStocks.Items(0)
            Dim texts As New System.Collections.Generic.List(Of String)
            For Each cell As ListViewItem.ListViewSubItem In row.SubItems
                texts.Add(cell.Text)
            Next
            Assert.Equal(New String() {"MSFT", "1,234.50", "-24.69", "-2.00%", "1,234.75", "1,234.25", _
                "1,250.00", "1,260.10", "1,230.00", "1,234,567", "100", "2,789.00", "123,450.00", "0.0%", _
                "121,004.90", Today.ToString("MM/dd/yyyy")}, texts.ToArray())
            Assert.Equal(Color.Yellow, row.BackColor)
            Assert.NotEqual(Color.Yellow, View.lvStocks.Items(1).BackColor)
            Assert.Equal("Default portfolio", View.Text)
            ' Only MSFT has a price here, so the total value is its 123,450.00. The gain is
            ' 123,450 - 67,295 = 56,155, and 56,155 / 67,295 gives +83.45%.
            Assert.Equal("Cost 67,295.00  Value 123,450.00" & ControlChars.NewLine & "Gain +56,155.00 (+83.45%)", _
                View.lblTotals.Text)
        Finally
            ' The thread culture and the field list are restored even if an assert fails.
            Thread.CurrentThread.CurrentCulture = culture
            SaveSetting("Fields", defaultFieldList)
        End Try
    End Sub

    <Fact>
    Public Sub SelectNextStockWrapsAtBothEnds()
        Start()
        ' From the first row, MSFT, stepping back wraps to the last row, ORA. Stepping forward
        ' from ORA wraps back to MSFT.
        View.SelectNextStock(False)
        Assert.Equal("ORA", View.SelectedStock.Symbol)
        View.SelectNextStock(True)
        Assert.Equal("MSFT", View.SelectedStock.Symbol)
    End Sub
End Class
