''' <summary>
''' A modal dialog for entering an interval, a number of decimals and one of two download data
''' types, each exposed as a typed property that the caller sets before showing the form and reads
''' afterwards. The two text boxes are parsed again on every read, so each property reflects the
''' current text. The two check boxes behave as a radio pair through their change handlers. The
''' Resize handler stacks the six input controls in one full-width column.
''' </summary>
Public Class frmGetInterval

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Interval() As Integer
        Get
            ' Only a FormatException is caught, so empty or non-numeric text reads as 0. For
            ' example, "abc" gives 0 while "15" gives 15.
            Try
                Return Integer.Parse(Me.txtInterval.Text)

            Catch ex As FormatException
                Return 0

            End Try

        End Get
        Set(ByVal value As Integer)
            Me.txtInterval.Text = value.ToString

        End Set
    End Property

    Public Property Decimals() As Integer
        Get
            ' Any parse failure falls back to 2, so a blank box reads as 2 decimals, not 0.
            Try
                Return Integer.Parse(Me.txtDecimals.Text)
            Catch ex As Exception
                Return 2
            End Try
        End Get

        Set(ByVal Value As Integer)
            Me.txtDecimals.Text = Value.ToString()
        End Set
    End Property


    Public Property DownloadType() As BRAREREL.Stock.DownloadDataTypes
        Get
            ' The change handlers keep exactly one of the pair checked. If neither box is checked,
            ' the real-time type is returned.
            If Me.cbYahooRT.Checked Then
                Return BRAREREL.Stock.DownloadDataTypes.YahooRealTime
            ElseIf Me.cbYahooECN.Checked Then
                Return BRAREREL.Stock.DownloadDataTypes.YahooECN
            End If
            Return BRAREREL.Stock.DownloadDataTypes.YahooRealTime

        End Get
        Set(ByVal value As BRAREREL.Stock.DownloadDataTypes)
            ' Any value other than these two leaves both check boxes as they were.
            Select Case value
                Case BRAREREL.Stock.DownloadDataTypes.YahooRealTime
                    Me.cbYahooECN.Checked = False
                    Me.cbYahooRT.Checked = True

                Case BRAREREL.Stock.DownloadDataTypes.YahooECN
                    Me.cbYahooECN.Checked = True
                    Me.cbYahooRT.Checked = False

            End Select

        End Set
    End Property

    Private Sub MenuItemOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub MenuItemCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtInterval_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInterval.GotFocus
        SetInputMode(Me.txtInterval, InputMode.Numbers)
    End Sub

    ''' <summary>
    ''' Setting the partner box raises the partner's handler once, and that handler writes back the
    ''' value this box already has. An unchanged Checked raises no further event, so the exchange
    ''' stops after one round.
    ''' </summary>
    Private Sub cbYahooRT_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbYahooRT.CheckStateChanged
        Me.cbYahooECN.Checked = Not Me.cbYahooRT.Checked
    End Sub

    Private Sub cbYahooECN_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbYahooECN.CheckStateChanged
        Me.cbYahooRT.Checked = Not Me.cbYahooECN.Checked
    End Sub

    Private Sub frmGetInterval_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' Each control gets a 2-pixel left margin and the client width minus 4. StartY
            ' advances by each control's own height, so the controls sit directly beneath one
            ' another with no gaps.
            Dim ClientWidth As Integer = Me.ClientRectangle.Width - 4
            Dim StartY As Integer = 2

            Me.lblInterval.Bounds = New Rectangle(2, StartY, ClientWidth, Me.lblInterval.Height)
            StartY += Me.lblInterval.Height()
            Me.txtInterval.Bounds = New Rectangle(2, StartY, ClientWidth, Me.txtInterval.Height)
            StartY += Me.txtInterval.Height()

            Me.cbYahooRT.Bounds = New Rectangle(2, StartY, ClientWidth, Me.cbYahooRT.Height)
            StartY += Me.cbYahooRT.Height()
            Me.cbYahooECN.Bounds = New Rectangle(2, StartY, ClientWidth, Me.cbYahooECN.Height)
            StartY += Me.cbYahooECN.Height()

            Me.lblDecimals.Bounds = New Rectangle(2, StartY, ClientWidth, Me.lblDecimals.Height)
            StartY += Me.lblDecimals.Height()
            Me.txtDecimals.Bounds = New Rectangle(2, StartY, ClientWidth, Me.txtDecimals.Height)
            StartY += Me.txtDecimals.Height()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtDecimals_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDecimals.GotFocus
        SetInputMode(Me.txtDecimals, InputMode.Numbers)
    End Sub
End Class
