' SKELETON: to be replaced
Public Class frmPortfolioDetails
    Inherits System.Windows.Forms.Form
    Public Sub DetachFromPortfolio()
    End Sub
    Public Sub AttachToPortfolio()
    End Sub
    Public ReadOnly Property SelectedStock() As SQ4SMP.BRAREREL.Stock.CStock
        Get
            Return Nothing
        End Get
    End Property
    Public Sub SelectNextStock(ByVal forward As Boolean)
    End Sub
End Class
