' Orders port names for sorting. Names are first grouped by a known prefix in a fixed rank, then
' compared within a group in a natural order where runs of digits compare by numeric value. The
' generic class adapts the non-generic comparer to objects that expose PortName. CompareInternal
' finds the group and strips the prefix, and ComparePortNumber walks the remainders character by
' character. It hands each pair of digit runs to CompareNum, which uses ScanNumEnd to find where
' each run and its first non-zero digit lie. For example, COM9, COM10, LIN-LL2 and USB-LL1 sort in
' that order.
Imports GarroVik.Communication.USBClassLibrary

Namespace GarroVik.Communication
Public Class PortTypeComparer(Of T As {IPort})
    Implements IComparer(Of T)

    Private oComparer As PortTypeComparer

    Public Sub New()
        oComparer = New PortTypeComparer
    End Sub

    Public Function Compare(x As T, y As T) As Integer Implements System.Collections.Generic.IComparer(Of T).Compare
        ' Reads PortName from both arguments before any null check, so x and y must not be
        ' Nothing.
        Return oComparer.Compare(x.PortName, y.PortName)
    End Function

End Class

Public Class PortTypeComparer
    Implements IComparer

    ''' <summary>
    ''' Rank per prefix. "LIN-LL" comes after "LIN" in the list, so "LIN-LL5" ends up in group 3
    ''' rather than 2. Names matching no prefix get 99 and sort after every listed group.
    ''' </summary>
    Private lstPrefixOrder As New List(Of Tuple(Of String, Integer)) From
            {New Tuple(Of String, Integer)("COM", 1),
             New Tuple(Of String, Integer)("LIN", 2),
             New Tuple(Of String, Integer)("LIN-LL", 3),
             New Tuple(Of String, Integer)("USB-LL", 4),
             New Tuple(Of String, Integer)("DMS-PCIA", 5),
             New Tuple(Of String, Integer)("USNIFF", 6)}

    Public Function Compare(x As Object, y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return CompareInternal(x, y)
    End Function

    Private Function CompareInternal(o1 As Object, o2 As Object) As Integer
        Dim s1, s2, sRest1, sRest2 As String
        Dim order1, order2 As Integer
        ' do cheap comparisons first
        If (o1 Is Nothing) And (o2 Is Nothing) Then
            Return 0
        ElseIf (o1 Is Nothing) Then
            Return -1
        ElseIf (o2 Is Nothing) Then
            Return 1
        Else
            s1 = o1.ToString()
            s2 = o2.ToString()
            sRest1 = s1
            sRest2 = s2
            ' compare their prefixes
            ' by default everything belongs to group '99' which is 
            ' sorted alphabetically
            order1 = 99
            order2 = 99
            ' Every prefix is tested and the last match wins. The StartsWith test ignores case,
            ' but Replace does not and removes every occurrence. So "LIN-LL5" leaves "5", while
            ' "lin-ll5" keeps its full text as the rest.
            lstPrefixOrder.ForEach(
                Sub(o)
                    If (s1.ToUpper.StartsWith(o.Item1.ToUpper)) Then
                        order1 = o.Item2
                        sRest1 = s1.Replace(o.Item1, "")
                    End If
                    If (s2.ToUpper.StartsWith(o.Item1.ToUpper)) Then
                        order2 = o.Item2
                        sRest2 = s2.Replace(o.Item1, "")
                    End If
                End Sub)
            If (order1 < order2) Then
                Return -1
            ElseIf (order1 > order2) Then
                Return 1
            Else    ' order1 = order2
                ' Within one group only the rests are compared, so "COM10" against "COM9" compares
                ' "10" with "9".
                Return ComparePortNumber(sRest1, sRest2)
            End If
        End If
    End Function

    ''' <summary>
    ''' An empty rest sorts first. A rest starting with a letter or digit sorts after one starting
    ''' with any other character. Otherwise both strings are walked in step: digit runs compare as
    ''' numbers, letters compare ignoring case, and other characters compare by code. A non-letter
    ''' comes before a letter and a digit before a non-digit. When one string runs out first, it
    ''' sorts first.
    ''' </summary>
    Private Function ComparePortNumber(ByVal s1 As String, ByVal s2 As String) As Integer
        Dim result As Integer
        If s1.Equals(String.Empty) AndAlso s2.Equals(String.Empty) Then
            ' Handle simple cases
            result = 0
        ElseIf s1.Equals(String.Empty) Then
            result = -1
        ElseIf s2.Equals(String.Empty) Then
            result = 1
        Else
            Dim numberCase1 As Boolean = Char.IsLetterOrDigit(s1, 0)
            Dim numberCase2 As Boolean = Char.IsLetterOrDigit(s2, 0)
            If numberCase1 AndAlso Not numberCase2 Then
                result = 1
            ElseIf Not numberCase1 AndAlso numberCase2 Then
                result = -1
            Else ' Both letters or digits.
                Dim idx1 As Integer = 0
                Dim idx2 As Integer = 0
                Dim temp_result As Integer = 0
                ' headline "ComPort47" + "ComPort9"
                Do
                    Dim number1 As Boolean = Char.IsDigit(s1, idx1)
                    Dim number2 As Boolean = Char.IsDigit(s2, idx2)
                    ' Not both numbers.
                    If (Not number1 AndAlso Not number2) Then
                        Dim is_letter_1 As Boolean = Char.IsLetter(s1, idx1)
                        Dim is_letter_2 As Boolean = Char.IsLetter(s2, idx2)
                        If (is_letter_1 AndAlso is_letter_2) OrElse Not is_letter_1 AndAlso Not is_letter_2 Then
                            ' Both letters or both not letters
                            If (is_letter_1 AndAlso is_letter_2) Then
                                ' Both letters: compare ignoring character case
                                temp_result = Char.ToLower(s1(idx1)).CompareTo(Char.ToLower(s2(idx2)))
                            Else
                                ' Both special characters
                                temp_result = s1(idx1).CompareTo(s2(idx2))
                            End If
                            If temp_result <> 0 Then
                                result = temp_result
                                Exit Do
                            End If
                        ElseIf Not is_letter_1 AndAlso is_letter_2 Then
                            result = -1
                            Exit Do
                        ElseIf is_letter_1 AndAlso Not is_letter_2 Then
                            result = 1
                            Exit Do
                        End If
                    ElseIf (number1 AndAlso number2) Then
                        ' CompareNum moves idx1 and idx2 to the last digit of their runs, so the
                        ' increments below step past each number. The two indices can differ
                        ' afterwards.
                        temp_result = CompareNum(s1, idx1, s2, idx2)
                        If (temp_result <> 0) Then
                            result = temp_result
                            Exit Do
                        End If
                    ElseIf number1 AndAlso Not number2 Then
                        result = -1
                        Exit Do
                    ElseIf Not number1 AndAlso number2 Then
                        result = 1
                        Exit Do
                    End If
                    ' Done handling integers.
                    idx1 += 1
                    idx2 += 1
                    If idx1 >= s1.Length AndAlso idx2 >= s2.Length Then
                        result = 0
                        Exit Do
                    ElseIf idx1 >= s1.Length Then
                        result = -1
                        Exit Do
                    ElseIf idx2 >= s2.Length Then
                        result = 1
                        Exit Do
                    End If
                Loop
            End If
        End If
        ComparePortNumber = result

    End Function

    ''' <summary>
    ''' The length of each number without leading zeros decides first, so "10" sorts after "9".
    ''' Equal lengths are compared digit by digit. If the digits are still equal, the run with more
    ''' leading zeros comes first, so "007" sorts before "7" and "000" before "0".
    ''' </summary>
    Private Function CompareNum(ByVal s1 As String, ByRef i1 As Integer, ByVal s2 As String, ByRef i2 As Integer) As Integer
        ' Find the start of the actual numbers.
        Dim int_end_1 As Integer = i1
        Dim int_end_2 As Integer = i2

        ' Find the end of the actual number.
        Dim int_NZStart_1 As Integer = i1
        Dim int_NZStart_2 As Integer = i2
        ScanNumEnd(s1, i1, int_end_1, int_NZStart_1)
        ScanNumEnd(s2, i2, int_end_2, int_NZStart_2)

        ' Get the length of the numbers without leading zeros.
        Dim len_1 As Integer = int_end_1 - int_NZStart_1
        Dim len_2 As Integer = int_end_2 - int_NZStart_2
        Dim lastInt_1 As Integer = i1
        Dim lastInt_2 As Integer = i2
        ' These ByRef results leave each index on the last digit of its run.
        i1 = int_end_1 - 1
        i2 = int_end_2 - 1

        ' If the lengths are different then the longer number is bigger
        If len_1 < len_2 Then
            Return -1
        ElseIf len_1 > len_2 Then
            Return 1
        End If

        ' Compare numbers digit-by-digit.
        Dim idx2 As Integer = int_NZStart_2
        For idx As Integer = int_NZStart_1 To i1
            Dim temp_result As Integer = s1(idx).CompareTo(s2(idx2))
            If temp_result <> 0 Then
                Return temp_result
            End If
            idx2 += 1
        Next

        ' If none of the digits are different then the
        ' number with the most leading zeros comes first.
        Dim zeros_1 As Integer = int_end_1 - lastInt_1
        Dim zeros_2 As Integer = int_end_2 - lastInt_2
        If (zeros_1 = zeros_2) Then
            Return 0 ' Same number of zeros
        ElseIf (zeros_1 > zeros_2) Then
            Return -1 ' More zeros in first number
        Else
            Return 1 ' More zeros in second number
        End If
    End Function

    ''' <summary>
    ''' Advances intEnd from intStart over consecutive digits, stopping at the first non-digit or at
    ''' the end of the string, and moves intNZStart past leading zeros. For "0070x" starting at 0,
    ''' intNZStart ends at 2 and intEnd at 4. For an all-zero run, intNZStart ends equal to intEnd.
    ''' </summary>
    Private Sub ScanNumEnd(ByVal s As String, ByVal intStart As Integer, ByRef intEnd As Integer, ByRef intNZStart As Integer)
        intNZStart = intStart
        intEnd = intStart
        Dim firstNumberIsNull As Boolean = True
        While Char.IsDigit(s, intEnd)
            ' Keep track of the first non-zero digit.
            If (firstNumberIsNull) Then
                If (s(intEnd).Equals("0"c)) Then
                    intNZStart += 1
                Else
                    firstNumberIsNull = False
                End If
            End If
            ' Move to the next character.
            intEnd += 1
            If (intEnd >= s.Length) Then
                Exit While
            End If
        End While
    End Sub
End Class
End Namespace
