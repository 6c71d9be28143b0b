' A dialog form that collects a stock purchase (symbol, quantity, base price and date) and exposes
' it through properties that the caller reads after the dialog closes with OK. The inputs sit on a
' 200-pixel panel that the scrollbar on the right moves up and down. When a control gets focus,
' the view scrolls to it and its input mode is set. The Done menu item's caption changes with
' context: "Search" when a symbol is typed, "Get" on the price box, and "Done" after either box
' loses focus. Its click handler acts according to that caption.
Imports SQ4SMP.BRAREREL.Stock
Imports SQ4SMP.BRAREREL.UI
Imports SQ4SMP.mGlobals

Partial Public Class frmBuyTicker

	Private Sub ResizeControls()
		Dim width As Integer = Me.ClientSize.Width
		Dim height As Integer = Me.ClientSize.Height
		Dim ctl As Control
		' Reserve the scrollbar's width on the right, then stretch the panel and every child to
		' the remaining width, leaving a one-pixel margin on each side.
		width -= Me.sb.Width
		Me.sb.Bounds = New System.Drawing.Rectangle(width, 0, Me.sb.Width, height)
		Me.Panel.Size = New Size(width, 200)
		Me.Panel.Location = New Point(0, 0)
		For Each ctl In Me.Panel.Controls
			ctl.Left = 1
			ctl.Width = width - 2
		Next
		Me.sb.Minimum = 0
		' The panel is 200 high, so a 160-high client area gives a scroll range of 0 to 45, and one
		' taller than the panel a range of 0 to 0.
		Me.sb.Maximum = Math.Max(0, Me.Panel.Height - height + 5)
		' The panel was just placed at top 0, so resetting the value keeps the scrollbar and the
		' panel in step.
		Me.sb.Value = 0
		Me.txtSymbol.Focus()
	End Sub

	Private Sub ControlGotFocus(ByVal sender As Object, ByVal e As EventArgs)
		' The band to reveal is the control's bottom edge and the 50 pixels above it, clamped at
		' the panel top: a control ending at 180 gives the band 130 to 180.
		Dim bottom As Integer = CType(sender, Control).Bottom
		Dim top As Integer = bottom - 50
		If top < 0 Then top = 0
		Me.SetScrollPosition(top, bottom)
		If sender Is Me.txtSymbol Then
			SetInputMode(Me.txtSymbol, mGlobals.InputMode.Text)
			If Me.txtSymbol.Text.Length > 0 Then
				Me.MenuDone.Text = "Search"
			End If
		ElseIf sender Is Me.txtQuantity Then
			SetInputMode(Me.txtQuantity, mGlobals.InputMode.Numbers)
		ElseIf sender Is Me.txtBasePrice Then
			SetInputMode(Me.txtBasePrice, mGlobals.InputMode.Numbers)
			If Me.txtSymbol.Text.Length > 0 Then
				Me.MenuDone.Text = "Get"
			End If
		ElseIf sender Is Me.dtPurchaseDate Then
		End If
	End Sub

	Private Sub SetScrollPosition(ByVal top As Integer, ByVal bottom As Integer)
		Dim ctlHeight As Integer = bottom - top
		Dim formHeight As Integer = Me.ClientSize.Height
		Dim sbValue As Integer = sb.Value
		' The band is already inside the visible window, so leave the scroll position alone.
		If sbValue < top And bottom < sbValue + formHeight Then Return
		If bottom < sbValue + ctlHeight Then sb.Value = top
		' With a client height of 160, a value of 0 and a bottom of 180, the value becomes 25. The
		' panel then moves to -25, so the control ends 5 pixels above the client's bottom edge.
		If bottom > sbValue + formHeight Then sb.Value = bottom - formHeight + 5
		Me.Panel.Top = -sb.Value
	End Sub

	Public Property Ticker() As String
		Get
			Return Me.txtSymbol.Text.ToUpper
		End Get
		Set(ByVal Value As String)
			Me.txtSymbol.Text = Value.ToUpper
			' A non-empty symbol from the caller locks the box. An empty one leaves it editable.
			If Me.txtSymbol.Text.Length > 0 Then Me.txtSymbol.ReadOnly = True
		End Set
	End Property

	Public Property Quantity() As Double
		Get
			Dim n As Double
			Try
				' Text that fails to parse, including an empty box, reads as 0 instead of raising.
				n = Double.Parse(Me.txtQuantity.Text)
			Catch e As Exception
				n = 0
			End Try
			Return n
		End Get
		Set(ByVal Value As Double)
			Me.txtQuantity.Text = Value.ToString
		End Set
	End Property

	Public Property BasePrice() As Double
		Get
			Dim n As Double
			Try
				n = Double.Parse(Me.txtBasePrice.Text)
			Catch e As Exception
				n = 0

			End Try
			Return n
		End Get
		Set(ByVal Value As Double)
			Me.txtBasePrice.Text = Value.ToString
		End Set
	End Property

	Public Property PurchaseDate() As DateTime
		Get
			Return Me.dtPurchaseDate.SelectedDate
		End Get
		Set(ByVal Value As DateTime)
			Me.dtPurchaseDate.SelectedDate = Value
		End Set
	End Property

	Private Sub MenuDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDone.Click
		' The captions set elsewhere must match these strings exactly, or the click falls through
		' to closing with OK.
		If Me.MenuDone.Text.Equals("Search") Then
			SearchTicker()
		ElseIf Me.MenuDone.Text.Equals("Get") Then
			Me.GetCurrentPrice()
		Else
			Me.DialogResult = DialogResult.OK
			Me.Close()
		End If
	End Sub

	Private Sub MenuCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCancel.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

	Private Sub SearchTicker()
		Dim frmT As New frmTickerInfo
		With frmT
			.SearchString = Me.txtSymbol.Text
			.GetSearchResults()
			If .ShowDialog() = DialogResult.OK Then
				' Writing the chosen ticker fires TextChanged, which sets the caption back to
				' "Search".
				Me.txtSymbol.Text = .Ticker
			End If
			.Dispose()
			frmT = Nothing
		End With
	End Sub

	Private Sub txtSymbol_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSymbol.LostFocus
		Me.MenuDone.Text = "Done"
	End Sub

	Private Sub txtBasePrice_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBasePrice.LostFocus
		Me.MenuDone.Text = "Done"
	End Sub

	Private Sub GetCurrentPrice()
		Dim s As CStock
		Try
			Cursor.Current = Cursors.WaitCursor
			s = New CStock
			s.Symbol = txtSymbol.Text
			' If the lookup throws, the catch below discards the exception and the price box keeps
			' its old text.
			txtBasePrice.Text = s.GetCurrentPrice().ToString("g")
			txtSymbol.Text = s.Symbol
		Catch ex As Exception
		Finally
			s = Nothing
			' This runs in Finally, so the wait cursor is cleared even after a failed lookup.
			Cursor.Current = Cursors.Default
		End Try
	End Sub

	Private Sub txtSymbol_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSymbol.TextChanged
		If Me.txtSymbol.Text.Length > 0 Then
			Me.MenuDone.Text = "Search"
		End If
	End Sub

	Private Sub frmBuyTicker_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		' ResizeControls also scrolls to the top and focuses the symbol box on every resize.
		Me.ResizeControls()
	End Sub
End Class
