/*
 * Runs Toast.exe under mono as a child process with text, delay and title arguments, and checks
 * the fields it prints to standard output.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using Xunit;

namespace Toast.Tests
{
    public class ToastTests
    {
        private static string RunToast(string arguments)
        {
            // The executable is expected next to the test assembly.
            string exe = Path.Combine(Path.GetDirectoryName(typeof(ToastTests).Assembly.Location), "Toast.exe");
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            using (Process p = Process.Start(psi))
            {
                string output = p.StandardOutput.ReadToEnd();
                // Waits at most 30 seconds; a non-zero exit code fails the test.
                p.WaitForExit(30000);
                Assert.Equal(0, p.ExitCode);
                return output;
            }
        }

        [Fact]
        public void ShowsTheToastBuiltFromTheArguments()
        {
            // Taken before launch, so the window of 4 to 8 seconds leaves room around the 5 given
            // as the delay and for process start-up.
            DateTimeOffset before = DateTimeOffset.Now;
            string output = RunToast("\"Hello\" 5 \"Title\"");

            Assert.Matches(@"title:\s+Title\r?\n", output);
            Assert.Matches(@"text:\s+Hello\r?\n", output);
            Assert.Matches(@"duration:\s+long", output);
            Match expiry = Regex.Match(output, @"expires:\s+(.+?)\r?\n");
            Assert.True(expiry.Success, output);
            DateTimeOffset expires = DateTimeOffset.ParseExact(expiry.Groups[1].Value, "yyyy-MM-dd HH:mm:ss zzz", CultureInfo.InvariantCulture);
            Assert.InRange(expires, before.AddSeconds(4), before.AddSeconds(8));
        }

        [Fact]
        public void NonNumericDelayShowsNoToast()
        {
            // A non-numeric delay still exits with 0 but prints nothing.
            Assert.Equal("", RunToast("\"Hello\" soon \"Title\""));
        }
    }
}
