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
    ''' Answers the next modal form whose type name is typeName (a dialog or a MsgBox, whose
    ''' form is MessageBoxForm under Mono) once it is open, from a timer on the UI thread.
    ''' </summary>
    Public Sub WhenShown(ByVal typeName As String, ByVal answer As Action(Of Form))
        Dim tm As New Timer
        tm.Interval = 50
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If f.GetType().Name = typeName AndAlso f.Visible Then
                                        tm.Dispose()
                                        answer(f)
                                        Return
                                    End If
                                Next
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Answers the next MsgBox with result and returns its text through the box.</summary>
    Public Sub AnswerMsgBox(ByVal result As DialogResult, ByVal text As Text.StringBuilder)
        WhenShown("MessageBoxForm", Sub(f)
                                        text.Append(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                        f.DialogResult = result
                                    End Sub)
    End Sub
End Module

<CollectionDefinition("Program", DisableParallelization:=True)>
Public Class ProgramCollection
End Class
