' Stand-in for the C1.Win.C1Chart chart component that frmChart draws with: a plain chart control
' with only the members frmChart uses. It paints the background, the header, the plot area with
' its grid, the first series' line (holes left out) and the X value labels.
Imports System.Drawing
Imports System.Windows.Forms

Public Enum CompassEnum
    North
    South
    East
    West
End Enum

Public Enum BorderStyleEnum
    None
    Solid
    Dashed
    Dotted
End Enum

Public Enum AnnotationMethodEnum
    Values
    ValueLabels
End Enum

Public Enum LinePatternEnum
    Solid
    Dash
    Dot
End Enum

Public Class Border
    Public BorderStyle As BorderStyleEnum
    Public Thickness As Integer
End Class

Public Class Style
    Public BackColor As Color = Color.White
    Public ForeColor As Color = Color.Black
    Public Font As Font = Control.DefaultFont
    Public Border As New Border
End Class

Public Class Title
    Public Visible As Boolean = True
    Public Compass As CompassEnum
    Public Text As String = String.Empty
    Public Style As New Style
End Class

Public Class Legend
    Public Visible As Boolean
End Class

Public Class ChartDataArray
    Private mValues As Double() = New Double() {}
    Friend Owner As Control

    Public Property Length() As Integer
        Get
            Return mValues.Length
        End Get
        Set(ByVal value As Integer)
            ReDim Preserve mValues(value - 1)
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Double
        Get
            Return mValues(index)
        End Get
    End Property

    Public Sub CopyDataIn(ByVal data As Array)
        Dim n As Integer = Math.Min(data.Length, mValues.Length)
        For i As Integer = 0 To n - 1
            mValues(i) = Convert.ToDouble(data.GetValue(i))
        Next
        ' New data repaints the chart, with whatever header and labels are set by then.
        If Owner IsNot Nothing Then Owner.Invalidate()
    End Sub
End Class

Public Class LineStyle
    Public Color As Color = Color.Black
    Public Thickness As Integer = 1
End Class

Public Class SymbolStyle
    Public Size As Integer
End Class

Public Class ChartDataSeries
    Public LineStyle As New LineStyle
    Public SymbolStyle As New SymbolStyle
    Public X As New ChartDataArray
    Public Y As New ChartDataArray
End Class

Public Class ChartDataSeriesCollection
    Inherits System.Collections.Generic.List(Of ChartDataSeries)
    Friend Owner As Control

    Public Function AddNewSeries() As ChartDataSeries
        Dim s As New ChartDataSeries
        s.X.Owner = Owner
        s.Y.Owner = Owner
        Add(s)
        Return s
    End Function
End Class

Public Class ChartData
    Public Hole As Double = Double.MaxValue
    Public SeriesList As New ChartDataSeriesCollection
End Class

Public Class ChartGroup
    Public ChartData As New ChartData
End Class

Public Class ChartGroups
    Public Group0 As New ChartGroup
End Class

Public Class ValueLabel
    Public NumericValue As Double
    Public Text As String
End Class

Public Class ValueLabelsCollection
    Inherits System.Collections.Generic.List(Of ValueLabel)

    Public Overloads Sub Add(ByVal value As Double, ByVal text As String)
        Dim l As New ValueLabel
        l.NumericValue = value
        l.Text = text
        Add(l)
    End Sub
End Class

Public Class Grid
    Public Color As Color = Color.Gray
    Public Visible As Boolean
    Public Pattern As LinePatternEnum
End Class

Public Class Axis
    Public Visible As Boolean = True
    Public Font As Font = Control.DefaultFont
    Public ForeColor As Color = Color.Black
    Public Thickness As Integer = 1
    Public AnnoMethod As AnnotationMethodEnum
    Public GridMajor As New Grid
    Public GridMinor As New Grid
    Public Min As Double
    Public Max As Double = 1
    Public ValueLabels As New ValueLabelsCollection
End Class

Public Class PlotArea
    Public BackColor As Color = Color.White
    Public Boxed As Boolean
End Class

Public Class ChartArea
    Public PlotArea As New PlotArea
    Public AxisX As New Axis
    Public AxisY As New Axis
End Class

Public Class C1Chart
    Inherits Control

    Public PropBag As String
    Public SupportInfo As String
    Public Header As New Title
    Public Footer As New Title
    Public Legend As New Legend
    Public Shadows Style As New Style
    Public ChartGroups As New ChartGroups
    Public ChartArea As New ChartArea

    Public Sub New()
        ChartGroups.Group0.ChartData.SeriesList.Owner = Me
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.Clear(Style.BackColor)
        Dim top As Single = 2
        If Header.Visible AndAlso Header.Text.Length > 0 Then
            Dim size As SizeF = g.MeasureString(Header.Text, Header.Style.Font, Width)
            Using b As New SolidBrush(Header.Style.ForeColor), f As New StringFormat
                f.Alignment = StringAlignment.Center
                g.DrawString(Header.Text, Header.Style.Font, b, New RectangleF(0, top, Width, size.Height), f)
            End Using
            top += size.Height + 2
        End If
        Dim axisX As Axis = ChartArea.AxisX
        Dim axisY As Axis = ChartArea.AxisY
        Dim labelHeight As Single = axisX.Font.GetHeight(g) + 2
        Dim plot As New RectangleF(4, top, Width - 8, Height - top - labelHeight - 2)
        If plot.Width <= 0 OrElse plot.Height <= 0 Then Return
        Using b As New SolidBrush(ChartArea.PlotArea.BackColor)
            g.FillRectangle(b, plot)
        End Using

        Dim series As ChartDataSeries = Nothing
        If ChartGroups.Group0.ChartData.SeriesList.Count > 0 Then series = ChartGroups.Group0.ChartData.SeriesList(0)
        Dim xMin As Double = 0, xMax As Double = 1
        If series IsNot Nothing AndAlso series.X.Length > 0 Then
            xMin = series.X(0) : xMax = series.X(0)
            For i As Integer = 1 To series.X.Length - 1
                xMin = Math.Min(xMin, series.X(i)) : xMax = Math.Max(xMax, series.X(i))
            Next
            If xMax = xMin Then xMax = xMin + 1
        End If
        Dim yRange As Double = axisY.Max - axisY.Min
        If yRange = 0 Then yRange = 1
        Dim toX As Func(Of Double, Single) = Function(v) CSng(plot.Left + (v - xMin) / (xMax - xMin) * plot.Width)
        Dim toY As Func(Of Double, Single) = Function(v) CSng(plot.Bottom - (v - axisY.Min) / yRange * plot.Height)

        ' Horizontal grid in quarters of the Y range; vertical grid at the X labels.
        If axisY.GridMajor.Visible Then
            Using p As New Pen(axisY.GridMajor.Color)
                For i As Integer = 1 To 3
                    Dim y As Single = plot.Top + plot.Height * i / 4
                    g.DrawLine(p, plot.Left, y, plot.Right, y)
                Next
            End Using
        End If
        Using p As New Pen(axisX.GridMajor.Color), b As New SolidBrush(axisX.ForeColor)
            For Each l As ValueLabel In axisX.ValueLabels
                Dim x As Single = toX(l.NumericValue)
                If axisX.GridMajor.Visible Then g.DrawLine(p, x, plot.Top, x, plot.Bottom)
                If axisX.Visible Then
                    Dim w As Single = g.MeasureString(l.Text, axisX.Font).Width
                    g.DrawString(l.Text, axisX.Font, b, Math.Max(0, Math.Min(x - w / 2, Width - w)), plot.Bottom + 1)
                End If
            Next
        End Using
        If ChartArea.PlotArea.Boxed Then
            Using p As New Pen(axisX.ForeColor, axisX.Thickness)
                g.DrawRectangle(p, plot.X, plot.Y, plot.Width, plot.Height)
            End Using
        End If

        If series Is Nothing Then Return
        Dim hole As Double = ChartGroups.Group0.ChartData.Hole
        Dim n As Integer = Math.Min(series.X.Length, series.Y.Length)
        Dim last As PointF = PointF.Empty
        Dim haveLast As Boolean = False
        Using p As New Pen(series.LineStyle.Color, series.LineStyle.Thickness)
            For i As Integer = 0 To n - 1
                If series.Y(i) = hole Then
                    haveLast = False
                Else
                    Dim pt As New PointF(toX(series.X(i)), toY(series.Y(i)))
                    If haveLast Then g.DrawLine(p, last, pt)
                    last = pt
                    haveLast = True
                End If
            Next
        End Using
    End Sub

    ' Arrow keys come to KeyDown (frmChart steps through the stocks with them).
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub
End Class
