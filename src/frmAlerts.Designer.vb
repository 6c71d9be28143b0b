Partial Class frmAlerts
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.MenuEdit = New System.Windows.Forms.MenuItem()
        Me.MenuMenu = New System.Windows.Forms.MenuItem()
        Me.MenuNew = New System.Windows.Forms.MenuItem()
        Me.MenuDelete = New System.Windows.Forms.MenuItem()
        Me.MenuClearAlerts = New System.Windows.Forms.MenuItem()
        Me.MenuPortfolioDetails = New System.Windows.Forms.MenuItem()
        Me.lvAlerts = New System.Windows.Forms.ListView()
        Me.chSymbol = New System.Windows.Forms.ColumnHeader()
        Me.chAlert = New System.Windows.Forms.ColumnHeader()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuEdit)
        Me.MainMenu.MenuItems.Add(Me.MenuMenu)
        Me.MenuEdit.Text = "Edit"
        Me.MenuMenu.MenuItems.Add(Me.MenuNew)
        Me.MenuMenu.MenuItems.Add(Me.MenuDelete)
        Me.MenuMenu.MenuItems.Add(Me.MenuClearAlerts)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolioDetails)
        Me.MenuMenu.Text = "Menu"
        Me.MenuNew.Text = "New"
        Me.MenuDelete.Text = "Delete"
        Me.MenuClearAlerts.Text = "Clear Alerts"
        Me.MenuPortfolioDetails.Text = "Portfolio Details"
        '
        'lvAlerts
        '
        Me.lvAlerts.Columns.Add(Me.chSymbol)
        Me.lvAlerts.Columns.Add(Me.chAlert)
        Me.lvAlerts.FullRowSelect = True
        Me.lvAlerts.MultiSelect = False
        Me.lvAlerts.View = System.Windows.Forms.View.Details
        Me.lvAlerts.Location = New System.Drawing.Point(0, 0)
        Me.lvAlerts.Size = New System.Drawing.Size(176, 180)
        Me.chSymbol.Text = "Symbol"
        Me.chSymbol.Width = 60
        Me.chAlert.Text = "Alert"
        Me.chAlert.Width = 240
        '
        'frmAlerts
        '
        Me.ClientSize = New System.Drawing.Size(176, 180)
        Me.Controls.Add(Me.lvAlerts)
        Me.Menu = Me.MainMenu
        Me.Text = "Alerts"
    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuClearAlerts As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolioDetails As System.Windows.Forms.MenuItem
    Friend WithEvents lvAlerts As System.Windows.Forms.ListView
    Friend WithEvents chSymbol As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAlert As System.Windows.Forms.ColumnHeader
End Class
