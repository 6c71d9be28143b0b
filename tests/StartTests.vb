Imports System.IO

<Collection("Program")>
Public Class StartTests
    ''' <summary>
    ''' The data file stopor.stw and trace.log are looked for in the folder of the assembly that
    ''' holds cReg.
    ''' </summary>
    Private ReadOnly ExeFolder As String = Path.GetDirectoryName(GetType(cReg).Assembly.Location)

    <Fact>
    Public Sub FirstStartMakesDefaultPortfolioAndSaveLoadGivesItBack()
        StartBehindTrial()
        ' The trial record written by the first check reads back as 15 days left.
        Assert.Equal(15, New cReg().RestDays)
        ' Without the data file, InitStocksAndPortfolios starts with no portfolios at all.
        File.Delete(Path.Combine(ExeFolder, "stopor.stw"))
        InitStocksAndPortfolios()
        Assert.Equal(0, gPortfolios.Count)
        LoadDefaultPortfolio()
        Dim pr As CPortfolio = gPortfolios(1)
        ' A leap-day purchase date checks that the date survives the store and load intact.
        pr.Stocks("MSFT").PurchaseDate = New Date(2020, 2, 29)
        gStocks.Item("IBM").Alerts.Add(New CAlert(PropertyName.PropertyVolume, AlertOperator.ValueLowerOrEquals, Measure.Percents, 7, 3))
        gStocks.DownloadDataType = DownloadDataTypes.YahooRealTime
        Dim second As New CPortfolio
        second.PortfolioName = "Second"
        second.AddStock("NEW", 1.5, 2.25)
        gPortfolios.Add(second)
        ' Disposing and then initializing again forces everything to be read back from the saved
        ' file.
        DisposeStocksAndPortfolios()

        InitStocksAndPortfolios()
        Assert.Equal(2, gPortfolios.Count)
        Assert.Equal("Default portfolio", gPortfolios(1).PortfolioName)
        Assert.Equal(16, gPortfolios(1).Stocks.Count)
        Assert.Equal(New Date(2020, 2, 29), gPortfolios(1).Stocks("MSFT").PurchaseDate)
        Assert.Equal(27.89, gPortfolios(1).Stocks("MSFT").BasePrice)
        Assert.Equal(2.25, gPortfolios(2).Stocks("NEW").Quantity)
        Dim a As CAlert = gStocks.Item("IBM").Alerts(1)
        ' The alert saved above (volume, lower or equal, percents, 7) reads back with the same
        ' text.
        Assert.Equal("Volume change is lower than 7 Percents or is equal to it", a.GetAlert(gStocks.Item("IBM")))
        Assert.Equal(DownloadDataTypes.YahooRealTime, gStocks.DownloadDataType)
    End Sub

    <Fact>
    Public Sub StockReadsBackUnderAnotherRegionalFormat()
        StartBehindTrial()
        ' December 15 has a day above 12, so a day and month read in the wrong order could not
        ' give the same date.
        Dim stock As New CStock("MSFT") With {.LastUpdate = New Date(2026, 12, 15)}
        stock.Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 30))
        Dim ms As New MemoryStream, culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' The stock is stored under de-DE and loaded under en-US, so any culture-dependent
            ' text would not read back.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            stock.Store(ms)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            ms.Position = 0
            stock = New CStock
            stock.Load(ms)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal(New Date(2026, 12, 15), stock.LastUpdate)
        Assert.Equal(1, stock.Alerts.Count)
    End Sub

    ''' <summary>
    ''' A write that fails part way (a full disk here) reaches the caller, which says so.
    ''' </summary>
    <Fact>
    Public Sub StoreReportsAWriteFailure()
        StartBehindTrial()
        LoadDefaultPortfolio()
        ' A MemoryStream over a fixed byte array cannot grow. Writing past 10 or 31 bytes throws
        ' NotSupportedException, and that exception must reach the caller.
        Assert.Throws(Of NotSupportedException)(Sub() gStocks.Store(New MemoryStream(New Byte(9) {})))
        Assert.Throws(Of NotSupportedException)(Sub() gPortfolios(1).Store(New MemoryStream(New Byte(30) {})))
    End Sub

    ''' <summary>
    ''' The start, up to the main view, which a timer closes: prices show the saved decimals.
    ''' </summary>
    <Fact>
    Public Sub StartShowsTheSavedDecimals()
        StartBehindTrial()
        SaveSetting("Decimals", "3")
        Dim price As String = Nothing
        ' The timer ticks on the message loop that Main runs. It reads the first price and closes
        ' the main view so that Main returns.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                timer.Stop()
                price = PortfolioDetails.lvStocks.Items(0).SubItems(1).Text
                PortfolioDetails.Close()
            End Sub
        timer.Start()
        Try
            mMain.Main()
        Finally
            timer.Dispose()
            ' Both the saved setting and the in-memory decimals go back to 2 for later tests.
            SaveSetting("Decimals", "2")
            SetDecimals(2)
        End Try
        Assert.Matches("\.\d{3}$", price)
    End Sub

    <Theory>
    <InlineData(2)>
    <InlineData(3)>
    Public Sub OlderFileVersionsLoadWithTodayAsPurchaseDate(ByVal version As Integer)
        StartBehindTrial()
        ' The file uses an older layout: the version, one stock with its symbol, two date strings
        ' and eight numbers, then a portfolio named Old holding IBM. Version 2 stores the quantity
        ' as a Long and version 3 as a Double.
        Using bw As New BinaryWriter(File.Create(Path.Combine(ExeFolder, "stopor.stw")))
            bw.Write(version)
            bw.Write(1)
            ' The lower-case symbol is later looked up as "IBM".
            bw.Write("ibm") : bw.Write(Today.ToShortDateString) : bw.Write(Today.ToShortDateString)
            For i As Integer = 1 To 8
                bw.Write(CDbl(i))
            Next
            bw.Write(0)
            bw.Write(2)
            bw.Write(1)
            bw.Write("Old") : bw.Write(1)
            If version < 3 Then bw.Write(CLng(40)) Else bw.Write(40.5)
            bw.Write(80.0) : bw.Write("IBM")
        End Using
        InitStocksAndPortfolios()
        Dim item As CPortfolioItem = gPortfolios(1).Stocks("IBM")
        Assert.Equal(If(version < 3, 40, 40.5), item.Quantity)
        ' These versions carry no purchase date, so the item gets today's date. The stock's price
        ' is the first of the eight numbers, 1.0.
        Assert.Equal(Today, item.PurchaseDate)
        Assert.Equal(1.0, item.Stock.Price)
        Assert.Equal(DownloadDataTypes.YahooECN, gStocks.DownloadDataType)
    End Sub

    <Fact>
    Public Sub SettingsRoundTripThroughTheRegistry()
        StartBehindTrial()
        SaveSetting("TestSetting", "abc")
        Assert.Equal("abc", GetSetting("TestSetting", "def"))
        ' Saving an empty string makes GetSetting return the default again, just like a name that
        ' was never saved.
        SaveSetting("TestSetting", "")
        Assert.Equal("def", GetSetting("TestSetting", "def"))
        Assert.Equal("def", GetSetting("NoSuchSetting", "def"))
    End Sub

    <Fact>
    Public Sub ExpiredTrialIsRefused()
        StartBehindTrial()
        ' The current trial record is kept so that Finally can write it back.
        Dim key As Global.Microsoft.Win32.RegistryKey = Global.Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\ExampleVendor", True)
        Dim record As Object = key.GetValue("SWP")
        Try
            Dim encrypt As Reflection.MethodInfo = GetType(cReg).GetMethod("EncryptData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' EncryptData is private, so it is reached through reflection to build a record for
            ' fifteen days before today.
            Dim expired As Char() = encrypt.Invoke(gReg, New Object() {"0" & Today.AddDays(-15).ToFileTime})
            key.SetValue("SWP", New String(expired))
            Dim reg As New cReg
            ' With a record fifteen days old, no trial days are left and access is refused.
            Assert.Equal(0, reg.RestDays)
            Assert.False(reg.IsAccessGranted())
        Finally
            key.SetValue("SWP", record)
        End Try
    End Sub

    <Fact>
    Public Sub MadeUpRegistrationCodeIsRefused()
        StartBehindTrial()
        Dim message As String = Nothing
        AnswerDialogs(AddressOf ShowRegister,
            Sub(f)
                ' f is converted implicitly to frmRegister.
                Dim r As frmRegister = f
                r.txtName.Text = "Someone"
                r.txtEmail.Text = "someone@example.com"
                r.txtCode.Text = "ABCDE-FGHJK-LMNPQ-RSTUV-WXY12"
                r.MenuDone.PerformClick()
            End Sub,
            Sub(f)
                ' The second answer reads the text of the message box that follows Done and then
                ' closes it.
                message = MsgBoxText(f)
                f.DialogResult = DialogResult.OK
            End Sub)
        Assert.Equal("Sorry, your registration information is not valid.", message)
        Assert.False(gReg.IsRegistered())
        ' The refused code leaves the program unregistered, but the trial still grants access.
        Assert.True(gReg.IsAccessGranted())
    End Sub

    <Fact>
    Public Sub TraceAppendsToTraceLog()
        ' The GUID makes the line unique, so finding it proves that this call wrote it.
        Dim line As String = "trace " & Guid.NewGuid().ToString
        BRAREREL.Diagnostics.Trace.WriteLine(line)
        Dim logFile As String = Path.Combine(ExeFolder, "trace.log")
        ' FileShare.ReadWrite lets the log be read even while it is held open for writing.
        Using r As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Assert.Contains(line, r.ReadToEnd())
        End Using
    End Sub
End Class
