' Holds one ticker's latest quote fields, a 100-slot history of prices and quote dates, and its
' alerts. Setting Price or YahooDate shifts the matching history array left and puts the new value
' last, so index 99 holds the newest entry. GetCurrentPrice fetches a quote from Yahoo's CSV
' service and returns it without storing it. Load and Store handle the quote fields, the dates as
' text and each alert's record in a fixed order. Notify raises OnChange for listeners.
Imports System.Net
Imports System.IO

Namespace BRAREREL.Stock
Public Class CStock
    Implements IStorable

    Public Const BufferSize As Integer = 100

    Private mSymbol As String 'Stock symbol
    Public LastUpdate As Date 'Last update date
    Private m_YahooDate As Date
    Private m_Price As Double 'Current price
    Public Net As Double
    Public Open As Double
    Public High As Double
    Public Volume As Double
    Public Low As Double
    Public Bid As Double
    Public Ask As Double

    ''' <summary>
    ''' The price history is kept as Single, so stored values keep only about seven significant
    ''' digits; slots never written stay 0.
    ''' </summary>
    Private m_Data(BufferSize - 1) As Single
    Private m_YahooDates(BufferSize - 1) As Date

    Private m_Alerts As Collection

    Public Event OnChange()

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Symbol As String)
        MyBase.New()
        Me.Symbol = Symbol
    End Sub

#Region "Properties"
    Public Property Symbol() As String
        Get
            Return mSymbol
        End Get
        Set(ByVal Value As String)
            mSymbol = Value.ToUpper
        End Set
    End Property

    ''' <summary>
    ''' Returns a fraction, not a percent: Net 1 with Price 100 gives 0.01.
    ''' </summary>
    Public ReadOnly Property NetPercent() As Double
        Get
            Return Net / m_Price
        End Get
    End Property

    Public Property Price() As Double
        Get
            Return m_Price
        End Get
        Set(ByVal Value As Double)
            m_Price = Value
            ' After three sets, slots 97 to 99 hold those values from oldest to newest, and
            ' earlier slots keep their older contents.
            For i As Integer = 0 To BufferSize - 2
                m_Data(i) = m_Data(i + 1)
            Next
            m_Data(BufferSize - 1) = CSng(Value)
        End Set
    End Property

    Public Property YahooDate() As Date
        Get
            Return m_YahooDate
        End Get
        Set(ByVal Value As Date)
            m_YahooDate = Value
            For i As Integer = 0 To BufferSize - 2
                m_YahooDates(i) = m_YahooDates(i + 1)
            Next
            m_YahooDates(BufferSize - 1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the internal array itself, so changes made by the caller alter this stock's date
    ''' history.
    ''' </summary>
    Public ReadOnly Property YahooDates() As Date()
        Get
            Return m_YahooDates
        End Get
    End Property

    ''' <summary>
    ''' Also returns the internal array itself rather than a copy.
    ''' </summary>
    Public ReadOnly Property Data() As Single()
        Get
            Return m_Data
        End Get
    End Property

    ''' <summary>
    ''' The collection is created on first access, so it is never Nothing to callers.
    ''' </summary>
    Public ReadOnly Property Alerts() As Collection
        Get
            If (m_Alerts Is Nothing) Then
                m_Alerts = New Collection
            End If
            Return m_Alerts
        End Get
    End Property
#End Region

    Public Sub Notify()
        RaiseEvent OnChange()
    End Sub

    ''' <summary>
    ''' Returns 0 when the symbol is empty or any step fails, because the function result is then
    ''' never assigned. The reply is split on commas. Field 1 is converted through
    ''' YahooFormats.StrToNumber, and field 0, stripped of quotes, overwrites mSymbol directly
    ''' without the upper-casing setter.
    ''' </summary>
    Public Function GetCurrentPrice() As Double
        Dim urlRequest As WebRequest = Nothing
        Dim urlResponse As WebResponse = Nothing

        Dim reader As StreamReader
        Dim responseText As String
        Dim StockData() As String

        Try
            If Symbol.Length > 0 Then
                urlRequest = WebRequest.Create("http://finance.yahoo.com/d/quotes.csv?f=sl1d1t1c1ohgv&e=.csv&s=" & Symbol)
                urlResponse = urlRequest.GetResponse()
                reader = New StreamReader(urlResponse.GetResponseStream)
                responseText = reader.ReadToEnd()
                StockData = Split(responseText, ",")
                GetCurrentPrice = YahooFormats.StrToNumber(StockData(1))
                mSymbol = StockData(0).Replace("""", "")
            End If
        Catch ex As Exception
        Finally
            If Not urlResponse Is Nothing Then
                urlResponse.Close()
            End If
            urlResponse = Nothing
            urlRequest = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the layout that Store writes. m_Price is set directly, so loading adds no
    ''' price-history entry, while YahooDate goes through its property and does shift the date
    ''' history. Existing alerts are replaced, and exceptions are swallowed.
    ''' </summary>
    Public Sub Load(ByVal s As Stream) Implements IStorable.Load
        Dim br As BinaryReader
        Dim anAlert As CAlert
        Try
            br = New BinaryReader(s)
            ' Dates are kept as short date strings of the invariant culture, so the time of day is
            ' lost and a file reads the same under any regional format.
            mSymbol = br.ReadString.ToUpper
            Me.LastUpdate = Date.Parse(br.ReadString, Globalization.CultureInfo.InvariantCulture)
            Me.YahooDate = Date.Parse(br.ReadString, Globalization.CultureInfo.InvariantCulture)
            m_Price = br.ReadDouble()
            Net = br.ReadDouble()
            Open = br.ReadDouble()
            High = br.ReadDouble()
            Volume = br.ReadDouble()
            Low = br.ReadDouble()
            Bid = br.ReadDouble()
            Ask = br.ReadDouble()
            Dim count As Integer = br.ReadInt32()
            m_Alerts = New Collection
            For i As Integer = 1 To count
                ' Load overwrites all five settings from the stream; a code it does not recognize
                ' leaves the value given here.
                anAlert = New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 0.0, 1.0)
                anAlert.Load(s)
                m_Alerts.Add(anAlert)
            Next
        Catch ex As Exception
        Finally
            br = Nothing
        End Try
    End Sub

    Public Sub Store(ByVal s As Stream) Implements IStorable.Store
        Dim bw As BinaryWriter = Nothing
        Dim anAlert As CAlert
        Try
            bw = New BinaryWriter(s)
            bw.Write(mSymbol.ToUpper)
            bw.Write(Me.LastUpdate.ToString("d", Globalization.CultureInfo.InvariantCulture))
            bw.Write(Me.YahooDate.ToString("d", Globalization.CultureInfo.InvariantCulture))
            bw.Write(m_Price)
            bw.Write(Net)
            bw.Write(Open)
            bw.Write(High)
            bw.Write(Volume)
            bw.Write(Low)
            bw.Write(Bid)
            bw.Write(Ask)
            ' Reading through Alerts creates the collection if needed, so the For Each over
            ' m_Alerts below never sees Nothing.
            Dim count As Integer = Alerts.Count
            bw.Write(count)
            For Each anAlert In m_Alerts
                anAlert.Store(s)
            Next
        Catch ex As Exception
            Throw
        Finally
            If Not bw Is Nothing Then
                bw.Flush()
                bw = Nothing
            End If
        End Try
    End Sub
End Class
End Namespace
