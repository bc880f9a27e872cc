Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Sorts elements by SortingField using the supplied comparer. Descending multiplies the result
    ''' by -1.
    ''' </summary>
    Public Class clsFaultEntryComparer : Implements IComparer(Of IDataElement)
        ''' <summary>
        ''' Compares the SortingField values of two elements; any non-generic IComparer fits, such
        ''' as clsSystemTimeComparer for time texts.
        ''' </summary>
        Private oComparer As IComparer
        Private oDirection As System.ComponentModel.ListSortDirection

        Public Sub New(ByVal oComparer As IComparer, ByVal oSortOrder As System.ComponentModel.ListSortDirection)
            Me.oComparer = oComparer
            oDirection = oSortOrder
        End Sub

        Public Function Compare(ByVal x As Garrovik.CBCommunicationDataElement.IDataElement, ByVal y As Garrovik.CBCommunicationDataElement.IDataElement) As Integer Implements System.Collections.Generic.IComparer(Of Garrovik.CBCommunicationDataElement.IDataElement).Compare
            Dim oResult As Integer = 0
            Try
                ' Nothing is checked before the direction is applied, so Nothing elements sort
                ' first in both directions.
                If x Is Nothing AndAlso y Is Nothing Then
                    Return 0
                End If

                If x Is Nothing Then
                    Return -1
                End If

                If y Is Nothing Then
                    Return 1
                End If

                If x Is y Then
                    Return 0
                End If

                ' Elements that are not clsControlboxDataElement throw here. Any exception,
                ' including one from the inner comparer, returns 0, and the pair counts as equal.
                Dim xLink As clsControlboxDataElement = CType(x, clsControlboxDataElement)
                Dim yLink As clsControlboxDataElement = CType(y, clsControlboxDataElement)

                ' IIf returns Object, so CType turns the chosen 1 or -1 back into an Integer. For
                ' example, an inner result of 1 becomes -1 when the direction is Descending.
                oResult = oComparer.Compare(xLink.SortingField, yLink.SortingField) * CType(IIf(oDirection = System.ComponentModel.ListSortDirection.Ascending, 1, -1), Integer)
                Return oResult
            Catch ex As Exception
                Return oResult
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Compares system times of the form "31d 20:13:48": days first, then hours, minutes and
    ''' seconds, all numerically. Nothing and empty strings sort first.
    ''' </summary>
    Public Class clsSystemTimeComparer : Implements IComparer

        Public Sub New()
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            If x Is Nothing AndAlso y Is Nothing Then
                Return 0
            End If

            If x Is Nothing Then
                Return -1
            End If

            If y Is Nothing Then
                Return 1
            End If

            If x Is y Then
                Return 0
            End If

            ' Both sides are compared through ToString, so any object whose text has the time form
            ' can be sorted.
            Dim sDataX As String = x.ToString
            Dim sDataY As String = y.ToString

            If sDataX.Equals(String.Empty) AndAlso sDataY.Equals(String.Empty) Then
                Return 0
            End If

            If sDataX.Equals(String.Empty) Then
                Return -1
            End If

            If sDataY.Equals(String.Empty) Then
                Return 1
            End If

            ' Split uses the first listed separator when several match at one position, so "days"
            ' is listed before "day" and "d". This keeps "31days" from leaving "ays" behind.
            Dim C_SUB_DELIM_STRINGS() As String = {"days", "day", "d"}
            Dim C_DELIMS() As String = {":", ".", ","}

            'X:"31d 20:13:48"
            Dim sXValues() As String = sDataX.Replace(" ", "").Split(C_SUB_DELIM_STRINGS, StringSplitOptions.RemoveEmptyEntries)
            ' With spaces removed, "31d 20:13:48" becomes "31d20:13:48", which splits on "d" into
            ' {"31", "20:13:48"}.
            Dim sYValues() As String = sDataY.Replace(" ", "").Split(C_SUB_DELIM_STRINGS, StringSplitOptions.RemoveEmptyEntries)
            ' A text with no day part, such as "20:13:48", yields one element that contains a time
            ' delimiter, so a day of "0" is put in front of it. A lone "31" has no delimiter and
            ' stays a days-only value.
            If sXValues.Length = 1 AndAlso sXValues(0).IndexOfAny(":.,".ToCharArray) >= 0 Then sXValues = New String() {"0", sXValues(0)}
            If sYValues.Length = 1 AndAlso sYValues(0).IndexOfAny(":.,".ToCharArray) >= 0 Then sYValues = New String() {"0", sYValues(0)}

            Dim sXNums() As String = Nothing
            Dim sYNums() As String = Nothing
            ' An empty array comes from text made only of separators, such as "d".
            If sXValues.Length = 0 And sYValues.Length > 0 Then
                Return -1
            End If

            If sYValues.Length = 0 Then
                Return 1
            End If

            ' Days are compared as integers, so "9" sorts before "31".
            If Not sXValues(0).Equals(sYValues(0)) Then
                ' Non-numeric day text throws here and is not caught in this method. Under
                ' clsFaultEntryComparer the pair then counts as equal.
                Return CType(sXValues(0), Integer).CompareTo(CType(sYValues(0), Integer))
            End If

            ' When the days match but one side has no time part, the shorter array sorts first, so
            ' "31d" comes before "31d 01:00:00".
            If sXValues.Length < 2 OrElse sYValues.Length < 2 Then
                Return sXValues.Length.CompareTo(sYValues.Length)
            End If

            '0    1     2
            '20:13:48"
            sXNums = sXValues(1).Split(C_DELIMS, StringSplitOptions.RemoveEmptyEntries)
            sYNums = sYValues(1).Split(C_DELIMS, StringSplitOptions.RemoveEmptyEntries)

            ' A time part with fewer than three fields, such as "20:13", sorts before a full one,
            ' and two short ones count as equal at the check below.
            If (sXNums.Length < 3 And sYNums.Length >= 3) Then
                Return -1
            End If

            If sYNums.Length < 3 And sXNums.Length >= 3 Then
                Return 1
            End If

            If sXNums.Length < 3 Then
                Return 0
            End If
            Dim intTmp As Integer = 0
            ' Hours, then minutes, then seconds are compared as integers, so "20:13:48" against
            ' "20:9:00" gives 1 on the minutes. Any fourth field, such as the "5" in "48.5", is
            ' never compared.
            intTmp = CInt(sXNums(0)).CompareTo(CInt(sYNums(0)))
            If intTmp = 0 Then
                intTmp = CInt(sXNums(1)).CompareTo(CInt(sYNums(1)))
            End If

            If intTmp = 0 Then
                intTmp = CInt(sXNums(2)).CompareTo(CInt(sYNums(2)))
            End If

            ' The day texts are equal at this point, so a leading "-" on x means both days are
            ' negative. In that case the time-of-day order is reversed.
            If sXValues(0).StartsWith("-") Then
                intTmp = -intTmp
            End If

            Return intTmp
        End Function
    End Class
End Namespace
