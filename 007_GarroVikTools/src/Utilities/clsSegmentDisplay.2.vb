' Turns raw segment-display bytes into characters and then tidies the decoded handset text.
' DecodeDigit maps one segment pattern to one character. It has no S or O, so those letters come
' out as 5 and 0, and PostProcessHandsetDisplay rewrites the known strings that use them. Text
' with no letter, digit or hyphen is blanked, except the all-space three- and four-character
' strings.
Imports System.Security.Policy

Namespace Utilities
Public Class clsSegmentDisplay
    Public Shared Function DecodeDigit(ByVal SegmentData As Byte) As String

        ' Only the low seven bits are compared, so the high bit does not affect the result, and
        ' any unlisted pattern gives a question mark.
        Select Case (SegmentData And &H7F)
            Case &H0
                Return " " 'space
            Case &H40
                Return "-"
            Case &H3F
                Return "0"
            Case &H6
                Return "1"
            Case &H5B
                Return "2"
            Case &H4F
                Return "3"
            Case &H66
                Return "4"
            Case &H6D
                Return "5"
            Case &H7D
                Return "6"
            Case &H7
                Return "7"
            Case &H7F
                Return "8"
            Case &H6F
                Return "9"
            Case &H7C
                Return "b"
            Case &H74
                Return "h"
            Case &H54
                Return "n"
            Case &H5C
                Return "o"
            Case &H50
                Return "r"
            Case &H78
                Return "t"
            Case &H77
                Return "A"
            Case &H39
                Return "C"
            Case &H79
                Return "E"
            Case &H71
                Return "F"
            Case &H76
                Return "H"
            Case &H38
                Return "L"

            Case Else
                Return "?"

        End Select

    End Function
    Public Shared Function PostProcessHandsetDisplay(ByVal DisplayText As String) As String

        Try

            If DisplayText = "5  -" Then
                DisplayText = "S  -"
            ElseIf DisplayText = "5 -" Then
                DisplayText = "S -"
            ElseIf DisplayText.StartsWith("5  0") Or
                    DisplayText.StartsWith("5  1") Or
                    DisplayText.StartsWith("5  2") Or
                    DisplayText.StartsWith("5  3") Or
                    DisplayText.StartsWith("5  4") Or
                    DisplayText.StartsWith("5  5") Or
                    DisplayText.StartsWith("5  6") Or
                    DisplayText.StartsWith("5  7") Or
                    DisplayText.StartsWith("5  8") Or
                    DisplayText.StartsWith("5  9") Then
                ' Keeps only the one character after the two spaces, so 5, two spaces, 12 becomes
                ' S, two spaces, 1. The one-space branch below does the same at index 2.
                DisplayText = "S  " & DisplayText.Substring(3, 1)
            ElseIf DisplayText.StartsWith("5 0") Or
                    DisplayText.StartsWith("5 1") Or
                    DisplayText.StartsWith("5 2") Or
                    DisplayText.StartsWith("5 3") Or
                    DisplayText.StartsWith("5 4") Or
                    DisplayText.StartsWith("5 5") Or
                    DisplayText.StartsWith("5 6") Or
                    DisplayText.StartsWith("5 7") Or
                    DisplayText.StartsWith("5 8") Or
                    DisplayText.StartsWith("5 9") Then
                DisplayText = "S " & DisplayText.Substring(2, 1)
            ElseIf DisplayText = "re5" Then
                DisplayText = "reS"
            ElseIf DisplayText = "0FF" Then
                DisplayText = "OFF"
            ElseIf DisplayText = "L0C" Then
                DisplayText = "LOC"
            ElseIf DisplayText = "    " Then
                DisplayText = "    "
            ElseIf DisplayText = "   " Then
                DisplayText = "   "
            Else
                ' Check if all Characters are non-visible...
                Dim StringIsValid As Boolean = False

                ' One letter, digit or hyphen anywhere keeps the text; text made only of other
                ' characters, or an empty string, becomes empty.
                For Each c In DisplayText.ToCharArray
                    If (Asc(c) >= Asc("A"c) AndAlso Asc(c) <= Asc("Z"c)) Or
                        (Asc(c) >= Asc("a"c) AndAlso Asc(c) <= Asc("z"c)) Or
                        (Asc(c) >= Asc("0"c) AndAlso Asc(c) <= Asc("9"c)) Or
                        (Asc(c) = Asc("-"c)) Then
                        StringIsValid = True
                        Exit For
                    End If
                Next

                If StringIsValid = False Then
                    DisplayText = ""
                End If
            End If

        Catch ex As Exception
            ' Any exception yields three question marks. Nothing, for example, passes the =
            ' comparisons, which treat it as empty, and then throws on StartsWith.
            DisplayText = "???"
        End Try

        Return DisplayText

    End Function
End Class
End Namespace
