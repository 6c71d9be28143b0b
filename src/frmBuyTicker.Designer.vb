Partial Public Class frmBuyTicker
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Friend WithEvents lblSymbol As System.Windows.Forms.Label
	Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
	Friend WithEvents lblBasePrice As System.Windows.Forms.Label
	Friend WithEvents txtBasePrice As System.Windows.Forms.TextBox
	Friend WithEvents lblQuantity As System.Windows.Forms.Label
	Friend WithEvents txtQuantity As System.Windows.Forms.TextBox
	Friend WithEvents lblPurchaseDate As System.Windows.Forms.Label
	Friend WithEvents dtPurchaseDate As SQ4SMP.BRAREREL.UI.CDateTimeInput
	Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
	Friend WithEvents MenuDone As System.Windows.Forms.MenuItem
	Friend WithEvents Panel As System.Windows.Forms.Panel
	Friend WithEvents sb As System.Windows.Forms.VScrollBar
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		RemoveHandler Me.dtPurchaseDate.GotFocus, AddressOf Me.ControlGotFocus
		RemoveHandler Me.txtQuantity.GotFocus, AddressOf Me.ControlGotFocus
		RemoveHandler Me.txtBasePrice.GotFocus, AddressOf Me.ControlGotFocus
		RemoveHandler Me.txtSymbol.GotFocus, AddressOf Me.ControlGotFocus
		MyBase.Dispose(disposing)
	End Sub

	Friend WithEvents MenuCancel As System.Windows.Forms.MenuItem
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.lblSymbol = New System.Windows.Forms.Label
		Me.txtSymbol = New System.Windows.Forms.TextBox
		Me.lblBasePrice = New System.Windows.Forms.Label
		Me.txtBasePrice = New System.Windows.Forms.TextBox
		Me.lblQuantity = New System.Windows.Forms.Label
		Me.txtQuantity = New System.Windows.Forms.TextBox
		Me.lblPurchaseDate = New System.Windows.Forms.Label
		Me.dtPurchaseDate = New SQ4SMP.BRAREREL.UI.CDateTimeInput
		Me.MainMenu = New System.Windows.Forms.MainMenu
		Me.MenuDone = New System.Windows.Forms.MenuItem
		Me.MenuCancel = New System.Windows.Forms.MenuItem
		Me.Panel = New System.Windows.Forms.Panel
		Me.sb = New System.Windows.Forms.VScrollBar
		'
		'lblSymbol
		'
		Me.lblSymbol.Location = New System.Drawing.Point(1, 1)
		Me.lblSymbol.Size = New System.Drawing.Size(174, 20)
		Me.lblSymbol.Text = "Symbol:"
		'
		'txtSymbol
		'
		Me.txtSymbol.Location = New System.Drawing.Point(1, 22)
		Me.txtSymbol.Size = New System.Drawing.Size(174, 25)
		Me.txtSymbol.Text = ""
		'
		'lblBasePrice
		'
		Me.lblBasePrice.Location = New System.Drawing.Point(1, 50)
		Me.lblBasePrice.Size = New System.Drawing.Size(174, 20)
		Me.lblBasePrice.Text = "Base Price:"
		'
		'txtBasePrice
		'
		Me.txtBasePrice.Location = New System.Drawing.Point(1, 72)
		Me.txtBasePrice.Size = New System.Drawing.Size(174, 25)
		Me.txtBasePrice.Text = ""
		'
		'lblQuantity
		'
		Me.lblQuantity.Location = New System.Drawing.Point(1, 100)
		Me.lblQuantity.Size = New System.Drawing.Size(174, 20)
		Me.lblQuantity.Text = "Quantity:"
		'
		'txtQuantity
		'
		Me.txtQuantity.Location = New System.Drawing.Point(1, 121)
		Me.txtQuantity.Size = New System.Drawing.Size(174, 25)
		Me.txtQuantity.Text = "100"
		'
		'lblPurchaseDate
		'
		Me.lblPurchaseDate.Location = New System.Drawing.Point(1, 150)
		Me.lblPurchaseDate.Size = New System.Drawing.Size(174, 20)
		Me.lblPurchaseDate.Text = "Purchase Date:"
		'
		'dtPurchaseDate
		'
		Me.dtPurchaseDate.Location = New System.Drawing.Point(1, 171)
		Me.dtPurchaseDate.Size = New System.Drawing.Size(174, 25)
		Me.dtPurchaseDate.Text = Today.ToShortDateString
		'
		'MainMenu
		'
		Me.MainMenu.MenuItems.Add(Me.MenuDone)
		Me.MainMenu.MenuItems.Add(Me.MenuCancel)
		'
		'MenuDone
		'
		Me.MenuDone.Text = "Done"
		'
		'MenuCancel
		'
		Me.MenuCancel.Text = "Cancel"
		'
		'sb
		'
		Me.sb.Location = New System.Drawing.Point(169, 0)
		Me.sb.Size = New System.Drawing.Size(6, 180)
		'
		'Panel
		'
		Me.Panel.Location = New System.Drawing.Point(5, 6)
		Me.Panel.Size = New System.Drawing.Size(152, 163)
		Me.Panel.Controls.Add(Me.lblSymbol)
		Me.Panel.Controls.Add(Me.txtSymbol)
		Me.Panel.Controls.Add(Me.lblBasePrice)
		Me.Panel.Controls.Add(Me.txtBasePrice)
		Me.Panel.Controls.Add(Me.lblQuantity)
		Me.Panel.Controls.Add(Me.txtQuantity)
		Me.Panel.Controls.Add(Me.lblPurchaseDate)
		Me.Panel.Controls.Add(Me.dtPurchaseDate)
		'
		'frmBuyTicker
		'
		AddHandler Me.txtSymbol.GotFocus, AddressOf Me.ControlGotFocus
		AddHandler Me.txtBasePrice.GotFocus, AddressOf Me.ControlGotFocus
		AddHandler Me.txtQuantity.GotFocus, AddressOf Me.ControlGotFocus
		AddHandler Me.dtPurchaseDate.GotFocus, AddressOf Me.ControlGotFocus
		Me.ClientSize = New System.Drawing.Size(176, 180)
		Me.Controls.Add(Me.Panel)
		Me.Controls.Add(Me.sb)
		Me.Menu = Me.MainMenu
		Me.Text = "Buy"
	End Sub

#End Region

End Class
