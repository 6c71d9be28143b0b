' SKELETON: to be replaced
Public Class frmNews
    Inherits System.Windows.Forms.Form
    Public Stock As SQ4SMP.BRAREREL.Stock.CStock
End Class
