' Keeps a keyed collection of CStock objects and refreshes their quotes, either by downloading a
' CSV from Yahoo Finance or, in demo mode, by making random price moves. A Windows Forms timer
' calls TimerDownload, which uses m_timerLocked to stop overlapping runs and then calls GetData.
' GetData builds the request URL from every held symbol through PrepareURL, splits the response
' into lines, matches each line's first field to a stock and passes the fields to the loader for
' the chosen DownloadDataType. While downloading, Add rebuilds the URL so that new tickers join
' the next request. Store and Load write and read the stock count, each stock and then a download
' type code; Store first drops stocks that no portfolio holds.
Imports System.Threading
Imports System.Net
Imports System.IO

Namespace BRAREREL.Stock

Public Class CStocks
    Implements IStorable
    Implements IDisposable
    'Downloading events
    Public Event DownloadStarted()
    Public Event DataUpdated()
    Public Event DownloadStopped()
    Public Event OnEndQuery()
    Public Event OnStartQuery()

    'Holds all the stock objects
    Private mCol As Collection

    'Download data variables
    Private WithEvents m_Timer As System.Windows.Forms.Timer
    Private m_Thread As Thread
    ''' <summary>
    ''' True from StartDownloadTimer until a stop; while it is true, Add rebuilds the URL for each
    ''' new ticker.
    ''' </summary>
    Private m_Downloading As Boolean
    ''' <summary>
    ''' Set while a timer-driven GetData runs, so a tick that arrives mid-download is skipped and
    ''' StopDownloadTimer waits for it to clear.
    ''' </summary>
    Private m_timerLocked As Boolean
    Private m_ThreadDone As Boolean
    Private m_SleepInterval As Integer
    ''' <summary>
    ''' Rebuilt by PrepareURL before every online query, so it always lists the current symbols.
    ''' </summary>
    Private m_URL As String
    Private m_Cycles As Long

    'Sets the dowload data type 
    Private m_downloadDataType As DownloadDataTypes = DownloadDataTypes.YahooECN

    'If true we do not go online, just simulate data
    Private m_demoMode As Boolean = False

    Public Sub New()
        mCol = New Collection
    End Sub

    '////////////////////////////////
    '// TICKER DOWNLOAD PROPERTIES //
    '////////////////////////////////

    Public ReadOnly Property Downloading() As Boolean
        Get
            Return m_Downloading
        End Get
    End Property

    Public Property DownloadDataType() As DownloadDataTypes
        Get
            Return m_downloadDataType
        End Get
        Set(ByVal Value As DownloadDataTypes)
            m_downloadDataType = Value
        End Set
    End Property

    Public Property DemoMode() As Boolean
        Get
            Return m_demoMode
        End Get
        Set(ByVal Value As Boolean)
            m_demoMode = Value
        End Set
    End Property

    '//////////////////////////////
    '// STOCKS COLLETION METHODS //
    '//////////////////////////////

    Public ReadOnly Property Items() As Collection
        Get
            Items = mCol
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing for a missing ticker: it delegates to Add, so looking up an unknown
    ''' symbol creates and stores a new CStock.
    ''' </summary>
    Public Function Item(ByVal Ticker As String) As CStock
        Item = Add(Ticker)
    End Function

    'Complexity O(1)
    Function Exists(ByVal Ticker As String) As Boolean
        Try
            ' Collection.Item with an unknown string key throws, and the Catch turns that into
            ' False.
            Exists = Not (mCol.Item(Ticker) Is Nothing)
        Catch ex As System.Exception
            Exists = False
        End Try
    End Function

    'Complexity O(1)
    Function Add(ByVal Ticker As String) As CStock
        ' A duplicate ticker returns the existing object, which keeps the keys unique and means
        ' Collection.Add never gets a duplicate key.
        If Exists(Ticker) Then Return CType(mCol.Item(Ticker), CStock)
        Dim Stock As New CStock(Ticker)
        mCol.Add(Stock, Ticker)
        If m_Downloading Then PrepareURL() 'We need to add the Ticker to our download
        Add = Stock
    End Function

    'clean-up
    Public Sub Dispose() Implements System.IDisposable.Dispose
        'Stop downloading if already startted and reset download variables
        If (m_Downloading) Then StopDownloadTimer()

        mCol = Nothing
    End Sub

    '//////////////////////////////////////////////
    '// URL BUILD UP AND DATA DOWNLOAD FUNCTIONS //
    '//////////////////////////////////////////////

    'Connects to a data server and downloads the latest stock values
    Public Sub GetData()
        Dim Str As String = String.Empty
        Dim Response As WebResponse = Nothing
        Dim Request As WebRequest = Nothing
        Dim S As StreamReader = Nothing

        ' In demo mode nothing goes online, and the Else branch makes up values for every stock
        ' instead.
        If Not m_demoMode Then

            Dim Stock As CStock

            'Build the URL
            PrepareURL()

            RaiseEvent OnStartQuery()

            Try
                Cursor.Current = Cursors.WaitCursor

                Request = WebRequest.Create(m_URL)
                ' Timeout is in milliseconds, so a request waits at most 60 seconds.
                Request.Timeout = 60000
                Response = Request.GetResponse
                S = New StreamReader(Response.GetResponseStream)
                Str = S.ReadToEnd

            Catch ex As WebException
                MsgBox("Internet connection failure: " + vbCrLf + ex.ToString)
                ' The lock is cleared first because StopDownloadTimer sleeps while m_timerLocked
                ' is true, and when GetData runs from TimerDownload the lock is still set at this
                ' point.
                m_timerLocked = False
                StopDownloadTimer()
            Catch ex As Exception
                MsgBox("Download exception: " + vbCrLf + ex.Message)
                m_timerLocked = False
                StopDownloadTimer()
            Finally
                If S Is Nothing = False Then S.Close()
                S = Nothing
                If Response Is Nothing = False Then Response.Close()
                Response = Nothing
                Request = Nothing
                Cursor.Current = Cursors.Default
            End Try

            ' After a failed download Str is still empty, so the loop sees one empty line with
            ' fewer than six fields and exits without updating anything.
            Dim iData() As String = Split(Str, vbCrLf)

            Dim Data As String
            For Each Data In iData
                Dim DataValues As String() = Data.Split(","c)
                'This will fix the possible 2 null values at the end of data... this is probably a yahoo bug
                If DataValues.Length < 6 Then Exit For

                Try
                    ' The first field is the quoted symbol, so stripping the quotes turns "ABC"
                    ' into the key ABC. A symbol that the collection lacks throws and counts as no
                    ' match.
                    Stock = CType(mCol.Item(DataValues(0).Replace("""", "")), CStock)
                Catch ex As Exception
                    Stock = Nothing
                End Try

                'Load data from the sertver into our collection of stocks tickers
                If Not Stock Is Nothing Then
                    Select Case m_downloadDataType
                        Case DownloadDataTypes.YahooECN
                            LoadYahooECNData(Stock, DataValues)
                        Case DownloadDataTypes.YahooRealTime
                            LoadYahooRTData(Stock, DataValues)
                    End Select
                    ' Notify is called once for each matched line, after the loader has written
                    ' all the fields.
                    Stock.Notify()
                End If
            Next

        Else
            Dim Stock As CStock
            Dim Max As Single
            Dim i As Integer

            'Simulating stock values in case no Internet connecion is available
            For Each Stock In mCol

                Randomize()
                With Stock
                    ' Net is drawn from -1 to 1, and positive moves below 0.2 are set to zero. If
                    ' ten times the move is more than the price, the move is made positive: a
                    ' price of 3 with Net -0.5 gets Net 0.5.
                    .Net = (Rnd * 2) - 1
                    If .Net > 0 And .Net < 0.2 Then .Net = 0
                    If .Price < Math.Abs(.Net * 10) Then .Net = Math.Abs(.Net)

                    ' When the newest entry of Data is nonzero it is the base price.
                    If .Data(CStock.BufferSize - 1) = 0 Then
                        .Price += .Net
                    Else
                        .Price = .Data(CStock.BufferSize - 1) + .Net
                    End If
                    .Bid = .Price - Math.Abs(.Net / 2)
                    .Ask = .Price + Math.Abs(.Net / 2)
                    ' High is the largest positive entry in Data, starting from Data(0).
                    Max = .Data(0)
                    For i = 1 To CStock.BufferSize - 1
                        If .Data(i) > 0 AndAlso Max < .Data(i) Then Max = .Data(i)
                    Next
                    .High = Max

                    ' Starting from positive infinity means Low stays infinite when no entry of
                    ' Data is positive.
                    Max = Single.PositiveInfinity
                    For i = 0 To CStock.BufferSize - 1
                        If .Data(i) > 0 AndAlso Max > .Data(i) Then Max = .Data(i)
                    Next
                    .Low = Max

                    ' Open is the first positive entry from index 1 on, or Data(0) when none of
                    ' those is positive.
                    Max = .Data(0)
                    For i = 1 To CStock.BufferSize - 1
                        If .Data(i) > 0 Then
                            Max = .Data(i)
                            Exit For
                        End If
                    Next
                    .Open = Max
                    ' A stock with no volume gets a random starting volume of up to ten million,
                    ' and later calls add up to 100.
                    If .Volume = 0 Then
                        .Volume = Math.Round(Rnd() * 10000000)
                    Else
                        .Volume += Math.Round(Rnd() * 100)
                    End If
                    .LastUpdate = DateTime.Now
                    .YahooDate = DateTime.Now
                    .Notify()
                End With
            Next
        End If

        ' Raised in both branches, and also after a failed download.
        RaiseEvent OnEndQuery()
    End Sub

    'Loads real time data 
    Private Sub LoadYahooRTData(ByVal Stock As CStock, ByVal StockData() As String)
        With Stock
            ' The previous price is kept so that when the feed reports zero change, Net can be
            ' worked out here: a move from 10 to 10.5 gives Net 0.5. On a first load the old price
            ' is 0, so the feed's zero stays.
            Dim tPrice As Double = .Price
            ' Fields by index: 1 price, 2 and 3 date and time, 4 change, 5 open, 6 high, 7 low, 8
            ' volume, 9 bid, 10 ask.
            .Price = StrToNumber(StockData(1))
            .High = StrToNumber(StockData(6))
            .Open = StrToNumber(StockData(5))
            .Low = StrToNumber(StockData(7))
            .Net = StrToNumber(StockData(4))
            If .Net = 0 AndAlso tPrice <> .Price AndAlso tPrice > 0 Then
                .Net = .Price - tPrice
            End If
            .Volume = StrToNumber(StockData(8))
            .YahooDate = ConvertYahooRTTime(StockData(2), StockData(3))
            .LastUpdate = DateTime.Now
            .Bid = StrToNumber(StockData(9))
            .Ask = StrToNumber(StockData(10))
        End With
    End Sub

    'Loads last trade data 
    Private Sub LoadYahooECNData(ByVal Stock As CStock, ByVal StockData() As String)

        With Stock
            ' Reads field 1 as time, 2 as price, 3 as quoted change, 5 as bid and 6 as ask. This
            ' format gives no high, open, low or volume, so those are set to zero.
            Dim tPrice As Double = .Price
            .Price = StrToNumber(StockData(2))
            .High = 0
            .Open = 0
            .Low = 0
            .Net = StrToNumber(StockData(3).Replace("""", ""))
            If .Net = 0 AndAlso tPrice <> .Price AndAlso tPrice > 0 Then
                .Net = .Price - tPrice
            End If
            .Volume = 0
            .YahooDate = ConvertYahooECNTime(StockData(1))
            .LastUpdate = DateTime.Now
            .Bid = StrToNumber(StockData(5))
            .Ask = StrToNumber(StockData(6))
        End With
    End Sub

    'Puts together the URL to be used at download
    Private Sub PrepareURL()
        Dim Stock As CStock
        Dim Str As String = ""

        ' Each symbol gets a leading plus, which Mid(Str, 2) then drops: "+A+B" becomes "A+B", and
        ' no stocks give an empty list.
        For Each Stock In mCol
            Str += ("+" + Stock.Symbol)
        Next

        ' The two types differ only in the query's field list, and the symbols always follow s=
        ' joined by plus signs.
        Select Case m_downloadDataType
            Case DownloadDataTypes.YahooECN
                'Snapshot
                m_URL = "http://finance.yahoo.com/d/quotes.csv?&f=st5l9c6p4b1a3&e=.csv&s=" + Mid(Str, 2)
            Case DownloadDataTypes.YahooRealTime
                'Realtime - uses delayed "real time" data
                m_URL = "http://finance.yahoo.com/d/quotes.csv?f=sl1d1t1c1ohgvba&e=.csv&s=" + Mid(Str, 2)
        End Select
    End Sub

    '///////////////////////////////////////////
    '// MANUAL DOWNLOAD STRAT /STOP /LOAD UP //
    '/////////////////////////////////////////

    'Variable Sleep Interval data download
    Public Sub StopDownloadData()
        Try
            ' DownloadStopped is raised from Finally, so it fires even when no download was
            ' running.
            If m_Downloading Then
                m_Downloading = False
                Do Until m_ThreadDone
                    Thread.Sleep(250)
                Loop
                m_Thread = Nothing
            End If
        Catch ex As Exception
        Finally
            RaiseEvent DownloadStopped()
        End Try
    End Sub

    '///////////////////////////////////////////
    '// TIMER CONTROLLED DOWNLOAD STRAT /STOP //
    '/////////////////////////////////////////

    Private Sub TimerDownload()
        ' A tick that comes while GetData is still running, for example while its message box is
        ' open, is dropped rather than run inside the first one.
        If Not m_timerLocked Then
            Try
                m_timerLocked = True
                GetData()
                RaiseEvent DataUpdated()
            Finally
                ' The lock is cleared even if GetData throws, so later ticks can still download.
                m_timerLocked = False
            End Try
        End If
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        TimerDownload()
    End Sub

    Public Sub StartDownloadTimer(ByVal Interval As Integer)
        ' A timer that is already running makes a second start do nothing.
        If m_Timer Is Nothing = False AndAlso m_Timer.Enabled Then Exit Sub
        m_Downloading = True
        m_Timer = New System.Windows.Forms.Timer
        ' Interval is given in seconds, so 30 becomes 30000 ms.
        m_Timer.Interval = (Interval * 1000)
        m_timerLocked = False
        m_Timer.Enabled = True

        RaiseEvent DownloadStarted()
        ' The first download runs at once instead of waiting for the first interval.
        TimerDownload()
    End Sub

    Public Sub StopDownloadTimer()
        Try
            ' Polls once a second until a timer download still in progress releases the lock.
            Do While m_timerLocked
                Thread.Sleep(1000)
            Loop

        Catch ex As Exception
        Finally
            If m_Timer Is Nothing = False Then
                m_Timer.Enabled = False
                m_Timer.Dispose()
                m_Timer = Nothing
            End If
            m_Downloading = False
            RaiseEvent DownloadStopped()
        End Try
    End Sub

    '///////////////////////////
    '// STORE AND LOAD STOCKS //
    '///////////////////////////

    Public Sub Load(ByVal s As Stream) Implements IStorable.Load

        Dim bf As BinaryReader = Nothing
        Dim I, Nr As Integer
        Dim Stock As CStock
        Try

            Try
                bf = New BinaryReader(s)
                ' Load replaces the collection, so every stock held before is discarded.
                mCol = New Collection

                ' Layout: an Int32 count, then each stock's own record read from the same stream,
                ' then an Int32 type code.
                Nr = bf.ReadInt32
                For I = 1 To Nr
                    Stock = New CStock
                    Stock.Load(s)
                    mCol.Add(Stock, Stock.Symbol)
                Next

                ' Code 1 is real time and 2 is ECN; any other value falls back to real time. If
                ' any read fails, the empty Catch ends loading silently, keeping the stocks read
                ' so far.
                Select Case bf.ReadInt32
                    Case 1 : m_downloadDataType = DownloadDataTypes.YahooRealTime
                    Case 2 : m_downloadDataType = DownloadDataTypes.YahooECN
                    Case Else : m_downloadDataType = DownloadDataTypes.YahooRealTime
                End Select

            Catch ex As Exception
            End Try

        Finally
            bf = Nothing
        End Try

    End Sub

    Public Sub Store(ByVal s As Stream) Implements IStorable.Store
        Dim bf As BinaryWriter = Nothing
        Dim DType As Integer
        Try
            ' Stocks that no portfolio holds are removed before the count is written, so the count
            ' matches the records that follow.
            FreeEmptyStocks()
            'write in currentDataSachems and its stocks
            bf = New BinaryWriter(s)
            bf.Write(mCol.Count)
            Dim Stock As CStock
            For Each Stock In mCol
                Stock.Store(s)
            Next

            Select Case m_downloadDataType
                ' These are the same codes that Load reads back.
                Case DownloadDataTypes.YahooRealTime : DType = 1
                Case DownloadDataTypes.YahooECN : DType = 2
            End Select
            bf.Write(DType)
        Catch ex As Exception
            Throw
        Finally
            If bf Is Nothing = False Then
                ' The writer is flushed but not closed, which leaves the caller's stream open.
                bf.Flush()
                bf = Nothing
            End If
        End Try
    End Sub

    Public Sub FreeEmptyStocks()
        Dim S As CStock
        Dim Del As Boolean
        Dim Port As CPortfolio

        For Each S In mCol
            'Verifies if a portfolio needs each stock
            Del = True
            ' Each stock is checked against gPortfolios and kept as soon as any portfolio's
            ' ContainsStock returns True.
            For Each Port In gPortfolios
                If Port.ContainsStock(S) Then
                    Del = False
                    Exit For
                End If
            Next

            'If no portfolio has the stock then remove it from everywhere
            If Del Then
                'Set the item to null for future garbage collection
                mCol.Remove(S.Symbol)
                S = Nothing
            End If
        Next
    End Sub

End Class
'Class End  

Public Enum DownloadDataTypes
    ''' <summary>
    ''' Load and Store save these as codes 1 and 2, not as their underlying values 0 and 1.
    ''' </summary>
    YahooRealTime
    YahooECN
End Enum

End Namespace
'Namespace End
