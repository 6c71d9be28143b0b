Imports SQ4SMP.BRAREREL.Stock

Public Class frmEditAlerts

    Private mAlert As CAlert
    Private mStock As CStock

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetupControls()

    End Sub

    Private Sub MenuDone_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles MenuDone.Click
        AcceptChanges()
    End Sub

    Private Sub MenuCancel_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles MenuCancel.Click

        CancelEdit()

    End Sub

#Region "Public implementations"

    Public Function EditStockAlert( _
        ByVal Stock As CStock, _
        ByVal AlertIndex As Integer _
        ) As Boolean

        Try
            mStock = Stock

            'Do nothing if no stock is specified
            If mStock Is Nothing Then
                Return True
            End If

            'If the alert does not exists, create it,
            'otherwise, edit it
            If mStock.Alerts.Count < AlertIndex Or AlertIndex < 1 Then
                mAlert = New CAlert(PropertyName.PropertyPrice, _
                            AlertOperator.ValueGreater, Measure.Percents, _
                            5, mStock.Price)
                mStock.Alerts.Add(mAlert)
            Else
                mAlert = Stock.Alerts(AlertIndex)
            End If

            'Do nothing if no alert created/modified
            If mAlert Is Nothing Then
                Return True
            End If

            'Load edit info
            txtSymbol.Text = Stock.Symbol
            SetComboValue(cbField, mAlert.PropName.ToString)
            SetComboValue(cbCondition, mAlert.Operator.ToString)
            ' General format, so AcceptChanges can read it back with Double.Parse.
            txtValue.Text = mAlert.Value.ToString("g")
            SetComboValue(cbMeasure, mAlert.Measure.ToString)

            Return True

        Catch ex As Exception
            ' When this fails, the fields may be only partly loaded, and a newly created alert may
            ' already be in the stock's list.
            Return False
        End Try

    End Function

#End Region

#Region "Private implementations"

    Private Sub SetComboValue(ByVal Combo As ComboBox, ByVal Value As String)

        Dim strVal As String, i As Integer

        strVal = Value.ToLower

        'Select proper combobox column
        For i = 0 To Combo.Items.Count - 1
            ' The match ignores case, so combo item text must equal the enum names apart from
            ' case. If nothing matches, the previous selection stays.
            If Combo.Items(i).ToString.ToLower.Equals(strVal) Then
                Combo.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    Private Sub AcceptChanges()

        Try
            If mAlert Is Nothing Then
                Exit Sub
            End If

            ' The value is read first, so a value that is not a number leaves the alert as it was.
            Dim value As Double = Double.Parse(txtValue.Text)
            With (mAlert)
                'Fill in values from the form
                .PropName.Parse(cbField.Text)
                .Operator.Parse(cbCondition.Text)
                .Value = value
                .Measure.Parse(cbMeasure.Text)

                'If alert is percent related, set appropriate percent value
                If .Measure.Value = Measure.Percents Then
                    Select Case .PropName.Value
                        Case PropertyName.PropertyHigh
                            .PercentValue = mStock.High
                        Case PropertyName.PropertyLow
                            .PercentValue = mStock.Low
                        Case PropertyName.PropertyPrice
                            .PercentValue = mStock.Price
                        Case PropertyName.PropertyVolume
                            .PercentValue = mStock.Volume
                    End Select
                End If

            End With

            'As values are changed, clear the
            'current alert state
            mAlert.ClearAlert()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ' Any failure while reading the form, such as text in the value box that is not a
            ' number, returns Retry instead of OK.
            Me.DialogResult = System.Windows.Forms.DialogResult.Retry
        End Try

    End Sub

    Private Sub CancelEdit()

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

    End Sub

    ''' <summary>
    ''' These item texts are matched against the alert's enum names by SetComboValue and read back
    ''' through Parse, so keep the spelling in step.
    ''' </summary>
    Private Sub SetupControls()

        With (cbField.Items)
            .Add("Price")
            .Add("Volume")
            .Add("High")
            .Add("Low")
        End With

        With (cbCondition.Items)
            .Add("lower")
            .Add("lower or equal")
            .Add("equal")
            .Add("greater or equal")
            .Add("greater")
        End With

        With (cbMeasure.Items)
            .Add("points")
            .Add("percents")
        End With

    End Sub

#End Region

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)

        ResizeControls()

    End Sub

    Private Sub ResizeControls()
        Dim c As Control

        sb.Height = Me.ClientSize.Height
        sb.Left = Me.Width - sb.Width
        Panel.Left = 0
        Panel.Width = sb.Left

        'Set widths of all input controls on the panel to maximum
        'permissible (up to the left edge of the scrollbar).
        For Each c In Panel.Controls
            If TypeOf c Is Label Or _
                TypeOf c Is TextBox Or _
                TypeOf c Is CheckBox Or _
                TypeOf c Is ComboBox Then
                c.Left = 1
                ' For example, a 174-pixel client width with a 6-pixel scroll bar gives controls
                ' 166 pixels.
                c.Width = Me.ClientSize.Width - 2 * c.Left - sb.Width
            End If
        Next


        'Set the vertical scrollbar maximum to total height of the panel minus
        'visible area, minimum to 0.

        sb.Minimum = 0
        ' The +5 matches the bottom margin that SetScrollPosition adds when scrolling a control
        ' into view.
        sb.Maximum = Panel.Height - Me.ClientSize.Height + 5

    End Sub

    Private Sub SetScrollPosition(ByVal topSender As Object, _
                            ByVal bottomSender As Object)
        Dim top As Integer, bottom As Integer, height As Integer
        Dim curValue As Integer

        'Scrolls controls into view and updates scroll bar.
        'Note that this algorithm works fine even when the control
        'is larger than the client area.

        top = topSender.Top         'top of the control
        bottom = bottomSender.Bottom    'bottom of the control
        height = bottom - top        'height of the control
        curValue = sb.Value            'current scroll value

        ' The ElseIf test is the same as top < curValue: bottom < curValue + (bottom - top).
        If curValue < top And bottom < curValue + ClientSize.Height Then
            ' both edges are already visible
            Exit Sub

        ElseIf bottom < curValue + height Then
            ' Top is out of the top edge
            sb.Value = top

        End If

        ' This test uses the value from before any top adjustment, so when both edges are out, the
        ' bottom alignment wins.
        If bottom > curValue + Me.ClientSize.Height Then
            'Bottom is out of the bottom edge
            sb.Value = bottom - Me.ClientSize.Height + 5
        End If

        ' Scrolling works by moving the panel up. Setting the scroll bar value alone moves
        ' nothing.
        Panel.Top = -sb.Value

    End Sub

    Private Sub txtSymbol_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles txtSymbol.GotFocus

        ' Passing the label as the top edge brings both the caption and the field into view.
        SetScrollPosition(lblStockSymbol, sender)

    End Sub

    Private Sub cbField_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cbField.GotFocus

        SetScrollPosition(lblField, sender)

    End Sub

    Private Sub cbCondition_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cbCondition.GotFocus

        SetScrollPosition(lblCondition, sender)

    End Sub

    Private Sub txtValue_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles txtValue.GotFocus

        SetScrollPosition(lblValue, sender)
        SetInputMode(txtValue, InputMode.Numbers)

    End Sub

    Private Sub cbMeasure_GotFocus(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles cbMeasure.GotFocus

        SetScrollPosition(lblMeasure, sender)

    End Sub

End Class
