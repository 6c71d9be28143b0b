Imports SQ4SMP.BRAREREL.Stock

Public Class frmTickerDetails

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' One row per field, then the time of the last update; UpdateDetails fills the values.
        For Each field As String In mGlobals.FieldList
            Me.lvDetails.Items.Add(New ListViewItem(New String() {field, String.Empty}))
        Next
        Me.lvDetails.Items.Add(New ListViewItem(New String() {"Updated", String.Empty}))
    End Sub

    ''' <summary>
    ''' Shows the view in front even when it is already open, as the phone does.
    ''' </summary>
    Public Shadows Sub Show()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Public Property Stock() As CStock
        Get
            Return mStock
        End Get
        Set(ByVal Value As CStock)
            mStock = Value
            If mStock IsNot Nothing Then
                Me.Text = mStock.Symbol
            Else
                Me.Text = "<Symbol not selected>"
            End If
            UpdateDetails()
        End Set
    End Property

    ''' <summary>
    ''' The text of one FieldList column for a holding, as the details and the main view show it.
    ''' Quote fields come from stock, holding fields from item; an unknown name gives "".
    ''' </summary>
    Public Shared Function FieldValue(ByVal field As String, ByVal stock As CStock, ByVal item As CPortfolioItem) As String
        Select Case field
            Case "Symbol"
                Return stock.Symbol
            Case "Price"
                Return stock.Price.ToString(mGlobals.PriceFormat)
            Case "Change"
                Return stock.Net.ToString(mGlobals.SignPriceFormat)
            Case "Ch.%"
                Return stock.NetPercent.ToString(mGlobals.PercentFormat)
            Case "Bid"
                Return stock.Bid.ToString(mGlobals.PriceFormat)
            Case "Ask"
                Return stock.Ask.ToString(mGlobals.PriceFormat)
            Case "Open"
                Return stock.Open.ToString(mGlobals.PriceFormat)
            Case "High"
                Return stock.High.ToString(mGlobals.PriceFormat)
            Case "Low"
                Return stock.Low.ToString(mGlobals.PriceFormat)
            Case "Volume"
                Return stock.Volume.ToString("#,###,##0")
            Case "Quantity"
                Return item.Quantity.ToString("#,###,##0.##")
            Case "B.Val"
                Return item.BaseValue.ToString(mGlobals.PriceFormat)
            Case "Val."
                Return item.CurrentValue.ToString(mGlobals.PriceFormat)
            Case "ARR"
                ' ARR is already in percent (21 for 21%), PercentFormat expects a fraction.
                Return (item.ARR / 100).ToString(mGlobals.PercentFormat)
            Case "Ch.MV"
                Return item.ChMV.ToString(mGlobals.PriceFormat)
            Case "P.Date"
                Return item.PurchaseDate.ToShortDateString
        End Select
        Return String.Empty
    End Function

#Region " Private members "

    Private mStock As CStock

#End Region

#Region " Private methods "

    ''' <summary>
    ''' The holding is the selected portfolio's item for the stock's symbol. With no stock, or one
    ''' that the selected portfolio does not hold, the values are emptied.
    ''' </summary>
    Private Sub UpdateDetails()
        Dim item As CPortfolioItem = Nothing
        Dim i As Integer

        If mStock IsNot Nothing AndAlso CType(gPortfolios(gSelectedPortfolio), CPortfolio).ContainsStock(mStock) Then
            item = CType(CType(gPortfolios(gSelectedPortfolio), CPortfolio).Stocks(mStock.Symbol), CPortfolioItem)
        End If

        Me.lvDetails.BeginUpdate()
        For i = 0 To mGlobals.FieldList.Length - 1
            If item Is Nothing Then
                Me.lvDetails.Items(i).SubItems(1).Text = String.Empty
            Else
                Me.lvDetails.Items(i).SubItems(1).Text = FieldValue(mGlobals.FieldList(i), mStock, item)
            End If
        Next
        If item Is Nothing Then
            Me.lvDetails.Items(i).SubItems(1).Text = String.Empty
        Else
            Me.lvDetails.Items(i).SubItems(1).Text = mStock.LastUpdate.ToLongTimeString
        End If
        Me.lvDetails.EndUpdate()
    End Sub

#End Region

    Private Sub frmTickerDetails_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Attached only while active and removed in Deactivate, as frmChart does.
        If mStock IsNot Nothing Then
            AddHandler mStock.OnChange, AddressOf UpdateDetails
            UpdateDetails()
        End If
    End Sub

    Private Sub frmTickerDetails_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        If mStock IsNot Nothing Then
            RemoveHandler mStock.OnChange, AddressOf UpdateDetails
        End If
    End Sub

    Private Sub frmTickerDetails_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The value column takes what the name column leaves, less room for a scroll bar.
        Me.lvDetails.Bounds = Me.ClientRectangle
        Me.colName.Width = Me.ClientRectangle.Width * 2 \ 5
        Me.colValue.Width = Me.ClientRectangle.Width - Me.colName.Width - 20
    End Sub

    Private Sub frmTickerDetails_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        mStock = Nothing
    End Sub

    Private Sub MenuChart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuChart.Click
        mGlobals.TickerChart.Show()
    End Sub

    Private Sub MenuNews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNews.Click
        mGlobals.ShowNews()
    End Sub

    Private Sub MenuAlerts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAlerts.Click
        mGlobals.AlertsView.Show()
    End Sub

    Private Sub MenuPortfolioDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPortfolioDetails.Click
        mGlobals.PortfolioDetails.Show()
    End Sub

    Private Sub MenuPortfolios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPortfolios.Click
        mGlobals.PortfoliosView.Show()
    End Sub
End Class
