' Shows a date as text in the current culture's short date pattern and lets the user edit one part
' at a time with digit keys. GetDelimiter and SelectNextPart walk that pattern to pick the day,
' month or year part. ParseInput folds typed digits into mDate, or into mPreDate while a year is
' unfinished. DrawDate highlights the selected part of mPreDate while focused. Left and Right
' change the part and drop pending input, Up and Down move focus among sibling inputs, and gaining
' focus resets editing to the day part.
Imports System.Globalization

Namespace BRAREREL.UI
Public Class CDateTimeInput
    Inherits System.Windows.Forms.Control

    Private Enum EditPartEnum
        EditPartDay
        EditPartMonth
        EditPartYear
    End Enum

    Public Enum InputMode
        Spell
        T9
        Numbers
        Text
    End Enum

    ''' <summary>
    ''' Raised after every digit key, even when a year digit has changed only mPreDate; setting
    ''' SelectedDate does not raise it.
    ''' </summary>
    Public Event DateChanged()

    Public Sub New()
        MyBase.New()

        BackColor = System.Drawing.SystemColors.Window
        ForeColor = System.Drawing.SystemColors.WindowText
        mSelectedBackColor = System.Drawing.SystemColors.Highlight
        mSelectedForeColor = System.Drawing.SystemColors.HighlightText
        Font = New Font("Nina", 11, FontStyle.Regular)
        ' -1 makes SelectNextPart start from the pattern's last character, so its first step wraps
        ' to index 0. The loop then steps until the day part is selected. For "dd/MM/yyyy" one
        ' step reaches the day.
        mCurrentSelection = -1
        Do
            SelectNextPart(True)
        Loop Until mEditPart = EditPartEnum.EditPartDay
        ' Both dates start equal, so no uncommitted year is pending.
        mDate = Now
        mPreDate = Now
    End Sub
#Region "Prop"
#Region "Public Prop"
    Public Property SelectedForeColor() As Color
        Get
            Return mSelectedForeColor
        End Get
        Set(ByVal Value As Color)
            mSelectedForeColor = Value
            Invalidate()
        End Set
    End Property
    Public Property SelectedBackColor() As Color
        Get
            Return mSelectedBackColor
        End Get
        Set(ByVal Value As Color)
            mSelectedBackColor = Value
            Invalidate()
        End Set
    End Property

    Public Property SelectedDate() As System.DateTime
        Get
            Return mDate
        End Get
        Set(ByVal Value As System.DateTime)
            ' Replaces both dates and discards partly typed digits, so the next key starts a fresh
            ' number.
            mDate = Value
            mPreDate = Value
            mUserInput = ""
            Invalidate()
        End Set
    End Property
#End Region
#Region "Private Prop"
    Private mSelectedForeColor As Color
    Private mSelectedBackColor As Color
    ''' <summary>
    ''' Selects which part receives digits and which part DrawDate highlights.
    ''' </summary>
    Private mEditPart As EditPartEnum
    ''' <summary>
    ''' Committed date, shown when unfocused and returned by SelectedDate.
    ''' </summary>
    Private mDate As DateTime
    ''' <summary>
    ''' Date shown while focused; during year entry it holds the typed year before mDate takes it.
    ''' </summary>
    Private mPreDate As DateTime
    ''' <summary>
    ''' Digits typed into the current part since the part last changed.
    ''' </summary>
    Private mUserInput As String
    ''' <summary>
    ''' Index in ShortDatePattern of the selected part's first character; -1 means start over from
    ''' the pattern's end.
    ''' </summary>
    Private mCurrentSelection As Integer
#End Region
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Sends the mode to the control window's first child (GW_CHILD), as mGlobals.SetInputMode
    ''' does. The enum position is the value sent, so reordering InputMode changes what is sent.
    ''' </summary>
    Public Shared Sub SetInputMode(ByVal ctrl As System.Windows.Forms.Control, ByVal mode As InputMode)
        Dim GW_CHILD As Integer = 5
        Dim WM_IME_CONTROL As UInt16 = Convert.ToUInt16(&HDE)

        Dim hWnd As IntPtr = ctrl.Handle

        Dim hChild As IntPtr = GetWindow(hWnd, GW_CHILD)

        ' wParam is zero and lParam carries the mode's ordinal, so Numbers sends 2.
        SendMessage(hChild, WM_IME_CONTROL, Convert.ToUInt16(0), Convert.ToUInt16(CInt(mode)))
    End Sub
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Moves mCurrentSelection to the character after the next delimiter at or after it, wrapping
    ''' to 0 when none is left. With "dd/MM/yyyy", forward steps go 0, 3, 6, then back to 0.
    ''' Backward skips two delimiters, which in a three-part pattern steps back one part: from 3,
    ''' the search finds 5, then nothing, so it lands on 0.
    ''' </summary>
    Private Sub SelectNextPart(ByVal forward As Boolean)
        Dim default_format As DateTimeFormatInfo = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
        Dim Delim As String = GetDelimiter(default_format.ShortDatePattern)
        Dim RightChar As Integer
        Dim sShortDatePattern As String
        Dim sTest As String

        Try
            ' Find the next set of 'M', 'd' or 'y' characters
            sShortDatePattern = default_format.ShortDatePattern

            If mCurrentSelection = -1 Then
                mCurrentSelection = sShortDatePattern.Length - 1
            End If

            RightChar = sShortDatePattern.IndexOf(Delim, mCurrentSelection)
            If forward = False Then
                ' If the first search found nothing, RightChar + 1 is 0, so this finds the first
                ' delimiter.
                RightChar = sShortDatePattern.IndexOf(Delim, RightChar + 1)
            End If

            If RightChar = -1 Then
                mCurrentSelection = 0
            Else
                mCurrentSelection = RightChar + 1
            End If

            sTest = sShortDatePattern.Substring(mCurrentSelection, 1)

            ' If the character is none of d, M or y, mEditPart keeps its old value.
            If sTest = "d" Then
                mEditPart = EditPartEnum.EditPartDay
            ElseIf sTest = "M" Then
                mEditPart = EditPartEnum.EditPartMonth
            ElseIf sTest = "y" Then
                mEditPart = EditPartEnum.EditPartYear
            End If
        Catch ex As Exception
            MsgBox("SelectNextPart: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Needs Parent to be set. Walks the parent's controls in a circle until it reaches a
    ''' CDateTimeInput, TextBox or ComboBox, and can land on this control again if it is the only
    ''' one.
    ''' </summary>
    Private Sub SelectNextControl(ByVal forward As Boolean)
        Dim index As Integer
        Dim tryAgain As Boolean

        index = Parent.Controls.IndexOf(Me)
        tryAgain = False
        Do
            If forward Then
                If index < Parent.Controls.Count - 1 Then
                    index += 1
                Else
                    index = 0
                End If
            Else
                If index > 0 Then
                    index -= 1
                Else
                    index = Parent.Controls.Count - 1
                End If
            End If

            ' Compares exact types, so subclasses of these controls are skipped.
            tryAgain = Not ((Parent.Controls(index).GetType() Is GetType(CDateTimeInput)) Or (Parent.Controls(index).GetType() Is GetType(System.Windows.Forms.TextBox)) Or (Parent.Controls(index).GetType() Is GetType(System.Windows.Forms.ComboBox)))
        Loop Until tryAgain = False

        Parent.Controls(index).Focus()
    End Sub
#End Region

#Region "Protected Functions"
    ''' <summary>
    ''' Left empty because DrawDate clears with BackColor itself.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        DrawDate(e.Graphics)
    End Sub
    Private Sub DrawDate(ByVal g As Graphics)
        Dim sPart As String = String.Empty
        Dim default_format As DateTimeFormatInfo = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
        Dim Delim As String
        Dim FocusedPattern As String
        Dim LeftChar As Integer
        Dim RightChar As Integer
        Dim PartLength As Integer
        Dim PartStart As Integer
        Dim DateText As String
        Dim TempStr As String
        Dim X As Single
        Dim Y As Single
        Dim TextSize As System.Drawing.Size

        Try
            g.Clear(BackColor)
            If Focused = True Then
                g.DrawRectangle(New System.Drawing.Pen(ForeColor), 0, 0, Width - 1, Height - 1)

                FocusedPattern = default_format.ShortDatePattern
                ' Widens the year to four digits so a partly typed year shows padded. Year 2 shows
                ' as "0002".
                If FocusedPattern.IndexOf("yyyy") = -1 Then
                    If FocusedPattern.IndexOf("yy") <> -1 Then
                        FocusedPattern = FocusedPattern.Replace("yy", "yyyy")
                    ElseIf FocusedPattern.IndexOf("y") <> -1 Then
                        FocusedPattern = FocusedPattern.Replace("y", "yyyy")
                    End If
                End If
                DateText = mPreDate.ToString(FocusedPattern)

                ' Find first part of string
                Delim = GetDelimiter(default_format.ShortDatePattern)
                ' These pattern positions only tell which part comes first or second. Widths are
                ' then taken from DateText, because "d" can render one or two digits.
                LeftChar = default_format.ShortDatePattern.IndexOf(Delim)
                RightChar = default_format.ShortDatePattern.IndexOf(Delim, LeftChar + 1)

                ' Mark the edit part
                Select Case mEditPart
                    Case EditPartEnum.EditPartDay
                        sPart = "d"
                    Case EditPartEnum.EditPartMonth
                        sPart = "M"
                    Case EditPartEnum.EditPartYear
                        sPart = "y"
                End Select
                ' For "M/d/yyyy" with day 15 selected and DateText "3/15/2024", the second branch
                ' gives PartStart 2 and PartLength 2, which selects "15".
                If default_format.ShortDatePattern.Substring(0, 1).Equals(sPart) Then
                    PartStart = 0
                    PartLength = DateText.IndexOf(Delim)
                ElseIf default_format.ShortDatePattern.Substring(LeftChar + 1, 1).Equals(sPart) Then
                    LeftChar = DateText.IndexOf(Delim)
                    RightChar = DateText.IndexOf(Delim, LeftChar + 1)
                    PartStart = LeftChar + 1
                    PartLength = RightChar - LeftChar - 1
                Else
                    LeftChar = DateText.IndexOf(Delim)
                    RightChar = DateText.IndexOf(Delim, LeftChar + 1)
                    PartStart = RightChar + 1
                    PartLength = DateText.Length - RightChar - 1
                End If

                X = 2
                ' Centres the text vertically.
                Y = Convert.ToInt32(Height - g.MeasureString(DateText, Font).Height) \ 2

                If PartStart > 0 Then
                    sPart = DateText.Substring(0, PartStart)
                    g.DrawString(sPart, Font, New SolidBrush(ForeColor), X, Y)
                    X += g.MeasureString(sPart, Font).Width
                End If
                sPart = DateText.Substring(PartStart, PartLength)
                TextSize = g.MeasureString(sPart, Font).ToSize
                ' Paints the highlight box at the measured size of the selected part before
                ' drawing its text.
                g.FillRectangle(New SolidBrush(mSelectedBackColor), Convert.ToInt32(X), Convert.ToInt32(Y), TextSize.Width, TextSize.Height)
                g.DrawString(sPart, Font, New SolidBrush(mSelectedForeColor), X, Y)
                X += TextSize.Width

                If PartStart + PartLength < DateText.Length Then
                    sPart = DateText.Substring(PartStart + PartLength)
                    g.DrawString(sPart, Font, New SolidBrush(ForeColor), X, Y)
                    X += g.MeasureString(sPart, Font).Width
                End If
            Else
                ' When unfocused, only the committed mDate is shown, so an unfinished year
                ' disappears.
                TempStr = mDate.ToString(default_format.ShortDatePattern)
                TextSize = g.MeasureString(TempStr, Font).ToSize
                g.DrawString(TempStr, Font, New SolidBrush(ForeColor), 0, (Height - TextSize.Height) \ 2)
            End If
        Catch ex As Exception
            MsgBox("DrawDate: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Left and Right come to KeyDown instead of moving the focus to another control.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Left OrElse keyData = Keys.Right Then Return True
        Return MyBase.IsInputKey(keyData)
    End Function
    ''' <summary>
    ''' Up and Down move focus among sibling inputs. Left and Right change the part and discard
    ''' typed digits, and resetting mPreDate also drops an uncommitted year.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)

        Select Case e.KeyCode
            Case Keys.Up
                SelectNextControl(False)
                e.Handled = True
            Case Keys.Down
                SelectNextControl(True)
                e.Handled = True
            Case Keys.Left
                SelectNextPart(False)
                mUserInput = ""
                mPreDate = mDate
                Invalidate()
            Case Keys.Right
                SelectNextPart(True)
                mUserInput = ""
                mPreDate = mDate
                Invalidate()
        End Select
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Only digit characters reach ParseInput.
        If IsNumeric(e.KeyChar) Then
            ParseInput(e.KeyChar)
            Invalidate()
            RaiseEvent DateChanged()
        End If
    End Sub

    ''' <summary>
    ''' Appends the digit to mUserInput and reads the whole buffer as a number. A value too large
    ''' for the part restarts the buffer with only the new digit.
    ''' </summary>
    Private Sub ParseInput(ByVal ch As Char)
        Dim i As Integer

        mUserInput &= ch

        i = Int32.Parse(mUserInput)
        ' A leading zero stays in the buffer and changes nothing, so "0" then "5" gives 5.
        If i = 0 Then
            Exit Sub
        End If

        Select Case mEditPart
            Case EditPartEnum.EditPartDay
                ' In a 30-day month, "3" then "5" makes 35, which is too big, so the day becomes 5
                ' and the buffer becomes "5".
                If i > DateTime.DaysInMonth(mDate.Year, mDate.Month) Then
                    i = Int32.Parse(ch)
                    If i = 0 Then
                        i = mDate.Day
                        mUserInput = i.ToString
                    Else
                        mUserInput = ch
                    End If
                End If
                mDate = New DateTime(mDate.Year, mDate.Month, i)
                mPreDate = mDate
            Case EditPartEnum.EditPartMonth
                If i > 12 Then
                    i = Int32.Parse(ch)
                    If i = 0 Then
                        i = mDate.Month
                        mUserInput = i.ToString
                    Else
                        mUserInput = ch
                    End If
                    mUserInput = ch
                End If

                ' Clamps the day to the new month's length. Jan 31 with month 2 becomes Feb 28, or
                ' Feb 29 in a leap year.
                If DateTime.DaysInMonth(mDate.Year, i) < mDate.Day Then
                    mDate = New DateTime(mDate.Year, i, DateTime.DaysInMonth(mDate.Year, i))
                Else
                    mDate = New DateTime(mDate.Year, i, mDate.Day)
                End If
                mPreDate = mDate
            Case EditPartEnum.EditPartYear
                ' Digits accumulate until the number passes 2999. "2024" followed by "1" restarts
                ' the buffer at "1".
                If i > 2999 Then
                    i = Int32.Parse(ch)
                    If i = 0 Then
                        i = mDate.Year
                        mUserInput = i.ToString
                    Else
                        mUserInput = ch
                    End If
                End If

                ' Clamps Feb 29 to Feb 28 when the typed year is not a leap year.
                If DateTime.DaysInMonth(i, mDate.Month) < mDate.Day Then
                    mPreDate = New DateTime(i, mDate.Month, DateTime.DaysInMonth(i, mDate.Month))
                Else
                    mPreDate = New DateTime(i, mDate.Month, mDate.Day)
                End If

                ' The year goes into mDate only once four digits are typed; shorter entries change
                ' only mPreDate.
                If mUserInput.Length = 4 Then
                    mDate = mPreDate
                End If
        End Select
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        ' Repaints so the unfocused style with mDate replaces the highlight.
        Invalidate()
    End Sub
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        SetInputMode(Me, InputMode.Numbers)
        mUserInput = ""
        mPreDate = mDate
        ' Starting from -1 and stepping until day is selected always begins editing at the day
        ' part.
        mCurrentSelection = -1
        Do
            SelectNextPart(True)
        Loop Until mEditPart = EditPartEnum.EditPartDay
        Invalidate()
    End Sub

#End Region

    ''' <summary>
    ''' Returns the first character of the pattern that is not M, y or d, or the last character if
    ''' all of them are. "dd/MM/yyyy" stops at index 2 and returns "/".
    ''' </summary>
    Private Function GetDelimiter(ByVal pattern As String) As String
        Dim ch As Char
        Dim ichar As Integer = 0

        Do
            ch = pattern.Substring(ichar).ToCharArray()(0)
            ichar += 1
        Loop While (ch = "M"c Or ch = "y"c Or ch = "d"c) And ichar < pattern.Length

        Return pattern.Substring(ichar - 1, 1)
    End Function


    ''' <summary>
    ''' Windows CE system library entry points used only by SetInputMode.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint:="GetWindow")> _
    Private Shared Function GetWindow(ByVal hWnd As IntPtr, ByVal uCmd As Integer) As IntPtr
    End Function

    <System.Runtime.InteropServices.DllImport("coredll.dll", EntryPoint:="SendMessage")> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInt16, ByVal wParam As UInt16, ByVal lParam As UInt16) As UInt16
    End Function

End Class
End Namespace
