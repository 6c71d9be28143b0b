Partial Class frmPortfolioDetails
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.MenuDetails = New System.Windows.Forms.MenuItem()
        Me.MenuMenu = New System.Windows.Forms.MenuItem()
        Me.MenuBuy = New System.Windows.Forms.MenuItem()
        Me.MenuSell = New System.Windows.Forms.MenuItem()
        Me.MenuDownload = New System.Windows.Forms.MenuItem()
        Me.MenuDemoMode = New System.Windows.Forms.MenuItem()
        Me.MenuChart = New System.Windows.Forms.MenuItem()
        Me.MenuNews = New System.Windows.Forms.MenuItem()
        Me.MenuAlerts = New System.Windows.Forms.MenuItem()
        Me.MenuPortfolios = New System.Windows.Forms.MenuItem()
        Me.MenuColumns = New System.Windows.Forms.MenuItem()
        Me.MenuAbout = New System.Windows.Forms.MenuItem()
        Me.MenuHelp = New System.Windows.Forms.MenuItem()
        Me.MenuRegister = New System.Windows.Forms.MenuItem()
        Me.MenuExit = New System.Windows.Forms.MenuItem()
        Me.lvStocks = New System.Windows.Forms.ListView()
        Me.lblTotals = New System.Windows.Forms.Label()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuDetails)
        Me.MainMenu.MenuItems.Add(Me.MenuMenu)
        Me.MenuDetails.Text = "Details"
        Me.MenuMenu.MenuItems.Add(Me.MenuBuy)
        Me.MenuMenu.MenuItems.Add(Me.MenuSell)
        Me.MenuMenu.MenuItems.Add(Me.MenuDownload)
        Me.MenuMenu.MenuItems.Add(Me.MenuDemoMode)
        Me.MenuMenu.MenuItems.Add(Me.MenuChart)
        Me.MenuMenu.MenuItems.Add(Me.MenuNews)
        Me.MenuMenu.MenuItems.Add(Me.MenuAlerts)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolios)
        Me.MenuMenu.MenuItems.Add(Me.MenuColumns)
        Me.MenuMenu.MenuItems.Add(Me.MenuAbout)
        Me.MenuMenu.MenuItems.Add(Me.MenuHelp)
        Me.MenuMenu.MenuItems.Add(Me.MenuRegister)
        Me.MenuMenu.MenuItems.Add(Me.MenuExit)
        Me.MenuMenu.Text = "Menu"
        Me.MenuBuy.Text = "Buy"
        Me.MenuSell.Text = "Sell"
        Me.MenuDownload.Text = "Start Download"
        Me.MenuDemoMode.Text = "Demo Mode"
        Me.MenuChart.Text = "Chart"
        Me.MenuNews.Text = "News"
        Me.MenuAlerts.Text = "Alerts"
        Me.MenuPortfolios.Text = "Portfolios"
        Me.MenuColumns.Text = "Columns"
        Me.MenuAbout.Text = "About"
        Me.MenuHelp.Text = "Help"
        Me.MenuRegister.Text = "Register"
        Me.MenuExit.Text = "Exit"
        '
        'lvStocks
        '
        Me.lvStocks.FullRowSelect = True
        Me.lvStocks.HideSelection = False
        Me.lvStocks.MultiSelect = False
        Me.lvStocks.View = System.Windows.Forms.View.Details
        Me.lvStocks.Location = New System.Drawing.Point(0, 0)
        Me.lvStocks.Size = New System.Drawing.Size(240, 362)
        '
        'lblTotals
        '
        Me.lblTotals.Location = New System.Drawing.Point(0, 362)
        Me.lblTotals.Size = New System.Drawing.Size(240, 38)
        '
        'frmPortfolioDetails
        '
        Me.ClientSize = New System.Drawing.Size(240, 400)
        Me.Controls.Add(Me.lvStocks)
        Me.Controls.Add(Me.lblTotals)
        Me.Menu = Me.MainMenu
        Me.Text = "Portfolio"
    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuDetails As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuBuy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuSell As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDownload As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDemoMode As System.Windows.Forms.MenuItem
    Friend WithEvents MenuChart As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNews As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAlerts As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolios As System.Windows.Forms.MenuItem
    Friend WithEvents MenuColumns As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRegister As System.Windows.Forms.MenuItem
    Friend WithEvents MenuExit As System.Windows.Forms.MenuItem
    Friend WithEvents lvStocks As System.Windows.Forms.ListView
    Friend WithEvents lblTotals As System.Windows.Forms.Label
End Class
