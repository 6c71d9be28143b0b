''' <summary>
''' Shows a modal prompt for one line of text, created, shown and disposed entirely inside the
''' shared GetUserInput. The label is sized from the measured prompt before display, with the text
''' box placed right below it.
''' </summary>
Public Class frmInputBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Shared Function GetUserInput(ByVal Prompt As String, ByVal Title As String, Optional ByVal DefaultValue As String = "") As String
        Dim frmBox As frmInputBox
        Dim newVal As String = String.Empty
        Try
            frmBox = New frmInputBox

            With frmBox
                .Text = Title
                .lblDescription.Text = Prompt
                .txtInput.Text = DefaultValue
                .AlignControls()

                ' Cancel and any exception both return an empty string, which is the same result
                ' as an empty entry.
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    newVal = .txtInput.Text
                Else
                    newVal = String.Empty

                End If

            End With

            ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
            frmBox.Dispose()
            frmBox = Nothing

        Catch ex As Exception
            MsgBox("GetUserInput: " & ex.ToString)

        End Try

        Return newVal
    End Function

    Private Sub MenuDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDone.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub MenuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub AlignControls()
        Dim g As Graphics = Me.CreateGraphics
        Dim LabelSize As Size
        Dim lblHeight As Integer

        LabelSize = g.MeasureString(Me.lblDescription.Text, Me.lblDescription.Font()).ToSize()

        ' The line count is the measured width times 1.5, integer-divided by the usable width,
        ' plus one. For example, a 200-pixel prompt in 236 pixels gives 300 \ 236 + 1 = 2 line
        ' heights.
        lblHeight = CInt((CLng(LabelSize.Width * 1.5) \ (Me.ClientRectangle.Width - 4) + 1) * LabelSize.Height)

        Me.lblDescription.Bounds = New Rectangle(2, 2, Me.ClientRectangle.Width - 4, lblHeight)
        Me.txtInput.Bounds = New Rectangle(2, Me.lblDescription.Bottom, Me.ClientRectangle.Width - 4, Me.txtInput.Height)

        g.Dispose()
        g = Nothing
    End Sub
End Class
