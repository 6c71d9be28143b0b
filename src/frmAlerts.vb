' SKELETON: to be replaced
Public Class frmAlerts
    Inherits System.Windows.Forms.Form
End Class
