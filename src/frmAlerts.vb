' SKELETON: to be replaced
Public Class frmAlerts
    Inherits System.Windows.Forms.Form
    Public Sub CheckAlerts()
    End Sub
End Class
