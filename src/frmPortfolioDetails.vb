Imports SQ4SMP.BRAREREL.Stock
Imports SQ4SMP.mGlobals

Public Class frmPortfolioDetails

    ''' <summary>
    ''' The portfolio and the stock collection whose events are handled; kept so that Detach
    ''' removes the handlers from the same objects even after the globals were replaced.
    ''' </summary>
    Private mPortfolio As CPortfolio
    Private mStocks As CStocks
    Private mFields() As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows the view in front even when it is already open, as the phone does.
    ''' </summary>
    Public Shadows Sub Show()
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Public Sub DetachFromPortfolio()
        If Not (mPortfolio Is Nothing) Then
            RemoveHandler mPortfolio.OnStockListChanged, AddressOf Me.FillList
            RemoveHandler mStocks.DataUpdated, AddressOf Me.Stocks_DataUpdated
            mPortfolio = Nothing
            mStocks = Nothing
        End If
    End Sub

    Public Sub AttachToPortfolio()
        mPortfolio = CType(gPortfolios(gSelectedPortfolio), CPortfolio)
        mStocks = gStocks
        AddHandler mPortfolio.OnStockListChanged, AddressOf Me.FillList
        AddHandler mStocks.DataUpdated, AddressOf Me.Stocks_DataUpdated
        FillList()
    End Sub

    Public ReadOnly Property SelectedStock() As CStock
        Get
            If Me.lvStocks.SelectedItems.Count = 0 Then Return Nothing
            Return CType(Me.lvStocks.SelectedItems(0).Tag, CPortfolioItem).Stock
        End Get
    End Property

    ''' <summary>
    ''' Steps the selection one row down (forward) or up, wrapping from the last row to the first
    ''' and back.
    ''' </summary>
    Public Sub SelectNextStock(ByVal forward As Boolean)
        Dim count As Integer = Me.lvStocks.Items.Count
        If count = 0 Then Return
        Dim i As Integer = -1
        If Me.lvStocks.SelectedIndices.Count > 0 Then i = Me.lvStocks.SelectedIndices(0)
        If forward Then
            i = (i + 1) Mod count
        ElseIf i <= 0 Then
            i = count - 1
        Else
            i -= 1
        End If
        SelectRow(i)
    End Sub

    Private Sub SelectRow(ByVal i As Integer)
        Me.lvStocks.SelectedItems.Clear()
        Me.lvStocks.Items(i).Selected = True
        Me.lvStocks.Items(i).Focused = True
        Me.lvStocks.EnsureVisible(i)
    End Sub

    ''' <summary>
    ''' Rebuilds the columns from the "Fields" setting and a row per holding, keeping the selected
    ''' row where it was (or the first row).
    ''' </summary>
    Private Sub FillList()
        Dim selected As Integer = 0
        If Me.lvStocks.SelectedIndices.Count > 0 Then selected = Me.lvStocks.SelectedIndices(0)
        mFields = GetSetting("Fields", defaultFieldList).Split(";"c)

        Me.lvStocks.BeginUpdate()
        Me.lvStocks.Items.Clear()
        Me.lvStocks.Columns.Clear()
        For Each field As String In mFields
            Me.lvStocks.Columns.Add(field, -2, HorizontalAlignment.Right)
        Next
        Me.lvStocks.Columns(0).TextAlign = HorizontalAlignment.Left
        Dim item As CPortfolioItem
        For Each item In mPortfolio.Stocks
            Dim row As New ListViewItem(New String(mFields.Length - 1) {})
            row.Tag = item
            Me.lvStocks.Items.Add(row)
        Next
        ShowValues()
        Me.lvStocks.EndUpdate()

        If Me.lvStocks.Items.Count > 0 Then
            If selected >= Me.lvStocks.Items.Count Then selected = Me.lvStocks.Items.Count - 1
            SelectRow(selected)
        End If
        Me.Text = mPortfolio.PortfolioName
    End Sub

    ''' <summary>
    ''' Writes the current values into the existing rows and the totals line. A row whose stock
    ''' has a fired alert is shown on a yellow background.
    ''' </summary>
    Private Sub ShowValues()
        Dim row As ListViewItem
        Dim item As CPortfolioItem
        Dim i As Integer
        For Each row In Me.lvStocks.Items
            item = CType(row.Tag, CPortfolioItem)
            For i = 0 To mFields.Length - 1
                row.SubItems(i).Text = frmTickerDetails.FieldValue(mFields(i), item.Stock, item)
            Next
            If AlertFired(item.Stock) Then
                row.BackColor = Color.Yellow
            Else
                row.BackColor = Me.lvStocks.BackColor
            End If
        Next
        ' A width of -2 sizes a column to fit its header and its values; redone as values grow.
        Dim column As ColumnHeader
        For Each column In Me.lvStocks.Columns
            column.Width = -2
        Next
        Me.lblTotals.Text = "Cost " & mPortfolio.BaseCost().ToString(PriceFormat) & _
            "  Value " & mPortfolio.CurrentPrice().ToString(PriceFormat) & ControlChars.NewLine & _
            "Gain " & mPortfolio.Gain().ToString(SignPriceFormat) & _
            " (" & mPortfolio.GainPercent().ToString(PercentFormat) & ")"
    End Sub

    Private Function AlertFired(ByVal aStock As CStock) As Boolean
        Dim anAlert As CAlert
        For Each anAlert In aStock.Alerts
            If anAlert.AlertSet Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs after each timed download: alerts are checked first so the rows show their state.
    ''' </summary>
    Private Sub Stocks_DataUpdated()
        AlertsView.CheckAlerts()
        ShowValues()
    End Sub

    Private Sub MenuMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMenu.Popup
        ' A failed download stops the timer by itself, so the caption is read from gStocks.
        Me.MenuDownload.Text = IIf(gStocks.Downloading, "Stop Download", "Start Download")
        Me.MenuDemoMode.Checked = gStocks.DemoMode
    End Sub

    Private Sub MenuDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDetails.Click
        TickerDetails.Show()
    End Sub

    Private Sub MenuBuy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuBuy.Click
        Dim frmBuy As New frmBuyTicker
        Try
            If frmBuy.ShowDialog() = DialogResult.OK Then
                If frmBuy.Ticker.Length = 0 Then
                    MsgBox("Please enter a symbol.", MsgBoxStyle.Exclamation)
                Else
                    Try
                        mPortfolio.AddStock(frmBuy.Ticker, frmBuy.BasePrice, frmBuy.Quantity, frmBuy.PurchaseDate)
                    Catch ex As Exception
                        ' The portfolio's collection is keyed by symbol, so a held symbol throws.
                        MsgBox(frmBuy.Ticker & " is already in this portfolio.", MsgBoxStyle.Exclamation)
                    End Try
                    ' AddStock raises no OnStockListChanged.
                    FillList()
                End If
            End If
        Finally
            frmBuy.Dispose()
        End Try
    End Sub

    Private Sub MenuSell_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuSell.Click
        Dim lStock As CStock = Me.SelectedStock
        If lStock Is Nothing Then Return
        If MsgBox("Sell " & lStock.Symbol & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            ' DelStock raises OnStockListChanged, which refills the list.
            mPortfolio.DelStock(lStock.Symbol)
        End If
    End Sub

    Private Sub MenuDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDownload.Click
        If gStocks.Downloading Then
            gStocks.StopDownloadTimer()
        Else
            Dim frmInterval As New frmGetInterval
            Try
                frmInterval.Interval = CInt(Val(GetSetting("Interval", "10")))
                frmInterval.DownloadType = CType(CInt(Val(GetSetting("DownloadType", CInt(gStocks.DownloadDataType).ToString()))), DownloadDataTypes)
                frmInterval.Decimals = CInt(Val(GetSetting("Decimals", "2")))
                If frmInterval.ShowDialog() = DialogResult.OK Then
                    If frmInterval.Interval = 0 Then
                        MsgBox("The download interval must be a number of seconds; nothing was started.", MsgBoxStyle.Exclamation)
                    Else
                        SaveSetting("Interval", frmInterval.Interval.ToString())
                        SaveSetting("DownloadType", CInt(frmInterval.DownloadType).ToString())
                        SaveSetting("Decimals", frmInterval.Decimals.ToString())
                        gStocks.DownloadDataType = frmInterval.DownloadType
                        SetDecimals(frmInterval.Decimals)
                        gStocks.StartDownloadTimer(frmInterval.Interval)
                    End If
                End If
            Finally
                frmInterval.Dispose()
            End Try
        End If
        Me.MenuDownload.Text = IIf(gStocks.Downloading, "Stop Download", "Start Download")
    End Sub

    Private Sub MenuDemoMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDemoMode.Click
        gStocks.DemoMode = Not gStocks.DemoMode
        Me.MenuDemoMode.Checked = gStocks.DemoMode
    End Sub

    Private Sub MenuChart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuChart.Click
        TickerChart.Show()
    End Sub

    Private Sub MenuNews_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNews.Click
        ShowNews()
    End Sub

    Private Sub MenuAlerts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAlerts.Click
        AlertsView.Show()
    End Sub

    Private Sub MenuPortfolios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPortfolios.Click
        PortfoliosView.Show()
    End Sub

    ''' <summary>
    ''' Names not in FieldList are dropped; an empty answer (also what Cancel gives) changes
    ''' nothing.
    ''' </summary>
    Private Sub MenuColumns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuColumns.Click
        Dim answer As String = frmInputBox.GetUserInput("Columns separated by "";"", from: " & String.Join("; ", FieldList), _
            "Columns", GetSetting("Fields", defaultFieldList))
        If answer.Length = 0 Then Return
        Dim kept As New System.Collections.Generic.List(Of String)
        For Each field As String In answer.Split(";"c)
            If Array.IndexOf(FieldList, field.Trim()) >= 0 Then kept.Add(field.Trim())
        Next
        SaveSetting("Fields", String.Join(";", kept.ToArray()))
        FillList()
    End Sub

    Private Sub MenuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAbout.Click
        ShowAbout()
    End Sub

    Private Sub MenuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHelp.Click
        ShowHelp()
    End Sub

    Private Sub MenuRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRegister.Click
        ShowRegister()
    End Sub

    Private Sub MenuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExit.Click
        Me.Close()
    End Sub

    Private Sub frmPortfolioDetails_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim width As Integer = Me.ClientRectangle.Width
        Dim height As Integer = Me.ClientRectangle.Height
        Me.lblTotals.Bounds = New Rectangle(0, height - Me.lblTotals.Height, width, Me.lblTotals.Height)
        Me.lvStocks.Bounds = New Rectangle(0, 0, width, height - Me.lblTotals.Height)
    End Sub
End Class
