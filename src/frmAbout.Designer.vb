Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuDone As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmAbout))
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuDone = New System.Windows.Forms.MenuItem
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuDone)
        '
        'MenuDone
        '
        Me.MenuDone.Text = "Done"
        '
        'frmAbout
        '
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Text = "Stock Quotes About"

    End Sub
End Class
