''' <summary>
''' Plots one stock's price series as a line chart and keeps it current. The constructor sets up the
''' chart's fixed layout and a 100-point X series once. Assigning Stock updates the caption and
''' calls UpdateChart, which loads the stock's data into the Y series, writes the header and sets
''' the Y range and time labels. While the form is active, UpdateChart is subscribed to the stock's
''' OnChange event, and it is unsubscribed on deactivation. Arrow keys move the selection through
''' PortfolioDetails and rebind the chart to the new stock.
''' </summary>
Public Class frmChart

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' InitChart configures the Chart control created by InitializeComponent, so it must come
        ' after it. Because the color below is set after InitChart, the header's starting color is
        ' the form's earlier ForeColor.
        InitChart()

        'come verre via di default
        Me.ForeColor = System.Drawing.Color.LightGray

    End Sub

    ''' <summary>
    ''' Shows the view in front even when it is already open, as the phone does.
    ''' </summary>
    Public Shadows Sub Show()
        ' Show is shadowed, not overridden, so this version runs only when it is called through a
        ' frmChart-typed reference.
        MyBase.Show()
        Me.BringToFront()
    End Sub

    Public Property Stock() As SQ4SMP.BRAREREL.Stock.CStock
        Get
            Return mStock
        End Get
        Set(ByVal Value As SQ4SMP.BRAREREL.Stock.CStock)
            ' Assigning here does not move the OnChange subscription; Chart_KeyDown removes the
            ' handler before the assignment and adds it back afterwards. With Nothing the chart
            ' keeps its last data.
            mStock = Value
            If mStock IsNot Nothing Then
                Me.Text = mStock.Symbol
                UpdateChart()
            Else
                Me.Text = "<Symbol not selected>"
            End If
        End Set
    End Property

#Region " Private members "

    Private mStock As BRAREREL.Stock.CStock

    ''' <summary>
    ''' UpdateChart uses these header colors for a positive or negative Net; a zero Net falls back
    ''' to the form's ForeColor.
    ''' </summary>
    Private m_riseColor As Color = Color.Lime
    Private m_fallColor As Color = Color.Red

#End Region

#Region " Private methods "

    Private Sub InitChart()
        ' Count fixes the length of both X and Y, so the data value at index i plots at x = i.
        Const Count As Integer = 100

        Dim ds1 As C1.Win.C1Chart.ChartDataSeries
        Dim x(Count - 1) As Single
        Dim i As Integer

        ' Fonts, colors, etc.:
        With Chart
            With .Header
                .Visible = True
                .Compass = C1.Win.C1Chart.CompassEnum.North
                .Style.ForeColor = Me.ForeColor
                .Style.Font = New Font("Tahoma", 10, FontStyle.Bold)
            End With

            .Footer.Visible = False
            .Legend.Visible = False

            With .Style
                .BackColor = Color.Black
                .Border.BorderStyle = CType(3, C1.Win.C1Chart.BorderStyleEnum)
                .ForeColor = Color.White
                .Border.Thickness = 0
                .Font = New Font("Tahoma", 6, FontStyle.Regular)
            End With

            .ChartGroups.Group0.ChartData.Hole = 0

            With .ChartArea.PlotArea
                .BackColor = Color.Black
                .Boxed = True
            End With

            With .ChartArea.AxisX
                .Visible = True
                .Font = New Font("Arial", 8, FontStyle.Regular)
                .ForeColor = Color.White
                .Thickness = 1

                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
                With .GridMajor
                    .Color = Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                End With
                With .GridMinor
                    .Color = Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                End With

            End With
            With .ChartArea.AxisY
                .Visible = True
                .Font = New Font("Arial", 8, FontStyle.Regular)
                .Thickness = 1
                With .GridMajor
                    .Color = Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                End With
                With .GridMinor
                    .Color = Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                End With
            End With
            ' Values for first series:
            .ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            ' The series just added is at index 0, which is the one UpdateChart fills.
            ds1 = .ChartGroups.Group0.ChartData.SeriesList(0)
            ds1.LineStyle.Color = Color.Lime
            ds1.LineStyle.Thickness = 1
            ds1.Y.Length = Count
            ds1.SymbolStyle.Size = 0
            ds1.X.Length = Count
            For i = 0 To Count - 1
                x(i) = i
            Next
            ds1.X.CopyDataIn(x)
        End With
    End Sub

    Private Sub UpdateChart()
        Dim title As C1.Win.C1Chart.Title
        Dim dmaxS As Double, dminS As Double
        Dim limInf As Integer
        Dim step_az As Integer
        Dim imax As Integer
        Dim xmin As Integer, xmax As Integer

        With Chart
            title = .Header

            ' The header has two lines: the upper-case symbol, then the price, the signed net
            ' change and the percent change in parentheses, formatted with the shared format
            ' strings from mGlobals.
            title.Text = mStock.Symbol.ToUpper & ControlChars.NewLine & mStock.Price.ToString(mGlobals.PriceFormat) & _
                         " " & mStock.Net.ToString(mGlobals.SignPriceFormat) & " (" & _
                         mStock.NetPercent.ToString(mGlobals.PercentFormat) & ")"

            If mStock.Net < 0 Then
                Chart.Header.Style.ForeColor = m_fallColor
            ElseIf mStock.Net > 0 Then
                Chart.Header.Style.ForeColor = m_riseColor
            Else
                Chart.Header.Style.ForeColor = Me.ForeColor
            End If

            'minimizzo il numero di chiamate chiedendo un vettore da ogni funzione per analizzare i dati dello Stock
            Chart.ChartGroups.Group0.ChartData.SeriesList(0).Y.CopyDataIn(mStock.Data)

            ' imax comes from the dates array but also indexes Data in every loop below, so Data
            ' needs at least imax + 1 entries.
            imax = mStock.YahooDates.GetUpperBound(0)

            Chart.ChartArea.AxisX.ValueLabels.Clear()
            'Incapsula la gestione dei minimi quando non esistono nei dati storici di Yahoo
            If mStock.High > 0 Then
                dmaxS = mStock.High
            Else
                ' The fallback scans Data for its largest positive value. Data(0) seeds the
                ' maximum even when it is not positive.
                dmaxS = mStock.Data(0)
                For limInf = 1 To imax
                    If mStock.Data(limInf) > 0 AndAlso dmaxS < mStock.Data(limInf) Then dmaxS = mStock.Data(limInf)
                Next
            End If

            If mStock.Low > 0 Then
                dminS = mStock.Low
            Else
                ' The minimum is seeded with the maximum, so it only falls when a smaller positive
                ' value is found.
                dminS = dmaxS
                For limInf = 0 To imax
                    If mStock.Data(limInf) > 0 AndAlso dminS > mStock.Data(limInf) Then dminS = mStock.Data(limInf)
                Next
            End If

            With .ChartArea.AxisY
                If dmaxS <> dminS Then
                    ' The margin above the data equals its spread. Example: with high 12 and low
                    ' 10, Max is 14, and since 12 < 20, Min is 8. With high 30 and low 10, Max is
                    ' 50, and since 30 >= 20, Min is 0.
                    .Max = 2 * dmaxS - dminS
                    If dmaxS < 2 * dminS Then
                        'se il prezzo del titolo è sensibilmente sceso
                        .Min = 2 * dminS - dmaxS
                    Else
                        .Min = 0
                    End If
                Else
                    ' Flat data would give a zero-height axis, so a fixed band is used. Example:
                    ' 10 gives Max Round(11) + 1 = 12 and Min Round(8) = 8.
                    .Max = Math.Round(dmaxS * 1.1) + 1
                    .Min = Math.Round(dminS * 0.8)
                End If
            End With

            xmin = 0
            xmax = imax
            ' Four label intervals across the range. Example: imax 99 gives step 24, so labels go
            ' at 0, 24, 48, 72 and 96. An imax below 4 gives 0, which is raised to 1 so the loop
            ' can advance.
            step_az = (xmax) \ 4
            If step_az < 1 Then
                step_az = 1
            End If

            For limInf = xmin To xmax Step step_az
                'Salta i dati per cui non dispone di un valore
                If mStock.Data(limInf) > 0 Then
                    ' Each label shows the hour and minute of the matching date at that index.
                    Chart.ChartArea.AxisX.ValueLabels.Add(limInf, mStock.YahooDates(limInf).ToString("HH:mm"))
                End If
            Next
        End With
    End Sub

#End Region

    Private Sub frmChart_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        'collego la visualizzazione al grafico
        If mStock IsNot Nothing Then
            ' This pairs with the RemoveHandler in Deactivate, so there is a single subscription
            ' while the form is active. The immediate refresh picks up changes made while the form
            ' was inactive.
            AddHandler mStock.OnChange, AddressOf UpdateChart
            UpdateChart()
        End If
    End Sub

    Private Sub frmChart_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        'stacco la linea verso il grafico
        If mStock IsNot Nothing Then
            ' AddressOf of the same method gives a delegate equal to the one added, so this
            ' detaches it.
            RemoveHandler mStock.OnChange, AddressOf UpdateChart
        End If
    End Sub

    ''' <summary>
    ''' The chart always fills the form's client area.
    ''' </summary>
    Private Sub frmChart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'resize chart too
        Chart.Bounds = Me.ClientRectangle
    End Sub

    Private Sub frmChart_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Drops the reference to the stock when the form is disposed.
        mStock = Nothing
    End Sub

    Private Sub MenuMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMenu.Click
        ' This item and MenuNews both open the news view.
        mGlobals.ShowNews()
    End Sub

    Private Sub MenuDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDetails.Click
        mGlobals.TickerDetails.Show()
    End Sub

    Private Sub MenuNews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNews.Click
        mGlobals.ShowNews()
    End Sub

    Private Sub MenuPortfolios_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPortfolios.Click
        mGlobals.PortfoliosView.Show()
    End Sub

    Private Sub MenuPortfolioDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPortfolioDetails.Click
        mGlobals.PortfolioDetails.Show()
    End Sub

    Private Sub Chart_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Chart.KeyDown
        ' Left and Up step backward, Right and Down step forward.
        If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Up Then
            mGlobals.PortfolioDetails.SelectNextStock(False)
        ElseIf e.KeyCode = Keys.Right Or e.KeyCode = Keys.Down Then
            mGlobals.PortfolioDetails.SelectNextStock(True)
        End If

        ' Runs for every key, so any key press reloads whatever stock PortfolioDetails has
        ' selected; the update handler moves to that stock with it.
        If mStock IsNot Nothing Then RemoveHandler mStock.OnChange, AddressOf UpdateChart
        ' Assigning through the property, not the field, updates the caption and redraws the chart
        ' for the newly selected stock.
        Stock = mGlobals.PortfolioDetails.SelectedStock
        If mStock IsNot Nothing Then AddHandler mStock.OnChange, AddressOf UpdateChart
    End Sub
End Class
