Partial Class frmGetInterval
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.MenuItemOk = New System.Windows.Forms.MenuItem()
        Me.MenuItemCancel = New System.Windows.Forms.MenuItem()
        Me.lblInterval = New System.Windows.Forms.Label()
        Me.txtInterval = New System.Windows.Forms.TextBox()
        Me.cbYahooRT = New System.Windows.Forms.CheckBox()
        Me.cbYahooECN = New System.Windows.Forms.CheckBox()
        Me.lblDecimals = New System.Windows.Forms.Label()
        Me.txtDecimals = New System.Windows.Forms.TextBox()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuItemOk)
        Me.MainMenu.MenuItems.Add(Me.MenuItemCancel)
        '
        'MenuItemOk
        '
        Me.MenuItemOk.Text = "Ok"
        '
        'MenuItemCancel
        '
        Me.MenuItemCancel.Text = "Cancel"
        '
        'lblInterval
        '
        Me.lblInterval.Location = New System.Drawing.Point(4, 4)
        Me.lblInterval.Size = New System.Drawing.Size(169, 22)
        Me.lblInterval.Text = "Download Interval (sec)"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(4, 29)
        Me.txtInterval.Size = New System.Drawing.Size(169, 24)
        Me.txtInterval.Text = "10"
        '
        'cbYahooRT
        '
        Me.cbYahooRT.Location = New System.Drawing.Point(4, 60)
        Me.cbYahooRT.Size = New System.Drawing.Size(169, 22)
        Me.cbYahooRT.Text = "Yahoo! real-time"
        '
        'cbYahooECN
        '
        Me.cbYahooECN.Location = New System.Drawing.Point(4, 89)
        Me.cbYahooECN.Size = New System.Drawing.Size(169, 22)
        Me.cbYahooECN.Text = "Yahoo! ECN"
        '
        'lblDecimals
        '
        Me.lblDecimals.Location = New System.Drawing.Point(4, 118)
        Me.lblDecimals.Size = New System.Drawing.Size(169, 22)
        Me.lblDecimals.Text = "Decimal Symbols"
        '
        'txtDecimals
        '
        Me.txtDecimals.Location = New System.Drawing.Point(4, 143)
        Me.txtDecimals.Size = New System.Drawing.Size(169, 24)
        Me.txtDecimals.Text = "2"
        '
        'frmGetInterval
        '
        Me.ClientSize = New System.Drawing.Size(176, 180)
        Me.Controls.Add(Me.lblInterval)
        Me.Controls.Add(Me.txtInterval)
        Me.Controls.Add(Me.cbYahooRT)
        Me.Controls.Add(Me.cbYahooECN)
        Me.Controls.Add(Me.lblDecimals)
        Me.Controls.Add(Me.txtDecimals)
        Me.Menu = Me.MainMenu
        Me.Text = "Start Download"

    End Sub
    Friend WithEvents MenuItemCancel As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOk As System.Windows.Forms.MenuItem
    Friend WithEvents lblInterval As System.Windows.Forms.Label
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents cbYahooRT As System.Windows.Forms.CheckBox
    Friend WithEvents cbYahooECN As System.Windows.Forms.CheckBox
    Friend WithEvents lblDecimals As System.Windows.Forms.Label
    Friend WithEvents txtDecimals As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
End Class
