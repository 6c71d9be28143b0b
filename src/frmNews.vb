Imports System.Net
Imports System.Xml
Imports SQ4SMP.BRAREREL.Stock
Imports SQ4SMP.BRAREREL.UI

Public Class frmNews
    Public Stock As CStock

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Asks the quote host for the stock's headlines, an RSS 2.0 feed. With no item, or no
    ''' answer, a line says so instead of the list.
    ''' </summary>
    Private Sub frmNews_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim urlRequest As WebRequest = Nothing
        Dim urlResponse As WebResponse = Nothing
        Dim doc As New XmlDocument
        Dim item As XmlNode

        Me.Text = Me.Stock.Symbol & " News"
        Try
            Cursor.Current = Cursors.WaitCursor
            urlRequest = WebRequest.Create("http://finance.yahoo.com/rss/headline?s=" & Me.Stock.Symbol)
            urlResponse = urlRequest.GetResponse()
            doc.Load(urlResponse.GetResponseStream)
            For Each item In doc.SelectNodes("/rss/channel/item")
                Me.nvNews.AddNews(ItemText(item, "pubDate"), ItemText(item, "title"), ItemText(item, "link"), ItemText(item, "description"))
            Next
            Me.lblMessage.Text = "No news for " & Me.Stock.Symbol & "."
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

        If Me.nvNews.NewsCount > 0 Then
            Me.nvNews.RefreshContent()
        Else
            Me.nvNews.Visible = False
            Me.lblMessage.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The text of the item's child element, or an empty string when there is none (CNewsView
    ''' reads the description's Length).
    ''' </summary>
    Private Function ItemText(ByVal item As XmlNode, ByVal name As String) As String
        If item.Item(name) Is Nothing Then Return String.Empty
        Return item.Item(name).InnerText
    End Function

    Private Sub nvNews_OnNewsItemClicked(ByVal NewsItem As CNewsItem) Handles nvNews.OnNewsItemClicked
        OpenUrl(NewsItem.Link)
    End Sub

    Private Sub MenuDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDone.Click
        Me.Close()
    End Sub
End Class
