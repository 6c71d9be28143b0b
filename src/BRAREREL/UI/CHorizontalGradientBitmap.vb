Namespace BRAREREL.UI
'''-----------------------------------------------------------------------------
''' <summary>CHorizontalGradientBitmap is a helper class for creating horizontal
''' gradients that are used to color the background of the XP theme</summary>
'''-----------------------------------------------------------------------------
Public Class CHorizontalGradientBitmap
    Implements IDisposable
    Private m_bitmap As Bitmap

    '''-----------------------------------------------------------------------------
    ''' <summary>Creates the in memory bitmap</summary>
    ''' <param name="Width">The width of the bitmap</param>
    ''' <param name="StartColor">The starting color of the gradient</param>
    ''' <param name="EndColor">The ending color of the gradient</param>
    '''-----------------------------------------------------------------------------
    Public Sub New(ByVal Width As Integer, ByVal StartColor As Color, ByVal EndColor As Color)
        If Width <= 0 Then
            Throw New ArgumentOutOfRangeException("Width must be greater than zero")
        End If

        Dim i As Integer
        Dim deltar As Double
        Dim deltag As Double
        Dim deltab As Double
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer
        Dim r0 As Integer
        Dim g0 As Integer
        Dim b0 As Integer

        ' Any failure here is swallowed, so GetBitmap can return Nothing or a partly filled
        ' bitmap.
        Try
            ' One pixel high; only the width carries the gradient.
            m_bitmap = New Bitmap(Width, 1)
            ' Get color information
            r0 = StartColor.R
            g0 = StartColor.G
            b0 = StartColor.B
            r = EndColor.R
            g = EndColor.G
            b = EndColor.B
            ' Find the difference in the rgb values
            deltar = (r - r0) / Width
            deltag = (g - g0) / Width
            deltab = (b - b0) / Width

            ' Iterate through every pixel, in the horizontal direction
            ' adjusting the rgb values of each pixel
            For i = 0 To Width - 1
                ' Built from R, G and B only, so every pixel is opaque whatever the inputs' alpha.
                m_bitmap.SetPixel(i, 0, Color.FromArgb(r0 + Convert.ToInt32(i * deltar), g0 + Convert.ToInt32(i * deltag), b0 + Convert.ToInt32(i * deltab)))
            Next
        Catch ex As Exception

        End Try
    End Sub

    '''-----------------------------------------------------------------------------
    ''' <summary>Returns the underlying bitmap</summary>
    '''-----------------------------------------------------------------------------
    Public ReadOnly Property GetBitmap() As Bitmap
        Get
            Return m_bitmap
        End Get
    End Property

    '''-----------------------------------------------------------------------------
    ''' <summary>Implements IDisposable.Dispose to free resources used by the underlying
    ''' bitmap</summary>
    '''-----------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not (m_bitmap Is Nothing) Then
            m_bitmap.Dispose()
        End If
        ' Cleared so a second Dispose does nothing.
        m_bitmap = Nothing
    End Sub
End Class
End Namespace
