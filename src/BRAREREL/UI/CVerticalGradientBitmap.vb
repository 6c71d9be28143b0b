' Builds a one-pixel-wide bitmap whose rows fade linearly from StartColor at the top toward
' EndColor, with a per-channel step of the difference divided by Height. The last row stops one
' step short: Height 10 with red going from 0 to 100 gives steps of 10 and rows from 0 to 90.
' Alpha is not carried over, so every row is opaque. Errors after the height check are swallowed,
' so GetBitmap may return a partly filled bitmap or Nothing.
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace BRAREREL.UI
Public Class CVerticalGradientBitmap
    Implements IDisposable

#Region " Constructor "
    Sub New(ByVal Height As Integer, ByVal StartColor As Color, ByVal EndColor As Color)
        If Height <= 0 Then Throw New ArgumentOutOfRangeException("Height must be greater than zero")
        Dim R1, G1, B1, R2, G2, B2 As Integer
        Dim DRs, DGs, DBs As Double
        Dim i As Integer
        Try
            m_bitmap = New Bitmap(1, Height)
            R1 = StartColor.R
            G1 = StartColor.G
            B1 = StartColor.B
            R2 = EndColor.R
            G2 = EndColor.G
            B2 = EndColor.B
            DRs = (R2 - R1) / Height
            DGs = (G2 - G1) / Height
            DBs = (B2 - B1) / Height
            For i = 0 To Height - 1
                m_bitmap.SetPixel(0, i, Color.FromArgb(R1 + CInt(i * DRs), G1 + CInt(i * DGs), B1 + CInt(i * DBs)))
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
        If Not m_bitmap Is Nothing Then m_bitmap.Dispose()
        m_bitmap = Nothing
    End Sub
#End Region
End Class
End Namespace
