/*
 * Checks the pseudonym built from a user name and the short hex hash at its end.
 */
using System.Text.RegularExpressions;
using GarroVik.Tools2.Utilities;
using Xunit;

namespace GarroVik.Tools2.Tests
{
    public class SysInfoTests
    {
        [Fact]
        public void PseudonymKeepsTwoLettersEachSideAndAHashOfTheName()
        {
            string dotted = clsSysInfo.GetPseudoAnonymous("john.smith");
            // A dotted name keeps two letters on each side of the dot, followed by a dash and four
            // upper-case hex digits. Calling it again with the same input gives the same result.
            Assert.Matches("^jo\\.sm-[0-9A-F]{4}$", dotted);
            Assert.Equal(dotted, clsSysInfo.GetPseudoAnonymous("john.smith"));
            // Without a dot, the first two and last two letters are joined with "_", and a
            // three-letter name stays whole.
            Assert.Matches("^jo_th-[0-9A-F]{4}$", clsSysInfo.GetPseudoAnonymous("johnsmith"));
            Assert.Matches("^abc-[0-9A-F]{4}$", clsSysInfo.GetPseudoAnonymous("abc"));
            // Substring(7) skips the six characters "jo.sm-" and the first hex digit, so the last
            // three hash digits must differ when the name changes.
            Assert.NotEqual(dotted.Substring(7), clsSysInfo.GetPseudoAnonymous("john.smyth").Substring(7));
            // A length outside the hash falls back to two bytes.
            Assert.Equal(clsSysInfo.GenerateShortHash("x"), clsSysInfo.GenerateShortHash("x", 17));
            // 16 bytes give 32 hex characters, two per byte.
            Assert.Equal(32, clsSysInfo.GenerateShortHash("x", 16).Length);
        }
    }
}
