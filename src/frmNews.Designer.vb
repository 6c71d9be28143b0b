Partial Class frmNews
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents nvNews As SQ4SMP.BRAREREL.UI.CNewsView
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuDone As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.nvNews = New SQ4SMP.BRAREREL.UI.CNewsView
        Me.lblMessage = New System.Windows.Forms.Label
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuDone = New System.Windows.Forms.MenuItem
        '
        'nvNews
        '
        Me.nvNews.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'lblMessage
        '
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Visible = False
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuDone)
        '
        'MenuDone
        '
        Me.MenuDone.Text = "Done"
        '
        'frmNews
        '
        Me.Controls.Add(Me.nvNews)
        Me.Controls.Add(Me.lblMessage)
        Me.Menu = Me.MainMenu
        Me.Text = "News"

    End Sub
End Class
