/*
 * Checks the internal DateTimeParser.ParseCustomDateTime through reflection. The inputs cover day
 * words in German and English, dotted short dates with "@" before the time, and US dates with
 * AM/PM. It also checks the result the parser gives when nothing parses. Expected values are built
 * from DateTime.Today, so they follow the day the tests run.
 */
using System;
using System.Reflection;
using GarroVik.Tools2.Utilities;
using Xunit;

namespace GarroVik.Tools2.Tests
{
    public class DateTimeParserTests
    {
        private static (bool Success, DateTime DateTimeValue, string USDate, string Time) Parse(string input)
        {
            // The parser is internal; WindowsNotification's reminders call it.
            MethodInfo parse = typeof(clsConvert).Assembly.GetType("GarroVik.Tools2.DateTimeParser.DateTimeParser").GetMethod("ParseCustomDateTime");
            // The static method is invoked with a null target. Its boxed result is cast to a tuple
            // of success flag, value, the date as MM/dd/yyyy text, and the time as 24-hour text.
            return ((bool, DateTime, string, string))parse.Invoke(null, new object[] { input });
        }

        [Fact]
        public void WordsDatesAndTimesAreParsed()
        {
            Assert.Equal((true, DateTime.Today.AddDays(1).AddHours(14).AddMinutes(30), DateTime.Today.AddDays(1).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture), "14:30"), Parse("morgen 1430"));
            // Dotted dates are day first with a two-digit year, so "01.02.24" is 1 February 2024,
            // which is "02/01/2024" in the US form.
            Assert.Equal((true, new DateTime(2024, 2, 1, 9, 5, 0), "02/01/2024", "09:05"), Parse("01.02.24@09:05"));
            Assert.Equal(DateTime.Today.AddHours(9), Parse("today 9").DateTimeValue);
            // "02:30PM" is read as 14:30 on the given date.
            Assert.Equal(new DateTime(2024, 12, 31, 14, 30, 0), Parse("12/31/2024 02:30PM").DateTimeValue);
        }

        [Fact]
        public void SingleDigitHourWithColonIsParsed()
        {
            Assert.Equal((true, new DateTime(2024, 2, 1, 9, 5, 0), "02/01/2024", "09:05"), Parse("01.02.24@9:05"));
        }

        /// <summary>
        /// Failure yields false, today's date at midnight and two empty texts. "32.01.24@10:00"
        /// fails because 32 is not a valid day.
        /// </summary>
        [Fact]
        public void WhatDoesNotParseGivesTodayAndEmptyStrings()
        {
            // Words are replaced only in lower case, and a date alone has no time.
            foreach (string input in new[] { "abc", "Today 9", "01.02.24", "32.01.24@10:00" })
                Assert.Equal((false, DateTime.Today, "", ""), Parse(input));
        }
    }
}
