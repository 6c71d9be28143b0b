Imports System.IO
Imports System.Net

Public Class frmTickerInfo
    Public SearchString As String
    Public Ticker As String = String.Empty

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Asks the quote host for the symbols whose symbol or company name contains SearchString; it
    ''' answers with "SYMBOL","Name" rows. With no row, or no answer, a line says so instead.
    ''' </summary>
    Public Sub GetSearchResults()
        Dim urlRequest As WebRequest = Nothing
        Dim urlResponse As WebResponse = Nothing
        Dim reader As StreamReader
        Dim row As String
        Dim fields() As String

        Me.lstResults.Items.Clear()
        Try
            Cursor.Current = Cursors.WaitCursor
            urlRequest = WebRequest.Create("http://finance.yahoo.com/lookup?s=" & Uri.EscapeDataString(Me.SearchString))
            urlResponse = urlRequest.GetResponse()
            reader = New StreamReader(urlResponse.GetResponseStream)
            For Each row In Split(reader.ReadToEnd(), vbCrLf)
                fields = row.Replace("""", "").Split(New Char() {","c}, 2)
                If fields.Length = 2 Then Me.lstResults.Items.Add(fields(0) & "  " & fields(1))
            Next
            Me.lblMessage.Text = "No symbol or company name contains """ & Me.SearchString & """."
        Catch ex As Exception
            Me.lblMessage.Text = "No answer from the quote server."
        Finally
            If Not urlResponse Is Nothing Then
                urlResponse.Close()
            End If
            urlResponse = Nothing
            urlRequest = Nothing
            Cursor.Current = Cursors.Default
        End Try

        Dim found As Boolean = Me.lstResults.Items.Count > 0
        If found Then Me.lstResults.SelectedIndex = 0
        Me.lstResults.Visible = found
        Me.lblMessage.Visible = Not found
    End Sub

    ''' <summary>
    ''' The symbol is the selected row up to its first space. With nothing listed, Done returns
    ''' nothing, as Cancel does.
    ''' </summary>
    Private Sub MenuDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDone.Click
        If Me.lstResults.SelectedIndex >= 0 Then
            Me.Ticker = CStr(Me.lstResults.SelectedItem).Split(" "c)(0)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    Private Sub MenuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
