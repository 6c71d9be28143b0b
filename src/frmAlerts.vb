Imports SQ4SMP.BRAREREL.Stock

''' <summary>
''' The alerts of every stock of the selected portfolio, one row each. A fired alert (AlertSet)
''' shows a leading "!" and red text.
''' </summary>
Public Class frmAlerts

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

    ''' <summary>
    ''' Checks every alert of every stock of the selected portfolio, the stocks that the list
    ''' shows. When one fires that had not fired before, the list is refreshed and the view shown.
    ''' </summary>
    Public Sub CheckAlerts()
        Dim fired As Boolean = False
        For Each item As CPortfolioItem In gPortfolios(gSelectedPortfolio).Stocks
            For Each alert As CAlert In item.Stock.Alerts
                If Not alert.AlertSet Then
                    alert.GetAlert(item.Stock)
                    If alert.AlertSet Then fired = True
                End If
            Next
        Next
        If fired Then
            RefreshList()
            Me.Show()
            Me.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Each row's Tag holds its stock and the alert's 1-based index in that stock's Alerts.
    ''' GetAlert also checks the alert, so a row may turn red here.
    ''' </summary>
    Private Sub RefreshList()
        Dim selected As Integer = 0
        If lvAlerts.SelectedIndices.Count > 0 Then selected = lvAlerts.SelectedIndices(0)

        lvAlerts.BeginUpdate()
        lvAlerts.Items.Clear()
        For Each item As CPortfolioItem In gPortfolios(gSelectedPortfolio).Stocks
            For i As Integer = 1 To item.Stock.Alerts.Count
                Dim alert As CAlert = item.Stock.Alerts(i)
                Dim text As String = alert.GetAlert(item.Stock)
                Dim row As New ListViewItem(item.Stock.Symbol)
                If alert.AlertSet Then
                    row.Text = "!" & row.Text
                    row.ForeColor = Color.Red
                End If
                row.SubItems.Add(text)
                row.Tag = New Object() {item.Stock, i}
                lvAlerts.Items.Add(row)
            Next
        Next
        lvAlerts.EndUpdate()

        If lvAlerts.Items.Count > 0 Then
            lvAlerts.Items(Math.Min(selected, lvAlerts.Items.Count - 1)).Selected = True
        End If
    End Sub

    Private Function SelectedRow() As Object()
        If lvAlerts.SelectedIndices.Count = 0 Then Return Nothing
        Return lvAlerts.Items(lvAlerts.SelectedIndices(0)).Tag
    End Function

    ''' <summary>
    ''' Index 0 makes a new alert on the stock, which Cancel takes out again. While the editor is
    ''' open gEditAlerts is True. A value that is not a number brings the editor back.
    ''' </summary>
    Friend Sub EditAlert(ByVal stock As CStock, ByVal index As Integer)
        If stock Is Nothing Then Exit Sub
        Dim count As Integer = stock.Alerts.Count
        Dim frm As New frmEditAlerts
        Try
            If Not frm.EditStockAlert(stock, index) Then Exit Sub
            gEditAlerts = True
            Dim result As DialogResult
            Do
                result = frm.ShowDialog()
                If result = DialogResult.Retry Then
                    MsgBox("The value must be a number.", MsgBoxStyle.Exclamation)
                End If
            Loop While result = DialogResult.Retry
            If result <> DialogResult.OK AndAlso stock.Alerts.Count > count Then
                stock.Alerts.Remove(stock.Alerts.Count)
            End If
        Finally
            gEditAlerts = False
            frm.Dispose()
        End Try
        RefreshList()
    End Sub

    ''' <summary>
    ''' Also on becoming visible: without a window manager (Mono under Xvfb) Activated never comes.
    ''' </summary>
    Private Sub frmAlerts_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.VisibleChanged
        If Me.Visible Then RefreshList()
    End Sub

    Private Sub frmAlerts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        lvAlerts.Bounds = Me.ClientRectangle
    End Sub

    Private Sub MenuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEdit.Click
        Dim row As Object() = SelectedRow()
        If row IsNot Nothing Then EditAlert(row(0), row(1))
    End Sub

    Private Sub MenuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNew.Click
        EditAlert(mGlobals.PortfolioDetails.SelectedStock, 0)
    End Sub

    Private Sub MenuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        Dim row As Object() = SelectedRow()
        If row Is Nothing Then Exit Sub
        If MsgBox("Delete the selected alert?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            CType(row(0), CStock).Alerts.Remove(row(1))
            RefreshList()
        End If
    End Sub

    Private Sub MenuClearAlerts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuClearAlerts.Click
        For Each item As CPortfolioItem In gPortfolios(gSelectedPortfolio).Stocks
            For Each alert As CAlert In item.Stock.Alerts
                alert.ClearAlert()
            Next
        Next
        RefreshList()
    End Sub

    Private Sub MenuPortfolioDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPortfolioDetails.Click
        mGlobals.PortfolioDetails.Show()
    End Sub
End Class
