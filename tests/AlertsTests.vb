Imports System.IO

<Collection("Program")>
Public Class AlertsTests
    Private Shared NotEditing As Integer

    Private Shared Function Edit(ByVal condition As String, ByVal value As String) As Action(Of Form)
        Return Sub(f)
                   Dim ed As frmEditAlerts = f
                   If Not gEditAlerts Then NotEditing += 1
                   ed.cbCondition.Text = condition
                   ed.txtValue.Text = value
                   ed.MenuDone.PerformClick()
               End Sub
    End Function

    ''' <summary>A portfolio of MSFT at 30 and IBM at 80, selected, with the alerts view shown.</summary>
    Private Function StartWithPortfolio() As frmAlerts
        StartBehindTrial()
        DisposeViews()
        Dim pr As New CPortfolio
        pr.AddStock("MSFT", 25, 10)
        pr.AddStock("IBM", 90, 10)
        gPortfolios.Add(pr)
        gSelectedPortfolio = 1
        gStocks.Item("MSFT").Price = 30
        gStocks.Item("IBM").Price = 80
        Return AlertsView
    End Function

    Private Shared Sub ShowAndWait(ByVal view As frmAlerts)
        view.Show()
        view.Activate()
        For i As Integer = 1 To 20
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    <Fact>
    Public Sub EditRetryClearAndDeleteThroughTheView()
        Dim view As frmAlerts = StartWithPortfolio()
        Dim msft As CStock = gStocks.Item("MSFT"), ibm As CStock = gStocks.Item("IBM")
        msft.Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 100))
        ibm.Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 100))
        ShowAndWait(view)
        Assert.Equal(2, view.lvAlerts.Items.Count)
        Assert.Equal("MSFT", view.lvAlerts.Items(0).Text)
        Assert.Equal("Price is greater than 100 Points", view.lvAlerts.Items(0).SubItems(1).Text)

        ' "abc" is refused, the editor comes back; Cancel then leaves the alert as it was.
        view.lvAlerts.Items(0).Selected = True
        AnswerDialogs(AddressOf view.MenuEdit.PerformClick, Edit("lower", "abc"), Reply(DialogResult.OK), Sub(f) CType(f, frmEditAlerts).MenuCancel.PerformClick())
        Assert.Equal(AlertOperator.ValueGreater, msft.Alerts(1).Operator.Value)
        ' Again, and "lower than 50" fires at price 30.
        AnswerDialogs(AddressOf view.MenuEdit.PerformClick, Edit("lower", "abc"), Reply(DialogResult.OK), Edit("lower", "50"))
        Assert.Equal(0, NotEditing)
        Assert.False(gEditAlerts)
        Assert.Equal(AlertOperator.ValueLower, msft.Alerts(1).Operator.Value)
        Assert.Equal(50.0, msft.Alerts(1).Value)
        Assert.Equal("!MSFT", view.lvAlerts.Items(0).Text)
        Assert.Equal(Color.Red, view.lvAlerts.Items(0).ForeColor)

        ' Latched after the price leaves the range, until Clear Alerts.
        msft.Price = 60
        view.CheckAlerts()
        Assert.True(msft.Alerts(1).AlertSet)
        view.MenuClearAlerts.PerformClick()
        Assert.False(msft.Alerts(1).AlertSet)
        Assert.Equal("MSFT", view.lvAlerts.Items(0).Text)

        ' Delete asks first: No keeps the alert, Yes removes it.
        view.lvAlerts.Items(1).Selected = True
        AnswerDialogs(AddressOf view.MenuDelete.PerformClick, Reply(DialogResult.No))
        Assert.Equal(1, ibm.Alerts.Count)
        AnswerDialogs(AddressOf view.MenuDelete.PerformClick, Reply(DialogResult.Yes))
        Assert.Equal(0, ibm.Alerts.Count)
        Assert.Equal(1, view.lvAlerts.Items.Count)
        view.Hide()
    End Sub

    ''' <summary>
    ''' New edits PortfolioDetails.SelectedStock; with no stock selected nothing happens. The new
    ''' alert path is driven through EditAlert(stock, 0), which is what New calls.
    ''' </summary>
    <Fact>
    Public Sub NewAlertIsKeptOnDoneAndTakenOutOnCancel()
        Dim view As frmAlerts = StartWithPortfolio()
        Dim msft As CStock = gStocks.Item("MSFT")
        ShowAndWait(view)
        view.MenuNew.PerformClick()
        Assert.Equal(0, msft.Alerts.Count)

        AnswerDialogs(Sub() view.EditAlert(msft, 0), Sub(f) CType(f, frmEditAlerts).MenuCancel.PerformClick())
        Assert.Equal(0, msft.Alerts.Count)

        AnswerDialogs(Sub() view.EditAlert(msft, 0), Edit("greater", "1"))
        Assert.Equal(1, msft.Alerts.Count)
        Assert.Equal("Price change is greater than 1 Percents", view.lvAlerts.Items(0).SubItems(1).Text)
        Assert.Equal(30.0, msft.Alerts(1).PercentValue)
        view.Hide()
    End Sub

    <Fact>
    Public Sub CheckAlertsShowsTheViewWhenAnAlertFires()
        Dim view As frmAlerts = StartWithPortfolio()
        Dim msft As CStock = gStocks.Item("MSFT")
        msft.Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 31))
        view.CheckAlerts()
        Assert.False(view.Visible)
        msft.Price = 32
        view.CheckAlerts()
        Assert.True(view.Visible)
        Assert.Equal("!MSFT", view.lvAlerts.Items(0).Text)
        view.Hide()
    End Sub

    ''' <summary>
    ''' The user's close box disposes the view; the menu and a fired alert open a new one.
    ''' </summary>
    <Fact>
    Public Sub ClosedViewOpensAgain()
        Dim view As frmAlerts = StartWithPortfolio()
        view.Show()
        view.Close()
        PortfolioDetails.MenuAlerts.PerformClick()
        Assert.True(AlertsView.Visible)
        AlertsView.Close()
        gStocks.Item("MSFT").Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 1))
        AlertsView.CheckAlerts()
        Assert.True(AlertsView.Visible)
        Assert.Equal("!MSFT", AlertsView.lvAlerts.Items(0).Text)
        DisposeViews()
    End Sub

    ''' <summary>
    ''' An alert on a stock of another portfolio fires once that portfolio is selected, so the view
    ''' that pops up lists it.
    ''' </summary>
    <Fact>
    Public Sub AlertsFireOnTheStocksThatTheViewLists()
        Dim view As frmAlerts = StartWithPortfolio()
        Dim other As New CPortfolio
        other.AddStock("GE", 30, 10)
        gPortfolios.Add(other)
        gStocks.Item("MSFT").Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 1))
        gSelectedPortfolio = 2
        view.CheckAlerts()
        Assert.False(view.Visible)
        gSelectedPortfolio = 1
        view.CheckAlerts()
        Assert.True(view.Visible)
        Assert.Equal("!MSFT", view.lvAlerts.Items(0).Text)
        DisposeViews()
    End Sub

    <Theory>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueLower, Measure.Points, 10.5, True)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueLower, Measure.Points, 10, False)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueLowerOrEquals, Measure.Points, 10, True)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueLowerOrEquals, Measure.Points, 9.5, False)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueEquals, Measure.Points, 10, True)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueEquals, Measure.Points, 10.5, False)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueGreaterOrEquals, Measure.Points, 10, True)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueGreaterOrEquals, Measure.Points, 10.5, False)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 9.5, True)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 10, False)>
    <InlineData(PropertyName.PropertyHigh, AlertOperator.ValueEquals, Measure.Points, 12, True)>
    <InlineData(PropertyName.PropertyLow, AlertOperator.ValueEquals, Measure.Points, 6, True)>
    <InlineData(PropertyName.PropertyVolume, AlertOperator.ValueEquals, Measure.Points, 1000, True)>
    <InlineData(PropertyName.PropertyPrice, AlertOperator.ValueEquals, Measure.Percents, 25, True)>
    <InlineData(PropertyName.PropertyLow, AlertOperator.ValueEquals, Measure.Percents, 25, True)>
    Public Sub GetAlertComparesTheChosenMeasure(ByVal prop As PropertyName, ByVal op As AlertOperator, ByVal m As Measure, ByVal value As Double, ByVal fires As Boolean)
        ' Percents: the distance from the reference 8, either way: 10 and 6 are both 25 %.
        Dim stock As New CStock("MSFT")
        stock.Price = 10 : stock.High = 12 : stock.Low = 6 : stock.Volume = 1000
        Dim alert As New CAlert(prop, op, m, value, 8)
        alert.GetAlert(stock)
        Assert.Equal(fires, alert.AlertSet)
    End Sub

    <Fact>
    Public Sub AlertLatchesUntilClearedAndEditingResetsIt()
        gEditAlerts = False
        Dim stock As New CStock("MSFT")
        Dim alert As New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 5)
        stock.Price = 6
        Assert.Equal("Price is greater than 5 Points", alert.GetAlert(stock))
        stock.Price = 4
        alert.GetAlert(stock)
        Assert.True(alert.AlertSet)
        alert.ClearAlert()
        alert.GetAlert(stock)
        Assert.False(alert.AlertSet)

        stock.Price = 6
        alert.GetAlert(stock)
        gEditAlerts = True
        Try
            Assert.Equal("", alert.GetAlert(stock))
            Assert.False(alert.AlertSet)
        Finally
            gEditAlerts = False
        End Try
    End Sub

    <Fact>
    Public Sub StockStoresAndLoadsItsAlertCodes()
        StartBehindTrial()
        Dim stock As New CStock("MSFT")
        Dim props() As PropertyName = {PropertyName.PropertyPrice, PropertyName.PropertyVolume, PropertyName.PropertyHigh, PropertyName.PropertyLow, PropertyName.PropertyVolume}
        For i As Integer = 0 To 4
            stock.Alerts.Add(New CAlert(props(i), CType(i, AlertOperator), CType(i Mod 2, Measure), i + 0.5, 7))
        Next
        Dim ms As New MemoryStream
        stock.Store(ms)
        ' The last alert's record (Volume, greater, points) closes the stock's record.
        Dim bytes() As Byte = ms.ToArray()
        Assert.Equal(New Byte() {2, 0, 4, 0, 0, 0}, bytes.Skip(bytes.Length - 22).Take(6).ToArray())

        ms.Position = 0
        Dim loaded As New CStock
        loaded.Load(ms)
        Assert.Equal(5, loaded.Alerts.Count)
        For i As Integer = 0 To 4
            Dim a As CAlert = loaded.Alerts(i + 1)
            Assert.Equal(props(i), a.PropName.Value)
            Assert.Equal(CType(i, AlertOperator), a.Operator.Value)
            Assert.Equal(CType(i Mod 2, Measure), a.Measure.Value)
            Assert.Equal(i + 0.5, a.Value)
            Assert.Equal(7.0, a.PercentValue)
        Next
    End Sub
End Class
