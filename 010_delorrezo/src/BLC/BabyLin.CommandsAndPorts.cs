/*
 * Wraps the native BabyLIN library calls as static C# methods that choose the 64-bit or 32-bit
 * native entry point at run time and report failures through BabyLinException. Most public methods
 * take the same path: they call a private internal_ helper, which tests IntPtr.Size and forwards
 * the arguments unchanged to an x64_ or x86_ declaration. They then pass the returned code or
 * pointer, the device handle and their own name to HandleExceptionThrowingForBLC, and return the
 * raw result. A few methods do more around that path: the string getters fill a StringBuilder and
 * trim or convert its text, and the dm read methods move data through an unmanaged buffer. Calls
 * that work without an open device, such as port discovery, URL conversion, closing all and
 * stopping global logging, pass IntPtr.Zero as the handle.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using de.lorrezo.BabyLIN;

namespace de.lorrezo.BLC
{
    public static partial class BabyLin
    {

        /// <summary>
        /// Registers a managed delegate as a native callback. The runtime gives native code a
        /// function pointer bound to this delegate, so the delegate object must stay reachable from
        /// managed code for as long as it is registered. Otherwise the garbage collector may
        /// reclaim it while native code can still call it. The wrapper forwards userdata as an
        /// opaque pointer without reading it.
        /// </summary>
        public static int BLC_registerUserDataEventCallback(IntPtr handle, BabyLin.CallBackUserDataEventDelegate pCallback, IntPtr userdata)
        {
            int ret;
            // The result code is kept and passed to the helper first, so the caller receives it
            // only if the helper does not throw.
            ret = internal_BLC_registerUserDataEventCallback(handle, pCallback, userdata);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_registerUserDataEventCallback");
            return ret;
        }
        /// <summary>
        /// IntPtr.Size is 8 only in a 64-bit process, so any other size, in practice 4 in a 32-bit
        /// process, selects the x86 entry point. The test runs on every call rather than once at
        /// load time. Every internal_ helper in this class uses the same test.
        /// </summary>
        private static int internal_BLC_registerUserDataEventCallback(IntPtr handle, BabyLin.CallBackUserDataEventDelegate pCallback, IntPtr userdata)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_registerUserDataEventCallback(handle, pCallback, userdata); } else { return x86_internal_BLC_registerUserDataEventCallback(handle, pCallback, userdata); } }
    
        /// <summary>
        /// Looks a node up by its name in the loaded SDF and returns the native result. The [In,
        /// MarshalAs(LPStr)] attributes on this managed method do not affect the call from here to
        /// the internal helper. The conversion of name to a native string is decided by the extern
        /// declaration that is finally called.
        /// </summary>
        public static int BLC_SDF_getNodeNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)
        {
            int ret;
            // The lookup result goes to the helper as a plain code, with no extra condition,
            // unlike BLC_SDF_getNumSchedules, which supplies ret < 0 itself.
            ret = internal_BLC_SDF_getNodeNr(handle, name);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_SDF_getNodeNr");
            return ret;
        }
        private static int internal_BLC_SDF_getNodeNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getNodeNr(handle, name); } else { return x86_internal_BLC_SDF_getNodeNr(handle, name); } }
    
        /// <summary>
        /// Same name-to-number lookup as BLC_SDF_getNodeNr, applied to signals. The int it returns
        /// is the kind of value the signal number parameters of BLC_setsig, BLC_varRead and
        /// BLC_varWrite take.
        /// </summary>
        public static int BLC_SDF_getSignalNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)
        {
            int ret;
            ret = internal_BLC_SDF_getSignalNr(handle, name);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_SDF_getSignalNr");
            return ret;
        }
        private static int internal_BLC_SDF_getSignalNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getSignalNr(handle, name); } else { return x86_internal_BLC_SDF_getSignalNr(handle, name); } }
    
        /// <summary>
        /// Same lookup pattern for frames. The name string and the handle are forwarded without any
        /// check in managed code.
        /// </summary>
        public static int BLC_SDF_getFrameNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)
        {
            int ret;
            ret = internal_BLC_SDF_getFrameNr(handle, name);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_SDF_getFrameNr");
            return ret;
        }
        private static int internal_BLC_SDF_getFrameNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getFrameNr(handle, name); } else { return x86_internal_BLC_SDF_getFrameNr(handle, name); } }
    
        /// <summary>
        /// Same lookup pattern for schedules. The result is a number, while BLC_SDF_getScheduleName
        /// goes the other way, from a number to a name.
        /// </summary>
        public static int BLC_SDF_getScheduleNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)
        {
            int ret;
            ret = internal_BLC_SDF_getScheduleNr(handle, name);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_SDF_getScheduleNr");
            return ret;
        }
        private static int internal_BLC_SDF_getScheduleNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getScheduleNr(handle, name); } else { return x86_internal_BLC_SDF_getScheduleNr(handle, name); } }
    
        /// <summary>
        /// Returns the number of schedules in the loaded SDF.
        /// </summary>
        public static int BLC_SDF_getNumSchedules(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_SDF_getNumSchedules(handle);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_SDF_getNumSchedules", true, ret < 0);
            return ret;
        }
        private static int internal_BLC_SDF_getNumSchedules(IntPtr handle)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getNumSchedules(handle); } else { return x86_internal_BLC_SDF_getNumSchedules(handle); } }
    
        /// <summary>
        /// Returns a schedule name as a managed copy of the native ANSI string. The native call
        /// returns a pointer, not a status, so a null pointer is the failure signal. 0 goes to the
        /// helper as the code, with ret == IntPtr.Zero as the condition.
        /// </summary>
        public static string BLC_SDF_getScheduleName(IntPtr handle, int schedule_nr)
        {
            IntPtr ret;
            ret = internal_BLC_SDF_getScheduleName(handle, schedule_nr);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, 0, "BLC_SDF_getScheduleName", true, ret == IntPtr.Zero);
            // If the helper returns instead of throwing for a null pointer,
            // Marshal.PtrToStringAnsi turns IntPtr.Zero into a null string. Callers may therefore
            // see null rather than an empty name.
            return Marshal.PtrToStringAnsi(ret);
        }
        private static IntPtr internal_BLC_SDF_getScheduleName(IntPtr handle, int schedule_nr)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getScheduleName(handle, schedule_nr); } else { return x86_internal_BLC_SDF_getScheduleName(handle, schedule_nr); } }
    
        /// <summary>
        /// Looks up a macro by name. The int it returns matches the macro_nr parameter type of
        /// BLC_macro_result and BLC_getMacroResultString.
        /// </summary>
        public static int BLC_SDF_getMacroNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)
        {
            int ret;
            ret = internal_BLC_SDF_getMacroNr(handle, name);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_SDF_getMacroNr");
            return ret;
        }
        private static int internal_BLC_SDF_getMacroNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_SDF_getMacroNr(handle, name); } else { return x86_internal_BLC_SDF_getMacroNr(handle, name); } }
    
        /// <summary>
        /// Sends a raw byte command. length is passed by reference through both wrapper levels, so
        /// any value the native side writes back into it reaches the caller's variable.
        /// </summary>
        public static int BLC_sendRaw(IntPtr handle, byte[] command, ref uint length)
        {
            int ret;
            ret = internal_BLC_sendRaw(handle, command, ref length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_sendRaw");
            return ret;
        }
        private static int internal_BLC_sendRaw(IntPtr handle, byte[] command, ref uint length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_sendRaw(handle, command, ref length); } else { return x86_internal_BLC_sendRaw(handle, command, ref length); } }
    
        /// <summary>
        /// The mode value is forwarded as a plain int; this wrapper does not check its range.
        /// </summary>
        public static int BLC_setDTLMode(IntPtr handle, int mode)
        {
            int ret;
            ret = internal_BLC_setDTLMode(handle, mode);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_setDTLMode");
            return ret;
        }
        private static int internal_BLC_setDTLMode(IntPtr handle, int mode)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_setDTLMode(handle, mode); } else { return x86_internal_BLC_setDTLMode(handle, mode); } }
    
        /// <summary>
        /// length is passed separately from data, and the wrapper never compares it with
        /// data.Length, so keeping the two consistent is up to the caller.
        /// </summary>
        public static int BLC_sendDTLRequest(IntPtr handle, byte nad, int length, byte[] data)
        {
            int ret;
            ret = internal_BLC_sendDTLRequest(handle, nad, length, data);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_sendDTLRequest");
            return ret;
        }
        private static int internal_BLC_sendDTLRequest(IntPtr handle, byte nad, int length, byte[] data)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_sendDTLRequest(handle, nad, length, data); } else { return x86_internal_BLC_sendDTLRequest(handle, nad, length, data); } }
    
        /// <summary>
        /// Mirrors BLC_sendDTLRequest with the same nad, length and data arguments, but forwards
        /// them to the response entry point.
        /// </summary>
        public static int BLC_sendDTLResponse(IntPtr handle, byte nad, int length, byte[] data)
        {
            int ret;
            ret = internal_BLC_sendDTLResponse(handle, nad, length, data);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_sendDTLResponse");
            return ret;
        }
        private static int internal_BLC_sendDTLResponse(IntPtr handle, byte nad, int length, byte[] data)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_sendDTLResponse(handle, nad, length, data); } else { return x86_internal_BLC_sendDTLResponse(handle, nad, length, data); } }
    
        /// <summary>
        /// Takes three arrays and one length. The wrapper checks none of the array lengths against
        /// length, or against each other, before forwarding them.
        /// </summary>
        public static int BLC_sendRawSlaveResponse(IntPtr handle, byte[] reqdata, byte[] reqmask, byte[] data, int length)
        {
            int ret;
            ret = internal_BLC_sendRawSlaveResponse(handle, reqdata, reqmask, data, length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_sendRawSlaveResponse");
            return ret;
        }
        private static int internal_BLC_sendRawSlaveResponse(IntPtr handle, byte[] reqdata, byte[] reqmask, byte[] data, int length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_sendRawSlaveResponse(handle, reqdata, reqmask, data, length); } else { return x86_internal_BLC_sendRawSlaveResponse(handle, reqdata, reqmask, data, length); } }
    
        /// <summary>
        /// count travels beside data unchecked, in the same way as length in the DTL senders.
        /// </summary>
        public static int BLC_sendRawMasterRequest(IntPtr handle, byte[] data, int count)
        {
            int ret;
            ret = internal_BLC_sendRawMasterRequest(handle, data, count);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_sendRawMasterRequest");
            return ret;
        }
        private static int internal_BLC_sendRawMasterRequest(IntPtr handle, byte[] data, int count)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_sendRawMasterRequest(handle, data, count); } else { return x86_internal_BLC_sendRawMasterRequest(handle, data, count); } }
    
        /// <summary>
        /// Takes only the handle. Its int result is a status value and is handed to the helper like
        /// any other result code.
        /// </summary>
        public static int BLC_getDTLRequestStatus(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_getDTLRequestStatus(handle);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getDTLRequestStatus");
            return ret;
        }
        private static int internal_BLC_getDTLRequestStatus(IntPtr handle)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getDTLRequestStatus(handle); } else { return x86_internal_BLC_getDTLRequestStatus(handle); } }
    
        /// <summary>
        /// Counterpart of BLC_getDTLRequestStatus for the response side, with identical argument
        /// and error handling.
        /// </summary>
        public static int BLC_getDTLResponseStatus(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_getDTLResponseStatus(handle);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getDTLResponseStatus");
            return ret;
        }
        private static int internal_BLC_getDTLResponseStatus(IntPtr handle)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getDTLResponseStatus(handle); } else { return x86_internal_BLC_getDTLResponseStatus(handle); } }
    
        /// <summary>
        /// The caller supplies the data array and the length. The array is passed as is, so it has
        /// to be allocated before the call.
        /// </summary>
        public static int BLC_getRawSlaveResponse(IntPtr handle, byte[] data, int length)
        {
            int ret;
            ret = internal_BLC_getRawSlaveResponse(handle, data, length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getRawSlaveResponse");
            return ret;
        }
        private static int internal_BLC_getRawSlaveResponse(IntPtr handle, byte[] data, int length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getRawSlaveResponse(handle, data, length); } else { return x86_internal_BLC_getRawSlaveResponse(handle, data, length); } }
    
        /// <summary>
        /// Takes only the handle and forwards it. The result code goes through the helper
        /// unchanged.
        /// </summary>
        public static int BLC_updRawSlaveResponse(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_updRawSlaveResponse(handle);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_updRawSlaveResponse");
            return ret;
        }
        private static int internal_BLC_updRawSlaveResponse(IntPtr handle)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_updRawSlaveResponse(handle); } else { return x86_internal_BLC_updRawSlaveResponse(handle); } }
    
        /// <summary>
        /// The int result is returned as is after the helper sees it. How the caller reads it as a
        /// yes or no answer is decided outside this wrapper.
        /// </summary>
        public static int BLC_lastAnswerHasData(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_lastAnswerHasData(handle);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_lastAnswerHasData");
            return ret;
        }
        private static int internal_BLC_lastAnswerHasData(IntPtr handle)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_lastAnswerHasData(handle); } else { return x86_internal_BLC_lastAnswerHasData(handle); } }
    
        /// <summary>
        /// type and length are both ref. What the native side writes into them comes back to the
        /// caller, together with the result code.
        /// </summary>
        public static int BLC_getAnswerTypeByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, ref BabyLin.BLC_ANSWER_TYPE type, ref uint length)
        {
            int ret;
            ret = internal_BLC_getAnswerTypeByName(handle, name, ref type, ref length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getAnswerTypeByName");
            return ret;
        }
        private static int internal_BLC_getAnswerTypeByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, ref BabyLin.BLC_ANSWER_TYPE type, ref uint length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getAnswerTypeByName(handle, name, ref type, ref length); } else { return x86_internal_BLC_getAnswerTypeByName(handle, name, ref type, ref length); } }
    
        /// <summary>
        /// Returns the answer name at index as a managed string, so callers need no buffer
        /// handling. The result code is checked here and never returned.
        /// </summary>
        public static string BLC_getAnswerNameByIndex(IntPtr handle, int index)
        {
            int ret;
            // length starts at the builder's capacity and is passed by reference. After the call
            // it holds the value the native side wrote back, and that value decides how much of
            // the buffer text is returned.
            uint length = Constants.StringBufferLength;
            StringBuilder buffer = new StringBuilder(Constants.StringBufferLength);
            // This calls the obsolete public overload directly, so that overload's unchecked raw
            // code is what gets inspected here.
            ret = BLC_getAnswerNameByIndex(handle, index, buffer, ref length);
            // Any non-negative result counts as success. On that path the exception helper is
            // never called, unlike in most wrappers in this class, which always call it.
            if (ret >= 0) 
            { 
                // Substring needs length to be no larger than the text now in buffer, otherwise it
                // throws ArgumentOutOfRangeException. For example, with a four-character name and
                // length returned as 4, all four characters come back. With length 2, only the
                // first two do.
                return buffer.ToString().Substring(0, (int)length); 
            } 
            else
            {  
                // throw BabyLinException if stack has collected parsing errors
                BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getAnswerNameByIndex");
                // Reached only if the helper returns without throwing for a negative code. The
                // caller then gets an empty string instead of an error value.
                return ""; 
            }
        }
        /// <summary>
        /// This overload goes straight to the x64_ or x86_ entry point, with no internal_ helper
        /// and no call to the exception helper, so its callers get the raw code and must check it
        /// themselves. The string overload above depends on it, so changing its signature or
        /// behaviour changes both.
        /// </summary>
        [Obsolete("Please use the other BLC_getAnswerNameByIndex() function. That function is easier to use and more fail-safe.")]
        public static int BLC_getAnswerNameByIndex(IntPtr handle, int index, StringBuilder nameBuffer, ref uint nameBufferLength)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getAnswerNameByIndex(handle, index, nameBuffer, ref nameBufferLength); } else { return x86_internal_BLC_getAnswerNameByIndex(handle, index, nameBuffer, ref nameBufferLength); } }
    
        /// <summary>
        /// Same as BLC_getAnswerTypeByName but selected by position. Note index is uint here, while
        /// BLC_getAnswerNameByIndex takes an int.
        /// </summary>
        public static int BLC_getAnswerTypeByIndex(IntPtr handle, [In] uint index, ref BabyLin.BLC_ANSWER_TYPE type, ref uint length)
        {
            int ret;
            ret = internal_BLC_getAnswerTypeByIndex(handle, index, ref type, ref length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getAnswerTypeByIndex");
            return ret;
        }
        private static int internal_BLC_getAnswerTypeByIndex(IntPtr handle, [In] uint index, ref BabyLin.BLC_ANSWER_TYPE type, ref uint length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getAnswerTypeByIndex(handle, index, ref type, ref length); } else { return x86_internal_BLC_getAnswerTypeByIndex(handle, index, ref type, ref length); } }
    
        /// <summary>
        /// buffer is filled by the native call, while length is passed by value. Unlike in
        /// BLC_sendRaw, the caller never learns a changed length through this parameter.
        /// </summary>
        public static int BLC_getAnswerByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, byte[] buffer, uint length)
        {
            int ret;
            ret = internal_BLC_getAnswerByName(handle, name, buffer, length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getAnswerByName");
            return ret;
        }
        private static int internal_BLC_getAnswerByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, byte[] buffer, uint length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getAnswerByName(handle, name, buffer, length); } else { return x86_internal_BLC_getAnswerByName(handle, name, buffer, length); } }
    
        /// <summary>
        /// Index-based form of BLC_getAnswerByName, with the same buffer and by-value length
        /// handling.
        /// </summary>
        public static int BLC_getAnswerByIndex(IntPtr handle, [In] uint index, byte[] buffer, uint length)
        {
            int ret;
            ret = internal_BLC_getAnswerByIndex(handle, index, buffer, length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getAnswerByIndex");
            return ret;
        }
        private static int internal_BLC_getAnswerByIndex(IntPtr handle, [In] uint index, byte[] buffer, uint length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getAnswerByIndex(handle, index, buffer, length); } else { return x86_internal_BLC_getAnswerByIndex(handle, index, buffer, length); } }
    
        /// <summary>
        /// Sends a command given as text. The string is forwarded unchanged, and its result code
        /// goes through the helper like a raw send.
        /// </summary>
        public static int BLC_sendCommand(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string command)
        {
            int ret;
            ret = internal_BLC_sendCommand(handle, command);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_sendCommand");
            return ret;
        }
        private static int internal_BLC_sendCommand(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string command)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_sendCommand(handle, command); } else { return x86_internal_BLC_sendCommand(handle, command); } }
    
        /// <summary>
        /// value is UInt64 in both 32-bit and 64-bit processes, so the full 64-bit value reaches
        /// either entry point.
        /// </summary>
        public static int BLC_setsig(IntPtr handle, int signalNr, UInt64 value)
        {
            int ret;
            ret = internal_BLC_setsig(handle, signalNr, value);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_setsig");
            return ret;
        }
        private static int internal_BLC_setsig(IntPtr handle, int signalNr, UInt64 value)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_setsig(handle, signalNr, value); } else { return x86_internal_BLC_setsig(handle, signalNr, value); } }
    
        /// <summary>
        /// databytes is an int array, not a byte array. len is forwarded beside it without being
        /// checked against databytes.Length.
        /// </summary>
        public static int BLC_mon_set(IntPtr handle, int frameid, int[] databytes, int len)
        {
            int ret;
            ret = internal_BLC_mon_set(handle, frameid, databytes, len);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_mon_set");
            return ret;
        }
        private static int internal_BLC_mon_set(IntPtr handle, int frameid, int[] databytes, int len)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_mon_set(handle, frameid, databytes, len); } else { return x86_internal_BLC_mon_set(handle, frameid, databytes, len); } }
    
        /// <summary>
        /// Takes only the frame id and slottime, with no data. The data arguments belong to
        /// BLC_mon_set and BLC_mon_set_xmit.
        /// </summary>
        public static int BLC_mon_xmit(IntPtr handle, int frameid, int slottime)
        {
            int ret;
            ret = internal_BLC_mon_xmit(handle, frameid, slottime);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_mon_xmit");
            return ret;
        }
        private static int internal_BLC_mon_xmit(IntPtr handle, int frameid, int slottime)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_mon_xmit(handle, frameid, slottime); } else { return x86_internal_BLC_mon_xmit(handle, frameid, slottime); } }
    
        /// <summary>
        /// Takes the arguments of BLC_mon_set and BLC_mon_xmit together in one native call, so both
        /// steps report a single result code.
        /// </summary>
        public static int BLC_mon_set_xmit(IntPtr handle, int frameid, int[] databytes, int len, int slottime)
        {
            int ret;
            ret = internal_BLC_mon_set_xmit(handle, frameid, databytes, len, slottime);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_mon_set_xmit");
            return ret;
        }
        private static int internal_BLC_mon_set_xmit(IntPtr handle, int frameid, int[] databytes, int len, int slottime)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_mon_set_xmit(handle, frameid, databytes, len, slottime); } else { return x86_internal_BLC_mon_set_xmit(handle, frameid, databytes, len, slottime); } }
    
        /// <summary>
        /// Has two outputs: the status code, which goes to the helper and is returned, and
        /// return_value, an out parameter passed through both wrapper levels to the native call.
        /// timeout_ms is forwarded unchanged.
        /// </summary>
        public static int BLC_macro_result(IntPtr handle, int macro_nr, out Int64 return_value, UInt32 timeout_ms)
        {
            int ret;
            // Passing return_value as out all the way down satisfies C# definite assignment,
            // because the extern call is what assigns it.
            ret = internal_BLC_macro_result(handle, macro_nr, out return_value, timeout_ms);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_macro_result");
            return ret;
        }
        private static int internal_BLC_macro_result(IntPtr handle, int macro_nr, out Int64 return_value, UInt32 timeout_ms)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_macro_result(handle, macro_nr, out return_value, timeout_ms); } else { return x86_internal_BLC_macro_result(handle, macro_nr, out return_value, timeout_ms); } }
    
        /// <summary>
        /// Returns the macro result text as a managed string. The buffer length is fixed at
        /// Constants.StringBufferLength, and no length comes back from the native side.
        /// </summary>
        public static string BLC_getMacroResultString(IntPtr handle, int macro_nr)
        {
            int ret;
            StringBuilder buffer = new StringBuilder(Constants.StringBufferLength);
            // The StringBufferLength passed as the length must stay equal to the StringBuilder capacity above.
            ret = internal_BLC_getMacroResultString(handle, macro_nr, buffer, Constants.StringBufferLength);
            // Only a result of exactly 0 is success here, unlike BLC_getAnswerNameByIndex, which
            // accepts any non-negative result. A positive result therefore takes the failure path.
            if (ret == 0) 
            { 
                // The whole builder text is returned, so its end is set by where the native string
                // stopped, not by a returned length.
                return buffer.ToString(); 
            } 
            else
            {  
                // throw BabyLinException if stack has collected parsing errors
                BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getMacroResultString");
                // Reached only if the helper does not throw. An empty string here cannot be told
                // apart from an empty macro result.
                return ""; 
            }
        }
        private static int internal_BLC_getMacroResultString(IntPtr handle, int macro_nr, StringBuilder buffer, int bufferLength)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getMacroResultString(handle, macro_nr, buffer, bufferLength); } else { return x86_internal_BLC_getMacroResultString(handle, macro_nr, buffer, bufferLength); } }
    
        /// <summary>
        /// dstbuf and length are supplied by the caller and forwarded as is. The wrapper does not
        /// compare length with dstbuf.Length.
        /// </summary>
        public static int BLC_varRead(IntPtr handle, int signal_nr, byte[] dstbuf, int length)
        {
            int ret;
            ret = internal_BLC_varRead(handle, signal_nr, dstbuf, length);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_varRead");
            return ret;
        }
        private static int internal_BLC_varRead(IntPtr handle, int signal_nr, byte[] dstbuf, int length)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_varRead(handle, signal_nr, dstbuf, length); } else { return x86_internal_BLC_varRead(handle, signal_nr, dstbuf, length); } }
    
        /// <summary>
        /// Write counterpart of BLC_varRead, with data and data_len forwarded just as unchecked.
        /// </summary>
        public static int BLC_varWrite(IntPtr handle, int signal_nr, byte[] data, int data_len)
        {
            int ret;
            ret = internal_BLC_varWrite(handle, signal_nr, data, data_len);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_varWrite");
            return ret;
        }
        private static int internal_BLC_varWrite(IntPtr handle, int signal_nr, byte[] data, int data_len)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_varWrite(handle, signal_nr, data, data_len); } else { return x86_internal_BLC_varWrite(handle, signal_nr, data, data_len); } }
    
        /// <summary>
        /// filename is forwarded as text and the int result goes through the helper unchanged.
        /// </summary>
        public static int BLC_isSDFOnDevice(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename)
        {
            int ret;
            ret = internal_BLC_isSDFOnDevice(handle, filename);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_isSDFOnDevice");
            return ret;
        }
        private static int internal_BLC_isSDFOnDevice(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_isSDFOnDevice(handle, filename); } else { return x86_internal_BLC_isSDFOnDevice(handle, filename); } }
        
        /// <summary>
        /// configFile is forwarded as text to the native call. The result code is the only feedback
        /// this wrapper gives.
        /// </summary>
        public static int BLC_loggingStart(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile)
        {
            int ret;
            ret = internal_BLC_loggingStart(handle, configFile);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_loggingStart");
            return ret;
        }
        private static int internal_BLC_loggingStart(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_loggingStart(handle, configFile); } else { return x86_internal_BLC_loggingStart(handle, configFile); } }


        /// <summary>
        /// Takes only the handle. It is the per-device counterpart of BLC_loggingStopGlobal.
        /// </summary>
        public static int BLC_loggingStop(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_loggingStop(handle);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_loggingStop");
            return ret;
        }
        private static int internal_BLC_loggingStop(IntPtr handle)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_loggingStop(handle); } else { return x86_internal_BLC_loggingStop(handle); } }
	
        /// <summary>
        /// The comment text is forwarded unchanged. In the private helper below, the parameter that
        /// carries it is named configFile.
        /// </summary>
        public static int BLC_loggingAddComment(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string comment)
        {
            int ret;
            ret = internal_BLC_loggingAddComment(handle, comment);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_loggingAddComment");
            return ret;
        }
        private static int internal_BLC_loggingAddComment(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_loggingAddComment(handle, configFile); } else { return x86_internal_BLC_loggingAddComment(handle, configFile); } }

        /// <summary>
        /// Works without a device handle, which is why IntPtr.Zero goes to the helper in place of
        /// one.
        /// </summary>
        public static int BLC_loggingStopGlobal()
        {
            // not a valid EXCEPTION ENABLED FUNCTION - use Nullptr as handle
            int ret;
            ret = internal_BLC_loggingStopGlobal();
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(IntPtr.Zero, ret, "BLC_loggingStopGlobal");
            return ret;
        }
        private static int internal_BLC_loggingStopGlobal()    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_loggingStopGlobal(); } else { return x86_internal_BLC_loggingStopGlobal(); } }
	

        /// <summary>
        /// The four framing settings are forwarded as plain ints in this order: baudrate, bitwidth,
        /// stopbits, parity. Swapping arguments would not be caught by the compiler, because all
        /// four have the same type.
        /// </summary>
        public static int BLC_dmStart(IntPtr handle, int baudrate, int bitwidth, int stopbits, int parity)
        {
            int ret;
            ret = internal_BLC_dmStart(handle, baudrate, bitwidth, stopbits, parity);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_dmStart");
            return ret;
        }
        private static int internal_BLC_dmStart(IntPtr handle, int baudrate, int bitwidth, int stopbits, int parity)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_dmStart(handle, baudrate, bitwidth, stopbits, parity); } else { return x86_internal_BLC_dmStart(handle, baudrate, bitwidth, stopbits, parity); } }
    

        /// <summary>
        /// timeout and bytes are forwarded as ints with no range check in managed code.
        /// </summary>
        public static int BLC_dmReportConfig(IntPtr handle, int timeout, int bytes)
        {
            int ret;
            ret = internal_BLC_dmReportConfig(handle, timeout, bytes);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_dmReportConfig");
            return ret;
        }
        private static int internal_BLC_dmReportConfig(IntPtr handle, int timeout, int bytes)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_dmReportConfig(handle, timeout, bytes); } else { return x86_internal_BLC_dmReportConfig(handle, timeout, bytes); } }
    

        /// <summary>
        /// dataSize is a UInt32 passed beside data. The wrapper does not check it against
        /// data.Length.
        /// </summary>
        public static int BLC_dmWrite(IntPtr handle, byte[] data, UInt32 dataSize)
        {
            int ret;
            ret = internal_BLC_dmWrite(handle, data, dataSize);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_dmWrite");
            return ret;
        }
        private static int internal_BLC_dmWrite(IntPtr handle, byte[] data, UInt32 dataSize)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_dmWrite(handle, data, dataSize); } else { return x86_internal_BLC_dmWrite(handle, data, dataSize); } }
    

        /// <summary>
        /// buffer is declared ref, but the method never assigns a new array to it. The caller's
        /// existing array is filled in place. The native side works on an unmanaged copy instead of
        /// the managed array.
        /// </summary>
        public static int BLC_dmRead(IntPtr handle, ref Byte[] buffer, UInt32 bufferSize)
        {
            int ret;
            // bufferSize bytes of unmanaged memory are allocated, and the current contents of
            // buffer are copied in first. Marshal.Copy throws if buffer holds fewer than
            // bufferSize bytes.
            IntPtr pToBuffer = Marshal.AllocHGlobal((int)bufferSize);
            Marshal.Copy(buffer, 0, pToBuffer, (int)bufferSize);
            ret = internal_BLC_dmRead(handle, pToBuffer, bufferSize);
            // A non-negative result is the number of bytes to copy back. For example, with
            // bufferSize 64 and a result of 10, buffer[0..9] receives the new bytes and
            // buffer[10..63] keeps what it held before the call.
            if (ret >= 0)
            {
                Marshal.Copy(pToBuffer, buffer, 0, ret);
            }
            // The unmanaged block is freed before the exception helper runs, so a BabyLinException
            // thrown by the helper does not leave it allocated.
            Marshal.FreeHGlobal(pToBuffer);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_dmRead");
            return ret;
        }
        private static int internal_BLC_dmRead(IntPtr handle, IntPtr buffer, UInt32 bufferSize)    
            { if (IntPtr.Size == 8) { return x64_internal_BLC_dmRead(handle, buffer, bufferSize); } else { return x86_internal_BLC_dmRead(handle, buffer, bufferSize); } }
    

        /// <summary>
        /// Same copy-in, call, copy-back and free sequence as BLC_dmRead, with timeout_ms passed to
        /// the native call as an extra argument.
        /// </summary>
        public static int BLC_dmReadTimeout(IntPtr handle, ref Byte[] buffer, UInt32 bufferSize, UInt32 timeout_ms)
        {
            int ret;
            IntPtr pToBuffer = Marshal.AllocHGlobal((int)bufferSize);
            Marshal.Copy(buffer, 0, pToBuffer, (int)bufferSize);
            ret = internal_BLC_dmReadTimeout(handle, pToBuffer, bufferSize, timeout_ms);
            if (ret >= 0)
            {
                // As in BLC_dmRead, only ret bytes are copied back, and bytes past that index keep
                // their earlier values.
                Marshal.Copy(pToBuffer, buffer, 0, ret);
            }
            // Freed before the helper runs, for the same reason as in BLC_dmRead.
            Marshal.FreeHGlobal(pToBuffer);
            // throw BabyLinException if stack has collected parsing errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_dmReadTimeout");
            return ret;
        }

        /// <summary>
        /// Version of this .net wrapper (the assembly version).
        /// </summary>
        public static string GetWrapperVersion()
        {
            // Reads the version from this managed assembly's metadata. It follows the wrapper
            // build and is independent of BLC_getVersionString and BLC_getExtendedVersion, which
            // query the native library.
            return typeof(BabyLin).Assembly.GetName().Version.ToString();
        }

        /// <summary>
        /// Has no result code and no exception helper call. The four numbers come back only through
        /// the ref parameters.
        /// </summary>
        public static void BLC_getExtendedVersion(ref int major, ref int minor, ref int patch, ref int buildrev)
        {
            internal_BLC_getExtendedVersion(ref major, ref minor, ref patch, ref buildrev);
        }
        private static void internal_BLC_getExtendedVersion(ref int major, ref int minor, ref int patch, ref int buildrev)
            { if (IntPtr.Size == 8) { x64_internal_BLC_getExtendedVersion(ref major, ref minor, ref patch, ref buildrev); } else { x86_internal_BLC_getExtendedVersion(ref major, ref minor, ref patch, ref buildrev); } }

        /// <summary>
        /// Converts the native ANSI string pointer to a managed string with no error check.
        /// Marshal.PtrToStringAnsi returns null for IntPtr.Zero.
        /// </summary>
        public static string BLC_getVersionString()
        {
            return Marshal.PtrToStringAnsi(internal_BLC_getVersionString());
        }
        private static IntPtr internal_BLC_getVersionString()
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getVersionString(); } else { return x86_internal_BLC_getVersionString(); } }

        /// <summary>
        /// Port discovery runs before any device is open, so the helper gets IntPtr.Zero as the
        /// handle. The caller allocates portListToBeFilled, and the [Out] attribute lets the native
        /// side write entries into it. pFoundPortCount is returned by reference.
        /// </summary>
        public static int BLC_getBabyLinPortsTimout([Out] BLC_portInfo_t[] portListToBeFilled, ref int pFoundPortCount, int timeoutms)
        {
            int ret;
            ret = internal_BLC_getBabyLinPortsTimout(portListToBeFilled, ref pFoundPortCount, timeoutms);
            // the result is the number of ports found, only negative values are errors
            BabyLinException.HandleExceptionThrowingForBLC(IntPtr.Zero, ret, "BLC_getBabyLinPortsTimout", false, ret < 0);
            return ret;
        }
        private static int internal_BLC_getBabyLinPortsTimout([Out] BLC_portInfo_t[] portListToBeFilled, ref int pFoundPortCount, int timeoutms)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getBabyLinPortsTimout(portListToBeFilled, ref pFoundPortCount, timeoutms); } else { return x86_internal_BLC_getBabyLinPortsTimout(portListToBeFilled, ref pFoundPortCount, timeoutms); } }

        /// <summary>
        /// Fills portInfo from the url text without using a device handle, hence IntPtr.Zero. The
        /// BLC_portInfo_t it produces is the type that BLC_openPort accepts.
        /// </summary>
        public static int BLC_convertUrl(string url, out BLC_portInfo_t portInfo)
        {
            int ret;
            ret = internal_BLC_convertUrl(url, out portInfo);
            BabyLinException.HandleExceptionThrowingForBLC(IntPtr.Zero, ret, "BLC_convertUrl");
            return ret;
        }
        private static int internal_BLC_convertUrl(string url, out BLC_portInfo_t portInfo)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_convertUrl(url, out portInfo); } else { return x86_internal_BLC_convertUrl(url, out portInfo); } }

        /// <summary>
        /// Opens a device by port number and returns its handle. That handle is the first argument
        /// of most other wrappers in this class.
        /// </summary>
        public static IntPtr BLC_open(int port)
        {
            IntPtr handle = internal_BLC_open(port);
            // IntPtr.Zero is the only failure
            BabyLinException.HandleExceptionThrowingForBLC(handle, 0, "BLC_open", true, handle == IntPtr.Zero);
            return handle;
        }
        private static IntPtr internal_BLC_open(int port)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_open(port); } else { return x86_internal_BLC_open(port); } }

        /// <summary>
        /// portInfo is a struct passed by value, so nothing the call does changes the caller's
        /// copy. A value from BLC_getBabyLinPortsTimout or BLC_convertUrl fits here.
        /// </summary>
        public static IntPtr BLC_openPort(BLC_portInfo_t portInfo)
        {
            IntPtr handle = internal_BLC_openPort(portInfo);
            // Same null-handle test as BLC_open, with 0 as the code and handle == IntPtr.Zero as
            // the condition.
            BabyLinException.HandleExceptionThrowingForBLC(handle, 0, "BLC_openPort", true, handle == IntPtr.Zero);
            return handle;
        }
        private static IntPtr internal_BLC_openPort(BLC_portInfo_t portInfo)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_openPort(portInfo); } else { return x86_internal_BLC_openPort(portInfo); } }

        /// <summary>
        /// The helper receives the same handle value that was just given to the native close call.
        /// </summary>
        public static int BLC_close(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_close(handle);
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_close");
            return ret;
        }
        private static int internal_BLC_close(IntPtr handle)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_close(handle); } else { return x86_internal_BLC_close(handle); } }

        /// <summary>
        /// Operates without a single device handle, so IntPtr.Zero is passed to the helper.
        /// </summary>
        public static int BLC_closeAll()
        {
            int ret;
            ret = internal_BLC_closeAll();
            BabyLinException.HandleExceptionThrowingForBLC(IntPtr.Zero, ret, "BLC_closeAll");
            return ret;
        }
        private static int internal_BLC_closeAll()
            { if (IntPtr.Size == 8) { return x64_internal_BLC_closeAll(); } else { return x86_internal_BLC_closeAll(); } }

        /// <summary>
        /// Takes only the handle. Its result code is checked by the helper in the usual way.
        /// </summary>
        public static int BLC_flush(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_flush(handle);
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_flush");
            return ret;
        }
        private static int internal_BLC_flush(IntPtr handle)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_flush(handle); } else { return x86_internal_BLC_flush(handle); } }

        /// <summary>
        /// Same single-handle pattern as BLC_flush, forwarding to the reset entry point.
        /// </summary>
        public static int BLC_Reset(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_Reset(handle);
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_Reset");
            return ret;
        }
        private static int internal_BLC_Reset(IntPtr handle)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_Reset(handle); } else { return x86_internal_BLC_Reset(handle); } }

        /// <summary>
        /// targetID is passed by ref, so the native side fills the caller's struct in place.
        /// </summary>
        public static int BLC_getTargetID(IntPtr handle, ref BLC_targetid_t targetID)
        {
            int ret;
            ret = internal_BLC_getTargetID(handle, ref targetID);
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getTargetID");
            return ret;
        }
        private static int internal_BLC_getTargetID(IntPtr handle, ref BLC_targetid_t targetID)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getTargetID(handle, ref targetID); } else { return x86_internal_BLC_getTargetID(handle, ref targetID); } }

        /// <summary>
        /// Returns the number of channels on the device behind handle.
        /// </summary>
        public static int BLC_getChannelCount(IntPtr handle)
        {
            int ret;
            ret = internal_BLC_getChannelCount(handle);
            // the result is the channel count, only negative values are errors
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getChannelCount", false, ret < 0);
            return ret;
        }
        private static int internal_BLC_getChannelCount(IntPtr handle)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getChannelCount(handle); } else { return x86_internal_BLC_getChannelCount(handle); } }

        /// <summary>
        /// Returns a channel handle for channelId, obtained through the device handle.
        /// </summary>
        public static IntPtr BLC_getChannelHandle(IntPtr handle, int channelId)
        {
            IntPtr channel = internal_BLC_getChannelHandle(handle, channelId);
            // A failed lookup yields IntPtr.Zero, so the parent handle, not the channel value, is
            // what the helper receives for its error reporting.
            BabyLinException.HandleExceptionThrowingForBLC(handle, 0, "BLC_getChannelHandle", true, channel == IntPtr.Zero);
            return channel;
        }
        private static IntPtr internal_BLC_getChannelHandle(IntPtr handle, int channelId)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getChannelHandle(handle, channelId); } else { return x86_internal_BLC_getChannelHandle(handle, channelId); } }

        /// <summary>
        /// pinfo is passed by ref and filled in place. handle may be any handle the native call
        /// accepts, since this wrapper forwards it unchecked.
        /// </summary>
        public static int BLC_getChannelInfo(IntPtr handle, ref BLC_channelInfo_t pinfo)
        {
            int ret;
            ret = internal_BLC_getChannelInfo(handle, ref pinfo);
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_getChannelInfo");
            return ret;
        }
        private static int internal_BLC_getChannelInfo(IntPtr handle, ref BLC_channelInfo_t pinfo)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getChannelInfo(handle, ref pinfo); } else { return x86_internal_BLC_getChannelInfo(handle, ref pinfo); } }

        /// <summary>
        /// Converts a result code into text without calling the exception helper, so this wrapper
        /// itself never raises a BabyLinException.
        /// </summary>
        public static string BLC_getErrorString(int error_code)
        {
            // the text belongs to the library and is copied, never freed
            return Marshal.PtrToStringAnsi(internal_BLC_getErrorString(error_code));
        }
        private static IntPtr internal_BLC_getErrorString(int error_code)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_getErrorString(error_code); } else { return x86_internal_BLC_getErrorString(error_code); } }

        /// <summary>
        /// As with the user data variant, the caller must keep the delegate referenced while it is
        /// registered; pass null to unregister.
        /// </summary>
        public static int BLC_registerJumboFrameCallback(IntPtr handle, CallBackJumboFrameDelegate pCallback)
        {
            int ret;
            // The delegate is forwarded unchanged through the internal helper, as in
            // BLC_registerUserDataEventCallback.
            ret = internal_BLC_registerJumboFrameCallback(handle, pCallback);
            BabyLinException.HandleExceptionThrowingForBLC(handle, ret, "BLC_registerJumboFrameCallback");
            return ret;
        }
        /// <summary>
        /// Same IntPtr.Size dispatch as the other internal_ helpers, forwarding the handle and
        /// delegate to the chosen entry point.
        /// </summary>
        private static int internal_BLC_registerJumboFrameCallback(IntPtr handle, CallBackJumboFrameDelegate pCallback)
            { if (IntPtr.Size == 8) { return x64_internal_BLC_registerJumboFrameCallback(handle, pCallback); } else { return x86_internal_BLC_registerJumboFrameCallback(handle, pCallback); } }
    }
}
