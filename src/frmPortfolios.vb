Imports SQ4SMP.BRAREREL.Stock

Public Class frmPortfolios

    Public Sub New()
        MyBase.New()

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
    ''' Row i holds gPortfolios(i + 1), and the selected portfolio's row is the selected row.
    ''' </summary>
    Private Sub FillList()
        Dim pr As CPortfolio
        Dim item As ListViewItem

        Me.lvPortfolios.BeginUpdate()
        Me.lvPortfolios.Items.Clear()
        For Each pr In gPortfolios
            item = New ListViewItem(pr.PortfolioName)
            item.SubItems.Add(pr.GainPercent().ToString(PercentFormat))
            Me.lvPortfolios.Items.Add(item)
        Next
        Me.lvPortfolios.Items(gSelectedPortfolio - 1).Selected = True
        Me.lvPortfolios.Items(gSelectedPortfolio - 1).Focused = True
        Me.lvPortfolios.EndUpdate()
    End Sub

    ''' <summary>
    ''' The index into gPortfolios of the row under the cursor, or 0 when no row is selected.
    ''' </summary>
    Private Function ChosenPortfolio() As Integer
        If Me.lvPortfolios.SelectedIndices.Count = 0 Then
            Return 0
        End If
        Return Me.lvPortfolios.SelectedIndices(0) + 1
    End Function

    Private Sub MenuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpen.Click
        Dim i As Integer = ChosenPortfolio()
        If i = 0 Then
            Exit Sub
        End If
        gSelectedPortfolio = i
        mGlobals.PortfolioDetails.Show()
    End Sub

    Private Sub MenuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNew.Click
        Dim name As String = frmInputBox.GetUserInput("Portfolio name:", "New Portfolio")
        If name.Length = 0 Then
            Exit Sub
        End If

        Dim pr As New CPortfolio
        pr.PortfolioName = name
        gPortfolios.Add(pr)
        FillList()
    End Sub

    Private Sub MenuRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        Dim i As Integer = ChosenPortfolio()
        If i = 0 Then
            Exit Sub
        End If

        Dim pr As CPortfolio = CType(gPortfolios(i), CPortfolio)
        Dim name As String = frmInputBox.GetUserInput("Portfolio name:", "Rename Portfolio", pr.PortfolioName)
        If name.Length = 0 Then
            Exit Sub
        End If

        pr.PortfolioName = name
        ' Selecting it again makes the main view attach anew and show the new name.
        If i = gSelectedPortfolio Then
            gSelectedPortfolio = i
        End If
        FillList()
    End Sub

    ''' <summary>
    ''' The main view always shows one portfolio, so the last one stays. The deleted portfolio is
    ''' not disposed: its stocks are dropped when the file is saved.
    ''' </summary>
    Private Sub MenuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        Dim i As Integer = ChosenPortfolio()
        If i = 0 Then
            Exit Sub
        End If

        If gPortfolios.Count = 1 Then
            MsgBox("The last portfolio can't be deleted.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If MsgBox("Delete portfolio " & CType(gPortfolios(i), CPortfolio).PortfolioName & "?", _
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        ' The main view leaves the deleted portfolio through the setter while the indices still
        ' hold: for the first one it moves to the next, otherwise to the one before.
        If i = gSelectedPortfolio Then
            If i = 1 Then
                gSelectedPortfolio = 2
            Else
                gSelectedPortfolio = i - 1
            End If
        End If
        gPortfolios.Remove(i)
        ' The selected portfolio stays the same object, only its index moves up, so the main view
        ' need not attach again.
        If i < g_SelectedPortfolio Then
            g_SelectedPortfolio -= 1
        End If
        FillList()
    End Sub

    Private Sub MenuPortfolioDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPortfolioDetails.Click
        mGlobals.PortfolioDetails.Show()
    End Sub

    ''' <summary>
    ''' Gains change while another view is in front. Without a window manager a form is never
    ''' activated, so showing it refreshes the list too.
    ''' </summary>
    Private Sub frmPortfolios_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.VisibleChanged
        If Me.Visible Then
            FillList()
        End If
    End Sub

    Private Sub frmPortfolios_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.lvPortfolios.Bounds = Me.ClientRectangle
        Me.chName.Width = Me.lvPortfolios.ClientSize.Width - Me.chGain.Width - 4
    End Sub
End Class
