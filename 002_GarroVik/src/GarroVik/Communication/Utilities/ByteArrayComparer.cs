using System;
using System.Collections;
using System.Collections.Generic;
using System.Resources;

namespace GarroVik.Communication.Utilities
{
    /// <summary>
    /// Byte array comparer helper
    /// </summary>
    public class ByteArrayComparer : IComparer, IComparable, IEqualityComparer
    {
        private byte[] btarData;
        public ByteArrayComparer() { }

        /// <summary>
        /// Inits this class instance with given byte array
        /// </summary>
        /// <param name="data">Byte array</param>
        public ByteArrayComparer(byte[] data)
        {
            // The array is stored by reference, not copied.
            btarData = data;
        }

        public byte[] Data
        {
            set
            {
                this.btarData = value;
            }
        }

        public int Compare(object x, object y)
        {
            // Returns only 0 (equal) or -1, never 1, so this gives no ordering. It only signals
            // equality.
            return Equals(x, y) ? 0 : -1;
        }

        public int CompareTo(object obj)
        {
            // With the parameterless constructor and no Data set, the stored array is null. A null
            // stored array compares equal only to a null argument.
            return Compare(btarData, obj);
        }

        /// <summary>
        /// Comparator for byte array equality
        /// </summary>
        /// <param name="x">Byte array</param>
        /// <param name="y">Byte array</param>
        /// <returns>True or False</returns>
        public new bool Equals(object x, object y)
        {
            // Arguments that are not byte[] throw InvalidCastException. Two nulls count as equal.
            return ComparerHelper.CompareArraysEqual((byte[])x, (byte[])y);
        }

        public int GetHashCode(object obj)
        {
            // Every array hashes to 0. Hash-based collections then put all keys in one bucket and
            // decide every lookup through Equals.
            return 0;
        }
    }

    /// <summary>
    /// Byte array comparer helper
    /// </summary>
    public class ByteArrayComparer<T> : IComparable<byte[]>, IComparer<byte[]>, IEqualityComparer<byte[]>
    {
        private byte[] btarData;
        public ByteArrayComparer() { }

        /// <summary>
        /// Inits this class instance with given byte array
        /// </summary>
        /// <param name="data">Byte array</param>
        public ByteArrayComparer(byte[] data)
        {
            btarData = data;
        }

        public byte[] Data
        {
            set
            {
                this.btarData = value;
            }
        }

        public int CompareTo(byte[] other)
        {
            // Uses the array given to the constructor or to Data. It is null until one of them
            // sets it.
            return Compare(btarData, other);
        }

        public int Compare(byte[] x, byte[] y)
        {
            // The result is 0 or -1 only, as in the non-generic comparer.
            return Equals(x, y) ? 0 : -1;
        }

        /// <summary>
        /// Comparator for byte array equality
        /// </summary>
        /// <param name="x">Byte array</param>
        /// <param name="y">Byte array</param>
        /// <returns>True or False</returns>
        public bool Equals(byte[] x, byte[] y)
        {
            return ComparerHelper.CompareArraysEqual(x, y);
        }

        public int GetHashCode(byte[] obj)
        {
            // The constant hash is consistent with Equals because equal arrays always share it.
            return 0;
        }
    }
}
