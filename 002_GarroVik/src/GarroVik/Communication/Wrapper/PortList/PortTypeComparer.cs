/*
 * Sorts port names first by a known prefix rank and then by the rest of the name. Runs of digits
 * in that remainder compare by numeric value, so "COM2" comes before "COM10". The non-generic
 * comparer works on any objects through ToString. The generic one adapts it to IPort values by
 * comparing their PortName. Leading-zero handling is split out into CompareNum and ScanNumEnd.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GarroVik.Communication.USB;

namespace GarroVik.Communication.Wrapper.PortList
{
    /// <summary>
    /// Lets IPort collections be sorted with the same prefix-and-number ordering, keyed only on
    /// PortName.
    /// </summary>
    public class PortTypeComparer<T> : IComparer<T> where T : IPort
    {
        private PortTypeComparer oComparer;

        public PortTypeComparer()
        {
            oComparer = new PortTypeComparer();
        }

        /// <summary>
        /// Neither x nor y may be null here, since PortName is read before the inner comparer's
        /// null handling runs.
        /// </summary>
        public int Compare(T x, T y)
        {
            return oComparer.Compare(x.PortName, y.PortName);
        }
    }

    public class PortTypeComparer : IComparer
    {
        /// <summary>
        /// Every entry is tested in list order, and a later match overwrites an earlier one. A
        /// longer prefix such as "LIN-LL" must therefore follow its shorter form "LIN" to win.
        /// Names without a known prefix get rank 99 and sort last.
        /// </summary>
        private List<Tuple<string, int>> lstPrefixOrder = new List<Tuple<string, int>>
        {
            new Tuple<string, int>("COM", 1),
            new Tuple<string, int>("LIN", 2),
            new Tuple<string, int>("LIN-LL", 3),
            new Tuple<string, int>("USB-LL", 4),
             new Tuple<string, int>("DMS-PCIA", 5),
             new Tuple<string, int>("USNIFF", 6)
        };

        #region IComparer Members

        public int Compare(object x, object y)
        {
            return CompareInternal(x, y);
        }

        #endregion IComparer Members

        #region Private Methods

        /// <summary>
        /// Compares a start part with a devicename. Start parts first order: "COM", "LIN", "LIN-LL", "USB-LL", "DMS-PCIA", "USNIFF"
        /// Last part of the devicename is compared then
        /// </summary>
        /// <param name="o1"></param>
        /// <param name="o2"></param>
        /// <returns></returns>
        private int CompareInternal(object o1, object o2)
        {
            // Null sorts before any non-null value.
            if (o1 == null && o2 == null)
            {
                return 0;
            }

            if (o1 == null)
            {
                return -1;
            }

            if (o2 == null)
            {
                return 1;
            }

            string sf1 = o1.ToString();
            string sf2 = o2.ToString();

            // Default to the full text, which is what gets compared when no prefix matches.
            string s1 = sf1;
            string s2 = sf2;

            int iPrefix1 = 99;
            int iPrefix2 = 99;

            // The prefix test ignores case, but Replace is case-sensitive and removes every
            // occurrence. For "COM10" the remainder is "10", while for "lin3" the rank is 2 but
            // the remainder stays "lin3".
            lstPrefixOrder.ForEach(o =>
            {
                if (sf1.ToUpper().StartsWith(o.Item1.ToUpper()))
                {
                    iPrefix1 = o.Item2;
                    // Always cuts from the original text, so a later, longer prefix replaces the
                    // remainder left by a shorter one: "LIN-LL5" ends with rank 3 and remainder
                    // "5".
                    s1 = sf1.Replace(o.Item1, "");
                }
                if (sf2.ToUpper().StartsWith(o.Item1.ToUpper()))
                {
                    iPrefix2 = o.Item2;
                    s2 = sf2.Replace(o.Item1, "");
                }

            });

            if (iPrefix1 < iPrefix2)
            {
                return -1;
            }
            else
            if (iPrefix1 > iPrefix2)
            {
                return 1;
            }
            else
            {
                // Only equal ranks fall through to comparing the remainders.
                return ComparePortNumber(s1, s2);
            }
        }

        private int ComparePortNumber(string s1, string s2)
        {
            // Handling empty strings.
            if (s1.Equals(string.Empty) && s2.Equals(string.Empty))
            {
                return 0;
            }

            // An empty remainder, such as from a bare "COM", sorts before a non-empty one.
            if (s1.Equals(string.Empty))
            {
                return -1;
            }

            if (s2.Equals(string.Empty))
            {
                return 1;
            }

            // A remainder starting with a symbol or space sorts before one starting with a letter
            // or digit.
            bool b1 = char.IsLetterOrDigit(s1, 0);
            bool b2 = char.IsLetterOrDigit(s2, 0);

            if (b1 && !b2)
            {
                return 1;
            }

            if (!b1 && b2)
            {
                return -1;
            }

            int i1 = 0;
            int i2 = 0;
            int result = 0;

            // Compare both strings, char by char
            do
            {
                // Both indices start at 0 and advance together, except that CompareNum moves each
                // one to the end of its own digit run, so they can drift apart after numbers of
                // different lengths.
                bool bDigit1 = char.IsDigit(s1, i1);
                bool bDigit2 = char.IsDigit(s2, i2);

                // If both chars are not digits, just lexographic compare
                if (!bDigit1 && !bDigit2)
                {
                    bool bLetter1 = char.IsLetter(s1, i1);
                    bool bLetter2 = char.IsLetter(s2, i2);

                    // If both are (non-digit) letters, make a case insensitive comparison
                    if ((bLetter1 && bLetter2) || (!bLetter1 && !bLetter2))
                    {
                        if (bLetter1 && bLetter2)
                        {
                            // Letters compare case-insensitively, so "a" and "A" count as equal
                            // here.
                            result = char.ToLower(s1[i1]).CompareTo(char.ToLower(s2[i2]));
                        }
                        else
                        {
                            // Two non-letters, non-digits compare by character code.
                            result = s1[i1].CompareTo(s2[i2]);
                        }

                        if (result != 0)
                        {
                            return result;
                        }
                    }
                    else if (!bLetter1 && bLetter2)
                    {
                        // At the same position, a non-letter symbol sorts before a letter.
                        return -1;
                    }
                    else if (bLetter1 && !bLetter2)
                    {
                        return 1;
                    }
                }
                else if (bDigit1 && bDigit2)
                {
                    // Compares the whole digit runs as numbers and leaves i1 and i2 on each run's
                    // last digit, so the increment below steps past them.
                    result = CompareNum(s1, ref i1, s2, ref i2);
                    if (result != 0)
                    {
                        return result;
                    }
                }
                else if (bDigit1)
                {
                    // At the same position a digit sorts before a letter or symbol.
                    return -1;
                }
                else if (bDigit2)
                {
                    return 1;
                }

                i1++;
                i2++;

                // When both strings end together with no difference, they are equal; a string that
                // ends first is the smaller.
                if ((i1 >= s1.Length) && (i2 >= s2.Length))
                {
                    return 0;
                }
                else if (i1 >= s1.Length)
                {
                    return -1;
                }
            } while (i2 < s2.Length);

            // Reached when s2 ran out while s1 still has characters; the longer string is
            // reported as larger, symmetric with the check above.
            return 1;
        }

        /// <summary>
        /// Compares two numberparts
        /// </summary>
        /// <param name="s1"></param>
        /// <param name="i1"></param>
        /// <param name="s2"></param>
        /// <param name="i2"></param>
        /// <returns></returns>
        private int CompareNum(string s1, ref int i1, string s2, ref int i2)
        {
            // Compares two digit runs by value: first by the count of significant digits, then
            // digit by digit, and finally by leading zeros. Both runs are known to start with a
            // digit.
            int intNZStart1 = i1, intNZStart2 = i2;
            int intEnd1 = i1, intEnd2 = i2;

            ScanNumEnd(s1, i1, out intEnd1, out intNZStart1);
            ScanNumEnd(s2, i2, out intEnd2, out intNZStart2);

            int intIni1 = i1, intIni2 = i2;

            // Leaves each caller index on the last digit of its run, for ComparePortNumber to
            // increment.
            i1 = intEnd1 - 1;
            i2 = intEnd2 - 1;

            int intNZLength1 = intEnd1 - intNZStart1;
            int intNZLength2 = intEnd2 - intNZStart2;

            // More significant digits means a larger number: "10" has 2 and "9" has 1, so "9"
            // sorts first.
            if (intNZLength1 < intNZLength2)
            {
                return -1;
            }

            if (intNZLength1 > intNZLength2)
            {
                return 1;
            }

            int intCurrent1 = intNZStart1;
            int intCurrent2 = intNZStart2;

            // The significant lengths are equal here, so intCurrent2 stays inside its run while
            // intCurrent1 walks to i1. An all-zero run has length 0 and skips the loop.
            while (intCurrent1 <= i1)
            {
                int intResult = s1[intCurrent1].CompareTo(s2[intCurrent2]);
                if (intResult != 0)
                {
                    return intResult;
                }

                intCurrent1++;
                intCurrent2++;
            }

            // Runs of equal value are told apart by total length, so the one with more leading
            // zeros sorts first: "007" comes before "7".
            int intLength1 = intEnd1 - intIni1;
            int intLength2 = intEnd2 - intIni2;

            if (intLength1 == intLength2)
            {
                return 0;
            }

            if (intLength1 > intLength2)
            {
                return -1;
            }

            return 1;
        }

        /// <summary>
        /// Determines "NonZero start" and the end of a numberpart from a given string
        /// </summary>
        /// <param name="s"></param>
        /// <param name="intStart"></param>
        /// <param name="intEnd"></param>
        /// <param name="intNZStart"></param>
        private void ScanNumEnd(string s, int intStart, out int intEnd, out int intNZStart)
        {
            // intEnd becomes the index just after the last digit, and intNZStart the first
            // non-zero digit. For "0012x" from 0 that gives intNZStart 2 and intEnd 4; for "000"
            // both are 3.
            intNZStart = intStart;
            intEnd = intStart;
            bool bMoreZeroes = true;
            while (char.IsDigit(s, intEnd))
            {
                if (bMoreZeroes)
                {
                    if (s[intEnd].Equals('0'))
                    {
                        intNZStart = intNZStart + 1;
                    }
                    else
                    {
                        bMoreZeroes = false;
                    }
                }

                intEnd++;
                // Stops at the end of the string, since char.IsDigit would throw on an index past
                // the end.
                if (intEnd >= s.Length)
                {
                    break;
                }
            }
        }

        #endregion Private Methods
    }
}
