Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the quote host's stand-in (QuoteServer.exe, built beside the tests) on a free loopback
''' port with the given tables, and makes it the proxy of the program's WebRequests.
''' </summary>
Public Class QuoteServerRun
    Implements IDisposable
    ''' <summary>
    ''' Each run gets its own folder under the temp path for the two tables the server reads.
    ''' </summary>
    Private m_dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private m_process As Process
    ''' <summary>
    ''' The program's default proxy is kept here so Dispose can put it back.
    ''' </summary>
    Private m_proxy As IWebProxy = WebRequest.DefaultWebProxy

    Public Sub New(ByVal quotes As String, ByVal news As String)
        Directory.CreateDirectory(m_dir)
        File.WriteAllText(Path.Combine(m_dir, "quotes.csv"), quotes)
        File.WriteAllText(Path.Combine(m_dir, "news.txt"), news)
        ' Listening on port 0 lets the system choose a free loopback port. Stopping the listener
        ' frees that port for the server process.
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(QuoteServerRun).Assembly.Location), "QuoteServer.exe")
        ' The server is started through the running host executable. Its path, the port and both
        ' table files are passed as arguments, with each path quoted so spaces survive.
        Dim psi As New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName,
            String.Format("""{0}"" {1} ""{2}"" ""{3}""", exe, port, Path.Combine(m_dir, "quotes.csv"), Path.Combine(m_dir, "news.txt")))
        psi.UseShellExecute = False
        ' Standard output is redirected so the constructor can wait for the server's ready line.
        psi.RedirectStandardOutput = True
        m_process = Process.Start(psi)
        ' The server writes this line once it listens.
        Assert.StartsWith("QuoteServer listening", m_process.StandardOutput.ReadLine())
        ' From here on, the program's WebRequests that use the default proxy are sent to the local
        ' server.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
    End Sub

    ''' <summary>
    ''' The proxy is restored first. The process is then killed and awaited so its files are
    ''' released before the folder is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        WebRequest.DefaultWebProxy = m_proxy
        m_process.Kill()
        m_process.WaitForExit()
        Directory.Delete(m_dir, True)
    End Sub
End Class

<Collection("Program")>
Public Class QuotesTests
    ''' <summary>
    ''' The columns in a row are symbol, name, price, net, open, high, low, volume, bid, ask, date
    ''' and time, as the asserts in RealTimeRowsAreReadIntoTheStocks read them.
    ''' </summary>
    Private Const Msft As String = "MSFT,Microsoft Corporation,27.87,+0.25,27.62,27.95,27.55,48213500,27.86,27.88,3/2/2007,4:05pm" & vbLf
    Private Const Ibm As String = "IBM,International Business Machines,90.16,-0.54,90.70,91.02,89.87,6123400,90.15,90.18,3/2/2007,12:30pm" & vbLf

    ''' <summary>
    ''' Download adds each symbol, sets the data type and calls GetData once. It returns the stocks
    ''' in the order the symbols were given.
    ''' </summary>
    Private Function Download(ByVal type As DownloadDataTypes, ByVal ParamArray symbols() As String) As CStock()
        StartBehindTrial()
        For Each s As String In symbols
            gStocks.Add(s)
        Next
        gStocks.DownloadDataType = type
        gStocks.GetData()
        Return Array.ConvertAll(symbols, Function(s) gStocks.Item(s))
    End Function

    <Fact>
    Public Sub RealTimeRowsAreReadIntoTheStocks()
        Using New QuoteServerRun(Msft & Ibm, "")
            Dim s() As CStock = Download(DownloadDataTypes.YahooRealTime, "MSFT", "IBM")
            With s(0)
                Assert.Equal({27.87, 0.25, 27.62, 27.95, 27.55, 48213500, 27.86, 27.88}, {.Price, .Net, .Open, .High, .Low, .Volume, .Bid, .Ask})
                Assert.Equal(New Date(2007, 3, 2, 16, 5, 0), .YahooDate)
            End With
            Assert.Equal(-0.54, s(1).Net)
            Assert.Equal(New Date(2007, 3, 2, 12, 30, 0), s(1).YahooDate)
        End Using
    End Sub

    <Fact>
    Public Sub EcnRowsAreReadIntoTheStocks()
        ' A trade of today comes as its time, an older one as its month and day (at 16:00).
        Dim today As String = Date.Today.ToString("M/d/yyyy", CultureInfo.InvariantCulture)
        ' MSFT and GE are dated today and IBM keeps its old date. In this mode MSFT's open, high,
        ' low and volume read as 0. Its time "4:05pm" becomes today at 16:05, while IBM becomes
        ' March 2 of this year at 16:00.
        Using New QuoteServerRun(Msft.Replace("3/2/2007", today) & Ibm & Ibm.Replace("IBM", "GE").Replace("3/2/2007", today), "")
            Dim s() As CStock = Download(DownloadDataTypes.YahooECN, "MSFT", "IBM", "GE")
            With s(0)
                Assert.Equal({27.87, 0.25, 0, 0, 0, 0, 27.86, 27.88}, {.Price, .Net, .Open, .High, .Low, .Volume, .Bid, .Ask})
                Assert.Equal(Date.Today.AddHours(16).AddMinutes(5), .YahooDate)
            End With
            Assert.Equal(-0.54, s(1).Net)
            Assert.Equal(New Date(Date.Today.Year, 3, 2, 16, 0, 0), s(1).YahooDate)
            Assert.Equal(Date.Today.AddHours(12).AddMinutes(30), s(2).YahooDate)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownSymbolReadsAsZerosAndLaterRowsStillCount()
        Using New QuoteServerRun(Msft & Ibm, "")
            ' XYZ has no row, so its stock keeps a price of 0 and Date.MinValue. IBM, which comes
            ' after it, is still read.
            Dim s() As CStock = Download(DownloadDataTypes.YahooRealTime, "MSFT", "XYZ", "IBM")
            Assert.Equal(0, s(1).Price)
            Assert.Equal(Date.MinValue, s(1).YahooDate)
            Assert.Equal(90.16, s(2).Price)
        End Using
    End Sub

    <Fact>
    Public Sub ShortRowEndsTheRead()
        ' IBM's table row lacks columns, so its row has two fields and GE's row after it is not read.
        Using New QuoteServerRun(Msft & "IBM,International Business Machines,90.16" & vbLf & Ibm.Replace("IBM", "GE"), "")
            Dim s() As CStock = Download(DownloadDataTypes.YahooRealTime, "MSFT", "IBM", "GE")
            ' Only MSFT is read. IBM's short row stops the read, so both IBM and GE stay at 0.
            Assert.Equal({27.87, 0, 0}, {s(0).Price, s(1).Price, s(2).Price})
        End Using
    End Sub

    <Fact>
    Public Sub DownloadWithNoStocksKeepsGoing()
        Using New QuoteServerRun(Msft, "")
            StartBehindTrial()
            ' No stocks were added and no dialog is answered, yet the timer still starts. It is
            ' stopped afterwards so it does not outlive the test.
            AnswerDialogs(Sub() gStocks.StartDownloadTimer(60))
            Assert.True(gStocks.Downloading)
            gStocks.StopDownloadTimer()
        End Using
    End Sub

    <Fact>
    Public Sub StrToNumberReadsUnparsableTextAsZero()
        Assert.Equal(0.0, YahooFormats.StrToNumber("N/A"))
    End Sub

    <Fact>
    Public Sub GetCurrentPriceReadsTheLastPrice()
        Using New QuoteServerRun(Msft, "")
            ' The lower-case symbol still finds the MSFT row, and its last price, 27.87, is
            ' returned.
            Assert.Equal(27.87, New CStock("msft").GetCurrentPrice())
        End Using
    End Sub

    <Fact>
    Public Sub BuySearchListsMatchesAndDoneTakesTheSymbol()
        Using New QuoteServerRun(Msft & Ibm, "")
            StartBehindTrial()
            Dim rows() As Object = Nothing
            Dim buy As New frmBuyTicker
            ' "micro" matches the company name rather than the symbol. The match is listed as the
            ' symbol, two spaces and the name.
            buy.txtSymbol.Text = "micro"
            AnswerDialogs(AddressOf buy.MenuDone.PerformClick,
                Sub(f)
                    Dim info As frmTickerInfo = CType(f, frmTickerInfo)
                    rows = info.lstResults.Items.Cast(Of Object).ToArray()
                    info.MenuDone.PerformClick()
                End Sub)
            Assert.Equal({"MSFT  Microsoft Corporation"}, rows)
            Assert.Equal("MSFT", buy.Ticker)
            buy.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub SearchWithoutMatchSaysSoAndDoneReturnsNothing()
        Using New QuoteServerRun(Msft & Ibm, "")
            StartBehindTrial()
            Dim info As New frmTickerInfo
            info.SearchString = "zzz"
            ' "zzz" matches neither a symbol nor a name in the two rows.
            info.GetSearchResults()
            Assert.Equal(0, info.lstResults.Items.Count)
            Assert.Equal("No symbol or company name contains ""zzz"".", info.lblMessage.Text)
            info.MenuDone.PerformClick()
            ' With nothing selected, Done neither accepts the dialog nor sets a ticker.
            Assert.NotEqual(DialogResult.OK, info.DialogResult)
            Assert.Equal("", info.Ticker)
            info.Dispose()
        End Using
    End Sub
End Class
