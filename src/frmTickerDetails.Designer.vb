Partial Class frmTickerDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuChart = New System.Windows.Forms.MenuItem
        Me.MenuMenu = New System.Windows.Forms.MenuItem
        Me.MenuNews = New System.Windows.Forms.MenuItem
        Me.MenuAlerts = New System.Windows.Forms.MenuItem
        Me.MenuPortfolioDetails = New System.Windows.Forms.MenuItem
        Me.MenuPortfolios = New System.Windows.Forms.MenuItem
        Me.lvDetails = New System.Windows.Forms.ListView
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.colValue = New System.Windows.Forms.ColumnHeader
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuChart)
        Me.MainMenu.MenuItems.Add(Me.MenuMenu)
        '
        'MenuChart
        '
        Me.MenuChart.Text = "Chart"
        '
        'MenuMenu
        '
        Me.MenuMenu.MenuItems.Add(Me.MenuNews)
        Me.MenuMenu.MenuItems.Add(Me.MenuAlerts)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolioDetails)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolios)
        Me.MenuMenu.Text = "Menu"
        Me.MenuNews.Text = "News"
        Me.MenuAlerts.Text = "Alerts"
        Me.MenuPortfolioDetails.Text = "Portfolio Details"
        Me.MenuPortfolios.Text = "Portfolios"
        '
        'lvDetails
        '
        Me.lvDetails.Columns.Add(Me.colName)
        Me.lvDetails.Columns.Add(Me.colValue)
        Me.lvDetails.FullRowSelect = True
        Me.lvDetails.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvDetails.Location = New System.Drawing.Point(0, 0)
        Me.lvDetails.Size = New System.Drawing.Size(176, 180)
        Me.lvDetails.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Field"
        Me.colName.Width = 70
        '
        'colValue
        '
        Me.colValue.Text = "Value"
        Me.colValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.colValue.Width = 100
        '
        'frmTickerDetails
        '
        Me.ClientSize = New System.Drawing.Size(176, 180)
        Me.Controls.Add(Me.lvDetails)
        Me.Menu = Me.MainMenu
        Me.Text = "Details"

    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuChart As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNews As System.Windows.Forms.MenuItem
    Friend WithEvents MenuAlerts As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolioDetails As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolios As System.Windows.Forms.MenuItem
    Friend WithEvents lvDetails As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colValue As System.Windows.Forms.ColumnHeader

End Class
