' Builds a one-pixel-wide bitmap of the given height whose color runs from BorderColor at the top
' and bottom rows to CenterColor in the middle, for stretching across a band. Each loop step
' colors one row and its mirror, so only half the height is computed; for an odd height the middle
' row is set twice to the same color. Errors after the height check are swallowed, so GetBitmap
' may hold a partly filled bitmap or Nothing.
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace BRAREREL.UI
Public Class CVerticalDoubleGradientBitmap
    Implements IDisposable

#Region " Constructor "
    Sub New(ByVal Height As Integer, ByVal BorderColor As Color, ByVal CenterColor As Color)
        If Height <= 0 Then Throw New ArgumentOutOfRangeException("Height must be greater than zero")
        Dim R1, G1, B1, R2, G2, B2 As Integer
        Dim DRs, DGs, DBs As Double
        Dim i As Integer
        Dim c As Color
        Try
            m_bitmap = New Bitmap(1, Height)
            R1 = BorderColor.R
            G1 = BorderColor.G
            B1 = BorderColor.B
            R2 = CenterColor.R
            G2 = CenterColor.G
            B2 = CenterColor.B
            ' Step per row over half the height. Height 20, border R 100, center R 220 gives 12
            ' per row, so rows 9 and 10 reach 208.
            DRs = (R2 - R1) / (Height / 2)
            DGs = (G2 - G1) / (Height / 2)
            DBs = (B2 - B1) / (Height / 2)
            For i = 0 To (Height - 1) \ 2
                c = Color.FromArgb(R1 + CInt(i * DRs), G1 + CInt(i * DGs), B1 + CInt(i * DBs))
                m_bitmap.SetPixel(0, i, c)
                ' Row Height - i - 1 mirrors row i from the bottom.
                m_bitmap.SetPixel(0, Height - i - 1, c)
            Next
        Catch ex As Exception
            'Already reseted
        End Try
    End Sub
#End Region

#Region " Class Members "
    Private m_bitmap As Bitmap
#End Region

#Region " Class Properties "
    ReadOnly Property GetBitmap() As Bitmap
        Get
            Return m_bitmap
        End Get
    End Property
#End Region

#Region " IDisposable Implementation "
    Sub Dispose() Implements IDisposable.Dispose
        ' Bitmaps already taken through GetBitmap become unusable after this.
        If Not m_bitmap Is Nothing Then m_bitmap.Dispose()
        m_bitmap = Nothing
    End Sub
#End Region
End Class
End Namespace
