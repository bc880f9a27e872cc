using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Resources;
using System.Collections;

namespace GarroVik.Communication.Utilities
{
    /// <summary>
    /// Comparer helper class for byte arrays
    /// </summary>
    public class ComparerHelper
    {
        /// <summary>
        /// Memory compare command for implementation of CompareArraysEqualFast(byte[] b1, byte[] b2)
        /// </summary>
        /// <param name="b1">Byte Array 1</param>
        /// <param name="b2">Byte Array 2</param>
        /// <param name="count">Count of compare</param>
        /// <returns>0 if the compared bytes are equal, otherwise non-zero</returns>
        [DllImport("msvcrt.dll")]
        static extern int memcmp(byte[] b1, byte[] b2, long count);

        /// <summary>
        /// Compares two byte arrays faster by using external DLL method "memcmp"
        /// </summary>
        /// <param name="b1">Source</param>
        /// <param name="b2">Destination</param>
        /// <returns>True if complete array equals, otherwise false</returns>
        public bool CompareArraysEqualFast(byte[] b1, byte[] b2)
        {
            // The length check runs first, so memcmp never reads past the shorter array. A null
            // argument throws NullReferenceException rather than returning false.
            return b1.Length == b2.Length && memcmp(b1, b2, b1.Length) == 0;
        }

        /// <summary>
        /// Comparator to check similarity between two byte arrays with each other
        /// </summary>
        /// <param name="btarFirst">Byte Array 1</param>
        /// <param name="btarSecond">Byte Array 2</param>
        /// <returns>True if equals, otherwise false</returns>
        public static bool CompareArraysEqual(byte[] btarFirst, byte[] btarSecond)
        {
            // Arrays of different lengths are never equal here, because zero padding is off.
            return CompareArraysEqual(btarFirst, btarSecond, false);
        }
        /// <summary>
        /// Comparator to check similarity between two byte arrays with each other
        /// </summary>
        /// <param name="btarFirst">Byte Array 1</param>
        /// <param name="btarSecond">Byte Array 2</param>
        /// <param name="bFillLeadingZeros">If true, the arrays lengths will be adjusted by trailing zeros to same length, otherwise the different array lengths will be assumed as non similar</param>
        /// <returns>True or False</returns>
        public static bool CompareArraysEqual(byte[] btarFirst, byte[] btarSecond, bool bFillLeadingZeros)
        {
            // The same reference, including both null, is equal without looking at the contents.
            if (btarFirst == btarSecond) return true;
            // Exactly one null is unequal.
            if (btarFirst == null || btarSecond == null) return false;

            if (bFillLeadingZeros == true)
            {
                // Array.Resize copies into a new, longer array padded with zeros at the end. Only
                // the local copy grows, so the caller's arrays are left unchanged. For example,
                // {1,2} and {1,2,0,0} are equal with padding on.
                if (btarFirst.Length > btarSecond.Length)
                    Array.Resize(ref btarSecond, btarFirst.Length);
                else if (btarSecond.Length > btarFirst.Length)
                    Array.Resize(ref btarFirst, btarSecond.Length);
            }

            // Reached with unequal lengths only when padding is off.
            if (btarFirst.Length != btarSecond.Length) return false;
            for (int i = 0; i < btarFirst.Length; i++)
                if (btarFirst[i] != btarSecond[i])
                    return false;
            return true;
        }
    }
}
