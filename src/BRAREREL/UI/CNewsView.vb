' Shows a scrollable list of news entries, each with a date band, a wrapped title and an optional
' description, and raises OnNewsItemClicked when Enter is pressed on the selected entry. AddNews
' only stores entries. RefreshContent measures every entry, renders them all once into one tall
' bitmap sized to their total height, and selects the first. OnPaint then copies only the slice
' starting at the scrollbar value to the screen, through a second bitmap the size of the control.
' Moving the selection with the arrow keys redraws only the old and new entries inside the tall
' bitmap, scrolling as needed, and appearance properties affect only entries drawn after they are
' set.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Namespace BRAREREL.UI
''' <summary>
''' Control Version 2.1
''' </summary>
''' <remarks>
''' </remarks>
''' <history>
''' Version 1.0
'''     Control Creation.
''' Version 2.0
'''     Added News date, News title, News description, Selected item, 
'''             Item's backcolor, Date backcolor, Border color..
'''     Added AddNews(), ClearNews() and RefreshContent methods.
'''     Optimized drawing procedure.
'''     Added Enter key (and arrows) news selection.
'''     Fixed Scrollbar's drawing when scrolling.
''' Version 2.1
'''     Added TitleIcon, TitleIconTransparentColor
'''     Added news count
''' </history>
Public Class CNewsView : Inherits Control

#Region " Class Members "
  ''' <summary>
  ''' Six pixels wide at the right edge. Its Value is the pixel row of the items bitmap shown at the
  ''' top of the view, and its Left edge bounds the width of that bitmap.
  ''' </summary>
  Private WithEvents m_sb As New VScrollBar          'Scrollbar
  ''' <summary>
  ''' Raised only by the Enter key, with the selected entry.
  ''' </summary>
  Public Event OnNewsItemClicked(ByVal NewsItem As CNewsItem)
  Private m_dateFont As New Font("Nina", 11, FontStyle.Bold)
  Private m_titleFont As New Font("Nina", 9, FontStyle.Bold)
  Private m_descriptionFont As New Font("Nina", 9, FontStyle.Regular)
  Private m_borderColor As Color = Color.FromArgb(100, 135, 220)
  Private m_itemBorderColor As Color = Color.FromArgb(140, 170, 230)
  Private m_dateColor As Color = Color.White
  Private m_dateBackColor As Color = Color.FromArgb(100, 135, 220)
  Private m_titleColor As Color = Color.FromArgb(9, 66, 139)
  Private m_descriptionColor As Color = Color.FromArgb(57, 56, 50)
  Private m_itemBackColor As Color = Color.FromArgb(240, 240, 240)
  Private m_itemSelectedBackColor As Color = Color.FromArgb(255, 192, 91)
  Private m_itemSelectedBorderColor As Color = Color.FromArgb(9, 66, 139)
  Private m_itemSelectedForeColor As Color = Color.FromArgb(55, 55, 56)
  ''' <summary>
  ''' Blank pixel rows left after every entry, the last one included, when entries are stacked in
  ''' the items bitmap.
  ''' </summary>
  Private m_delimiterSpace As Integer = 1
  Private m_titleBackImage As Bitmap
  Private m_titleIcon As Bitmap                         'Can be replaced outside
  Private m_titleIconTransparentColor As Color
  ''' <summary>
  ''' Gets a color key only when TitleIconTransparentColor is set; until then the icon is drawn
  ''' opaque.
  ''' </summary>
  Private m_titleIconAttr As New ImageAttributes
  Private m_delimiterImage As Bitmap
  Private m_buf As Bitmap                               'Memory-bitmap for drawing
  ''' <summary>
  ''' Holds every entry stacked top to bottom at full height; Nothing until RefreshContent finds at
  ''' least one entry.
  ''' </summary>
  Private m_itemsbuf As Bitmap                          'Total items-memory bitmap

  ''' <summary>
  ''' DrawItems and SelectItem create these brushes, the pen and the two gradient bitmaps just
  ''' before drawing and dispose them right after; DrawNewsItem reads whichever set is current.
  ''' </summary>
  Private m_itemBrush As Brush
  Private m_dateBrush As Brush
  Private m_titleBrush As Brush
  Private m_descriptionBrush As Brush
  Private m_itemBorderPen As Pen

  Private m_itemHeight As Integer                       'Calculated item's height
  ''' <summary>
  ''' Overwritten for each entry while measuring, so it keeps the last entry's value, which then
  ''' serves as the date band height for every entry.
  ''' </summary>
  Private m_dateHeight As Integer                       'Calculated news date height
  Private m_titleHeight As Integer                      'Calculated news title height
  Private m_descriptionHeight As Integer                'Calculated news description height

  Private m_news As New VB.Collection                   'News items
  ''' <summary>
  ''' Indexed from 0 like m_selectedItem, while m_news is read at index + 1 because VB.Collection
  ''' counts from 1.
  ''' </summary>
  Private m_itemsHeights() As Integer                   'Array with each item height
  Private m_titleHeights() As Integer                   'Array with each item heights
  Private m_descriptionHeights() As Integer             'Array with each item heights

  ''' <summary>
  ''' Index into m_news, or -1 when nothing is selected; Up, Down and Enter do nothing at -1.
  ''' </summary>
  Private m_selectedItem As Integer = -1                '-1 no item selected (per default).....index otherwise
#End Region

#Region " Class Constructor "
  ''' <summary>
  ''' These bounds use the size at construction; OnResize moves the scrollbar whenever the size
  ''' changes.
  ''' </summary>
  Public Sub New()

    'Put the scrollbar in the right corner of the control
    m_sb.Bounds = New Rectangle(ClientRectangle.Width - 6, 0, 6, ClientRectangle.Height)
    Controls.Add(m_sb)

  End Sub
#End Region

#Region " Class Properties "
  ''' <summary>
  ''' Font setters only store the font. CalculateItemsHeights measures heights from these fonts, so
  ''' RefreshContent must run for a change to take effect.
  ''' </summary>
  Public Property ItemDateFont() As Font
    Get
      Return m_dateFont
    End Get
    Set(ByVal Value As Font)
      m_dateFont = Value
    End Set
  End Property
  Public Property ItemTitleFont() As Font
    Get
      Return m_titleFont
    End Get
    Set(ByVal Value As Font)
      m_titleFont = Value
    End Set
  End Property
  Public Property ItemDescriptionFont() As Font
    Get
      Return m_descriptionFont
    End Get
    Set(ByVal Value As Font)
      m_descriptionFont = Value
    End Set
  End Property
  'Define Transparency Color
  Public Property TitleIconTransparentColor() As Color
    Get
      Return m_titleIconTransparentColor
    End Get
    Set(ByVal Value As Color)
      m_titleIconTransparentColor = Value
      ' Makes this one exact color fully transparent wherever the icon is drawn through
      ' m_titleIconAttr.
      m_titleIconAttr.SetColorKey(Value, Value)
    End Set
  End Property
  Public Property DateBackColor() As Color
    Get
      Return m_dateBackColor
    End Get
    Set(ByVal Value As Color)
      m_dateBackColor = Value
    End Set
  End Property
  Public Property BorderColor() As Color
    Get
      Return m_borderColor
    End Get
    Set(ByVal Value As Color)
      m_borderColor = Value
    End Set
  End Property
  Public Property ItemBorderColor() As Color
    Get
      Return m_itemBorderColor
    End Get
    Set(ByVal Value As Color)
      m_itemBorderColor = Value
    End Set
  End Property
  Public Property ItemDateColor() As Color
    Get
      Return m_dateColor
    End Get
    Set(ByVal Value As Color)
      m_dateColor = Value
    End Set
  End Property
  Public Property ItemTitleColor() As Color
    Get
      Return m_titleColor
    End Get
    Set(ByVal Value As Color)
      m_titleColor = Value
    End Set
  End Property
  Public Property ItemDescriptionColor() As Color
    Get
      Return m_descriptionColor
    End Get
    Set(ByVal Value As Color)
      m_descriptionColor = Value
    End Set
  End Property
  Public Property ItemBackColor() As Color
    Get
      Return m_itemBackColor
    End Get
    Set(ByVal Value As Color)
      m_itemBackColor = Value
    End Set
  End Property
  Public Property ItemSelectedBackColor() As Color
    Get
      Return m_itemSelectedBackColor
    End Get
    Set(ByVal Value As Color)
      m_itemSelectedBackColor = Value
    End Set
  End Property
  Public Property ItemSelectedBorderColor() As Color
    Get
      Return m_itemSelectedBorderColor
    End Get
    Set(ByVal Value As Color)
      m_itemSelectedBorderColor = Value
    End Set
  End Property
  Public Property ItemSelectedForeColor() As Color
    Get
      Return m_itemSelectedForeColor
    End Get
    Set(ByVal Value As Color)
      m_itemSelectedForeColor = Value
    End Set
  End Property
  ''' <summary>
  ''' Drawn at its own size, centered in the date band, with the date text moved to the right of it.
  ''' </summary>
  Public Property TitleIcon() As Bitmap
    Get
      Return m_titleIcon
    End Get
    Set(ByVal Value As Bitmap)
      m_titleIcon = Value
    End Set
  End Property
  Public Property DelimiterSpace() As Integer
    Get
      Return m_delimiterSpace
    End Get
    Set(ByVal Value As Integer)
      m_delimiterSpace = Value
    End Set
  End Property
  Public ReadOnly Property NewsCount() As Integer
    Get
      Return m_news.Count
    End Get
  End Property
#End Region

#Region " Class Methods "
  'ADD NEWS PUBLIC METHODS

  Public Sub AddNews(ByVal nDate As String, ByVal nTitle As String, ByVal nLink As String, ByVal nDescription As String)
    'Add news each one on a new line

    Dim tmp As New CNewsItem

    tmp.NewsDate = nDate
    tmp.Title = nTitle
    tmp.Link = nLink
    tmp.Description = nDescription
    ' Appended at the end; nothing is drawn until RefreshContent runs.
    m_news.Add(tmp)
  End Sub
  Public Sub ClearNews()
    ' The items bitmap and its picture stay until the next RefreshContent, where DrawItems finds
    ' no entries, frees the bitmap and the view paints empty.
    m_news = New VB.Collection
    m_sb.Minimum = 0
    m_sb.Maximum = 0
    m_sb.Value = 0

    ' With no selection, key handling does nothing until RefreshContent selects item 0.
    m_selectedItem = -1
  End Sub
  Public Sub RefreshContent()
    ' Redraws every entry unselected, so any earlier highlight is gone before item 0 is
    ' highlighted.
    DrawItems()
    Me.Invalidate()

    If m_news.Count > 0 Then
      ' SelectItem scrolls until item 0's top is visible, which leaves the scrollbar at 0.
      m_selectedItem = 0
      SelectItem(True)
    End If

  End Sub
#End Region

#Region " Not Exposed Methods "

  'Utils
  Private Sub CreateMemoryBitmap(ByVal g As Graphics)
    ' Reallocates the control-sized bitmap only when the control size has changed since the last
    ' paint.
    If m_buf Is Nothing OrElse m_buf.Width <> Me.Width _
    OrElse m_buf.Height <> Me.Height Then
      If Not m_buf Is Nothing Then m_buf.Dispose()
      m_buf = New Bitmap(Me.Width, Me.Height)
    End If
  End Sub

  'Dispose
  Private Sub FreeItemsBuf()
    If Not m_itemsbuf Is Nothing Then
      m_itemsbuf.Dispose()
      m_itemsbuf = Nothing
      ' Without a buffer there is nothing to scroll.
      m_sb.Enabled = False
    End If
  End Sub

  'Items Buffer
  Private Function CalculateItemsHeights() As Integer
    ' Fills the three height arrays and returns the total height of all entries, with one
    ' DelimiterSpace after each, or 0 when there are none; DrawItems sizes the items bitmap from
    ' it.
    Dim g As Graphics = Nothing
    If m_news.Count > 0 Then
      Dim i, h As Integer
      Dim NCount As Integer = m_news.Count - 1
      Dim tmp As CNewsItem
      ReDim m_itemsHeights(NCount)
      ReDim m_titleHeights(NCount)
      ReDim m_descriptionHeights(NCount)

      Dim ts As Integer
      Try
        g = Me.CreateGraphics()
        ' Text width available inside an entry, measured from the scrollbar's left edge.
        Dim iAvWidth As Integer = m_sb.Left - 3 - 8
        ts = 0
        For i = 0 To NCount
          tmp = CType(m_news.Item(i + 1), CNewsItem)
          ' Two pixels for the border; the date band is its measured text height plus 8.
          h = 2
          m_dateHeight = Convert.ToInt32(g.MeasureString(tmp.NewsDate, m_dateFont).Height + 8)
          h += m_dateHeight

          Dim s As SizeF = g.MeasureString(tmp.Title, m_titleFont)
          Dim siz As Size = s.ToSize
          ' Estimates wrapped lines as ceiling((one-line width + a third of the text width) / text
          ' width), times one line's height; the extra third leaves room for wrapping at word
          ' breaks. With text width 300, a title 250 wide gives ceiling(350 / 300) = 2 lines, and
          ' one 500 wide gives ceiling(600 / 300) = 2.
          m_titleHeights(i) = Convert.ToInt32(Math.Ceiling((siz.Width + (iAvWidth / 3)) / iAvWidth) * siz.Height)
          h += m_titleHeights(i)

          If tmp.Description.Length > 0 Then
            ' Gap, delimiter line and spacing between title and description.
            h += 5
            s = g.MeasureString(tmp.Description, m_descriptionFont)
            siz = s.ToSize
            m_descriptionHeights(i) = Convert.ToInt32(Math.Ceiling((siz.Width + (iAvWidth / 3)) / iAvWidth) * siz.Height)

            h += m_descriptionHeights(i)
          End If
          tmp = Nothing

          m_itemsHeights(i) = h
          ts += h
          ts += m_delimiterSpace
        Next
      Finally
        g.Dispose()
        g = Nothing
      End Try
      Return ts
    End If
    Return 0

  End Function
  Private Sub ResetScrollBar(ByVal Height As Integer)
    ' Scrolls only when the content is taller than the view less its border pixels; otherwise the
    ' view returns to the top and the scrollbar is disabled.
    If Height > Me.Height - 4 Then
      With m_sb
        .Enabled = True
        .SmallChange = 4
        ' One page more than fit whole: content 1000 and view 302 give 1000 \ 300 = 3, so 1000 \ 4
        ' = 250 pixels per page.
        .LargeChange = Height \ ((Height \ (Me.Height - 2)) + 1)
        ' Dragging stops at Maximum - LargeChange + 1; OnPaint shows the bottom slice once less
        ' than a view's height remains below Value.
        .Maximum = Height
      End With
    Else
      m_sb.Value = 0
      m_sb.Enabled = False
    End If
  End Sub
  ''' <summary>
  ''' Rebuilds the items bitmap from scratch in unselected colors; it must run before SelectItem or
  ''' OnPaint can show any entry.
  ''' </summary>
  Private Sub DrawItems()
    Dim i As Integer

    'Free Buffer
    FreeItemsBuf()

    Dim g As Graphics

    'Update & Create Buffer
    i = CalculateItemsHeights()

    If i > 0 Then

      ResetScrollBar(i)
      ' As wide as the area left of the scrollbar that OnPaint copies from; as tall as the
      ' measured total.
      m_itemsbuf = New Bitmap(m_sb.Left - 2, i)
      g = Graphics.FromImage(m_itemsbuf)
      g.Clear(BackColor)

      m_itemBrush = New SolidBrush(m_itemBackColor)
      m_itemBorderPen = New Pen(m_itemBorderColor)
      m_dateBrush = New SolidBrush(m_dateColor)
      m_titleBrush = New SolidBrush(m_titleColor)
      m_descriptionBrush = New SolidBrush(m_descriptionColor)
      ' Needs the m_dateHeight set by CalculateItemsHeights, so measuring must run first.
      m_titleBackImage = (New CVerticalDoubleGradientBitmap(m_dateHeight, m_itemBorderColor, m_dateBackColor)).GetBitmap
      ' Half the entry width, fading from the description color into the item background.
      m_delimiterImage = (New CHorizontalGradientBitmap(m_itemsbuf.Width \ 2, m_descriptionColor, m_itemBackColor)).GetBitmap

      Dim lastitem As Integer = 0

      ' Each entry starts at the sum of the heights and gaps above it, the same sum SelectItem
      ' computes again.
      For i = 0 To m_news.Count - 1
        DrawNewsItem(i, g, lastitem)
        lastitem += m_itemsHeights(i)
        lastitem += m_delimiterSpace
      Next i

      ' Everything created above is disposed here, so DrawNewsItem works only between that
      ' creation and this point.
      m_titleBackImage.Dispose()
      m_titleBackImage = Nothing
      m_delimiterImage.Dispose()
      m_delimiterImage = Nothing

      m_descriptionBrush.Dispose()
      m_descriptionBrush = Nothing
      m_titleBrush.Dispose()
      m_titleBrush = Nothing
      m_dateBrush.Dispose()
      m_dateBrush = Nothing
      m_itemBorderPen.Dispose()
      m_itemBorderPen = Nothing
      m_itemBrush.Dispose()
      m_itemBrush = Nothing

      g.Dispose()
      g = Nothing

    End If

  End Sub
  ''' <summary>
  ''' Y is the entry's top in the items bitmap; the caller must already have created the brushes,
  ''' the pen and the gradient bitmaps.
  ''' </summary>
  Private Sub DrawNewsItem(ByVal item As Integer, ByVal g As Graphics, ByVal Y As Integer)
    Dim tmp As CNewsItem = CType(m_news.Item(item + 1), CNewsItem)

    Dim rect As New RectangleF(0, Y, m_itemsbuf.Width, m_itemsHeights(item))
    With rect
      ' Width and height less one keep the 1-pixel border inside the entry's rectangle.
      g.FillRectangle(m_itemBrush, CInt(.X), CInt(.Y), CInt(.Width) - 1, CInt(.Height) - 1)
      g.DrawRectangle(m_itemBorderPen, CInt(.X), CInt(.Y), CInt(.Width) - 1, CInt(.Height) - 1)
      ' The 1-pixel-wide gradient is stretched across the entry as the date band.
      g.DrawImage(m_titleBackImage, New Rectangle(CInt(.X) + 1, CInt(.Y) + 1, CInt(.Width) - 2, m_dateHeight), New Rectangle(0, 0, m_titleBackImage.Width, m_titleBackImage.Height), GraphicsUnit.Pixel)
      ' Indent of 4 pixels on each side for the text.
      .X += 4
      .Width -= 8
      If Not m_titleIcon Is Nothing Then
        ' Centered vertically in the date band and drawn through m_titleIconAttr, so its color key
        ' applies.
        g.DrawImage(m_titleIcon, New Rectangle(CInt(.X), CInt(.Y) + (m_dateHeight - m_titleIcon.Height) \ 2, m_titleIcon.Width, m_titleIcon.Height), 0, 0, m_titleIcon.Width, m_titleIcon.Height, GraphicsUnit.Pixel, m_titleIconAttr)
        .X += m_titleIcon.Width + 2
      End If
      Dim s As SizeF = g.MeasureString(tmp.NewsDate, m_dateFont)
      .Height = s.Height
      .Y += 4
      g.DrawString(tmp.NewsDate, m_dateFont, m_dateBrush, rect)
      ' Title and description start at the left indent again, not to the right of the icon.
      .X = 4
      ' Moves past the date text plus 4, which with the 4 above lands about at the bottom of the
      ' date band, since m_dateHeight is the text height plus 8.
      .Y += (.Height + 4)
      ' Drawing into a rectangle lets the title wrap within the height estimated for it.
      .Height = m_titleHeights(item)
      g.DrawString(tmp.Title, m_titleFont, m_titleBrush, rect)

      If tmp.Description.Length > 0 Then
        .Y += (.Height + 2)
        .Height = 1
        ' A 1-pixel line half the entry's width separates the title from the description.
        g.DrawImage(m_delimiterImage, New Rectangle(CInt(.X), CInt(.Y), m_delimiterImage.Width, m_delimiterImage.Height), New Rectangle(0, 0, m_delimiterImage.Width, m_delimiterImage.Height), GraphicsUnit.Pixel)
        .Y += .Height
        .Height = m_descriptionHeights(item)
        g.DrawString(tmp.Description, m_descriptionFont, m_descriptionBrush, rect)
      End If
    End With
    tmp = Nothing
  End Sub

  'Select item
  Private Sub SelectItem(ByVal bSelected As Boolean)
    'Assign brushes to highlight/unhighlight item
    If bSelected Then
      ' Only the date text color is shared by both palettes; every other color switches between
      ' the selected and the normal properties.
      m_itemBrush = New SolidBrush(m_itemSelectedBackColor)
      m_itemBorderPen = New Pen(m_itemSelectedBorderColor)
      m_dateBrush = New SolidBrush(m_dateColor)
      m_titleBrush = New SolidBrush(m_itemSelectedForeColor)
      m_descriptionBrush = New SolidBrush(m_itemSelectedForeColor)
      m_titleBackImage = (New CVerticalDoubleGradientBitmap(m_dateHeight, m_itemSelectedBorderColor, m_dateBackColor)).GetBitmap
      m_delimiterImage = (New CHorizontalGradientBitmap(m_itemsbuf.Width \ 2, m_descriptionColor, m_itemSelectedBackColor)).GetBitmap
    Else
      m_itemBrush = New SolidBrush(m_itemBackColor)
      m_itemBorderPen = New Pen(m_itemBorderColor)
      m_dateBrush = New SolidBrush(m_dateColor)
      m_titleBrush = New SolidBrush(m_titleColor)
      m_descriptionBrush = New SolidBrush(m_descriptionColor)
      m_titleBackImage = (New CVerticalDoubleGradientBitmap(m_dateHeight, m_itemBorderColor, m_dateBackColor)).GetBitmap
      m_delimiterImage = (New CHorizontalGradientBitmap(m_itemsbuf.Width \ 2, m_descriptionColor, m_itemBackColor)).GetBitmap
    End If

    ' Draws straight into the items bitmap, so the change lasts until the next RefreshContent.
    ' m_itemsbuf must exist and m_selectedItem must be a valid index.
    Dim g As Graphics = Graphics.FromImage(m_itemsbuf)

    Dim i As Integer
    Dim starty As Integer = 0
    ' Top of the entry: the heights and gaps of all entries above it.
    For i = 0 To m_selectedItem - 1
      starty += m_itemsHeights(i)
      starty += m_delimiterSpace
    Next i

    If bSelected Then
      ' If the entry's bottom is below the visible area, or it is the last entry, scroll so its
      ' bottom plus the gap meets the bottom of the view. An entry at 400 with height 120, gap 1,
      ' view 302 and Value 0 gives 520 > 300, so Value becomes 521 - 302 + 1 = 220.
      If (((starty + m_itemsHeights(m_selectedItem)) > (m_sb.Value + Me.Height - 2)) Or (m_selectedItem = m_news.Count - 1)) Then
        ' Content shorter than the view gives a negative value, which the scrollbar refuses.
        m_sb.Value = Math.Max(0, (starty + m_itemsHeights(m_selectedItem) + m_delimiterSpace) - Me.Height + 1)
      End If

      'Bring SELECTED ITEM into view
      If starty < m_sb.Value Then
        ' Checked after the bottom rule, so an entry taller than the view shows its top.
        m_sb.Value = starty
      End If
    End If

    ' Only this one entry is redrawn; callers deselect the old entry first, then move the index
    ' and select the new one.
    DrawNewsItem(m_selectedItem, g, starty)
    g.Dispose()

    'Free Brushes
    m_titleBackImage.Dispose()
    m_titleBackImage = Nothing
    m_delimiterImage.Dispose()
    m_delimiterImage = Nothing
    m_descriptionBrush.Dispose()
    m_descriptionBrush = Nothing
    m_titleBrush.Dispose()
    m_titleBrush = Nothing
    m_dateBrush.Dispose()
    m_dateBrush = Nothing
    m_itemBorderPen.Dispose()
    m_itemBorderPen = Nothing
    m_itemBrush.Dispose()
    m_itemBrush = Nothing

    'Repaint
    Me.Invalidate()

  End Sub
#End Region

#Region " Overrides "

  ''' <summary>
  ''' Copies the visible slice of the items bitmap into the control-sized buffer at (1,1), then
  ''' draws the buffer in one call so the whole control is covered at once.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    CreateMemoryBitmap(e.Graphics)

    'Clear memory buffer
    Dim g As Graphics = Graphics.FromImage(m_buf)

    g.Clear(Me.BackColor)

    'Draw current portion of the items buffer
    If Not m_itemsbuf Is Nothing Then
      Dim start As Integer
      ' Uses Value while more than a view's height remains below it; otherwise shows the bottom of
      ' the items bitmap.
      If ((m_itemsbuf.Height - m_sb.Value) > (Me.Height - 2)) Then
        start = m_sb.Value
      Else
        ' Items shorter than the view start at its top.
        start = Math.Max(0, m_itemsbuf.Height - Me.Height + 2)
      End If
      ' The source slice is as wide as the area left of the scrollbar and two pixels shorter than
      ' the control.
      g.DrawImage(m_itemsbuf, 1, 1, New Rectangle(0, start, Me.Width - m_sb.Width - 2, Me.Height - 2), GraphicsUnit.Pixel)
    End If

    'Draw memory buffer
    e.Graphics.DrawImage(m_buf, 0, 0)   'Blit !

    'Free memory buffer
    g.Dispose()
    g = Nothing
  End Sub
  ''' <summary>
  ''' OnPaint fills the whole control from its buffer, so skipping the background erase avoids a
  ''' blank frame between the two.
  ''' </summary>
  Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    'Do Nothing.....We do not want the bg to be cleared right away
  End Sub
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    m_news = Nothing
    MyBase.Dispose(disposing)
  End Sub
#End Region

#Region " Events "
  Private Sub m_sb_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_sb.ValueChanged
    ' OnPaint reads the new Value to choose the slice.
    Invalidate()
  End Sub
  'Resize
  Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
    MyBase.OnResize(e)
    ' Entries are not measured again here, so their wrapping follows the old width until
    ' RefreshContent; only the scroll range is updated for the new height.
    m_sb.Bounds = New Rectangle(ClientRectangle.Width - 6, 0, 6, ClientRectangle.Height)

    If Not m_itemsbuf Is Nothing Then
      ResetScrollBar(m_itemsbuf.Height)
    End If
  End Sub
#Region " Key Presses "
  ''' <summary>
  ''' Up and Down come to KeyDown instead of moving the focus to another control.
  ''' </summary>
  Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
    If keyData = Windows.Forms.Keys.Up OrElse keyData = Windows.Forms.Keys.Down Then Return True
    Return MyBase.IsInputKey(keyData)
  End Function
  ''' <summary>
  ''' Up and Down stop at the first and last items, and Down waits for RefreshContent to select one.
  ''' Enter reports the selected item.
  ''' </summary>
  Private Sub CNewsView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    'Handle key presses
    Select Case e.KeyCode
      Case Windows.Forms.Keys.Up
        If m_selectedItem > 0 Then
          ' Unhighlight while m_selectedItem still names the old entry, since SelectItem draws the
          ' entry at that index.
          SelectItem(False)
          m_selectedItem -= 1
          SelectItem(True)
        End If
      Case Windows.Forms.Keys.Down
        If m_selectedItem > -1 AndAlso m_selectedItem < m_news.Count - 1 Then
          SelectItem(False)
          m_selectedItem += 1
          SelectItem(True)
        End If
      Case Windows.Forms.Keys.Enter
        If m_selectedItem > -1 Then
          RaiseEvent OnNewsItemClicked(CType(m_news.Item(m_selectedItem + 1), CNewsItem))
        End If
    End Select
  End Sub
#End Region

#End Region

End Class
End Namespace
