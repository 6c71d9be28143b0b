Partial Class frmEditAlerts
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
        Me.MenuDone = New System.Windows.Forms.MenuItem
        Me.MenuCancel = New System.Windows.Forms.MenuItem
        Me.Panel = New System.Windows.Forms.Panel
        Me.lblStockSymbol = New System.Windows.Forms.Label
        Me.txtSymbol = New System.Windows.Forms.TextBox
        Me.lblField = New System.Windows.Forms.Label
        Me.cbField = New System.Windows.Forms.ComboBox
        Me.lblCondition = New System.Windows.Forms.Label
        Me.cbCondition = New System.Windows.Forms.ComboBox
        Me.lblValue = New System.Windows.Forms.Label
        Me.txtValue = New System.Windows.Forms.TextBox
        Me.lblMeasure = New System.Windows.Forms.Label
        Me.cbMeasure = New System.Windows.Forms.ComboBox
        Me.sb = New System.Windows.Forms.VScrollBar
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
        'Panel
        '
        Me.Panel.Controls.Add(Me.lblStockSymbol)
        Me.Panel.Controls.Add(Me.txtSymbol)
        Me.Panel.Controls.Add(Me.lblField)
        Me.Panel.Controls.Add(Me.cbField)
        Me.Panel.Controls.Add(Me.lblCondition)
        Me.Panel.Controls.Add(Me.cbCondition)
        Me.Panel.Controls.Add(Me.lblValue)
        Me.Panel.Controls.Add(Me.txtValue)
        Me.Panel.Controls.Add(Me.lblMeasure)
        Me.Panel.Controls.Add(Me.cbMeasure)
        Me.Panel.Size = New System.Drawing.Size(159, 244)
        '
        'lblStockSymbol
        '
        Me.lblStockSymbol.Location = New System.Drawing.Point(1, 1)
        Me.lblStockSymbol.Size = New System.Drawing.Size(152, 20)
        Me.lblStockSymbol.Text = "Stock Symbol:"
        '
        'txtSymbol
        '
        Me.txtSymbol.BackColor = System.Drawing.SystemColors.Window
        Me.txtSymbol.Location = New System.Drawing.Point(1, 22)
        Me.txtSymbol.Multiline = True
        Me.txtSymbol.ReadOnly = True
        Me.txtSymbol.Size = New System.Drawing.Size(152, 25)
        Me.txtSymbol.Text = "MSFT"
        '
        'lblField
        '
        Me.lblField.Location = New System.Drawing.Point(1, 48)
        Me.lblField.Size = New System.Drawing.Size(152, 20)
        Me.lblField.Text = "Field:"
        '
        'cbField
        '
        Me.cbField.Location = New System.Drawing.Point(1, 69)
        Me.cbField.Size = New System.Drawing.Size(152, 26)
        '
        'lblCondition
        '
        Me.lblCondition.Location = New System.Drawing.Point(1, 96)
        Me.lblCondition.Size = New System.Drawing.Size(152, 20)
        Me.lblCondition.Text = "Condition:"
        '
        'cbCondition
        '
        Me.cbCondition.Location = New System.Drawing.Point(1, 117)
        Me.cbCondition.Size = New System.Drawing.Size(152, 26)
        '
        'lblValue
        '
        Me.lblValue.Location = New System.Drawing.Point(1, 144)
        Me.lblValue.Size = New System.Drawing.Size(152, 20)
        Me.lblValue.Text = "Value:"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(1, 165)
        Me.txtValue.Size = New System.Drawing.Size(152, 25)
        Me.txtValue.Text = ""
        '
        'lblMeasure
        '
        Me.lblMeasure.Location = New System.Drawing.Point(1, 191)
        Me.lblMeasure.Size = New System.Drawing.Size(152, 20)
        Me.lblMeasure.Text = "Measure:"
        '
        'cbMeasure
        '
        Me.cbMeasure.Location = New System.Drawing.Point(1, 212)
        Me.cbMeasure.Size = New System.Drawing.Size(152, 26)
        '
        'sb
        '
        Me.sb.Location = New System.Drawing.Point(160, 0)
        Me.sb.Maximum = 91
        Me.sb.Size = New System.Drawing.Size(6, 151)
        '
        'frmEditAlerts
        '
        Me.ClientSize = New System.Drawing.Size(174, 250)
        Me.Controls.Add(Me.sb)
        Me.Controls.Add(Me.Panel)
        Me.Menu = Me.MainMenu
        Me.Text = "Edit Alert"

    End Sub

#End Region

    Friend WithEvents MenuDone As System.Windows.Forms.MenuItem
    Friend WithEvents MenuCancel As System.Windows.Forms.MenuItem
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents cbMeasure As System.Windows.Forms.ComboBox
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents cbCondition As System.Windows.Forms.ComboBox
    Friend WithEvents lblCondition As System.Windows.Forms.Label
    Friend WithEvents cbField As System.Windows.Forms.ComboBox
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents lblStockSymbol As System.Windows.Forms.Label
    Friend WithEvents sb As System.Windows.Forms.VScrollBar
End Class
