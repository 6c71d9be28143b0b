Namespace BRAREREL.Stock
Friend Module YahooFormats

    'Yahoo.com real time load
    Public Function ConvertYahooRTTime(ByVal SDate As String, ByVal STime As String) As Date
        'Purpose: Converts a "STime" time, and an "SDate" date string 
        'to Date. This timezone will be real time in us
        Dim ItemPart() As String 'This will contain the date parts MM, dd, yyyy
        Dim ItemTimePart() As String 'This will contain the time parts hh:mm 
        Dim tmpTime As Integer() = New Integer() {0, 0}

        Try
            ' Quotes are stripped before splitting. The date is read as month/day/year, and the
            ' time as hour:minutes followed by am or pm.
            ItemPart = Split(Replace(SDate, """", ""), "/")
            ItemTimePart = Split(Replace(STime, """", ""), ":")

            ' For example, "4:05pm" splits into "4" and "05pm". Characters 3-4 are "pm", so the
            ' hour becomes 16 and the minutes are 5. Hour 12 counts as 0, so 12:30pm is 12:30.
            tmpTime(0) = Integer.Parse(ItemTimePart(0)) Mod 12
            If StrComp(Mid(ItemTimePart(1), 3, 2), "pm") = 0 Then tmpTime(0) += 12
            tmpTime(1) = Integer.Parse(Mid(ItemTimePart(1), 1, 2))
            Dim tmp As Date = DateSerial(CInt(ItemPart(2)), CInt(ItemPart(0)), CInt(ItemPart(1)))
            tmp = tmp.AddHours(tmpTime(0))
            tmp = tmp.AddMinutes(tmpTime(1))
            ConvertYahooRTTime = tmp
        Catch ex As Exception
            ' Any parse failure yields Date.MinValue, while ConvertYahooECNTime falls back to the
            ' current time instead.
            Return Date.MinValue
        End Try

    End Function
    'Yahoo.com end of day load
    Public Function ConvertYahooECNTime(ByVal SDate As String) As Date
        Dim ItemTimePart() As String
        Dim tmpTime() As Integer = New Integer() {0, 0}

        Try

            ' A leading digit means a trade time of today. Otherwise the text holds a month name
            ' and a day, and the time is set to 16:00 of the current year.
            If (IsNumeric(SDate.Substring(0, 1))) Then 'This is for the current date
                ItemTimePart = Split(SDate.Replace("""", ""), ":")

                tmpTime(0) = Integer.Parse(ItemTimePart(0)) Mod 12
                If String.Equals(ItemTimePart(1).Substring(2, 2), "pm") Then tmpTime(0) += 12
                tmpTime(1) = Integer.Parse(ItemTimePart(1).Substring(0, 2))
                Dim tmp As Date = Date.Now
                tmp = New Date(tmp.Year, tmp.Month, tmp.Day, tmpTime(0), tmpTime(1), 0)
                ConvertYahooECNTime = tmp
            Else 'End of day values
                tmpTime(0) = MonthNumber(SDate.Substring(1, 3))
                tmpTime(1) = Integer.Parse(SDate.Substring(4))
                Dim tmp As Date = Date.Now
                tmp = New Date(tmp.Year, tmpTime(0), tmpTime(1), 16, 0, 0)
                ConvertYahooECNTime = tmp
            End If
        Catch ex As Exception
            ' Unparsable input yields the current time.
            ConvertYahooECNTime = Date.Now
        End Try
    End Function
    'Returns a number from a string
    Public Function StrToNumber(ByRef Str As String) As Double
        Static LocalSeparator As String = String.Empty
        Try
            ' Found once per process: CStr(0.1D) gives "0.1" or "0,1", and its second character is
            ' the local decimal separator. Feed values written with a dot therefore parse under
            ' either culture.
            If LocalSeparator.Length = 0 Then LocalSeparator = Mid(CStr(0.1D), 2, 1)
            StrToNumber = Double.Parse(Str.Replace(".", LocalSeparator))
        Catch ex As Exception
            ' Unparsable text reads as zero.
            StrToNumber = 0.0
        End Try
    End Function
    'Gets the month numeric value from it's name
    Public Function MonthNumber(ByVal MonthName As String) As Integer
        Dim Temp As String = MonthName.ToLower
        If StrComp(Temp, "jan") = 0 Then Return 1
        If StrComp(Temp, "feb") = 0 Then Return 2
        If StrComp(Temp, "mar") = 0 Then Return 3
        If StrComp(Temp, "apr") = 0 Then Return 4
        If StrComp(Temp, "may") = 0 Then Return 5
        If StrComp(Temp, "jun") = 0 Then Return 6
        If StrComp(Temp, "jul") = 0 Then Return 7
        If StrComp(Temp, "aug") = 0 Then Return 8
        If StrComp(Temp, "sep") = 0 Then Return 9
        If StrComp(Temp, "oct") = 0 Then Return 10
        If StrComp(Temp, "nov") = 0 Then Return 11
        If StrComp(Temp, "dec") = 0 Then Return 12
        ' Unknown names fall back to the current month rather than failing.
        Return Date.Now.Month
    End Function


End Module
End Namespace
