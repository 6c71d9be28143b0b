Imports System.Runtime.ExceptionServices

''' <summary>
''' Every test starts behind the trial check, as the program does, with a fresh set of stocks
''' and portfolios.
''' </summary>
Public Module TestSupport
    Public Sub StartBehindTrial()
        gReg = New cReg
        Assert.True(gReg.IsAccessGranted())
        gStocks = New CStocks
        gPortfolios = New Global.Microsoft.VisualBasic.Collection
    End Sub

    ''' <summary>
    ''' Runs action while a timer on the UI thread gives each newly opened visible modal form (a
    ''' dialog, or a MsgBox, whose form is MessageBoxForm under Mono) the next of answers, in
    ''' order; an answer must close its form. A form beyond the answers is cancelled, and an answer
    ''' that throws has its form closed, so no test hangs. Afterwards the exception is thrown
    ''' again, and every answer must have been used with no form cancelled.
    ''' </summary>
    Public Sub AnswerDialogs(ByVal action As Action, ByVal ParamArray answers() As Action(Of Form))
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim seen As New List(Of Form)
        Dim unexpected As Integer, failure As ExceptionDispatchInfo = Nothing
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Modal AndAlso f.Visible AndAlso Not seen.Contains(f) Then
                        ' Shown again once hidden, the form is new again.
                        seen.Add(f)
                        AddHandler f.VisibleChanged, Sub() If Not f.Visible Then seen.Remove(f)
                        If pending.Count = 0 Then
                            unexpected += 1
                            f.DialogResult = DialogResult.Cancel
                            Return
                        End If
                        ' Run from the form's own loop, not the tick, so that a form the answer
                        ' opens is answered too.
                        Dim answer As Action(Of Form) = pending.Dequeue()
                        f.BeginInvoke(New MethodInvoker(
                            Sub()
                                Try
                                    answer(f)
                                Catch ex As Exception
                                    If failure Is Nothing Then failure = ExceptionDispatchInfo.Capture(ex)
                                    f.DialogResult = DialogResult.Cancel
                                End Try
                            End Sub))
                        Return
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        failure?.Throw()
        Assert.Empty(pending)
        Assert.Equal(0, unexpected)
    End Sub

    ''' <summary>
    ''' Calls a protected On... method, as the window system does: OnActivated for the window
    ''' manager's activation (none runs under xvfb-run), OnKeyDown for a key press.
    ''' </summary>
    Public Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        target.GetType().GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    ''' <summary>
    ''' A key pressed on the control as the message loop routes it: dialog keys (arrows too, unless
    ''' the control takes them) are handled first, and the rest reach KeyDown.
    ''' </summary>
    Public Sub Press(ByVal ctl As Control, ByVal key As Keys)
        Dim m As Message = Message.Create(ctl.Handle, &H100, New IntPtr(key), IntPtr.Zero)
        If ctl.PreProcessControlMessage(m) = PreProcessControlState.MessageProcessed Then Return
        Raise(ctl, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    ''' <summary>An answer that closes the dialog or MsgBox with result.</summary>
    Public Function Reply(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    ''' <summary>The text of a MsgBox's form (Mono's MessageBoxForm).</summary>
    Public Function MsgBoxText(ByVal box As Form) As String
        Return box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
    End Function
End Module

<CollectionDefinition("Program", DisableParallelization:=True)>
Public Class ProgramCollection
End Class
