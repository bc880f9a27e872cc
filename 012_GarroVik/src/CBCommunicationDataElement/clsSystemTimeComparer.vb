Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Orders objects by their text read as a day and time span, so "2 days 01:00:00" sorts after
    ''' "1 day 23:59:59"; CInt throws when a day or time field is not numeric.
    ''' </summary>
    Public Class clsSystemTimeComparer
        Implements IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            ' Nothing sorts before any object, and the same instance counts as equal.
            If x Is Nothing AndAlso y Is Nothing Then Return 0
            If x Is Nothing Then Return -1
            If y Is Nothing Then Return 1
            If x Is y Then Return 0

            Dim sOne As String = x.ToString
            Dim sTwo As String = y.ToString
            ' Empty text sorts before any non-empty text.
            If sOne.Equals(String.Empty) AndAlso sTwo.Equals((String.Empty)) Then Return 0
            If sOne.Equals(String.Empty) Then Return -1
            If sTwo.Equals(String.Empty) Then Return 1

            Dim sDays() As String = New String() {"days", "day", "d"}
            Dim sTimes() As String = New String() {":", ".", ","}

            ' Spaces are removed, then the text is split at the day word: "3 days 04:05:06" gives
            ' "3" and "04:05:06".
            Dim oOneDays() As String = sOne.Replace(" ", "").Split(sDays, StringSplitOptions.RemoveEmptyEntries)
            Dim oTwoDays() As String = sTwo.Replace(" ", "").Split(sDays, StringSplitOptions.RemoveEmptyEntries)
            ' A single part holding a time separator is a time with no day count, so "04:05:06"
            ' becomes {"0", "04:05:06"}.
            If oOneDays.Length = 1 AndAlso oOneDays(0).IndexOfAny(New Char() {":"c, "."c, ","c}) >= 0 Then oOneDays = New String() {"0", oOneDays(0)}
            If oTwoDays.Length = 1 AndAlso oTwoDays(0).IndexOfAny(New Char() {":"c, "."c, ","c}) >= 0 Then oTwoDays = New String() {"0", oTwoDays(0)}
            ' A single part without a separator is a day count alone, so "3days" becomes {"3",
            ' ""}.
            If oOneDays.Length = 1 Then oOneDays = New String() {oOneDays(0), String.Empty}
            If oTwoDays.Length = 1 Then oTwoDays = New String() {oTwoDays(0), String.Empty}

            ' Text made only of day words splits into nothing and sorts first.
            If oOneDays.Length = 0 And oTwoDays.Length > 0 Then Return -1
            If oTwoDays.Length = 0 Then Return 1

            ' Differing day texts compare numerically; equal ones fall through to the time fields.
            If Not oOneDays(0).Equals(oTwoDays(0)) Then Return CInt(oOneDays(0)).CompareTo(CInt(oTwoDays(0)))

            ' Time fields split at a colon, period or comma, so "04:05.06" still gives three
            ' fields.
            Dim oOneTimes() As String = oOneDays(1).Split(sTimes, StringSplitOptions.RemoveEmptyEntries)
            Dim oTwoTimes() As String = oTwoDays(1).Split(sTimes, StringSplitOptions.RemoveEmptyEntries)

            ' A time part with fewer than three fields sorts before a complete one.
            If oOneTimes.Length < 3 And oTwoTimes.Length >= 3 Then Return -1
            If oTwoTimes.Length < 3 And oOneTimes.Length >= 3 Then Return 1
            ' The day texts are equal here, so two incomplete times count as equal.
            If oOneTimes.Length < 3 Then Return 0

            ' If a day text is negative, the result is inverted: for "-1 day 02:00:00" against "-1
            ' day 03:00:00", the hours give -1, which becomes 1.
            Dim bNegative As Boolean = oOneDays(0).StartsWith("-") Or oTwoDays(0).StartsWith("-")

            Dim iCompare As Integer = 0
            ' The day texts are equal here, so this gives 0 and the time fields decide.
            iCompare = CInt(oOneDays(0)).CompareTo(CInt(oTwoDays(0)))
            ' Fields compare as integers, so "4" equals "04".
            If iCompare = 0 Then iCompare = CInt(oOneTimes(0)).CompareTo(CInt(oTwoTimes(0)))
            If iCompare = 0 Then iCompare = CInt(oOneTimes(1)).CompareTo(CInt(oTwoTimes(1)))
            If iCompare = 0 Then iCompare = CInt(oOneTimes(2)).CompareTo(CInt(oTwoTimes(2)))
            If bNegative Then iCompare = -iCompare
            Return iCompare

        End Function
    End Class
End Namespace
