using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Runtime.CompilerServices;
using System.Collections;


namespace GarroVik.Communication.Utilities
{
	/// <summary>
	/// This class provides tools used by the package.
	/// </summary>
	public class Tools
	{
		/// <summary>
		/// Does save of binary image data.
		/// </summary>
		internal bool SaveBinaryFlashImageData(byte[] btarTMP, string strPath)
		{
			bool bOK = true;
			// The file is truncated or created; each byte is written as a decimal number on its
			// own line.
			FileStream fsOut = new FileStream(strPath, FileMode.Create);
			StreamWriter stOut = new StreamWriter(fsOut);
			try
			{
				for (int i = 0; i < btarTMP.Length; i++)
				{
					stOut.WriteLine((int)btarTMP[i]);
				}
				stOut.Close();
				fsOut.Close();
			}
			catch (Exception)
			{
				// On failure the writer and stream are never closed, so the file handle stays
				// open.
				bOK = false; // Datei von anderer Anwendung blockiert
			}
			return bOK;
		}

		#region calculation and conversion routines for byte arrays, integers and strings ---------------------------
		// This routine converts a byte array to 8-/16-/32-bit integer value.
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static int ConvertByteArray2Int(byte[] bValue, int iStart, int iLength, bool bBigEndian = false, bool bSigned = false)
		{
			// The buffer length picks the conversion: 1 or 2 bytes use 16-bit conversion, and 3 or
			// 4 bytes use 32-bit conversion.
			byte[] bArray = new byte[4];
			int iValue = 0;

			// Lengths above 4 are clamped to 4, so only the first four bytes are read.
			if (iLength > 4)
				iLength = 4;
			if (iLength == 1)            // 8-Bit-Wert
				bArray = new byte[1];
			else if (iLength <= 2)     // 16-Bit-Wert
				bArray = new byte[2];

			for (int ii = 0; ii < iLength; ii++)
			{
				// Big-endian input is reversed into the buffer to match BitConverter's order on a
				// little-endian host; for example, bytes 12 34 become 0x1234.
				if (bBigEndian)
					bArray[iLength - 1 - ii] = bValue[iStart + ii];
				else
					bArray[ii] = bValue[iStart + ii];
			}

			try
			{
				if (iLength == 1)
					Array.Resize(ref bArray, 2);               // 8-Bit-Wert als 16-Bit  wandeln für Konvertierung

				if (iLength <= 2)                              // 16-Bit anders nutzen
				{
					if (bSigned)
						iValue = (int)BitConverter.ToInt16(bArray, 0);
					else
						iValue = (int)BitConverter.ToUInt16(bArray, 0);
				}
				else                                           // 32-Bit
				{
					if (bSigned)
						iValue = BitConverter.ToInt32(bArray, 0);
					else
						iValue = (int)BitConverter.ToUInt32(bArray, 0);
				}
			}
			catch (Exception) { }

			return iValue;
		}

		// This routine converts an integer value to a byte array.
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static byte[] ConvertInteger2ByteArray(int intValue, int intLength)
		{
			byte[] bArray = BitConverter.GetBytes(intValue);     // Vierbyteanordnung im Little-Endian-Format
			// Resizing cuts off or zero-pads the high-order bytes; for example, 0x1234 with length
			// 1 gives 34.
			Array.Resize(ref bArray, intLength);
			return bArray;
		}

		// This routine converts  byte array (HEX) to a string.
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static string ConvertByteArray2HexString(byte[] bValue)
		{
			string str = "";
			try
			{
				for (int ii = 0; ii < bValue.Length; ii++)
					str += String.Format("{0:X2}", bValue[ii]);      // In Hexadezimalcode wandeln (2-stellig)
			}
			catch (Exception)
			{
				str = "";
			}
			return str;
		}

		// This routine masks binary of byte and returns the value
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static int maskBinary(byte btByte, int intIndex, int intCount)
		{
			//define mask here, then & it with the value, then shift the result down by the index;
			createBinaryString(intIndex, intCount);
			// The mask keeps intCount bits starting at intIndex; for example, index 2 and count 3
			// give 00011100, so 0xFF yields 7.
			return (btByte & convertBinaryToInteger(createBinaryString(intIndex, intCount))) >> intIndex;
		}

		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static string createBinaryString(int intIndex, int intCount)
		{
			// The sum intIndex + intCount must not exceed 8, or the string grows past one byte and
			// the mask exceeds 8 bits.
			return "".PadLeft(intIndex, '0').PadLeft((intIndex + intCount), '1').PadLeft(8, '0');
		}

		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static int convertBinaryToInteger(string strPlainBinaryString)
		{
			return Convert.ToInt32(strPlainBinaryString, 2);
		}

		#endregion calculation and conversion routines for byte arrays, integers and strings --------------------------

		#region LSB function for byte array
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		internal static byte[] reverseByteArray(byte[] bValue, int iStart, int iLength)
		{
			byte[] bArray = new byte[4];
			if (iLength > 4)
				iLength = 4;
			// Lengths 1 and 2 both use a 2-byte buffer, so a single byte lands in the high
			// position.
			if (iLength <= 2)										//has to be <=2
				bArray = new byte[2];                               // 16-Bit-Wert

			for (int ii = 0; ii < iLength; ii++)
			{
				bArray[bArray.Length - 1 - ii] = bValue[iStart + ii];
			}
			return bArray;
		}

		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		public static int getNumberOfBytes(int iBitCount)
		{
			int iNumBytes = iBitCount / 8;
			// This rounds up to whole bytes; for example, 9 bits need 2 bytes, and 0 bits needs 0
			// bytes.
			if ((iBitCount % 8) > 0)    // if not byte aligned, increase byte count
				iNumBytes++;
			return iNumBytes;
		}

		/// <summary>
		/// Calculates the bytes required for a defined amount of bits
		/// </summary>
		/// <param name="intNumberOfBits">Defines the amount of bits</param>
		/// <returns>Byte count required to fit the number of bits</returns>
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		public static int calcNumberOfBytesFromBitCount(int intNumberOfBits)
		{
			int intNumberOfBytes = intNumberOfBits / 8;
			if ((intNumberOfBits % 8) > 0)    	// if not byte aligned, increase byte count
				intNumberOfBytes++;

			return intNumberOfBytes;
		}

		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		public static int getAlignedOffsetForByte(int iByteOffset, int iAlignment)
		{
			int iAligndOffset = iByteOffset;
			// An alignment of 0 throws DivideByZeroException; for example, offset 5 with alignment
			// 4 gives 8.
			int iOffsetHelper = iByteOffset % iAlignment;

			if (iOffsetHelper > 0)
				iAligndOffset = iByteOffset + iAlignment - iOffsetHelper;

			return iAligndOffset;
		}

		/// <summary>
		/// Will return the next higher byte boundary for a given bit address
		/// </summary>
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		public static int getAlignedOffset(int iBitOffset, int iAlignment)
		{
			int iAligndOffset = iBitOffset;
			// The bit offset is first rounded up to whole bytes, then to the alignment, and the
			// result is converted back to bits.
			int iBytesForBits = calcNumberOfBytesFromBitCount(iBitOffset);  // Calculates the bytes required for the checkout set
			int iOffsetHelper = iBytesForBits % iAlignment;

			// When the byte count is already aligned, the original bit offset is returned
			// unrounded; for example, 9 bits with alignment 2 returns 9, while 17 bits with
			// alignment 2 returns 32.
			if (iOffsetHelper > 0)
				iAligndOffset = (iBytesForBits + iAlignment - iOffsetHelper) * 8;

			return iAligndOffset;
		}

		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		public static int getByteAlignedAddress(int iBitOffset)
		{
			int iAligndOffset = 0;

			// calculate remainder
			int iOffsetHelper = iBitOffset % 8;

			// For example, bit offset 13 becomes 16; a negative offset has a non-positive
			// remainder and is returned unchanged.
			if (iOffsetHelper > 0)
				iAligndOffset = iBitOffset + 8 - iOffsetHelper;
			else
				iAligndOffset = iBitOffset;

			return iAligndOffset;
		}
		#endregion LSB function for byte array

		/// <summary>Gets the byte hex dump.</summary>
		[MethodImplAttribute(MethodImplOptions.Synchronized)]
		public static String getByteHexDump(byte[] aData)
		{
			String sReturnValue = "";
			for (int ii = 0; ii < aData.Length; ii++)
			{
				// Every byte, including the last one, is followed by a trailing space.
				sReturnValue += String.Format("{0:" + ("X2") + "}", aData[ii]) + " ";
			}
			return sReturnValue;
		}
	}

	/// <summary>
	/// The generic wrapper delegates to the non-generic comparer, so it always returns 0.
	/// </summary>
	public class NoSortComparer<T> : IComparer<T>
	{
		private System.Collections.IComparer oComparer;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public NoSortComparer()
		{
			oComparer = new NoSortComparer();
		}

		#region IComparer<T> Members

		/// <summary>
		/// Compares two values of type T x and y.
		/// </summary>
		/// <param name="x">A value of type T.</param>
		/// <param name="y">Another value of type T.</param>
		/// <returns>Always 0, so the original order is kept.</returns>
		public int Compare(T x, T y)
		{
			return oComparer.Compare(x, y);
		}

		#endregion
	}

	// "No Sort" Sortierung
	public class NoSortComparer : System.Collections.IComparer
	{
		#region IComparer Members

		/// <summary>
		/// Compares two objects x and y.
		/// </summary>
		/// <param name="x">An object.</param>
		/// <param name="y">Another object.</param>
		/// <returns>Always 0, so the original order is kept.</returns>
		public int Compare(object x, object y)
		{
			// Always returning 0 keeps the input order only in stable sorts; List.Sort is not
			// stable.
			return 0;
		}


		#endregion
	}


	/// <summary>
	/// Compares positions in a list.
	/// </summary>
	public class ListComparer<T> : IComparer<T>
	{
		private System.Collections.IComparer oComparer;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public ListComparer(System.Collections.IList oList)
		{
			oComparer = new ListComparer(oList);
		}

		#region IComparer<T> Members

		/// <summary>
		/// Compares two values of type T x and y.
		/// </summary>
		/// <param name="x">A value of type T.</param>
		/// <param name="y">Another value of type T.</param>
		/// <returns>A signed integer that indicates the relative order of x and y.</returns>
		public int Compare(T x, T y)
		{
			return oComparer.Compare(x, y);
		}

		#endregion
	}


	/// <summary>
	/// Compares positions in a list.
	/// </summary>
	public class ListComparer : System.Collections.IComparer
	{
		private System.Collections.IList oList;

		#region Constructor

		/// <summary>
		/// Constructor, where the list defining the order is kept for the sorting process.
		/// </summary>
		/// <param name="oList">All known items.</param>
		public ListComparer(System.Collections.IList oList)
		{
			this.oList = oList;
		}

		#endregion

		#region IComparer Members

		/// <summary>
		/// Compares 2 objects.
		/// </summary>
		/// <param name="x">An object.</param>
		/// <param name="y">Another object.</param>
		/// <returns>A signed integer that indicates the relative order of x and y.</returns>
		public int Compare(object x, object y)
		{
			// Nulls sort first, and reference-equal objects are equal without a list lookup.
			if (x == null && y == null)
				return 0;
			if (x == null)
				return -1;
			if (y == null)
				return 1;
			if (x == y)
				return 0;

			String getx = x.ToString();
			String gety = y.ToString();

			// Items are looked up by their ToString text, so the list must hold strings, and items
			// absent from the list sort before listed ones.
			if (!oList.Contains(getx) && !oList.Contains(gety))
				return 0;
			if (!oList.Contains(getx))
				return -1;
			if (!oList.Contains(gety))
				return 1;

			// When the list has duplicates, the first occurrence decides the position.
			int iXIdx = oList.IndexOf(getx);
			int iYIdx = oList.IndexOf(gety);

			if (iXIdx == iYIdx)
				return 0;
			if (iXIdx > iYIdx)
				return 1;
			if (iXIdx < iYIdx)
				return -1;

			return 0;
		}

		#endregion
	}

	/// <summary>
	/// Comparer class to sort out strings containing numbers correctly.
	/// Idea: http://en.wikipedia.org/wiki/Alphanumeric_sort
	/// </summary>
	public class NaturalComparer<T> : IComparer<T>
	{
		private System.Collections.IComparer oComparer;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public NaturalComparer()
		{
			oComparer = new NaturalComparer();
		}

		#region IComparer<T> Members

		/// <summary>
		/// Compares two values of type T x and y.
		/// </summary>
		/// <param name="x">A value of type T.</param>
		/// <param name="y">Another value of type T.</param>
		/// <returns>A signed integer that indicates the relative order of x and y.</returns>
		public int Compare(T x, T y)
		{
			return oComparer.Compare(x, y);
		}

		#endregion
	}

	/// <summary>
	/// Comparer class to sort out strings containing numbers correctly.
	/// Idea: http://en.wikipedia.org/wiki/Alphanumeric_sort
	/// </summary>
	public class NaturalComparer : System.Collections.IComparer
	{
		#region IComparer Members

		/// <summary>
		/// Compares two objects x and y.
		/// </summary>
		/// <param name="x">An object.</param>
		/// <param name="y">Another object.</param>
		/// <returns>A signed integer that indicates the relative order of x and y.</returns>
		public int Compare(object x, object y)
		{
			return CompareInternal(x, y);
		}

		#endregion

		#region Internal Compare
		private int CompareInternal(object o1, object o2)
		{
			// null pointer checks
			if (o1 == null && o2 == null)
				return 0;
			if (o1 == null)
				return -1;
			if (o2 == null)
				return 1;

			String s1 = o1.ToString();
			String s2 = o2.ToString();

			if (s1.Equals(String.Empty) && s2.Equals(String.Empty))
				return 0;
			if (s1.Equals(String.Empty))
				return -1;
			if (s2.Equals(String.Empty))
				return 1;

			// bool version of letter-or-digit checker
			bool bNumber1 = Char.IsLetterOrDigit(s1, 0);
			bool bNumber2 = Char.IsLetterOrDigit(s2, 0);

			// Strings starting with a symbol always come before
			// strings starting with a letter or digit.
			if (bNumber1 && bNumber2 == false)
				return 1;
			if (!bNumber1 && bNumber2)
				return -1;

			// Loop through both strings
			int i1 = 0, i2 = 0; // current indexes
			int result = 0; // temp result
			do
			{
				// bool version of number checker
				bool digit1 = Char.IsDigit(s1, i1);
				bool digit2 = Char.IsDigit(s2, i2);

				// if neither character is a number
				// then do the lexical comparison
				if ((digit1 == false) && (digit2 == false))
				{
					bool isLetter1 = Char.IsLetter(s1, i1);
					bool isLetter2 = Char.IsLetter(s2, i2);

					// The second condition is already covered by the first one.
					if ((isLetter1 == isLetter2) || (isLetter1 == false && isLetter2 == false))
					{
						if (isLetter1 && isLetter2)
							result = Char.ToLower(s1[i1]).CompareTo(Char.ToLower(s2[i2]));
						else
							result = s1[i1].CompareTo(s2[i2]);

						if (result != 0)
							return result;
					}
					else if (!isLetter1 && isLetter2)
						return -1;
					else if (isLetter1 && !isLetter2)
						return 1;
				}
				else if (digit1 && digit2)
				{
					// CompareNum moves i1 and i2 to the last digit of each run, so the increments
					// below step past the number.
					result = CompareNum(s1, ref i1, s2, ref i2);
					if (result != 0)
						return result;
				}
				else
				{
					// here we've determined that of the pair, one is a digit and the other is not.
					// the digit is sorted first.
					if (digit1)
						return -1;
					else if (digit2)
						return 1;
				}

				i1++;
				i2++;
				// When the text matches but one string is shorter, the shorter string sorts first.
				if (i1 >= s1.Length && i2 >= s2.Length)
					return 0;
				else if (i1 >= s1.Length)
					return -1;
			} while (i2 < s2.Length);

			return 1;
		}

		/// <summary>
		/// Compares String "numbers".
		/// </summary>
		/// <param name="s1">First string.</param>
		/// <param name="i1">Index value of [s1].</param>
		/// <param name="s2">Second string.</param>
		/// <param name="i2">Index value of [s2].</param>
		/// <returns>Integer value of difference.</returns>
		private int CompareNum(string s1, ref int i1, string s2, ref int i2)
		{
			int nzStart1 = i1, nzStart2 = i2; // nz = non zero
			int end1 = i1, end2 = i2;

			ScanNumEnd(s1, i1, ref end1, ref nzStart1);
			ScanNumEnd(s2, i2, ref end2, ref nzStart2);

			int start1 = i1; i1 = end1 - 1;
			int start2 = i2; i2 = end2 - 1;

			int nzLength1 = end1 - nzStart1;
			int nzLength2 = end2 - nzStart2;

			// A longer digit run without leading zeros is the larger number; for example, "x10"
			// sorts after "x9".
			if (nzLength1 < nzLength2)
				return -1;
			if (nzLength1 > nzLength2)
				return 1;

			for (int j1 = nzStart1, j2 = nzStart2; j1 <= i1; j1++, j2++)
			{
				int result = s1[j1].CompareTo(s2[j2]);
				if (result != 0)
					return result;
			}

			// For equal values, more leading zeros sort first; for example, "007" comes before
			// "07".
			int iLen1 = end1 - start1;
			int iLen2 = end2 - start2;
			if (iLen1 == iLen2)
				return 0;
			if (iLen1 > iLen2)
				return -1;

			return 1;
		}

		/// <summary>
		/// Get the pos of the end of this 'number' and leading zeros.
		/// </summary>
		/// <param name="s">String.</param>
		/// <param name="intStart">Start index of the number in [s].</param>
		/// <param name="intEnd">Receives the index behind the number.</param>
		/// <param name="intNZStart">Receives the index of the first non-zero digit.</param>
		private void ScanNumEnd(string s, int intStart, ref int intEnd, ref int intNZStart)
		{
			intNZStart = intStart;
			intEnd = intStart;

			bool bCountZeros = true;
			// The caller guarantees a digit at intStart, so the loop runs at least once; the break
			// check stops it at the end of the string.
			while (Char.IsDigit(s, intEnd))
			{
				if (bCountZeros && s[intEnd] == '0')
					intNZStart++;
				else
					bCountZeros = false;
				intEnd++;

				if (intEnd >= s.Length)
					break;
			}
		}

		#endregion


	}
}
