using System;
using System.Linq;
using System.Globalization;
using System.Diagnostics.Eventing.Reader;
using System.ComponentModel.Design;
using System.Windows.Forms;




namespace GarroVik.Tools2.DateTimeParser
{
    class DateTimeParser
    {
        /// <summary>
        /// Accepts entries such as "morgen 1430" or "01.02.24@9:05". Success is the only failure
        /// signal, since a failed parse still returns today with empty strings.
        /// </summary>
        public static (bool Success, DateTime DateTimeValue, string USDate, string Time) ParseCustomDateTime(string input)
        {
            // Any of these splits the input into words. Repeated, leading or trailing separators
            // leave no empty words.
            var separators = new[] { '_', ' ', '-', '@' };
            const string separator = "@";

            var dateFormats = new[] { "d.M.yyyy","dd.MM.yyyy", "d.MM.yyyy", "dd.M.yyyy","d.M.yy", "dd.MM.yy", "d.MM.yy", "dd.M.yy","ddMMyyyy","ddMMyy",
                "M/d/yyyy", "MM/dd/yyyy", "M/dd/yyyy", "MM/d/yyyy", // US-Formate
        "M/d/yy", "MM/dd/yy", "M/dd/yy", "MM/d/yy",    // US-Formate mit kurzer Jahreszahl
            };

            var timeFormats = new[]
            {
            "HH:mm",
            "H:mm",    // 24-Stunden Format einstellig
            "HHmm",    // 24-Stunden Format ohne Doppelpunkt
            "Hmm",     // 24-Stunden Format einstellig ohne Doppelpunkt
            "HH:mm:ss",    // 24-Stunden mit Sekunden
            "hh:mm tt",    // 12-Stunden mit AM/PM
            "hh:mmtt",     // 12-Stunden mit AM/PM, ohne Leerzeichen
            "h:mm tt",     // 12-Stunden einstellig
            "h:mmtt",      // 12-Stunden einstellig ohne Leerzeichen
            "hh:mm:ss tt", // 12-Stunden mit Sekunden und AM/PM
            "hh:mm:sstt",  // 12-Stunden mit Sekunden und AM/PM ohne Leerzeichen
            "HH",          // Nur Stunden 24h
            "H",           // Nur Stunden 24h einstellig
            "hhtt",        // Nur Stunden 12h mit AM/PM
            "hh tt",       // Nur Stunden 12h mit AM/PM
            "htt",         // Einstellige Stunden 12h mit AM/PM
            "h tt"         // Einstellige Stunden 12h mit AM/PM
            };
            // Ersetzungen für spezielle Wörter
            var replacements = new[]
                {
                ("today", DateTime.Today.ToString("dd.MM.yyyy")),
                ("tomorrow", DateTime.Today.AddDays(1).ToString("dd.MM.yyyy")),
                ("heute", DateTime.Today.ToString("dd.MM.yyyy")),
                ("morgen", DateTime.Today.AddDays(1).ToString("dd.MM.yyyy"))
            };

            // Only exact lowercase whole words are replaced, so "Today" stays as typed. For
            // example, "morgen 1430" becomes tomorrow's date in dd.MM.yyyy, then "@1430", which
            // "dd.MM.yyyy@HHmm" matches.
            input = string.Join(separator, input.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                .Select(word => replacements.Any(r => r.Item1 == word)
                    ? replacements.First(r => r.Item1 == word).Item2
                    : word));
            // A trailing AM/PM word belongs to the time, so it is joined to it with a space.
            input = System.Text.RegularExpressions.Regex.Replace(input, "@(AM|PM)$", " $1", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

            // 18 date formats times 17 time formats give 306 patterns, rebuilt on every call.
            string[] comboFormats = dateFormats.SelectMany(x => timeFormats.Select(y => x + separator + y)).ToArray();

            try
            {
                // Without "@" only a time is accepted, and the current date fills in the day.
                var formats = input.Contains("@") ? comboFormats : timeFormats;
                if (DateTime.TryParseExact(input, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime result))
                {
                    return (true, result,result.ToString("MM/dd/yyyy"),result.ToString("HH:mm"));
                }
                else
                {
                    return (false, DateTime.Today,"","");
                }
            }
            catch (Exception)
            {
                return (false, DateTime.Today, "", "");
            }
        }
    }
}
