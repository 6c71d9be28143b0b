' SKELETON: to be replaced
Public Class frmPortfolios
    Inherits System.Windows.Forms.Form
End Class
