Partial Class frmChart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuDetails = New System.Windows.Forms.MenuItem
        Me.MenuMenu = New System.Windows.Forms.MenuItem
        Me.MenuNews = New System.Windows.Forms.MenuItem
        Me.MenuPortfolios = New System.Windows.Forms.MenuItem
        Me.MenuPortfolioDetails = New System.Windows.Forms.MenuItem
        Me.Chart = New C1.Win.C1Chart.C1Chart
        Me.MainMenu.MenuItems.Add(Me.MenuDetails)
        Me.MainMenu.MenuItems.Add(Me.MenuMenu)
        Me.MenuDetails.Text = "Details"
        Me.MenuMenu.MenuItems.Add(Me.MenuNews)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolios)
        Me.MenuMenu.MenuItems.Add(Me.MenuPortfolioDetails)
        Me.MenuMenu.Text = "Menu"
        Me.MenuNews.Text = "News"
        Me.MenuPortfolios.Text = "Portfolios"
        Me.MenuPortfolioDetails.Text = "Portfolio Details"
        '
        'Chart
        '
        Me.Chart.Location = New System.Drawing.Point(0, 1)
        Me.Chart.PropBag = "<?xml version=""1.0""?><Chart2DPropBag Version=""""><StyleCollection><NamedStyle" & _
            " Name=""PlotArea"" ParentName=""Area"" StyleData=""Border=1,-16777216,1;"" /><NamedStyl" & _
            "e Name=""Legend"" ParentName=""Legend.default"" /><NamedStyle Name=""Footer"" ParentNam" & _
            "e=""Control"" StyleData=""Border=1,-16777216,1;"" /><NamedStyle Name=""Area"" ParentName" & _
            "=""Area.default"" /><NamedStyle Name=""Control"" ParentName=""Control.default"" /><NamedS" & _
            "tyle Name=""AxisX"" ParentName=""Area"" StyleData=""Rotation=0;Border=1,-16777216,1;Al" & _
            "ignHorz=2;BackColor=16777215;Opaque=False;AlignVert=2;"" /><NamedStyle Name=""AxisY"" " & _
            "ParentName=""Area"" StyleData=""Rotation=3;Border=1,-16777216,1;AlignHorz=1;BackColor=" & _
            "16777215;Opaque=False;AlignVert=1;"" /><NamedStyle Name=""LabelStyleDefault"" ParentName" & _
            "=""LabelStyleDefault.default"" /><NamedStyle Name=""Legend.default"" ParentName=""Contro" & _
            "l"" StyleData=""Border=1,-16777216,1;Wrap=False;AlignVert=0;"" /><NamedStyle Name=""Labe" & _
            "lStyleDefault.default"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;BackColo" & _
            "r=16777215;"" /><NamedStyle Name=""Header"" ParentName=""Control"" StyleData=""Border=1,-" & _
            "16777216,1;"" /><NamedStyle Name=""Control.default"" StyleData=""Border=1,-16777216,1;" & _
            """ /><NamedStyle Name=""AxisY2"" ParentName=""Area"" StyleData=""Rotation=1;Border=1,-16" & _
            "777216,1;AlignHorz=3;BackColor=16777215;AlignVert=1;"" /><NamedStyle Name=""Area.defau" & _
            "lt"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;AlignVert=0;"" /></StyleCol" & _
            "lection><ChartGroupsCollection><ChartGroup><DataSerializer Hole=""3.4028234663852886E" & _
            "+38"" DefaultSet=""True"" /><Name>Group1</Name><ChartType>0</ChartType><Pie /><Bar /><Hi" & _
            "LoData /><Bubble /><Polar /><Radar /></ChartGroup><ChartGroup><DataSerializer Hole=""3" & _
            ".4028234663852886E+38"" /><Name>Group2</Name><ChartType>0</ChartType><Pie /><Bar /><HiL" & _
            "oData /><Bubble /><Polar /><Radar /></ChartGroup></ChartGroupsCollection><Header Compa" & _
            "ss=""0""><Text /></Header><Footer Compass=""1""><Text /></Footer><Legend Compass=""2"" T" & _
            "ext="""" Visible=""False"" Orientation=""0"" /><ChartArea /><Axes><Axis /><Axis /><Axis /" & _
            "></Axes><Data /></Chart2DPropBag>"
        Me.Chart.Size = New System.Drawing.Size(176, 182)
        Me.Chart.SupportInfo = "kABFCo8BCArOANkLOAFXC5EAawuUABELswCQCy4BMgprAE8LBwF4C4EAEwpoAL8LrABQCjcAyAsQAQ=="
        Me.Chart.Text = "C1Chart1"
        Me.ClientSize = New System.Drawing.Size(176, 182)
        Me.Controls.Add(Me.Chart)
        Me.Menu = Me.MainMenu
        Me.Text = "frmChart"

    End Sub

    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents MenuDetails As System.Windows.Forms.MenuItem
    Friend WithEvents Chart As C1.Win.C1Chart.C1Chart
    Friend WithEvents MenuMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuNews As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolios As System.Windows.Forms.MenuItem
    Friend WithEvents MenuPortfolioDetails As System.Windows.Forms.MenuItem

End Class
