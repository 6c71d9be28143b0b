' Represents one holding: a share quantity, the price paid, the purchase date and a reference to
' the CStock that supplies live quotes. The value properties combine these with the stock's
' current Price or Ask, so they require Stock to be set. Load and Store handle a binary record,
' and the layout Load expects depends on the global gFileVersion.
Imports System.IO

Namespace BRAREREL.Stock
Public Class CPortfolioItem
    Implements IStorable

    Private m_Quantity As Double 'Number of shares
    Private m_BasePrice As Double
    Private m_Stock As CStock
    Private m_datePurchase As Date = New Date

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Properties"
    Public Property Quantity() As Double
        Get
            Return m_Quantity
        End Get
        Set(ByVal Value As Double)
            m_Quantity = Value
        End Set
    End Property

    Public Property BasePrice() As Double
        Get
            Return m_BasePrice
        End Get
        Set(ByVal Value As Double)
            m_BasePrice = Value
        End Set
    End Property

    Public ReadOnly Property BaseValue() As Double
        Get
            Return m_BasePrice * m_Quantity
        End Get
    End Property

    Public ReadOnly Property CurrentValue() As Double
        Get
            Return m_Stock.Price * m_Quantity
        End Get
    End Property

    Public Property Stock() As CStock
        'Stock info
        Get
            Return m_Stock
        End Get
        Set(ByVal Value As CStock)
            m_Stock = Value
        End Set
    End Property

    Public Property PurchaseDate() As Date
        Get
            Return m_datePurchase
        End Get
        Set(ByVal Value As Date)
            m_datePurchase = Value
        End Set
    End Property

    ''' <summary>
    ''' Annual return in percent, computed as (Price / BasePrice) ^ (365 / days) - 1. Price 110,
    ''' base 100 and 730 days give 1.1 ^ 0.5 - 1 = 4.88. For a purchase made today the result is 0.
    ''' </summary>
    Public ReadOnly Property ARR() As Double
        Get
            Dim gain As Double
            gain = m_Stock.Price / m_BasePrice
            Dim ts As TimeSpan
            ts = Date.Today.Subtract(m_datePurchase)
            Dim years As Double
            years = ts.Days / 365.0
            If years = 0 Then Return 0
            Return (gain ^ (1 / years) - 1) * 100
        End Get
    End Property

    ''' <summary>
    ''' Divides Ask by 1 minus the fractional day change, then scales by quantity. Ask 99 with
    ''' NetPercent 0.01 gives 99 / 0.99 = 100 per share, or 1000 for 10 shares.
    ''' </summary>
    Public ReadOnly Property ChMV() As Double
        'Change market value
        Get
            Return m_Stock.Ask / (1 - m_Stock.NetPercent) * m_Quantity
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Files older than version 3 hold the quantity as Int64, which is widened here to Double.
    ''' Files older than version 4 carry no date, so the purchase date becomes today. The symbol is
    ''' passed to gStocks.Add, whose result becomes Stock. Exceptions are swallowed.
    ''' </summary>
    Public Sub Load(ByVal s As Stream) Implements IStorable.Load
        Dim br As BinaryReader
        Try
            br = New BinaryReader(s)
            If gFileVersion < 3 Then
                m_Quantity = br.ReadInt64()
            Else
                m_Quantity = br.ReadDouble()
            End If

            m_BasePrice = br.ReadDouble()
            m_Stock = gStocks.Add(br.ReadString())
            If gFileVersion < 4 Then
                m_datePurchase = Date.Today
            Else
                m_datePurchase = ReadDate(br)
            End If

        Catch ex As Exception
        Finally
            br = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads year, month and day as three Int32 values, in the order that WriteDate writes them.
    ''' </summary>
    Private Function ReadDate(ByVal br As BinaryReader) As Date
        Return New Date(br.ReadInt32, br.ReadInt32, br.ReadInt32)
    End Function

    Private Sub WriteDate(ByVal dt As Date, ByVal bw As BinaryWriter)
        bw.Write(dt.Year)
        bw.Write(dt.Month)
        bw.Write(dt.Day)
    End Sub

    ''' <summary>
    ''' Always writes the newest layout: Double quantity, Double base price, symbol string, then the
    ''' 12-byte date. The record therefore has to be read back with gFileVersion 4 or later.
    ''' </summary>
    Public Sub Store(ByVal s As Stream) Implements IStorable.Store
        Dim bw As BinaryWriter
        Try
            bw = New BinaryWriter(s)
            bw.Write(m_Quantity)
            bw.Write(m_BasePrice)

            bw.Write(m_Stock.Symbol)
            WriteDate(m_datePurchase, bw)
        Catch ex As Exception
            Throw
        Finally
            bw = Nothing
        End Try
    End Sub
End Class
End Namespace
