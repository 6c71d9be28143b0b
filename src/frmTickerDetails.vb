' SKELETON: to be replaced
Public Class frmTickerDetails
    Inherits System.Windows.Forms.Form
    Public Stock As SQ4SMP.BRAREREL.Stock.CStock
End Class
