/* 
 * 
 * 
 *  here is a C# wrapper configuration that allows you to use the communication layer 
 *  directly in an easy to use manner.
 *  
 *  please be advised that this is not the full babylin SDK though, i only extracted
 *  some important bits and pieces. please refer to the full sdk for documentation.
 * 
 * 
 * 
 * */
using System;
using System.Runtime.InteropServices;
using System.Text;
using de.lorrezo.BabyLIN;

namespace de.lorrezo.BLC
{
	/// <summary>
	/// Summary description for BabyLin.
	/// </summary>
	public static partial class BabyLin
	{
		private static int internal_BLC_dmReadTimeout(
			IntPtr handle, // Handle for target channel
			IntPtr buffer, // Result buffer
		uint bufferSize, // Count of results to receive
		UInt32 timeout_ms // ms timeout
			)
		{
			// An 8-byte IntPtr means a 64-bit process, which must call the x64 entry points. A
			// 32-bit process uses the x86 ones, because the native library for the other bitness
			// cannot be loaded.
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_dmReadTimeout(handle, buffer, bufferSize, timeout_ms);
			}
			else
			{
				return x86_internal_BLC_dmReadTimeout(handle, buffer, bufferSize, timeout_ms);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * 
		 * */
		public static Int32 BLC_dmPulse(
			IntPtr handle,       // Handle for target channel
			System.UInt32 lowtime_us,   // low time in microseconds
			System.UInt32 paddingtime_us)   // padding time in µs
		{
			// The raw code is passed to the handler, which may throw. If it does not throw, the
			// code is returned unchanged.
			int returnValue = internal_BLC_dmPulse(handle, lowtime_us, paddingtime_us);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_dmPulse");

			return returnValue;
		}
		private static Int32 internal_BLC_dmPulse(
		  IntPtr handle,       // Handle for target channel
			System.UInt32 lowtime_us,   // low time in microseconds
			System.UInt32 paddingtime_us)   // padding time in µs
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_dmPulse(handle, lowtime_us, paddingtime_us);
			}
			else
			{
				return x86_internal_BLC_dmPulse(handle, lowtime_us, paddingtime_us);
			}
		}


		/// <summary>
		///	\brief Stop LIN/CAN communication
		/// </summary>
		/// <param name="handle">	Handle of target channel, where action should take place </param>
		/// <returns>error code</returns>
		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * 
		 * */
		public static Int32 BLC_dmStop(IntPtr handle)
		{
			int returnValue = internal_BLC_dmStop(handle);

			// exception handling
			BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_dmStop");

			return returnValue;
		}
		private static Int32 internal_BLC_dmStop(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_dmStop(handle);
			}
			else
			{
				return x86_internal_BLC_dmStop(handle);
			}
		}


		/* use the following function. it does exception handling for you and eventually throws exceptions
		 * 
		 see documentation for the behaviour
		 * 
		 * */
		public static Int32 BLC_dmDelay(
			IntPtr handle,  // Handle for target channel
			UInt32 paddingtime_us)  // padding time in µs
		{
			int returnValue = internal_BLC_dmDelay(handle, paddingtime_us);

			// exception handling
			BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_dmDelay");

			return returnValue;
		}
		private static Int32 internal_BLC_dmDelay(
		  IntPtr handle,  // Handle for target channel
		  UInt32 paddingtime_us)  // padding time in µs
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_dmDelay(handle, paddingtime_us);
			}
			else
			{
				return x86_internal_BLC_dmDelay(handle, paddingtime_us);
			}
		}
		
		#region prepare
		
		/// <summary>
		/// \brief Prepare Master for communication
		/// </summary>
		/// <remarks> \code
		/// int BLC_dmPrepare(unsigned long handle, unsigned char mode);
		///	- handle: Handle for target channel, where action should take place
		///	- mode: A value from #BabylinDonglePrepareModes that determines whether emulation is disabled or enabled.
		///\endcode</remarks>
		/// <param name="handle"></param>
		/// <param name="mode"></param>
		/// <returns></returns>
		/* use the following function. it does exception handling for you and eventually throws exceptions
		 * 
		 see documentation for the behaviour
		 * 
		 * */
		public static Int32 BLC_dmPrepare(
			IntPtr handle,  // Handle for target channel
			Byte mode)  // Emulation mode from BabylinDonglePrepareModes
		{
			// The mode byte is passed through unchecked. Its meaning is defined by the prepare
			// modes of the native library.
			int returnValue = internal_BLC_dmPrepare(handle, mode);

			// exception handling
			BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_dmPrepare");

			return returnValue;
		}
		private static Int32 internal_BLC_dmPrepare(
		  IntPtr handle,  // Handle for target channel
			Byte mode)  // Emulation mode from BabylinDonglePrepareModes
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_dmPrepare(handle, mode);
			}
			else
			{
				return x86_internal_BLC_dmPrepare(handle, mode);
			}
		}
		#endregion

		#region mess id conversions

		public static byte ConvertMessageIdToProtectedId(byte messageId)
		{

			// Only the low six bits are used, so any byte maps to an index from 0 to 63. For
			// example, 0x45 & 0x3F = 0x05.
			return lookuoTableForProtectedIDs[messageId & 0x3F];
		}
		/// <summary>
		/// Linear search of the same table that ConvertMessageIdToProtectedId reads, giving the
		/// index where the protected id sits.
		/// </summary>
		public static byte ConvertProtectedIdToMessageId(byte protectedId)
		{
			for (byte i = 0; i < lookuoTableForProtectedIDs.Length; i++)
			{
				if (lookuoTableForProtectedIDs[i] == protectedId)
					return i;
			}

			// A protected id not found in the table also returns 0, the same as message id 0.
			return 0;
		}


		#endregion mess id conversions
		#region sdf stuff

		// use this to open file
		public static IntPtr SDF_open([MarshalAs(UnmanagedType.LPStr), In] string filename)
		{
			// this return value ptr is of invalid handle, if an error occurs. so we can use it like this to condense the code

			IntPtr returnValue = internal_SDF_open(filename);

			// exception handling. we can't use the handle because it is not set to null inside the C code.
			BabyLinException.HandleExceptionThrowingForSDF(returnValue, 0, "SDF_open", true, returnValue == IntPtr.Zero);

			return returnValue;
		}
		private static IntPtr internal_SDF_open([MarshalAs(UnmanagedType.LPStr), In] string filename)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_open(filename);
			}
			else
			{
				return x86_internal_SDF_open(filename);
			}
		}



		/* uses the BabylinException class */
		public static IntPtr SDF_openLDF([MarshalAs(UnmanagedType.LPStr), In] string filename)
		{
			// this return value ptr is of invalid handle, if an error occurs. so we can use it like this to condense the code

			IntPtr returnValue = internal_SDF_openLDF(filename);

			// exception handling. we can't use the handle because it is not set to null inside the C code.
			BabyLinException.HandleExceptionThrowingForSDF(returnValue, 0, "SDF_openLDF", true, returnValue == IntPtr.Zero);

			return returnValue;
		}
		private static IntPtr internal_SDF_openLDF([MarshalAs(UnmanagedType.LPStr), In] string filename)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_openLDF(filename);
			}
			else
			{
				return x86_internal_SDF_openLDF(filename);
			}
		}

		// close an SDF file


		/* uses the BabylinException class */
		public static Int32 SDF_close(IntPtr handle)
		{
			// Errors are reported against the handle being closed.
			int returnValue = internal_SDF_close(handle);

			// exception handling
			BabyLinException.HandleExceptionThrowingForSDF(handle, returnValue, "SDF_close");

			return returnValue;
		}
		private static Int32 internal_SDF_close(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_close(handle);
			}
			else
			{
				return x86_internal_SDF_close(handle);
			}
		}

		// download an SDF to a device / master


		/* uses the BabylinException class */
		public static Int32 SDF_downloadToDevice(
	  IntPtr sdfhandle,
	  IntPtr blchandle,
	  Int32 mode)
		{
			int returnValue = internal_SDF_downloadToDevice(sdfhandle, blchandle, mode);

			// exception handling
			BabyLinException.HandleExceptionThrowingForSDF(sdfhandle, returnValue, "SDF_downloadToDevice");

			return returnValue;

		}
		private static Int32 internal_SDF_downloadToDevice(
		  IntPtr sdfhandle,
	  IntPtr blchandle,
	  Int32 mode)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_downloadToDevice(sdfhandle, blchandle, mode);
			}
			else
			{
				return x86_internal_SDF_downloadToDevice(sdfhandle, blchandle, mode);
			}

		}

		// download an SDF to a channel


		/* uses the BabylinException class */
		public static Int32 SDF_downloadSectionToChannel(
	  IntPtr sectionhandle,
	  IntPtr channelhandle)
		{
			int returnValue = internal_SDF_downloadSectionToChannel(sectionhandle, channelhandle);

			// exception handling
			BabyLinException.HandleExceptionThrowingForSDF(sectionhandle, returnValue, "SDF_downloadSectionToChannel");



			return returnValue;
		}
		private static Int32 internal_SDF_downloadSectionToChannel(
		  IntPtr sdfhandle,
		  IntPtr channelhandle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_downloadSectionToChannel(sdfhandle, channelhandle);
			}
			else
			{
				return x86_internal_SDF_downloadSectionToChannel(sdfhandle, channelhandle);
			}
		}



		/* uses the BabylinException class */
		public static Int32 SDF_getSectionCount(IntPtr sdfhandle)
		{
			int returnValue = internal_SDF_getSectionCount(sdfhandle);

			// exception handling
			BabyLinException.HandleExceptionThrowingForSDF(sdfhandle, returnValue, "SDF_getSectionCount");

			return returnValue;
		}
		private static Int32 internal_SDF_getSectionCount(IntPtr sdfhandle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_getSectionCount(sdfhandle);
			}
			else
			{
				return x86_internal_SDF_getSectionCount(sdfhandle);
			}
		}


		/* uses the BabylinException class */
		public static IntPtr SDF_getSectionHandle(
	  IntPtr sdfhandle,
	  Int32 sectionNr)
		{
			IntPtr returnValue = internal_SDF_getSectionHandle(sdfhandle, sectionNr);

			// exception handling
			BabyLinException.HandleExceptionThrowingForSDF(sdfhandle, 0, "SDF_getSectionHandle", true, (returnValue == IntPtr.Zero));

			return returnValue;
		}
		private static IntPtr internal_SDF_getSectionHandle(
		  IntPtr sdfhandle,
		  Int32 sectionNr)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_getSectionHandle(sdfhandle, sectionNr);
			}
			else
			{
				return x86_internal_SDF_getSectionHandle(sdfhandle, sectionNr);
			}
		}


		/* uses the BabylinException class */
		public static Int32 SDF_getSectionInfo(
	  IntPtr sectionhandle,
	  ref SDF_sectionInfo_t sectionInfo)
		{
			// The native side fills the structure in place through the ref.
			int returnValue = internal_SDF_getSectionInfo(sectionhandle, ref sectionInfo);

			// exception handling
			BabyLinException.HandleExceptionThrowingForSDF(sectionhandle, returnValue, "SDF_getSectionInfo");

			return returnValue;
		}
		private static Int32 internal_SDF_getSectionInfo(
	  IntPtr sectionhandle,
	  ref SDF_sectionInfo_t sectionInfo)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_SDF_getSectionInfo(sectionhandle, ref sectionInfo);
			}
			else
			{
				return x86_internal_SDF_getSectionInfo(sectionhandle, ref sectionInfo);
			}
		}


		#endregion sdf stuff

		#region BLC Channel-Api
		/* 
		 *  here is the BLC channel-api code wrappers.
		 * 
		 * 
		 * */


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_createHandle(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out	IntPtr result)
		{
			// The new handle comes back through the out parameter. The code is checked against the
			// parent handle.
			int returnValue = internal_BLC_createHandle(handle, path, out result);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_createHandle");

			return returnValue;
		}
		private static Int32 internal_BLC_createHandle(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out	IntPtr result)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_createHandle(handle, path, out result);
			}
			else
			{
				return x86_internal_BLC_createHandle(handle, path, out result);
			}
		}

		/* uses the BabylinException class */
		public static Int32 BLC_destroy(IntPtr handle)
		{
			int returnValue = internal_BLC_destroy(handle);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_destroy");

			return returnValue;
		}
		private static Int32 internal_BLC_destroy(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_destroy(handle);
			}
			else
			{
				return x86_internal_BLC_destroy(handle);
			}
		}

		/* uses the BabylinException class */
		public static Int32 BLC_releaseHandle(IntPtr handle)
		{
			int returnValue = internal_BLC_releaseHandle(handle);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_releaseHandle");

			return returnValue;
		}
		private static Int32 internal_BLC_releaseHandle(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_releaseHandle(handle);
			}
			else
			{
				return x86_internal_BLC_releaseHandle(handle);
			}
		}
		/* use the following function. it does exception handling for you and returns errors as exceptions.
		 it also handles the buffers for you.
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_discover(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out	string result)
		{
			// The native call fills this builder, so its capacity is the most it can write back.
			StringBuilder buff = new StringBuilder(Constants.StringBufferLength);
			// In/out length: goes in as the buffer capacity (StringBufferLength) and comes back as the length
			// the library reports for the result.
			uint resultLength = Constants.StringBufferLength;

			int returnValue = internal_BLC_discover(handle, path, buff, ref resultLength);

			// exception handling
			if (returnValue != 0)
			{
				BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_discover");
				// If the handler returns without throwing, the buffer is emptied and the length
				// set to 0, so the caller gets an empty string.
				buff.Remove(0, buff.Length);
				resultLength = 0;
			}
			// The reported length can differ from what the builder holds. Taking the smaller of
			// the two keeps Substring in range. For example, a reported 40 with 25 characters in
			// the builder gives 25.
			int substringLenght = Math.Min((int)resultLength, buff.Length);
			result = buff.ToString().Substring(0, substringLenght);
			return returnValue;
		}
		private static Int32 internal_BLC_discover(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		  StringBuilder resultBuffer,
		  ref uint resultLength)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_discover(handle, path, resultBuffer, ref resultLength);
			}
			else
			{
				return x86_internal_BLC_discover(handle, path, resultBuffer, ref resultLength);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getSignedNumber(
		   IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out long result)
		{
			int returnValue = internal_BLC_getSignedNumber(handle, path, out result);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSignedNumber");

			return returnValue;
		}
		private static Int32 internal_BLC_getSignedNumber(
		   IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out  long result)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSignedNumber(handle, path, out result);
			}
			else
			{
				return x86_internal_BLC_getSignedNumber(handle, path, out result);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 */
		public static Int32 BLC_getUnsignedNumber(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out	ulong result)
		{
			int returnValue = internal_BLC_getUnsignedNumber(handle, path, out result);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getUnsignedNumber");

			return returnValue;
		}
		private static Int32 internal_BLC_getUnsignedNumber(

			IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		out	ulong result)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getUnsignedNumber(handle, path, out result);
			}
			else
			{
				return x86_internal_BLC_getUnsignedNumber(handle, path, out result);
			}
		}

		/* use the following function. it does exception handling for you and eventually throws exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getBinary(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		  byte[] result,
		  ref uint resultLength)
		{
			// The length sent to the library is always the array size, so any value the caller
			// passed in is overwritten. On return it holds the length the library reports.
			resultLength = (uint)result.Length;
			int returnValue = internal_BLC_getBinary(handle, path, result, ref resultLength);

			// exception handling
			BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "internal_BLC_getBinary");

			return returnValue;
		}
		private static Int32 internal_BLC_getBinary(
			IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		   byte[] result,
		  ref uint resultLength)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getBinary(handle, path, result, ref resultLength);
			}
			else
			{
				return x86_internal_BLC_getBinary(handle, path, result, ref resultLength);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_setSignedNumber(
			IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		long value)
		{
			int returnValue = internal_BLC_setSignedNumber(handle, path, value);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_setSignedNumber");

			return returnValue;
		}
		private static Int32 internal_BLC_setSignedNumber(
		IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		long value)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_setSignedNumber(handle, path, value);
			}
			else
			{
				return x86_internal_BLC_setSignedNumber(handle, path, value);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_setUnsignedNumber(
		 IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		ulong value)
		{
			int returnValue = internal_BLC_setUnsignedNumber(handle, path, value);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_setUnsignedNumber");

			return returnValue;
		}
		private static Int32 internal_BLC_setUnsignedNumber(
			IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		ulong value)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_setUnsignedNumber(handle, path, value);
			}
			else
			{
				return x86_internal_BLC_setUnsignedNumber(handle, path, value);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_setBinary(
		 IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		byte[] value,
		uint valueLength)
		{
			int returnValue = internal_BLC_setBinary(handle, path, value, valueLength);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_setBinary");

			return returnValue;
		}
		private static Int32 internal_BLC_setBinary(
		IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		byte[] value,
		uint valueLength)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_setBinary(handle, path, value, valueLength);
			}
			else
			{
				return x86_internal_BLC_setBinary(handle, path, value, valueLength);
			}
		}
		/// <summary>
		/// The delegate is handed to native code. It must be kept referenced by the caller for as
		/// long as callbacks can arrive, or the garbage collector may collect it.
		/// </summary>
		public static Int32 BLC_setCallback(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		CallBackUserDataUnifiedAccessDelegate pCallback,
		IntPtr userdata)
		{
			int returnValue = internal_BLC_setCallback(handle, path, pCallback, userdata);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_setCallback");

			return returnValue;
		}
		private static Int32 internal_BLC_setCallback(
		  IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		CallBackUserDataUnifiedAccessDelegate pCallback,
		IntPtr userdata)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_setCallback(handle, path, pCallback, userdata);
			}
			else
			{
				return x86_internal_BLC_setCallback(handle, path, pCallback, userdata);
			}
		}
		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_execute(
		 IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path)
		{
			int returnValue = internal_BLC_execute(handle, path);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_execute");

			return returnValue;
		}
		private static Int32 internal_BLC_execute(
		IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_execute(handle, path);
			}
			else
			{
				return x86_internal_BLC_execute(handle, path);
			}
		}

		/// <summary>
		/// Only handle and path reach the native call. The callback and userdata parameters are not
		/// forwarded.
		/// </summary>
		public static Int32 BLC_execute_async(
		 IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path,
		CallBackUserDataUnifiedAccessAsyncDelegate pCallback,
		IntPtr userdata)
		{
			int returnValue = internal_BLC_execute_async(handle, path);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_execute_async");

			return returnValue;
		}
		private static Int32 internal_BLC_execute_async(
			IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string path)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_execute_async(handle, path);
			}
			else
			{
				return x86_internal_BLC_execute_async(handle, path);
			}
		}
		#endregion

		#region highlevel

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_loadSDF(
			IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string filename,
		Int32 download)
		{
			// The download flag is passed to the library as given.
			int returnValue = internal_BLC_loadSDF(handle, filename, download);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_loadSDF");

			return returnValue;
		}
		private static Int32 internal_BLC_loadSDF(
		 IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string filename,
		Int32 download)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_loadSDF(handle, filename, download);
			}
			else
			{
				return x86_internal_BLC_loadSDF(handle, filename, download);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_loadLDF(
		 IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string filename,
		Int32 download)
		{
			int returnValue = internal_BLC_loadLDF(handle, filename, download);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_loadLDF");

			return returnValue;
		}
		private static Int32 internal_BLC_loadLDF(
	   IntPtr handle,
		  [MarshalAs(UnmanagedType.LPStr), In] string filename,
		Int32 download)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_loadLDF(handle, filename, download);
			}
			else
			{
				return x86_internal_BLC_loadLDF(handle, filename, download);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_downloadSDF(
	   IntPtr handle,
		Int32 mode)
		{
			int returnValue = internal_BLC_downloadSDF(handle, mode);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_downloadSDF");

			return returnValue;
		}
		private static Int32 internal_BLC_downloadSDF(
	   IntPtr handle,
		Int32 mode)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_downloadSDF(handle, mode);
			}
			else
			{
				return x86_internal_BLC_downloadSDF(handle, mode);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 */
		public static Int32 BLC_getSDFInfo(
		IntPtr handle,
		ref BLC_sdfInfo_t pSDFInfo)
		{
			// The structure is filled in place through the ref.
			int returnValue = internal_BLC_getSDFInfo(handle, ref pSDFInfo);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSDFInfo");

			return returnValue;
		}
		private static Int32 internal_BLC_getSDFInfo(
		IntPtr handle,
		ref BLC_sdfInfo_t pSDFInfo)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSDFInfo(handle, ref pSDFInfo);
			}
			else
			{
				return x86_internal_BLC_getSDFInfo(handle, ref pSDFInfo);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getSectionInfo(
		  IntPtr handle,
		Int32 infoAboutSectionNr,
		ref BLC_sectionInfo_t pSectionInfo)
		{
			// The section number selects which section is described. The structure is filled in
			// place.
			Int32 returnValue = internal_BLC_getSectionInfo(handle, infoAboutSectionNr, ref pSectionInfo);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSectionInfo");

			return returnValue;
		}
		private static Int32 internal_BLC_getSectionInfo(
		  IntPtr handle,
		Int32 infoAboutSectionNr,
		ref BLC_sectionInfo_t pSectionInfo)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSectionInfo(handle, infoAboutSectionNr, ref pSectionInfo);
			}
			else
			{
				return x86_internal_BLC_getSectionInfo(handle, infoAboutSectionNr, ref pSectionInfo);
			}
		}



		public static string BLC_getChannelSectionDescription(IntPtr handle)
		{
			// The native side returns a pointer to an ANSI string. It is copied into a managed
			// string here, and no error check is made.
			return Marshal.PtrToStringAnsi(internal_BLC_getChannelSectionDescription(handle));
		}
		private static IntPtr internal_BLC_getChannelSectionDescription(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getChannelSectionDescription(handle);
			}
			else
			{
				return x86_internal_BLC_getChannelSectionDescription(handle);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getNodeCount(IntPtr handle)
		{
			int returnValue = internal_BLC_getNodeCount(handle);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getNodeCount", true, (returnValue < 0));

			return returnValue;
		}
		private static Int32 internal_BLC_getNodeCount(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getNodeCount(handle);
			}
			else
			{
				return x86_internal_BLC_getNodeCount(handle);
			}
		}



		/* use the following function. it does exception handling for you and returns errors as exceptions.
		 it also handles the buffers for you.
		 * 
		 see documentation for the behaviour
		 * */
		public static string BLC_getNodeName(IntPtr handle, Int32 idx)
		{
			int returnValue;
			// The StringBufferLength capacity here must match the buflen passed on the next line, or the library
			// could write past the builder.
			StringBuilder buff = new StringBuilder(Constants.StringBufferLength);

			returnValue = BLC_getNodeName(handle, idx, buff, Constants.StringBufferLength);

			// On success the return value is the name length and is used to cut the string. A
			// negative value is an error code.
			if (returnValue < 0)
			{
				BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getNodeName");
				// Reached only if the handler does not throw. An empty string stands for "no
				// name".
				return "";
			}
			return buff.ToString().Substring(0, returnValue);
		}
		/// <summary>
		/// retrieve text that describes the node assigned to idx
		/// </summary>
		/// <param name="handle">handle for target channel</param>
		/// <param name="idx"> 0..one less than the node count</param>
		/// <param name="dstbuf"> where to save the result string</param>
		/// <param name="buflen">size of dstbuf</param>
		/// <returns>a negative error code, or the length of the description. </returns>
		[Obsolete("Please use the other BLC_getNodeName() function. That function is easier to use and more fail-safe.")]
		public static Int32 BLC_getNodeName(
		  IntPtr handle,
		  Int32 idx,
		  System.Text.StringBuilder dstbuf,
		  int buflen)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getNodeName(handle, idx, dstbuf, buflen);
			}
			else
			{
				return x86_internal_BLC_getNodeName(handle, idx, dstbuf, buflen);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getFrameCount(IntPtr handle)
		{
			int returnValue = internal_BLC_getFrameCount(handle);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getFrameCount", true, (returnValue < 0));

			return returnValue;
		}
		private static Int32 internal_BLC_getFrameCount(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getFrameCount(handle);
			}
			else
			{
				return x86_internal_BLC_getFrameCount(handle);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions.
		 it also handles the buffers for you.
		 * 
		 see documentation for the behaviour
		 * */
		public static string BLC_getFrameName(IntPtr handle, int idx)
		{
			int returnValue;
			// The capacity must match the StringBufferLength passed as buflen below.
			StringBuilder buff = new StringBuilder(Constants.StringBufferLength);

			returnValue = BLC_getFrameName(handle, idx, buff, Constants.StringBufferLength);

			// A non-negative return is the length of the frame name. A negative one is an error
			// code.
			if (returnValue < 0)
			{
				BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getFrameName");
				return "";
			}
			return buff.ToString().Substring(0, returnValue);
		}
		/// <summary>
		/// retrieve text that describes the frame assigned to idx
		/// \param[in]	handle		handle for target channel
		///	\param[in]	idx			0..frameCount-1
		///	\param[in]	dstbuf		a buffer for the result string
		///	\param[in]	buflen		size of dstbuf
		///	\return		a negative error code, or the length of the description.
		/// </summary>
		[Obsolete("Please use the other BLC_getFrameName() function. That function is easier to use and more fail-safe.")]
		public static Int32 BLC_getFrameName(
		  IntPtr handle,
		  Int32 idx,
		  System.Text.StringBuilder dstbuf,
		  int buflen)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getFrameName(handle, idx, dstbuf, buflen);
			}
			else
			{
				return x86_internal_BLC_getFrameName(handle, idx, dstbuf, buflen);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getSignalCount(IntPtr handle)
		{
			int returnValue = internal_BLC_getSignalCount(handle);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSignalCount", true, (returnValue < 0));

			return returnValue;
		}
		private static Int32 internal_BLC_getSignalCount(IntPtr handle)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSignalCount(handle);
			}
			else
			{
				return x86_internal_BLC_getSignalCount(handle);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions.
		  it also handles the buffers for you.
		 * 
		 see documentation for the behaviour
		 * */
		public static string BLC_getSignalName(IntPtr handle, Int32 idx)
		{
			int returnValue;
			// The capacity must match the StringBufferLength passed as buflen below.
			StringBuilder buff = new StringBuilder(Constants.StringBufferLength);

			returnValue = BLC_getSignalName(handle, idx, buff, Constants.StringBufferLength);

			// A non-negative return is the length of the signal name. A negative one is an error
			// code.
			if (returnValue < 0)
			{
				BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSignalName");
				return "";
			}
			return buff.ToString().Substring(0, returnValue);
		}
		/// <summary>
		/// retrieve text that describes the signal assigned to idx
		/// \param[in]	handle		handle for target channel
		///	\param[in]	idx			0..signalCount-1
		///	\param[in]	dstbuf		a buffer for the result string
		///	\param[in]	buflen		size of dstbuf
		///	\return		a negative error code, or the length of the description.
		/// </summary>
		[Obsolete("Please use the other BLC_getSignalName() function. That function is easier to use and more fail-safe.")]
		public static Int32 BLC_getSignalName(
		  IntPtr handle,
		  Int32 idx,
		  System.Text.StringBuilder dstbuf,
		  int buflen)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSignalName(handle, idx, dstbuf, buflen);
			}
			else
			{
				return x86_internal_BLC_getSignalName(handle, idx, dstbuf, buflen);
			}
		}

		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_isSignalEmulated(IntPtr handle, Int32 idx)
		{
			int returnValue = internal_BLC_isSignalEmulated(handle, idx);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_isSignalEmulated", true, (returnValue < 0));

			return returnValue;
		}
		private static Int32 internal_BLC_isSignalEmulated(IntPtr handle, Int32 idx)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_isSignalEmulated(handle, idx);
			}
			else
			{
				return x86_internal_BLC_isSignalEmulated(handle, idx);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getSignalSize(IntPtr handle, Int32 idx)
		{
			int returnValue = internal_BLC_getSignalSize(handle, idx);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSignalSize", true, (returnValue < 0));

			return returnValue;
		}
		private static Int32 internal_BLC_getSignalSize(IntPtr handle, Int32 idx)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSignalSize(handle, idx);
			}
			else
			{
				return x86_internal_BLC_getSignalSize(handle, idx);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getSignalsInFrameCount(IntPtr handle, Int32 frameIndex)
		{
			int returnValue = internal_BLC_getSignalsInFrameCount(handle, frameIndex);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSignalsInFrameCount", true, (returnValue < 0));

			return returnValue;
		}
		private static Int32 internal_BLC_getSignalsInFrameCount(IntPtr handle, Int32 frameIndex)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSignalsInFrameCount(handle, frameIndex);
			}
			else
			{
				return x86_internal_BLC_getSignalsInFrameCount(handle, frameIndex);
			}
		}



		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getSignalInFrame(IntPtr handle, Int32 frameIndex, Int32 signalIndex)
		{
			// Unlike the count functions, no negative-value condition is passed here. The plain
			// code check is used.
			int returnValue = internal_BLC_getSignalInFrame(handle, frameIndex, signalIndex);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getSignalInFrame");

			return returnValue;
		}
		private static Int32 internal_BLC_getSignalInFrame(IntPtr handle, Int32 frameIndex, Int32 signalIndex)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getSignalInFrame(handle, frameIndex, signalIndex);
			}
			else
			{
				return x86_internal_BLC_getSignalInFrame(handle, frameIndex, signalIndex);
			}
		}


		/* use the following function. it does exception handling for you and returns errors as exceptions
		 * 
		 see documentation for the behaviour
		 * */
		public static Int32 BLC_getFrameDetails(IntPtr handle,
										Int32 idx,
										ref Int32 pbusid,
										ref Int32 psize,
										ref Int32 pnodenum,
										ref Int32 pframetype)
		{
			// All four details come back through ref parameters, which the native call fills.
			int returnValue = internal_BLC_getFrameDetails(handle, idx, ref pbusid, ref psize, ref pnodenum, ref pframetype);

			// exception handling
			de.lorrezo.BabyLIN.BabyLinException.HandleExceptionThrowingForBLC(handle, returnValue, "BLC_getFrameDetails");

			return returnValue;
		}
		private static Int32 internal_BLC_getFrameDetails(IntPtr handle,
										Int32 idx,
										ref Int32 pbusid,
										ref Int32 psize,
										ref Int32 pnodenum,
										ref Int32 pframetype)
		{
			if (IntPtr.Size == 8)
			{
				return x64_internal_BLC_getFrameDetails(handle, idx, ref pbusid, ref psize, ref pnodenum, ref pframetype);
			}
			else
			{
				return x86_internal_BLC_getFrameDetails(handle, idx, ref pbusid, ref psize, ref pnodenum, ref pframetype);
			}

		}
		#endregion

	}
}
