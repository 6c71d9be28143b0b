' Keeps a named list of holdings, each a CPortfolioItem keyed by its stock symbol in a VB
' Collection, and totals their cost, market value and gain. Adding obtains the CStock from the
' global gStocks registry. Removing or clearing calls gStocks.FreeEmptyStocks and raises
' OnStockListChanged. Load and Store handle the name, the item count and then each item's own
' record on the same stream.
Imports System.IO

Namespace BRAREREL.Stock
Public Class CPortfolio
    Implements IStorable, IDisposable

    Private m_Name As String = String.Empty
    ''' <summary>
    ''' Keys are symbols, so adding a second item for a symbol already held throws from
    ''' Collection.Add.
    ''' </summary>
    Private m_Stocks As New Global.Microsoft.VisualBasic.Collection

    Public Event OnStockListChanged()

#Region "Properties"
    Public Property PortfolioName() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public ReadOnly Property Stocks() As Collection
        Get
            Return m_Stocks
        End Get
    End Property
#End Region

    Public Overrides Function ToString() As String
        Return m_Name
    End Function

    ''' <summary>
    ''' After Dispose the collection is Nothing, so any later member that walks or changes it
    ''' throws.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        m_Stocks = Nothing
    End Sub

    Public Sub DelStock(ByVal Key As String)
        m_Stocks.Remove(Key)
        gStocks.FreeEmptyStocks()
        RaiseEvent OnStockListChanged()
    End Sub

    Public Sub Clear()
        m_Stocks = New Global.Microsoft.VisualBasic.Collection
        gStocks.FreeEmptyStocks()
        RaiseEvent OnStockListChanged()
    End Sub

    ''' <summary>
    ''' Matches by symbol text only, regardless of which CStock instance the item holds.
    ''' </summary>
    Public Function ContainsStock(ByRef aStock As CStock) As Boolean
        For Each item As CPortfolioItem In m_Stocks
            If aStock.Symbol.CompareTo(item.Stock.Symbol) = 0 Then Return True
        Next
        Return False
    End Function

    Public Sub AddStock(ByVal Symbol As String, ByVal BasePrice As Double, ByVal Quantity As Double)
        Call AddStock(Symbol, BasePrice, Quantity, Today)
    End Sub

    ''' <summary>
    ''' Raises no OnStockListChanged, unlike DelStock and Clear; the key is Symbol exactly as
    ''' passed.
    ''' </summary>
    Public Sub AddStock(ByVal Symbol As String, ByVal BasePrice As Double, ByVal Quantity As Double, ByVal purchaseDate As Date)
        Dim item As New CPortfolioItem
        With item
            .BasePrice = BasePrice
            .Quantity = Quantity
            .Stock = gStocks.Item(Symbol)
            .PurchaseDate = purchaseDate
        End With

        m_Stocks.Add(item, Symbol)
    End Sub

    ''' <summary>
    ''' A fresh collection replaces the old one before reading. Each item then reads straight from s
    ''' after this reader's count, so both readers share the stream position. The change event fires
    ''' only when every item loads; exceptions are swallowed, leaving the items read so far.
    ''' </summary>
    Public Sub Load(ByVal s As Stream) Implements IStorable.Load
        Dim br As BinaryReader
        Try
            br = New BinaryReader(s)
            m_Name = br.ReadString()
            m_Stocks = New Global.Microsoft.VisualBasic.Collection

            Dim count As Integer = br.ReadInt32()

            Dim item As CPortfolioItem

            For i As Integer = 1 To count
                item = New CPortfolioItem()
                item.Load(s)
                m_Stocks.Add(item, item.Stock.Symbol)
            Next
            RaiseEvent OnStockListChanged()
        Catch ex As Exception
        Finally
            br = Nothing
        End Try
    End Sub

    Public Sub Store(ByVal s As Stream) Implements IStorable.Store
        Dim bw As BinaryWriter = Nothing
        Dim item As CPortfolioItem
        Try
            bw = New BinaryWriter(s)
            bw.Write(m_Name)
            bw.Write(m_Stocks.Count)
            For Each item In m_Stocks
                item.Store(s)
            Next
        Catch ex As Exception
            Throw
        Finally
            bw.Flush()
            bw = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Example: 10 shares bought at 50 plus 5 bought at 100 give 1000.
    ''' </summary>
    Public Function BaseCost() As Double
        Dim item As CPortfolioItem
        BaseCost = 0.0
        For Each item In m_Stocks
            BaseCost = BaseCost + item.BasePrice * item.Quantity
        Next
    End Function

    ''' <summary>
    ''' Uses each stock's live Price, so with those shares now at 55 and 110 the total is 1100 and
    ''' Gain returns 100.
    ''' </summary>
    Public Function CurrentPrice() As Double
        Dim item As CPortfolioItem
        CurrentPrice = 0.0
        For Each item In m_Stocks
            CurrentPrice = CurrentPrice + item.Stock.Price * item.Quantity
        Next
    End Function

    Public Function Gain() As Double
        Gain = CurrentPrice() - BaseCost()
    End Function

    ''' <summary>
    ''' Returns a fraction: a base of 1000 and a current value of 1100 give 0.1. It returns 0 when
    ''' the current value or the base is 0 or less.
    ''' </summary>
    Public Function GainPercent() As Double
        Dim cur As Double = CurrentPrice()
        Dim base As Double = BaseCost()
        If cur > 0 AndAlso base > 0 Then
            GainPercent = (cur - base) / base
        Else
            GainPercent = 0
        End If
    End Function
End Class
End Namespace
