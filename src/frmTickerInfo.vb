' SKELETON: to be replaced
Public Class frmTickerInfo
    Inherits System.Windows.Forms.Form
    Public SearchString As String
    Public Ticker As String
    Public Sub GetSearchResults()
    End Sub
End Class
