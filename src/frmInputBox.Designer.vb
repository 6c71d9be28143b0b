Partial Class frmInputBox
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
	Friend WithEvents lblDescription As System.Windows.Forms.Label
	Friend WithEvents txtInput As System.Windows.Forms.TextBox

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.MainMenu = New System.Windows.Forms.MainMenu()
        Me.MenuDone = New System.Windows.Forms.MenuItem()
        Me.MenuCancel = New System.Windows.Forms.MenuItem()
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(9, 8)
        Me.lblDescription.Size = New System.Drawing.Size(160, 55)
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(4, 84)
        Me.txtInput.Multiline = True
        Me.txtInput.Size = New System.Drawing.Size(169, 24)
        Me.txtInput.Text = "TextBox1"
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
        'frmInputBox
        '
        Me.Controls.Add(Me.txtInput)
        Me.Controls.Add(Me.lblDescription)
        Me.Menu = Me.MainMenu
        Me.Text = "frmInputBox"

    End Sub
	Friend WithEvents MenuDone As System.Windows.Forms.MenuItem
	Friend WithEvents MenuCancel As System.Windows.Forms.MenuItem
End Class
