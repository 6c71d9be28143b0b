Partial Class frmPortfolios
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuOpen = New System.Windows.Forms.MenuItem
        Me.MenuMenu = New System.Windows.Forms.MenuItem
        Me.MenuNew = New System.Windows.Forms.MenuItem
        Me.MenuRename = New System.Windows.Forms.MenuItem
        Me.MenuDelete = New System.Windows.Forms.MenuItem
        Me.MenuPortfolioDetails = New System.Windows.Forms.MenuItem
        Me.lvPortfolios = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chGain = New System.Windows.Forms.ColumnHeader
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuOpen)
        Me.MainMenu.MenuItems.Add(Me.MenuMenu)
        '
        'MenuOpen
        '
        Me.MenuOpen.Text = "Open"
        '
        'MenuMenu
        '
        Me.MenuMenu.MenuItems.Add(Me.MenuNew)
        Me.MenuMenu.MenuItems.Add(Me.MenuRename)
        Me.MenuMenu.MenuItems.Add(Me.MenuDelete)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolioDetails)
        Me.MenuMenu.Text = "Menu"
        '
        'MenuNew
        '
        Me.MenuNew.Text = "New"
        '
        'MenuRename
        '
        Me.MenuRename.Text = "Rename"
        '
        'MenuDelete
        '
        Me.MenuDelete.Text = "Delete"
        '
        'MenuPortfolioDetails
        '
        Me.MenuPortfolioDetails.Text = "Portfolio Details"
        '
        'lvPortfolios
        '
        Me.lvPortfolios.Columns.Add(Me.chName)
        Me.lvPortfolios.Columns.Add(Me.chGain)
        Me.lvPortfolios.FullRowSelect = True
        Me.lvPortfolios.HideSelection = False
        Me.lvPortfolios.Location = New System.Drawing.Point(0, 0)
        Me.lvPortfolios.MultiSelect = False
        Me.lvPortfolios.Size = New System.Drawing.Size(176, 180)
        Me.lvPortfolios.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Portfolio"
        Me.chName.Width = 110
        '
        'chGain
        '
        Me.chGain.Text = "Gain"
        Me.chGain.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.chGain.Width = 66
        '
        'frmPortfolios
        '
        Me.ClientSize = New System.Drawing.Size(176, 180)
        Me.Controls.Add(Me.lvPortfolios)
        Me.Menu = Me.MainMenu
        Me.Text = "Portfolios"

    End Sub

#End Region

    Friend WithEvents MenuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNew As System.Windows.Forms.MenuItem
    Friend WithEvents MenuRename As System.Windows.Forms.MenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolioDetails As System.Windows.Forms.MenuItem
    Friend WithEvents lvPortfolios As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chGain As System.Windows.Forms.ColumnHeader
End Class
