' Turns raw seven-segment bytes into characters, then tidies a string of such characters for
' display. DecodeDigit maps one byte to one character and returns "?" for any pattern it doesn't
' list. PostProcessHandsetDisplay rewrites known readings and blanks out text with nothing
' readable in it. DecodeDigit has no S or O case, so those letters arrive as "5" and "0", and the
' post-processing maps them back where the reading is known.
Namespace Utilities
Public Class clsSegmentDisplay
    Public Shared Function DecodeDigit(ByVal SegmentData As Byte) As String
        ' Received value parameter is one byte of segment data, so limit value to 8-bits.
        ' For a seven segment display, we are only interested in the 7 least significant bits.
        ' Decode using these bit settings...
        Select Case (SegmentData And &H7F)
            ' Only bits 0-6 are compared, so the top bit is ignored. For example, &HBF decodes the
            ' same as &H3F, giving "0".
            Case 0
                Return " "
            ' &H40 alone gives "-". It is also the only bit that separates "0" (&H3F) from "8"
            ' (&H7F).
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
        End Select

        ' Any pattern not listed, for example &H01, falls through to "?".
        Return "?"
    End Function

    ''' <summary>
    ''' The rules are tried in order, and the first one that matches returns at once.
    ''' </summary>
    Public Shared Function PostProcessHandsetDisplay(ByVal DisplayText As String) As String
        Try
            ' A leading "5" followed by blanks and a dash or digit is read as "S".
            If DisplayText = "5  -" Then
                DisplayText = "S  -"
                Return DisplayText
            End If

            If DisplayText = "5 -" Then
                DisplayText = "S -"
                Return DisplayText
            End If

            If DisplayText.StartsWith("5  0") Or _
            DisplayText.StartsWith("5  1") Or _
            DisplayText.StartsWith("5  2") Or _
            DisplayText.StartsWith("5  3") Or _
            DisplayText.StartsWith("5  4") Or _
            DisplayText.StartsWith("5  5") Or _
            DisplayText.StartsWith("5  6") Or _
            DisplayText.StartsWith("5  7") Or _
            DisplayText.StartsWith("5  8") Or _
            DisplayText.StartsWith("5  9") Then
                ' Keeps only the single character after the two blanks, so "5  37" becomes "S  3".
                DisplayText = "S  " + DisplayText.Substring(3, 1)
                Return DisplayText
            End If

            If DisplayText.StartsWith("5 0") Or _
            DisplayText.StartsWith("5 1") Or _
            DisplayText.StartsWith("5 2") Or _
            DisplayText.StartsWith("5 3") Or _
            DisplayText.StartsWith("5 4") Or _
            DisplayText.StartsWith("5 5") Or _
            DisplayText.StartsWith("5 6") Or _
            DisplayText.StartsWith("5 7") Or _
            DisplayText.StartsWith("5 8") Or _
            DisplayText.StartsWith("5 9") Then
                ' "5 2" becomes "S 2". Any characters after the digit are dropped.
                DisplayText = "S " + DisplayText.Substring(2, 1)
                Return DisplayText
            End If

            ' These fixed words contain a decoded 5 or 0 that stands for S or O.
            If DisplayText = "re5" Then
                DisplayText = "reS"
                Return DisplayText
            End If

            If DisplayText = "0FF" Then
                DisplayText = "OFF"
                Return DisplayText
            End If

            If DisplayText = "L0C" Then
                DisplayText = "LOC"
                Return DisplayText
            End If

            ' All-blank strings are returned unchanged. Otherwise the check below would turn them
            ' into an empty string, because a space is not a letter, digit or "-".
            If DisplayText = "    " Then
                DisplayText = "    "
                Return DisplayText
            End If

            If DisplayText = "   " Then
                DisplayText = "   "
                Return DisplayText
            End If

            Dim bIsValidString As Boolean = False

            Dim digit As Char
            ' The text is kept only if at least one character is an ASCII letter, a digit or "-".
            ' For example, " ? " has none and becomes "". An empty input skips the loop and also
            ' returns "".
            For Each digit In DisplayText.ToCharArray
                If ((((65 <= Asc(digit)) AndAlso (Asc(digit) <= 90)) Or _
                ((97 <= Asc(digit)) AndAlso (Asc(digit) <= 122)) Or _
                ((48 <= Asc(digit)) AndAlso (Asc(digit) <= 57))) Or _
                (Asc(digit) = 45)) Then
                    bIsValidString = True
                    Exit For
                End If
            Next

            If Not bIsValidString Then
                DisplayText = ""
            End If

        Catch ex As Exception
            ' A Nothing input passes the equality checks, since VB compares Nothing as "". It then
            ' fails at StartsWith and ends up here as "???".
            DisplayText = "???"
        End Try

        Return DisplayText
    End Function
End Class
End Namespace
