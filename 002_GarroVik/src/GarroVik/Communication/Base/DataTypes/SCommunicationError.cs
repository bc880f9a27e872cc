using GarroVik.Communication.Base.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

namespace GarroVik.Communication.Base.DataTypes {

    /// <summary>
    /// Structure with Communcation Error
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SCommunicationError {

        /// <summary>
        /// Fields and auto-properties must all be set in every constructor because this is a
        /// struct.
        /// </summary>
        private DateTime InternalDateTime;
        private ECommunicationError InternalError;
        private ECommunicationError ExternalError;
        private List<SStackTrace> StackTraceList;
        public SErrorSpecifier InternalErrorSpecifier;
        private string ThreadID;

        /// <summary>
        /// Set creation of stack trace in case of error.
        /// Could be faster in productive code if we do not care about the source of
        /// the returned error
        /// </summary>
        public static bool StackTraceCreationOnError = true;
        /// <summary>
        /// Non-generic base so an error can hold a specific code of any type behind one field.
        /// </summary>
        public abstract class SErrorSpecifier : IErrorSpecifier {
            public abstract bool IsInititialized {
                get;
            }
            public Type Type { get; set; }
            public string Description { get; set; }
            public abstract string ErrorString {
                get;
            }
            protected SErrorSpecifier() { }
        }
        public class SErrorSpecifier<T> : SErrorSpecifier {
            private readonly T oErrorObject;
            private readonly bool init;
            /// <summary>
            /// Marks the specifier as uninitialised, so ToFullString leaves out its inner error
            /// text.
            /// </summary>
            public SErrorSpecifier() {
                this.oErrorObject = default;
                this.Type = typeof(T);
                this.init = false;
            }
            public SErrorSpecifier(T errorobject) {
                this.oErrorObject = errorobject;
                this.Type = typeof(T);
                this.init = true;
            }
            public SErrorSpecifier(T errorobject, string description) : this(errorobject) {
                this.Description = description;
            }
            public override bool IsInititialized {
                get {
                    return this.init;
                }
            }
            public T ErrorObject {
                get {
                    return this.oErrorObject;
                }
            }
            /// <summary>
            /// Goes through a compiled checked conversion; any failure gives the default value
            /// instead of an exception.
            /// </summary>
            public T ErrorObjectAsType {
                get {
                    try {
                        return CastTo<T>.From(this.oErrorObject);
                    }
                    catch (Exception) {
                        return default;
                    }
                }
            }
            /// <summary>
            /// Returns the hard coded value of an enum or enum like error
            /// </summary>
            /// <remarks>
            /// Supports enum values as well as
            /// byte, sbyte, ushort, short, uint, int, ulong, long
            /// variations.
            /// Floating point and non 8 bit multible values are not supported.
            /// </remarks>
            public string ErrorCodeAsValue {
                get {
                    try {
                        if (this.Type.IsEnum) {
                            // The checked conversion to long throws for ulong-backed enum values
                            // above long.MaxValue, which ends in "-".
                            long enumNumbers = CastTo<long>.From(this.oErrorObject);
                            return enumNumbers.ToString(); ;
                        }

                        //FYI: https://stackoverflow.com/a/10511924
                        switch (this.Type.UnderlyingSystemType) {
                            // Signed integers are read back from their text so every width gives
                            // the same decimal form.
                            case Type _ when this.Type == typeof(sbyte) || this.Type == typeof(short) || this.Type == typeof(int) || this.Type == typeof(long):
                                if (long.TryParse(oErrorObject.ToString(), out long bigused)) {
                                    return bigused.ToString();
                                }
                                else {
                                    break;
                                }
                            // Unsigned types take a separate branch because ulong values above
                            // long.MaxValue do not parse as long.
                            case Type _ when this.Type == typeof(byte) || this.Type == typeof(ushort) || this.Type == typeof(uint) || this.Type == typeof(ulong):
                                if (ulong.TryParse(oErrorObject.ToString(), out ulong biggerused)) {
                                    return biggerused.ToString();
                                }
                                else {
                                    break;
                                }
                            default:
                                // floating point numbers sizeis not clear, uses diffrent bit layout
                                if (!this.Type.IsEnum &&
                                    this.Type == typeof(object) &&
                                    this.Type.IsGenericType &&
                                    this.Type.GetGenericTypeDefinition() == typeof(Nullable<>) &&
                                    Nullable.GetUnderlyingType(this.Type) is Type underlyingType) { // nullable of value types
                                    switch (underlyingType.UnderlyingSystemType) {
                                        case Type _ when underlyingType == typeof(sbyte) || underlyingType == typeof(short) || underlyingType == typeof(int) || underlyingType == typeof(long):
                                            if (long.TryParse(oErrorObject.ToString(), out long bigvalue)) {
                                                return bigvalue.ToString();
                                            }
                                            else {
                                                break;
                                            }
                                        case Type _ when underlyingType == typeof(byte) || underlyingType == typeof(ushort) || underlyingType == typeof(uint) || underlyingType == typeof(ulong):
                                            if (ulong.TryParse(oErrorObject.ToString(), out ulong biggervalue)) {
                                                return biggervalue.ToString();
                                            }
                                            else {
                                                break;
                                            }
                                        default:
                                            break;
                                    }
                                }
                                break;
                        }
                    }
                    catch (Exception) {
                    }
                    // Any type not handled above, or any failure, is reported as "-".
                    return "-";
                }
            }
            public override string ErrorString {
                get {
                    return this.ErrorObjectAsType.ToString();
                }
            }
            public override string ToString() {
                string specErrcode = "";
                try {
                    // A null error object leaves the text empty, so only the description is shown.
                    specErrcode = this.oErrorObject != null ? this.ErrorString + ": (" + this.ErrorCodeAsValue + ")" : "";
                    if (!string.IsNullOrEmpty(specErrcode)) { specErrcode += ": "; };
                    if (!string.IsNullOrEmpty(this.Description)) {
                        specErrcode += "(" + this.Description + ")";
                    }
                }
                catch (Exception) { }
                return specErrcode;
            }
        }
        public class CastTo<T> {
            /// <summary>
            /// Low Bit Downcast, very fast
            /// </summary>
            public static T From<S>(S source) => Cache<S>.Caster(source);
            private static class Cache<S> {
                public static Func<S, T> Caster { get; }
                    = GetLinq();
                private static Func<S, T> GetLinq() {
                    ParameterExpression param = Expression.Parameter(typeof(S));
                    // Checked conversion throws OverflowException when the value does not fit the
                    // target type.
                    Expression convert = Expression.ConvertChecked(param, typeof(T));
                    return Expression.Lambda<Func<S, T>>(convert, param).Compile();
                }
            }
        }
        public interface IErrorSpecifier {
            bool IsInititialized {
                get;
            }
            Type Type { get; set; }
            string Description { get; set; }
            string ErrorString {
                get;
            }
        }
        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class. <br />
        /// Default Constructor without information
        /// </summary>
        public SCommunicationError(bool bInit) {
            // Builds an OK status without thread ID, stack trace or logging.
            this.InternalDateTime = DateTime.Now;
            this.InternalError = ECommunicationError.OK;
            this.ExternalError = ECommunicationError.OK;
            // Uses the uninitialised specifier so the OK status prints no inner error.
            this.InternalErrorSpecifier = new SErrorSpecifier<ECommunicationError>();
            this.AffectedDataBytesOrElements = 0;
            this.InternalPacketInfo = new SPacketInfo(EDeviceClasses.None);
            this.Tag = null;
            this.StackTraceList = null;
            this.InnerException = null;
            this.DisableLogging = false;
            this.ThreadID = null;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class. <br />
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, int affectedDataBytesOrElements, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, filePath, memberName, callingLineNum) {
            this.AffectedDataBytesOrElements = affectedDataBytesOrElements;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="tag">Some additional information to be transmitted with the error</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, int affectedDataBytesOrElements, object tag, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, affectedDataBytesOrElements, filePath, memberName, callingLineNum) {
            this.Tag = tag;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="tag">Some additional information to be transmitted with the error</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, object tag, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, filePath, memberName, callingLineNum) {
            this.Tag = tag;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="exception">External Exception, which has been catched during communication</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, Exception exception, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, filePath, memberName, callingLineNum) {
            this.InnerException = exception;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="specificErrorCode">Specific Error Code, defined in Controlbox Classes</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="packetInfo">Controlbox specific information (items description and length)</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, SErrorSpecifier specificErrorCode, int affectedDataBytesOrElements,
            SPacketInfo packetInfo, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, specificErrorCode, packetInfo, filePath, memberName, callingLineNum) {
            this.AffectedDataBytesOrElements = affectedDataBytesOrElements;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="packetInfo">Controlbox specific information (items description and length)</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, int affectedDataBytesOrElements, SPacketInfo packetInfo,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, packetInfo, filePath, memberName, callingLineNum) {
            this.AffectedDataBytesOrElements = affectedDataBytesOrElements;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="specificErrorCode">Specific Error Code, defined in Controlbox Classes</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, SErrorSpecifier specificErrorCode, int affectedDataBytesOrElements,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, specificErrorCode, filePath, memberName, callingLineNum) {
            this.AffectedDataBytesOrElements = affectedDataBytesOrElements;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="errcode">(Simple) Communcation Error Code Structure to copy from</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="tag">Some additional information to be transmitted with the error</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(SCommunicationError errcode, int affectedDataBytesOrElements, object tag, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(errcode, affectedDataBytesOrElements, filePath, memberName, callingLineNum) {
            this.Tag = tag;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="errcode">(Simple) Communcation Error Code Structure to copy from</param>
        /// <param name="affectedDataBytesOrElements">Number of Bytes or Elements affected by Communication</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(SCommunicationError errcode, int affectedDataBytesOrElements, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(errcode.ErrorCode, affectedDataBytesOrElements, filePath, memberName, callingLineNum) {
            // Keeps the specific code of the copied error; its tag, exception and stack trace are
            // not taken over.
            this.InternalErrorSpecifier = errcode.InternalErrorSpecifier;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
            : this(comerr, false, filePath, memberName, callingLineNum) {
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="disableLogging">Disable Debug Message Logging</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, bool disableLogging, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) {
            this.InternalDateTime = DateTime.Now;
            this.InternalError = this.ExternalError = comerr;
            // An initialised specifier holding 0, so ToFullString still prints an inner error part
            // for a plain error code.
            this.InternalErrorSpecifier = new SErrorSpecifier<ECommunicationError>(0);
            this.DisableLogging = disableLogging;
            this.AffectedDataBytesOrElements = 0;
            this.InternalPacketInfo = new SPacketInfo(EDeviceClasses.None);
            this.Tag = null;
            this.StackTraceList = null;
            this.InnerException = null;
            this.ThreadID = null;
            // Not-implemented errors are logged with a thread ID but skip the stack trace.
            if (comerr == ECommunicationError.COMLIB_FEATURE_NOTIMPLEMENTED_ERROR ||
                comerr == ECommunicationError.NOT_IMPLEMENTED) {
                GetThreadID();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
                return;
            }
            // Code 0 is OK, so no thread ID, stack trace or logging are gathered.
            if (comerr == 0) {
                return;
            }
            else {
                GetThreadID();
                // The stack trace is taken before logging so DebugLogging can include it.
                CreateStackTrace();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="specificErrorCode">Specific Error Code, defined in Controlbox Classes</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, SErrorSpecifier specificErrorCode, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) {
            this.InternalDateTime = DateTime.Now;
            this.InternalError = this.ExternalError = comerr;
            this.InternalErrorSpecifier = specificErrorCode;
            this.AffectedDataBytesOrElements = 0;
            this.InternalPacketInfo = new SPacketInfo(EDeviceClasses.None);
            this.Tag = null;
            this.StackTraceList = null;
            this.InnerException = null;
            this.ThreadID = null;
            this.DisableLogging = false;
            if (comerr == ECommunicationError.COMLIB_FEATURE_NOTIMPLEMENTED_ERROR ||
                comerr == ECommunicationError.NOT_IMPLEMENTED) {
                GetThreadID();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
                return;
            }
            if (comerr == 0) {
                return;
            }
            else {
                GetThreadID();
                CreateStackTrace();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">External Wrapper Error Code (Subsequent functions should specify their own external error code)</param>
        /// <param name="innerError">Inner Error Code (Should always specify the root cause of the problem)</param>
        public SCommunicationError(ECommunicationError comerr, SCommunicationError innerError)
        {
            // Wraps an inner error: only the external code changes, the internal code, time, tag
            // and trace come from the root cause, and nothing is logged again.
            this.ExternalError = comerr;
            this.InternalDateTime = innerError.DateTime;
            this.InternalError = innerError.InternalError;
            this.InternalErrorSpecifier = innerError.InternalErrorSpecifier;
            this.AffectedDataBytesOrElements = 0;
            this.InternalPacketInfo = new SPacketInfo(EDeviceClasses.None);
            this.Tag = innerError.Tag;
            this.StackTraceList = innerError.StackTrace;
            this.InnerException = innerError.InnerException;
            this.ThreadID = null;
            this.DisableLogging = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="packetInfo">Controlbox specific information (items description and length)</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, SPacketInfo packetInfo,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1) {
            this.InternalDateTime = DateTime.Now;
            this.InternalError = this.ExternalError = comerr;
            this.InternalErrorSpecifier = new SErrorSpecifier<ECommunicationError>(0);
            this.AffectedDataBytesOrElements = 0;
            this.InternalPacketInfo = packetInfo;
            this.Tag = null;
            this.StackTraceList = null;
            this.InnerException = null;
            this.ThreadID = null;
            this.DisableLogging = false;
            if (comerr == ECommunicationError.COMLIB_FEATURE_NOTIMPLEMENTED_ERROR ||
                comerr == ECommunicationError.NOT_IMPLEMENTED) {
                GetThreadID();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
                return;
            }
            if (comerr == 0) {
                return;
            }
            else {
                GetThreadID();
                CreateStackTrace();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SCommunicationError" /> class.
        /// </summary>
        /// <param name="comerr">Base Communication Error Code</param>
        /// <param name="specificErrorCode">Specific Error Code, defined in Controlbox Classes</param>
        /// <param name="packetInfo">Controlbox specific information (items description and length)</param>
        /// <param name="filePath">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="memberName">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        /// <param name="callingLineNum">Automatically added from Calling Attribute, DO NOT SET MANUALLY!</param>
        public SCommunicationError(ECommunicationError comerr, SErrorSpecifier specificErrorCode, SPacketInfo packetInfo,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1) {
            this.InternalDateTime = DateTime.Now;
            this.InternalError = this.ExternalError = comerr;
            this.InternalErrorSpecifier = specificErrorCode;
            this.AffectedDataBytesOrElements = 0;
            this.InternalPacketInfo = packetInfo;
            this.Tag = null;
            this.StackTraceList = null;
            this.InnerException = null;
            this.ThreadID = null;
            this.DisableLogging = false;
            if (comerr == ECommunicationError.COMLIB_FEATURE_NOTIMPLEMENTED_ERROR ||
                comerr == ECommunicationError.NOT_IMPLEMENTED) {
                GetThreadID();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
                return;
            }
            if (comerr == 0) {
                return;
            }
            else {
                GetThreadID();
                CreateStackTrace();
                DebugLogging(comerr, filePath, memberName, callingLineNum);
            }
        }
        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Gets a value indicating whether this instance is error.
        /// </summary>
        /// <value> <c>true</c> if this instance is error; otherwise, <c>false</c>. </value>
        public bool IsError {
            get {
                // Only the external code decides; an inner error wrapped under OK does not count
                // as an error.
                return ((short)this.ExternalError != 0);
            }
        }
        /// <summary>
        /// Gets an Error Date
        /// </summary>
        public DateTime DateTime {
            get {
                return this.InternalDateTime;
            }
        }

        /// <summary>
        /// Date String with Date, Hour, Minute, Seconds and Milliseconds to 3 digits
        /// </summary>
        public string DateTimeString => this.DateTime.ToString(format: "yyyy-MM-dd HH:mm:ss.fff");

        /// <summary>
        /// Gets the extended error code of the status
        /// </summary>
        /// <remarks>
        /// Differs from the normal error code which has two parts one for hardware abstraction layer
        /// and one for seamless usage of classes esp. CBControlboxClass
        /// </remarks>
        public ECommunicationError InternalErrorCode {
            get {
                return this.InternalError;
            }
        }
        /// <summary>
        /// Gets the error group of this status
        /// </summary>
        public ECommunicationErrorGroup ExternalErrorGroup {
            get {
                // The mask keeps bits 8 to 13 of the code as the group; for example 0x0412 gives
                // group 0x0400.
                return (ECommunicationErrorGroup)((short)this.ExternalError & 0x3F00);
            }
        }
        /// <summary>
        /// Gets the error code of this status
        /// </summary>
        public ECommunicationError ErrorCode {
            get {
                return this.ExternalError;
            }
        }
        /// <summary>
        /// Returns the merges error code of external and internal error code
        /// </summary>
        /// <value>The full error code.</value>
        /// <remarks>
        /// Internal Error Code is left shifted 16 bits and combined with external error code
        /// </remarks>
        public int FullErrorCode {
            get {
                // Differing codes are packed as internal in the high 16 bits and external in the
                // low 16, e.g. internal 0x0101 and external 0x0203 give 0x01010203; equal codes
                // give just the code.
                return this.InternalError != this.ExternalError ? (((short)this.InternalError) << 16) | (((short)this.ExternalError) & 0xFFFF) : (short)this.ExternalError;
            }
        }

        /// <summary>
        /// Diagnostics trace of an error
        /// </summary>
        public List<SStackTrace> StackTrace {
            get {
                return this.StackTraceList;
            }
        }
        /// <summary>
        /// Gets the number of bytes or elements affected by communication
        /// </summary>
        public int AffectedDataBytesOrElements { get; internal set; }

        /// <summary>
        /// Indicates whether communication specific internal error data has been set
        /// </summary>
        public bool HasInternalPacketInfo {
            get {
                // A packet type of zero means no packet information was supplied.
                return (int)this.InternalPacketInfo.PacketType != 0;
            }
        }
        /// <summary>
        /// Gets the last known communication status
        /// </summary>
        public SPacketInfo InternalPacketInfo { get; internal set; }
        internal SPacketInfo InternalPacketInfoFromInternalErrorSpecifier {
            get {
                if (typeof(SPacketInfo) == this.InternalErrorSpecifier.Type) {
                    // Only valid when the specifier was built with SPacketInfo as its type, which
                    // the type check guarantees.
                    return CastTo<SErrorSpecifier<SPacketInfo>>.From<IErrorSpecifier>(this.InternalErrorSpecifier).ErrorObject;
                }
                else {
                    return new SPacketInfo(EDeviceClasses.None);
                }
            }
        }
        /// <summary>
        /// Additional information about the error
        /// </summary>
        public object Tag { get; internal set; }
        /// <summary>
        /// Exception in case we catched one
        /// </summary>
        public Exception InnerException { get; internal set; }

        private bool DisableLogging { get; set; }
        #endregion Public Properties

        #region private methods

        private void DebugLogging(ECommunicationError comerr, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) {
            if (DisableLogging) {
                return;
            }
            // Logging runs only under a debugger or when one of the debug configuration switches
            // is on, to avoid building strings otherwise.
            if (!Debugger.IsAttached &&
                ((int)Communication.DebugConfiguration.Item3 < 1) &&
                !Communication.DebugConfiguration.Item4 &&
                !Communication.DebugConfiguration.Rest.Item1) {
                return;
            }
            string errstr = this.ToFullString();
            string stack = "";
            if (this.StackTrace != null) {
                stack = Environment.NewLine + "\t" + string.Join(Environment.NewLine + "\t", this.StackTrace);
            }
            // The values are copied into locals because a lambda inside a struct cannot capture
            // this.
            string localref = this.ThreadIdentification;
            // When enabled, the log call runs off the calling thread and its exceptions are
            // swallowed.
            if (UseLoggingTask) {
                _ = Task.Run(() => {
                    try {
                        Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME),
                            new Lazy<string>(() => localref),
                            comerr,
                            new Lazy<string>(() => errstr),
                            new Lazy<string>(() => stack),
                            Base.DataTypes.Debug.EDebugLevel.ERROR,
                            filePath,
                            memberName,
                            callingLineNum);
                    }
                    catch (Exception) {
                    }
                });
            }
            else {
                Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME),
                    new Lazy<string>(() => localref),
                    comerr,
                    new Lazy<string>(() => errstr),
                    new Lazy<string>(() => stack),
                    Base.DataTypes.Debug.EDebugLevel.ERROR,
                    filePath,
                    memberName,
                    callingLineNum);
            }
        }
        private static bool UseLoggingTask = false;
        private void GetThreadID() {
            this.ThreadID = Communication.GetThreadID();
        }
        private static string C_DEBUG_NAME = "SCOMMERR";
        /// <summary>
        /// Gets the identification of the thread thrown the error
        /// </summary>
        public string ThreadIdentification {
            get {
                return this.ThreadID;
            }
        }

        /// <summary>
        /// Inlining is blocked so the number of frames skipped below stays constant.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CreateStackTrace() {
            if (!StackTraceCreationOnError) { return; }
            if (DisableLogging) {
                return;
            }
            List<SStackTrace> lStackTrace = new List<SStackTrace>();
            try {
                // Getting file information can fail or be slow; any exception leaves a partial
                // list.
                StackFrame[] st = new StackTrace(fNeedFileInfo: true).GetFrames();
                int i = 0;
                Array.ForEach(st, (StackFrame f) => {
                    // The first three frames are this method, the constructor and its chained
                    // caller frames, not the code that raised the error.
                    if (i > 2) {
                        lStackTrace.Add(new SStackTrace(f));
                    }
                    i += 1;
                });
            }
            catch (Exception) { }
            finally {
                // Set in finally so that the list is never left null once a trace was attempted,
                // even if capture fails.
                this.StackTraceList = lStackTrace;
            }
        }
        #endregion private methods
        #region string builders
        /// <summary>
        /// Makes an detailed error report as string
        /// </summary>
        /// <returns>Error description</returns>
        public string ToFullString() {
            string specErrcode = "";
            if (this.InternalErrorSpecifier.IsInititialized) {
                specErrcode = " InnerError: " + this.InternalErrorSpecifier.ToString();
            }
            string exception = "";
            if (this.InnerException != null) {
                exception = " Exception: " + this.InnerException.Message;
            }
            // Only the external code is named; the internal code appears only through the
            // specifier text.
            return this.ErrorCode.ToString() + exception + specErrcode;
        }

        /// <summary>
        /// Makes an error report as string
        /// </summary>
        /// <returns>ErrorCode of the structure</returns>
        public override string ToString() {
            return this.ErrorCode.ToString();
        }
        #endregion string builders
    }
}
