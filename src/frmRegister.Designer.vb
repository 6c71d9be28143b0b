Partial Class frmRegister
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.MenuDone = New System.Windows.Forms.MenuItem()
        Me.MenuCancel = New System.Windows.Forms.MenuItem()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.txtCode = New System.Windows.Forms.TextBox()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuDone)
        Me.MainMenu.MenuItems.Add(Me.MenuCancel)
        Me.MenuDone.Text = "Done"
        Me.MenuCancel.Text = "Cancel"
        '
        'Labels and boxes
        '
        Me.lblName.Size = New System.Drawing.Size(169, 22)
        Me.lblName.Text = "Name:"
        Me.txtName.Size = New System.Drawing.Size(169, 24)
        Me.lblEmail.Size = New System.Drawing.Size(169, 22)
        Me.lblEmail.Text = "E-mail:"
        Me.txtEmail.Size = New System.Drawing.Size(169, 24)
        Me.lblCode.Size = New System.Drawing.Size(169, 22)
        Me.lblCode.Text = "Activation Code:"
        Me.txtCode.Size = New System.Drawing.Size(169, 24)
        '
        'frmRegister
        '
        Me.ClientSize = New System.Drawing.Size(176, 180)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.txtCode)
        Me.Menu = Me.MainMenu
        Me.Text = "Register"
    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuDone As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
End Class
