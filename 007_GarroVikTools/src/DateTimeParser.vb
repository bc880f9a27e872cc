Public Class DateTimeParser
    ''' <summary>
    ''' Input must not be Nothing, because the split runs before the Try. For example, "05.03.2024
    ''' 14:30" becomes "05.03.2024@14:30" and returns 5 March 2024 14:30, "03/05/2024" and "14:30".
    ''' </summary>
    Public Shared Function ParseCustomDateTime(input As String) As (Boolean, DateTime, String, String)
        ' This must stay equal to the literal "@" tested below, or joined input is never tried
        ' against the combined formats.
        Dim strSeparator As String = "@"
        Dim format() As String = {
        "d.M.yyyy", "dd.MM.yyyy", "d.MM.yyyy", "dd.M.yyyy",
        "d.M.yy", "dd.MM.yy", "d.MM.yy", "dd.M.yy",
        "ddMMyyyy", "ddMMyy",
        "M/d/yyyy", "MM/dd/yyyy", "M/dd/yyyy", "MM/d/yyyy",
        "M/d/yy", "MM/dd/yy", "M/dd/yy", "MM/d/yy"
    }
        ' Liste der Zeitformate
        Dim timeFormats() As String = {
            "HH:mm", "H:mm", "HHmm", "Hmm",
            "HH:mm:ss", "hh:mm tt", "hh:mmtt", "h:mm tt", "h:mmtt",
            "hh:mm:ss tt", "hh:mm:sstt", "HH", "H",
            "hhtt", "hh tt", "htt", "h tt"
        }
        ' Mapping-Tabelle für spezielle Wörter
        Dim replacements() As (String, String) = {
            ("today", DateTime.Today.ToString("dd.MM.yyyy")), ("tomorrow", DateTime.Today.AddDays(1).ToString("dd.MM.yyyy")),
            ("heute", DateTime.Today.ToString("dd.MM.yyyy")), ("morgen", DateTime.Today.AddDays(1).ToString("dd.MM.yyyy"))
        }

        ' Ersetzen der Wörter basierend auf der Mapping-Tabelle und anschließende Rückverbindung
        input = String.Join(strSeparator, input.Split("_-@ ".ToCharArray, StringSplitOptions.RemoveEmptyEntries).Select(Function(word)
                                                                                                                       ' A token is replaced only when it matches a keyword
                                                                                                                       ' exactly. The keyword becomes a dd.MM.yyyy date,
                                                                                                                       ' which the date formats accept.
                                                                                                                       Return If(replacements.Any(Function(r) r.Item1 = word), replacements.First(Function(r) r.Item1 = word).Item2, word)
                                                                                                                   End Function))


        input = System.Text.RegularExpressions.Regex.Replace(input, "@(AM|PM)$", " $1", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        ' Kombinieren der verschiedenen Formate
        Dim fullFormats As String() = format.SelectMany(Function(x) timeFormats.Select(Function(y) $"{x}{strSeparator}{y}")).ToArray()

        Dim result As Date = Nothing
        Try
            ' Only input that had two or more tokens, not counting a trailing AM/PM marker, contains the separator. A single token, even
            ' a lone date, is tried against the time formats only.
            If input.Contains("@") Then
                ' Ausprobieren mit kombinierten Formaten
                If Date.TryParseExact(input, fullFormats, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, result) Then
                    Return (True, result, $"{result.ToString("MM")}/{result.ToString("dd")}/{result.ToString("yyy")}", result.ToString("HH:mm"))
                End If
            Else
                ' Ausprobieren mit reinen Zeitformaten
                If Date.TryParseExact(input, timeFormats, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, result) Then
                    ' The time-only patterns have no date part, so the parsed value carries
                    ' today's date.
                    Return (True, result, $"{result.ToString("MM")}/{result.ToString("dd")}/{result.ToString("yyy")}", result.ToString("HH:mm"))
                End If
            End If

            ' Failure still returns today's date, so callers must check the Boolean, not the date.
            Return (False, DateTime.Today, "", "")
        Catch ex As Exception
            Return (False, DateTime.Today, "", "")
        End Try
    End Function
End Class
