''' <summary>
''' Collects a user name, an e-mail address and an activation code, exposing each as the current
''' text of its box. Done and Cancel set DialogResult to OK or Cancel, which ends a modal ShowDialog
''' with that answer, so callers read the properties after it returns. On every resize the six
''' controls are laid out again at the form's current width.
''' </summary>
Public Class frmRegister

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property ActivationCode() As String
        Get
            Return Me.txtCode.Text
        End Get
    End Property

    Public ReadOnly Property Email() As String
        Get
            Return Me.txtEmail.Text
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return Me.txtName.Text
        End Get
    End Property

    Private Sub MenuDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDone.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub MenuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmRegister_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Labels and boxes are stacked top to bottom with a 2-pixel margin each side.
        Dim StartY As Integer = 2
        For Each ctl As Control In New Control() {lblName, txtName, lblEmail, txtEmail, lblCode, txtCode}
            ctl.Bounds = New Rectangle(2, StartY, Me.ClientRectangle.Width - 4, ctl.Height)
            StartY += ctl.Height
        Next
    End Sub
End Class
