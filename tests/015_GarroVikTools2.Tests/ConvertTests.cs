/*
 * Exercises the static helpers of clsConvert: hex text and bytes in both directions, version
 * parsing to a requested number of parts, byte array comparison and trimming, a reversible XOR on
 * strings, and date conversion between cultures. Each fact calls the helpers directly and compares
 * the result with fixed expected values. The only shared state is the thread culture, which the
 * last fact sets and then restores itself.
 */
using System;
using GarroVik.Tools2.Utilities;
using Xunit;

namespace GarroVik.Tools2.Tests
{
    public class ConvertTests
    {
        [Fact]
        public void HexStringsAndBytesConvertBothWays()
        {
            // Lower-case hex digits are accepted on input, and the conversion back gives upper
            // case, so "0aFF10" returns as "0AFF10".
            byte[] bytes = clsConvert.HexStringToBytes("0aFF10");
            Assert.Equal(new byte[] { 0x0A, 0xFF, 0x10 }, bytes);
            Assert.Equal("0AFF10", clsConvert.BytesToHexString(bytes));
            Assert.Equal(bytes, clsConvert.HexStringToByteArrayFast("0AFF10"));
            Assert.Equal("AB", clsConvert.ConvertHexToString(clsConvert.ConvertStringToHex("AB")));
            // The round trip through hex must keep the sign: -1 goes out and comes back as -1.
            Assert.Equal(-1, clsConvert.HexToDec(clsConvert.DecToHex(-1)));
            // "G" is not a hex digit, so the parse must throw ArgumentException rather than return
            // partial bytes.
            Assert.Throws<ArgumentException>(() => clsConvert.HexStringToBytes("0G"));
        }

        [Fact]
        public void VersionsArePaddedAndClamped()
        {
            // "7.x" keeps the 7, turns the part that is not a number into 0, and is padded to the
            // three requested parts.
            Assert.Equal(new Version(7, 0, 0), clsConvert.GetParsedVersion("7.x", 3));
            // Asking for one part still yields Version(1, 2), and every part past the second is
            // dropped.
            Assert.Equal(new Version(1, 2), clsConvert.GetParsedVersion("1.2.3.4.5", 1));
            // A null input gives four zero parts even though two are requested.
            Assert.Equal(new Version(0, 0, 0, 0), clsConvert.GetParsedVersion(null, 2));
        }

        [Fact]
        public void ArraysCompareWithOrWithoutTrailingZeros()
        {
            // With the third argument true, trailing zero bytes of the longer array are ignored,
            // so {1,2} equals {1,2,0,0}. The next assertion shows that the default comparison is
            // strict.
            Assert.True(clsConvert.compareArraysEqual(new byte[] { 1, 2 }, new byte[] { 1, 2, 0, 0 }, true));
            Assert.False(clsConvert.compareArraysEqual(new byte[] { 1, 2 }, new byte[] { 1, 2, 0, 0 }));
            Assert.False(clsConvert.compareArraysEqual(new byte[] { 1, 2 }, null));
            Assert.True(clsConvert.CompareArraysEqualFast(new byte[] { 1, 2, 3 }, new byte[] { 1, 2, 3 }));
            Assert.False(clsConvert.CompareArraysEqualFast(new byte[] { 1, 2, 3 }, new byte[] { 1, 2, 4 }));
            // With both flags set, zeros are trimmed at the start and at the end, so {0,0,5,6,0}
            // becomes {5,6}.
            Assert.Equal(new byte[] { 5, 6 }, clsConvert.TrimByteArray(new byte[] { 0, 0, 5, 6, 0 }, true, true));
        }

        [Fact]
        public void XorWithTheSameKeyRestoresTheText()
        {
            string masked = clsConvert.XorString("Activation", "k3");
            Assert.NotEqual("Activation", masked);
            // XOR with the same key is its own inverse, so masking twice with "k3" gives the
            // original text back.
            Assert.Equal("Activation", clsConvert.XorString(masked, "k3"));
        }

        [Fact]
        public void UnparsableDateLeavesTheThreadCultureAsItWas()
        {
            var old = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
            try
            {
                Assert.Throws<FormatException>(() => clsConvert.ConvertDateTimeToCulture("no date", "de-DE", "en-US"));
                // The culture is still en-US after the throw, so any culture change made inside
                // ConvertDateTimeToCulture must also be undone on the failure path.
                Assert.Equal("en-US", System.Threading.Thread.CurrentThread.CurrentCulture.Name);
            }
            finally
            {
                // Puts back whatever culture the runner had, so later tests on the same thread are
                // not affected.
                System.Threading.Thread.CurrentThread.CurrentCulture = old;
            }
        }
    }
}
