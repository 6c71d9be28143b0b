Imports System.IO
Imports System.Runtime.InteropServices
Imports SQ4SMP.BRAREREL.UI

<Collection("Program")>
Public Class NewsTests
    ''' <summary>
    ''' News holds one row per line with tab-separated fields: symbol, date, title, link and an
    ''' optional description. MSFT has two rows, and the second has no description. IBM has one row
    ''' and GE has none, so an MSFT feed lists two headlines and a GE feed lists nothing.
    ''' </summary>
    Private Const News As String =
        "MSFT" & vbTab & "Fri, 02 Mar 2007 21:15:00 GMT" & vbTab & "Vista sales build" & vbTab & "http://example.com/1" & vbTab & "Steady demand." & vbLf &
        "MSFT" & vbTab & "Thu, 01 Mar 2007 18:40:00 GMT" & vbTab & "New research lab" & vbTab & "http://example.com/2" & vbLf &
        "IBM" & vbTab & "Fri, 02 Mar 2007 20:30:00 GMT" & vbTab & "Services contract" & vbTab & "http://example.com/3" & vbTab & "A bank." & vbLf

    ''' <summary>
    ''' dup and dup2 come from the C library. The test uses them to save descriptor 1 (standard
    ''' output), point it at a file, and later put the saved copy back.
    ''' </summary>
    <DllImport("libc")> Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function

    ''' <summary>
    ''' Shows frmNews for the symbol as ShowNews does and runs answer on it; then closes it.
    ''' </summary>
    Private Sub ShowNews(ByVal symbol As String, ByVal answer As Action(Of frmNews))
        ' Serving no quotes and the News table is enough for the news form. Leaving the Using
        ' block after the form has closed stops the server.
        Using New QuoteServerRun("", News)
            StartBehindTrial()
            Dim frm As New frmNews
            frm.Stock = gStocks.Add(symbol)
            ' The dialog answer runs the caller's checks first and then clicks MenuDone, so the
            ' dialog can end and ShowDialog can return to this method.
            AnswerDialogs(AddressOf frm.ShowDialog,
                Sub(f)
                    answer(f)
                    CType(f, frmNews).MenuDone.PerformClick()
                End Sub)
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            frm.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub HeadlinesAreListedAndEnterOpensTheSelectedLink()
        ' These locals are filled inside the dialog answer and checked only after ShowNews
        ' returns, once the form is closed.
        Dim title As String = Nothing, count As Integer, clicked As CNewsItem = Nothing, view As CNewsView = Nothing
        Dim printed As String = Path.GetTempFileName()
        ShowNews("MSFT", Sub(f)
                             title = f.Text
                             view = f.nvNews
                             count = f.nvNews.NewsCount
                             AddHandler f.nvNews.OnNewsItemClicked, Sub(item) clicked = item
                             ' The coredll stand-in prints the opened address on standard output,
                             ' which goes to a file meanwhile.
                             Dim out As Integer = dup(1)
                             Using fs As New FileStream(printed, FileMode.Create)
                                 ' On Unix a SafeFileHandle holds the file descriptor. dup2 makes
                                 ' descriptor 1 refer to the temporary file while the keys are
                                 ' pressed.
                                 dup2(CInt(fs.SafeFileHandle.DangerousGetHandle()), 1)
                                 Try
                                     ' Down moves from the first headline to the second, and Enter
                                     ' opens it. As a result, clicked receives the second MSFT
                                     ' row, which is the one without a description.
                                     Press(f.nvNews, Keys.Down)
                                     Press(f.nvNews, Keys.Enter)
                                 Finally
                                     ' Restoring in Finally sends standard output back even when
                                     ' Press throws. Otherwise later tests would write into the
                                     ' deleted file.
                                     dup2(out, 1)
                                 End Try
                             End Using
                         End Sub)
        Assert.Equal("MSFT News", title)
        Assert.Equal(2, count)
        ' The row has only four fields, so Description reads as an empty string.
        Assert.Equal({"Thu, 01 Mar 2007 18:40:00 GMT", "New research lab", "http://example.com/2", ""},
                     {clicked.NewsDate, clicked.Title, clicked.Link, clicked.Description})
        Assert.Equal("http://example.com/2" & vbLf, File.ReadAllText(printed))
        ' view was captured while the dialog was open. Its IsDisposed shows that disposing the
        ' form also disposed the news view inside it.
        Assert.True(view.IsDisposed)
        File.Delete(printed)
    End Sub

    <Fact>
    Public Sub EmptyFeedSaysSo()
        Dim listShown As Boolean = True, message As String = Nothing
        ' GE has no row in News, so the list should be hidden and only the message shown.
        ShowNews("GE", Sub(f)
                           listShown = f.nvNews.Visible
                           message = If(f.lblMessage.Visible, f.lblMessage.Text, Nothing)
                       End Sub)
        Assert.False(listShown)
        Assert.Equal("No news for GE.", message)
    End Sub
End Class
