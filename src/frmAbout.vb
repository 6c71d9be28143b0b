' Draws an about screen by hand. OnPaint clears the client area to orange and draws an embedded
' image whose top-left pixel colour is made transparent. It then stacks the title, version,
' runtime version, registration status and a feature list downward, placing each line's rectangle
' from the previous one's Y and height. The Done menu item returns OK, and CloseME closes the
' form.
Imports System.Reflection

Partial Public Class frmAbout
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim lFont As Font = Nothing
        Dim lBrush As Drawing.Brush = Nothing
        Dim lImg As Bitmap = Nothing
        Dim lStream As IO.Stream = Nothing
        Dim idAttr As New Drawing.Imaging.ImageAttributes
        Dim TextSize As SizeF
        Try
            e.Graphics.Clear(Color.Orange)
            lStream = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("SQ4SMP.vo.png")
            lImg = New Bitmap(lStream)
            ' Passing the pixel at (0,0) as both ends of the colour-key range makes every pixel of
            ' exactly that colour transparent.
            idAttr.SetColorKey(lImg.GetPixel(0, 0), lImg.GetPixel(0, 0))
            e.Graphics.DrawImage(lImg, New Rectangle(4, 4, lImg.Width, lImg.Height), 0, 0, lImg.Width, lImg.Height, GraphicsUnit.Pixel, idAttr)
            lFont = New Font("Nina", 14, FontStyle.Bold)
            lBrush = New SolidBrush(Color.Blue)
            Dim aText As String = "Stock Quotes"
            Dim RF As RectangleF
            TextSize = e.Graphics.MeasureString(aText, lFont)
            ' The title starts 10 px right of the image, which is drawn at x=4, so a 48 px wide
            ' image puts the text at x=58.
            RF = New RectangleF(lImg.Width + 10, 4, Me.ClientRectangle.Width - lImg.Width - 6, TextSize.Height)
            e.Graphics.DrawString(aText, lFont, lBrush, RF)
            lFont = New Font("Nina", 14, FontStyle.Bold)
            lBrush = New SolidBrush(Color.Blue)
            aText = "for Smartphone"
            TextSize = e.Graphics.MeasureString(aText, lFont)
            ' Y is 6 plus the first line's measured height, so the second title line starts 2 px
            ' below the first line's bottom.
            RF = New RectangleF(RF.X, 6 + RF.Height, Me.ClientRectangle.Width - lImg.Width - 6, TextSize.Height)
            e.Graphics.DrawString(aText, lFont, lBrush, RF)
            lFont = New Font("Nina", 10, FontStyle.Regular)
            lBrush = New SolidBrush(Color.Blue)
            aText = "Version: " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()
            TextSize = e.Graphics.MeasureString(aText, lFont)
            ' From here on, lines start at x = 6 and use the full width below the title block, less 6 px
            ' on each side.
            RF = New RectangleF(6, RF.Y + RF.Height + 2, Me.ClientRectangle.Width - 12, TextSize.Height)
            e.Graphics.DrawString(aText, lFont, lBrush, RF)
            lFont = New Font("Nina", 10, FontStyle.Regular)
            lBrush = New SolidBrush(Color.Blue)
            aText = ".NET CF: " & Environment.Version.ToString
            TextSize = e.Graphics.MeasureString(aText, lFont)
            RF = New RectangleF(RF.X, RF.Y + RF.Height, RF.Width, TextSize.Height)
            e.Graphics.DrawString(aText, lFont, lBrush, RF)
            lFont = New Font("Nina", 10, FontStyle.Bold)
            lBrush = New SolidBrush(Color.Black)
            ' gReg decides which of the two status lines is shown.
            If gReg.IsRegistered() Then
                aText = "Registered to: " & gReg.RegisteredName
            Else
                aText = "Trial: " & gReg.RestDays & " day(s)"
            End If
            TextSize = e.Graphics.MeasureString(aText, lFont)
            ' The height is doubled so that a long registered name can wrap onto a second line
            ' inside the rectangle.
            RF = New RectangleF(RF.X, RF.Y + RF.Height, RF.Width, TextSize.Height * 2)
            e.Graphics.DrawString(aText, lFont, lBrush, RF)
            lFont = New Font("Nina", 8, FontStyle.Regular)
            lBrush = New SolidBrush(Color.SaddleBrown)
            aText = "- Monitor Stock Markets and Your Portfolio free of charge" & vbCrLf & _
                            "- Set power alerts with the Alerts Wizard" & vbCrLf & _
                            "- Look Stock Charts and price details" & vbCrLf & _
                            "- Read fresh Stock News"
            ' The feature list gets whatever height remains between the previous line's bottom and
            ' the bottom of the client area.
            RF = New RectangleF(RF.X, RF.Y + RF.Height, RF.Width, Me.ClientRectangle.Height - RF.Y - RF.Height)
            e.Graphics.DrawString(aText, lFont, lBrush, RF)
        Catch ex As Exception

        Finally
            ' Runs whether drawing finished or an exception was caught, and disposes the bitmap
            ' before closing the stream it was built from.
            idAttr = Nothing
            If Not lImg Is Nothing Then
                lImg.Dispose()
                lImg = Nothing
            End If
            If Not lStream Is Nothing Then
                lStream.Close()
                lStream = Nothing
            End If
            If Not lFont Is Nothing Then
                lFont.Dispose()
                lFont = Nothing
            End If
            If Not lBrush Is Nothing Then
                lBrush.Dispose()
                lBrush = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Left empty so that no default background erase happens before each repaint, because OnPaint
    ''' clears the whole area itself.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    Private Sub MenuDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDone.Click
        ' On a form shown with ShowDialog, setting DialogResult closes it and returns OK to the
        ' caller.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Has the sender/EventArgs signature, so it can be attached as an event handler.
    ''' </summary>
    Public Sub CloseME(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
