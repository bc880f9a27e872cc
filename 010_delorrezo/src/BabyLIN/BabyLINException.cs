namespace de.lorrezo.BabyLIN
{
    using System;
    using de.lorrezo.BLC;
    using de.lorrezo.LIN.Devices.Common;

    /// <summary>
    /// Exception which is thrown by the SDF_DLL or the BLC_DLL wrappers if
    /// EnableExceptions is set to true. A return code other than 0 indicates
    /// an error.
    /// </summary>
    public class BabyLinException : Exception
    {
        /// <summary>
        /// Set only by the IntPtr constructor, so it stays null when the exception came from a BL
        /// call.
        /// </summary>
        private Nullable<IntPtr> blcHandle;
        /// <summary>
        /// Set only by the long-handle constructor, so it stays null for SDF and BLC calls; at most
        /// one of the two handles ever holds a value.
        /// </summary>
        private Nullable<long> blHandle;

        /// <summary>
        /// If set to true, the wrapper functions of the SDF_DLL or the BLC_DLL wrappers
        /// will throw exceptions. Otherwise, the exception handling is disabled. Turn of
        /// exception throwing if you want to check the return codes manually after each
        /// call (old behaviour of the BabyLInDLL_Wrapper, default). The default is false.
        /// </summary>
        public static bool EnableExceptions { get; set; }

        /// <summary>
        /// Runs once before first use of the type, so every wrapper call sees a defined switch even
        /// if callers never touch it.
        /// </summary>
        static BabyLinException()
        {
            // Callers keep checking return codes themselves unless they opt in; this property is
            // static, so turning it on affects every wrapper call in the process.
            EnableExceptions = false;
        }

        /// <summary>
        /// Helper function to check the return code of a SDF function and throw an exception if necessary.
        /// </summary>
        /// <param name="sdfHandle">The SDF handle of the function that was called.</param>
        /// <param name="babyLinReturnCode">The return code of the function that was called.</param>
        /// <param name="methodName">The name of the function that was called.</param>
        /// <exception cref="BabyLinException"></exception>
        internal static void HandleExceptionThrowingForSDF(IntPtr sdfHandle, long babyLinReturnCode, string methodName)
        {
            // Zero is the only success value; any other code, including negatives, throws once
            // exceptions are enabled.
            if (EnableExceptions && babyLinReturnCode != 0)
            {
                // False marks the code as a regular one, so the message is looked up from the
                // return code rather than the generic parameter text.
                throw new BabyLinException(sdfHandle, babyLinReturnCode, methodName, false);
            }
        }

        /// <summary>
        /// Helper function to check the return code of a BLC function and throw an exception if necessary.
        /// </summary>
        /// <param name="blcHandle">The BLC handle of the function that was called.</param>
        /// <param name="babyLinReturnCode">The return code of the function that was called.</param>
        /// <param name="methodName">The name of the function that was called.</param>
        /// <exception cref="BabyLinException"></exception>
        internal static void HandleExceptionThrowingForBLC(IntPtr blcHandle, long babyLinReturnCode, string methodName)
        {
            // Same rule as the SDF check: nothing is thrown while exceptions are disabled,
            // whatever the code.
            if (EnableExceptions && babyLinReturnCode != 0)
            {
                // The handle is an IntPtr, so this goes through the constructor that records the
                // BLC interface type.
                throw new BabyLinException(blcHandle, babyLinReturnCode, methodName, false);
            }
        }

        /// <summary>
        /// Helper function for the return code of a BL function. It never throws.
        /// </summary>
        /// <param name="blHandle">The BL handle of the function that was called.</param>
        /// <param name="babyLinReturnCode">The return code of the function that was called.</param>
        /// <param name="methodName">The name of the function that was called.</param>
        internal static void HandleExceptionThrowingForBL(long blHandle, long babyLinReturnCode, string methodName)
        {
        }

        /// <summary>
        /// Helper function to check the return code of a SDF function and throw an exception if necessary (based on parameters).
        /// </summary>
        /// <param name="sdfHandle">The SDF handle of the function that was called.</param>
        /// <param name="babyLinReturnCode">The return code of the function that was called.</param>
        /// <param name="methodName">The name of the function that was called.</param>
        /// <param name="isSpecialErrorCode">Whether the error code is special (i.e., not a BabyLIN error code).</param>
        /// <param name="isError">If false, no exception will be thrown.</param>
        /// <exception cref="BabyLinException"></exception>
        internal static void HandleExceptionThrowingForSDF(IntPtr sdfHandle, long babyLinReturnCode, string methodName, bool isSpecialErrorCode, bool isError)
        {
            // Here the caller decides what counts as an error, so a zero code can still throw and
            // a nonzero code can pass when isError is false.
            if (EnableExceptions && isError)
            {
                // A special code gets the generic parameter message instead of a lookup of its
                // number.
                throw new BabyLinException(sdfHandle, babyLinReturnCode, methodName, isSpecialErrorCode);
            }
        }

        /// <summary>
        /// Helper function to check the return code of a BLC function and throw an exception if necessary (based on parameters).
        /// </summary>
        /// <param name="blcHandle">The BLC handle of the function that was called.</param>
        /// <param name="babyLinReturnCode">The return code of the function that was called.</param>
        /// <param name="methodName">The name of the function that was called.</param>
        /// <param name="isSpecialErrorCode">Whether the error code is special (i.e., not a BabyLIN error code).</param>
        /// <param name="isError">If false, no exception will be thrown.</param>
        /// <exception cref="BabyLinException"></exception>
        internal static void HandleExceptionThrowingForBLC(IntPtr blcHandle, long babyLinReturnCode, string methodName, bool isSpecialErrorCode, bool isError)
        {
            // The return code is not inspected; only the flags decide whether to throw.
            if (EnableExceptions && isError)
            {
                // A long BL handle would bind to the other constructor, so the IntPtr type matters
                // here.
                throw new BabyLinException(blcHandle, babyLinReturnCode, methodName, isSpecialErrorCode);
            }
        }

        /// <summary>
        /// Helper function to check the return code of a BL function and throw an exception if necessary (based on parameters).
        /// </summary>
        /// <param name="blHandle">The BL handle of the function that was called.</param>
        /// <param name="babyLinReturnCode">The return code of the function that was called.</param>
        /// <param name="methodName">The name of the function that was called.</param>
        /// <param name="isSpecialErrorCode">Whether the error code is special (i.e., not a BabyLIN error code).</param>
        /// <param name="isError">If false, no exception will be thrown.</param>
        /// <exception cref="BabyLinException"></exception>
        internal static void HandleExceptionThrowingForBL(long blHandle, long babyLinReturnCode, string methodName, bool isSpecialErrorCode, bool isError)
        {
            // Unlike the three-argument BL overload, which never throws, this one throws when
            // enabled and isError is true.
            if (EnableExceptions && isError)
            {
                // Binds to the long-handle constructor, which records the BL interface type.
                throw new BabyLinException(blHandle, babyLinReturnCode, methodName, isSpecialErrorCode);
            }
        }

        /// <summary>
        /// Gets the return code of the function of BabyLIN that was called.
        /// </summary>
        /// <value>The return code of the function of BabyLIN that was called.</value>
        public long ReturnCode { get; private set; }

        /// <summary>
        /// Gets the interface type that was called (e.g., SDF, BLC or BL).
        /// </summary>
        /// <value>The interface type that was called (e.g., SDF, BLC or BL).</value>
        public InterfaceType InterfaceType { get; private set;}

        /// <summary>
        /// Gets the name of the SDF/BLC/BL function that was called and raised the exception.
        /// </summary>
        /// <value>The name of the SDF/BLC/BL function that was called and raised the exception.</value>
        public String MethodName { get; private set; }

        /// <summary>
        /// Gets the value indicating if the exception is raised by a special error code (i.e., not a BabyLIN error code).
        /// </summary>
        /// <value>The value indicating if the exception is raised by a special error code (i.e., not a BabyLIN error code).</value>
        public bool IsSpecialErrorCode { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="BabyLinException"/> class based on
        /// an SDF or BLC interface.
        /// </summary>
        /// <param name="blcHandle">The SDF or BLC handle of the function that was called.</param>
        /// <param name="returnCode">The return code of the function of BabyLIN that was called.</param>
        /// <param name="methodName">The name of the SDF/BLC/BL function that was called and raised the exception.</param>
        /// <param name="isSpecialErrorCode">>Whether the error code is special (i.e., not a BabyLIN error code).</param>
        private BabyLinException(IntPtr blcHandle, long returnCode, string methodName, bool isSpecialErrorCode)
            : this(returnCode, InterfaceType.BLC, methodName, isSpecialErrorCode)
        {
            // Assigned after the chained constructor has filled in code, type, name and message.
            this.blcHandle = blcHandle;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BabyLinException"/> class.
        /// </summary>
        /// <param name="blHandle">The BL handle of the function that was called.</param>
        /// <param name="returnCode">The return code of the function of BabyLIN that was called.</param>
        /// <param name="methodName">The name of the SDF/BLC/BL function that was called and raised the exception.</param>
        /// <param name="isSpecialErrorCode">>Whether the error code is special (i.e., not a BabyLIN error code).</param>
        private BabyLinException(long blHandle, long returnCode, string methodName, bool isSpecialErrorCode)
            : this(returnCode, InterfaceType.BL, methodName, isSpecialErrorCode)
        {
            // Runs after the shared constructor, so all public properties are already set.
            this.blHandle = blHandle;
        }

        /// <summary>
        /// Shared by both handle constructors; the message is built before any property is
        /// assigned, so getMessage must work from its arguments alone.
        /// </summary>
        private BabyLinException(long returnCode, InterfaceType interfaceType, string methodName, bool isSpecialErrorCode)
            : base(getMessage(returnCode, isSpecialErrorCode))
        {
            // The raw code is kept even when the message is the generic special text, so callers
            // can still read the number.
            this.ReturnCode = returnCode;
            this.InterfaceType = interfaceType;
            this.MethodName = methodName;
            this.IsSpecialErrorCode = isSpecialErrorCode;
        }

        public override string ToString()
        {
            // Replaces the default output, so the stack trace and inner exception do not appear in
            // this text.
            return String.Format("ReturnCode={0}, Message=\"{1}\", Interface={2}, MethodName={3}, IsSpecialErrorCode={4}",
                this.ReturnCode, this.Message, this.InterfaceType, this.MethodName, this.IsSpecialErrorCode);
        }

        /// <summary>
        /// Static because it is called from the base constructor argument list, before the instance
        /// exists.
        /// </summary>
        private static string getMessage(long returnCode, bool isSpecialErrorCode)
        {
            // Only the low 32 bits of the return code reach the message lookup, because of the int
            // cast.
            return isSpecialErrorCode ? "An error occurred. Please check the parameters of the function." :
                                        BLC.BabyLin.ReturnValueToMessage((int)returnCode);
        }
    }

    /// <summary>
    /// Shared buffer sizes for string results from the wrappers.
    /// </summary>
    internal class Constants
    {
        /// <summary>
        /// Default size for string buffers; text longer than this does not fit.
        /// </summary>
        internal const int StringBufferLength = 1024;
        /// <summary>
        /// One hundred times the default, for results that can exceed the normal buffer.
        /// </summary>
        internal const int StringBufferLengthVeryLarge = 102400;
    }

}
