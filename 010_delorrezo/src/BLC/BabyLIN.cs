/*
 * Binds the exports of BabyLIN.dll to static extern methods and defines the integer codes those
 * exports hand back, so managed code can drive the device library through plain static calls. Each
 * export is declared twice with the same EntryPoint: once against the library in the "BabyLIN-DLL
 * x64" folder and once against "BabyLIN-DLL x86", because a process can only load a native library
 * built for its own bitness. Handles travel as IntPtr. An open call yields a device handle,
 * BLC_getChannelHandle derives a channel handle from it, and SDF_open yields a separate file
 * handle; later calls take these back as their first argument. Results that are ints can be
 * compared with BLC_OK and the negative BLC_ codes, while the positive BL_ERR_ values and macro
 * states form a separate range.
 */
using de.lorrezo.BLC;
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace de.lorrezo.BLC
{
    /// <summary>
    /// Central Interface for controlling of all BabyLIN Devices
    /// </summary>
    public static partial class BabyLin
    {
        #region Constants

        /// <summary>
        /// This value is returned if the function executed successfully.<br />
        /// </summary>
        public const int BLC_OK = 0;
        /// <summary>
        /// This value is returned if the library (BabyLIN.dll) and BabyLIN.NET.dll do not match.
        /// </summary>
        public const int BLC_PC_SIDE_ERRORS = -100000;
        /// <summary>
        /// This value is returned if the resources are insufficient.
        /// </summary>
        public const int BLC_RESOURCE_ERROR = -100001;
        /// <summary>
        /// This value is returned if the handle in question is invalid.
        /// </summary>
        public const int BLC_HANDLE_INVALID = -100002;
        /// <summary>
        /// This value is returned if the BabyLIN is not connected.
        /// </summary>
        public const int BLC_NO_CONNECTION = -100003;
        /// <summary>
        /// This value is returned if the selected serial port is busy with another application.
        /// </summary>
        public const int BLC_SERIAL_PORT_ERROR = -100004;
        /// <summary>
        /// This value is returned if the command that should be send had a syntactical error.
        /// </summary>
        public const int BLC_CMD_SYNTAX_ERROR = -100005;
        /// <summary>
        /// This value is returned if there was no answer to the command within the internal time-out.
        /// </summary>
        public const int BLC_NO_ANSWER = -100006;
        /// <summary>
        /// This value is returned if there was a problem with a file.
        /// </summary>
        public const int BLC_FILE_ERROR = -100007;
        /// <summary>
        /// This value is returned if at least one of the given parameters is invalid.
        /// </summary>
        public const int BLC_WRONG_PARAMETER = -100008;
        /// <summary>
        /// This value is returned if there is no new data available.
        /// </summary>
        public const int BLC_NO_DATA = -100009;
        /// <summary>
        /// This value is returned if the scripting interface is used without an SDF file provided.
        /// </summary>
        public const int BLC_NO_SDF = -100010;
        /// <summary>
        /// This value is returned if the answer is erroneous.
        /// </summary>
        public const int BLC_DP_MSG_ERROR = -100011;
        /// <summary>
        /// This value is returned if the signal or unconditional frame doesn't exist within the scripting interface.
        /// </summary>
        public const int BLC_SIGNAL_NOT_EXISTENT = -100012;
        /// <summary>
        /// This value is returned if the signal doesn't exist in scripting interface.
        /// </summary>
        public const int BLC_SIGNAL_IS_SCALAR = -100013;
        /// <summary>
        /// This value is returned if the signal is an array in the scripting interface.
        /// </summary>
        public const int BLC_SIGNAL_IS_ARRAY = -100014;
        /// <summary>
        /// This value is returned if the SDF file couldn't be downloaded.
        /// </summary>
        public const int BLC_SDF_INSUFFICIENT_FIRMWARE = -100015;
        /// <summary>
        /// This value is returned if there is no encoding in the scripting interface.
        /// </summary>
        public const int BLC_ENCODING_NOT_EXISTENT = -100016;
        /// <summary>
        /// This value is returned if the scripting interface buffer is too small
        /// </summary>
        public const int BLC_BUFFER_TOO_SMALL = -100017;
        /// <summary>
        /// This value is returned if there is no answer data in the scripting interface.
        /// </summary>
        public const int BLC_NO_ANSWER_DATA = -100018;
        /// <summary>
        /// This value is returned if the answer is not existent in the scripting interface.
        /// </summary>
        public const int BLC_ANSWER_DATA_NOT_EXISTENT = -100019;
        /// <summary>
        /// This value is returned if there is no channel available in the scripting interface.
        /// </summary>
        public const int BLC_NO_CHANNELS_AVAILABLE = -100020;
        /// <summary>
        /// This value is returned if an unknown command was entered in the scripting interface.
        /// </summary>
        public const int BLC_UNKNOWN_COMMAND = -100021;
        /// <summary>
        /// This value is returned if there was a time-out on a function.
        /// </summary>
        public const int BLC_TIMEOUT = -100022;
        /// <summary>
        /// This value is returned if the SD file is not compatible with the 
        /// BabyLIN version in the scripting interface.
        /// </summary>
        public const int BLC_SDF_INCOMPATIBLE = -100023;
        /// <summary>
        /// This value is returned if the SD file couldn't be downloaded because a
        /// download is already in progress.
        /// </summary>
        public const int BLC_DOWNLOAD_IN_PROGRESS = -100026;
        /// <summary>
        /// First value which indicates an internal error of the UDS handling that is not a response from
        /// UDS - the full numerical List can be found in the BabyLIN-Libraries Reference document on page 56
        /// </summary>
        public const int BLC_UA_INVALID_PARAMETER = -100096;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that no getter function is defined.
        /// </summary>
        public const int BLC_UA_NO_GETTER_DEFINED = -100097;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that no setter function is defined.
        /// </summary>
        public const int BLC_UA_NO_SETTER_DEFINED = -100098;
        /// <summary>
        /// This value is returned by the UDS set functions, to indicate that the setter function was called,
        /// but rejected the new value.
        /// </summary>
        public const int BLC_UA_SET_VALUE_REJECTED = -100099;
        /// <summary>
        /// First value which indicates an internal error of the UDS handling of non-resolved tags; the full numerical List can be found in the BabyLIN-Libraries Reference document on page 58
        /// </summary>
        public const int BLC_UA_NOT_RESOLVABLE_TAG_FIRST = -100100;
        /// <summary>
        /// Last value which indicates an internal error of the UDS handling of non-resolved tags; the full numerical List can be found in the BabyLIN-Libraries Reference document on page 58
        /// </summary>
        public const int BLC_UA_NOT_RESOLVABLE_TAG_MAX = -100200;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that the NAD isn't correct.
        /// </summary>
        public const int BLC_UA_NO_REQUEST_DATA = -100201;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there occured some kind of
        /// partial (or complete) missing frame.
        /// </summary>
        public const int BLC_UA_SERVICE_FRAME_ORDER = -100202;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there is a sending time-out.
        /// </summary>
        public const int BLC_UA_SERVICE_TIMEOUT_SEND = -100203;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there is a response during transmission.
        /// </summary>
        public const int BLC_UA_SERVICE_TIMEOUT_RESPONSE = -100204;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there is a send time-out for the
        /// confirmation of the last frame.
        /// </summary>
        public const int BLC_UA_SERVICE_TIMEOUT_FLOWCONTROL_SEND = -100205;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there is a problem with the confirmation handling.
        /// </summary>
        public const int BLC_UA_SERVICE_FLOWCONTROL_INVALIDSTATE = -100206;
        /// <summary>
        /// This value is returned by the UDS functions in case of wait marks.
        /// </summary>
        public const int BLC_UA_SERVICE_FLOWCONTROL_WAITSTATES = -100207;
        /// <summary>
        /// This value is returned by the UDS functions in case of an overflow.
        /// </summary>
        public const int BLC_UA_SERVICE_FLOWCONTROL_OVERFLOW = -100208;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there was no change because 
        /// there is a request without a response frame or an error message.
        /// </summary>
        public const int BLC_UA_REQUESTED_OBJECT_NOT_FOUND_FIRST = -101100;
        /// <summary>
        /// This value is returned by the UDS functions to indicate, that there was no change because 
        /// there is a request to something that wasn't found in the setup.
        /// </summary>
        public const int BLC_UA_REQUESTED_OBJECT_NOT_FOUND_MAX = -101200;
        /// <summary>
        /// This value is returned if the function executed successfully.<br />
        /// </summary>
        public const int SDF_OK = 0;
        /// <summary>
        /// This value is returned if the provided handle was invalid for the SDF API.<br />
        /// </summary>
        public const int SDF_HANDLE_INVALID = -100024;
        /// <summary>
        /// This value is returned if the SDF file is already in use, when deleting or downloading
        /// the SDF file.
        /// </summary>
        public const int SDF_IN_USE = -100025;

        /// <summary>
        /// This value is returned if the library (BabyLIN.dll) and BabyLIN.NET.dll do not match.
        /// </summary>
        public const int BLC_DOT_NET_WRAPPER_ERROR = -110000;
        
        /// <summary>
        /// Error code 98 indicating a Formartting problem of the SDF file...
        /// </summary>
        public const int BL_ERR_SDF_HEADER = 98;
        /// <summary>
        /// Error code 101 ......
        /// </summary>
        public const int BL_ERR_DP_CORRUPT = 101;
        /// <summary>
        /// Error code 102 ......
        /// </summary>
        public const int BL_ERR_DP_SEQUENCE = 102;
        /// <summary>
        /// Error code 103 ......
        /// </summary>
        public const int BL_ERR_DP_MAPPING = 103;
        /// <summary>
        /// Error code 104 ......
        /// </summary>
        public const int BL_ERR_CHANNEL = 104;
        /// <summary>
        /// Error code 105 ......
        /// </summary>
        public const int BL_ERR_SECTION_TYPE = 105;
        /// <summary>
        /// Error code 106 ......
        /// </summary>
        public const int BL_ERR_NULLPOINTER = 106;
        /// <summary>
        /// Error code 107 ......
        /// </summary>
        public const int BL_ERR_SECTION_MAPPING = 107;
        /// <summary>
        /// Error code 108 ......
        /// </summary>
        public const int BL_ERR_DATAFLASH_INIT = 108;
        /// <summary>
        /// Error code 109 ......
        /// </summary>
        public const int BL_ERR_DATAFLASH_INDEX = 109;
        /// <summary>
        /// Error code 110 indicating a problem with the Dataflash (not enough spce available)
        /// </summary>
        public const int BL_ERR_DATAFLASH_NOSPACE = 110;
        /// <summary>
        /// Error code 111 ......
        /// </summary>
        public const int BL_ERR_DATAFLASH = 111;
        /// <summary>
        /// Error code 112 indicating that the SD file contains elements that exceed the license level of the BabyLIN used.
        /// </summary>
        public const int BL_ERR_LICENCE = 112;
        /// <summary>
        /// Error code 113 ......
        /// </summary>
        public const int BL_ERR_HEAP_EXHAUSTED = 113;
        /// <summary>
        /// Error code 114 ......
        /// </summary>
        public const int BL_ERR_SIG_REFERENCE = 114;
        /// <summary>
        /// Error code 115 ......
        /// </summary>
        public const int BL_ERR_FRAME_REFERENCE = 115;
        /// <summary>
        /// Error code 116 ......
        /// </summary>
        public const int BL_ERR_CFG_REFERENCE = 116;
        /// <summary>
        /// Error code 117 ......
        /// </summary>
        public const int BL_ERR_MACROSEL_REFERENCE = 117;
        /// <summary>
        /// Error code 118 ......
        /// </summary>
        public const int BL_ERR_EVENT_REFERENCE = 118;
        /// <summary>
        /// Error code 119 ......
        /// </summary>
        public const int BL_ERR_SIGFUNC_REFERENCE = 119;
        /// <summary>
        /// Error code 120 indicating a problem with the CRC of the SDF file
        /// </summary>
        public const int BL_ERR_CRC = 120;
        /// <summary>
        /// Error code 121 indicating that a required element in the SDF file is uninitialized  (i.e. if a Macro is not more then "empty")
        /// </summary>
        public const int BL_ERR_NOT_INITIALIZED = 121;
        /// <summary>
        /// Error code 122 ......
        /// </summary>
        public const int BL_ERR_FRAMEID_LOOKUP_FAILED = 122;
        /// <summary>
        /// Error code 130 ......
        /// </summary>
        public const int BL_ERR_MACRO_REFERENCE = 130;
        /// <summary>
        /// Error code 200 in the context of macro execution (BLC_macro_result)
        /// </summary>
        public const int BL_ERR_PARAMVALUE = 200;
        /// <summary>
        /// Error code 210 indicating at least one of the command parameters of a macro command is inconsistent with its specification
        /// </summary>
        public const int BL_ERR_CONDITION = 210;
        /// <summary>
        /// Error code 211 indicating at that the number of angle brackets <[...]> that signify a command parameter in the "SdfMacroSource" specification is incorrect for a given command.
        /// </summary>
        public const int BL_ERR_PARAMCOUNT = 211;
        /// <summary>
        /// Error code 300, a.k.a. "SERVICEQUEUE EXHAUSTED"
        /// </summary>
        public const int BL_ERR_SERVICEQUEUE_EXHAUSTED = 300;
        /// <summary>
        /// Error code 900 indicating a problem with the "dp" specification of the SDF file
        /// </summary>
        public const int BL_ERR_DP_PARSE = 900;
        /// <summary>
        /// Error code 980 ......
        /// </summary>
        public const int BL_ERR_DP_PARSE_TOP = 980;
        /// <summary>
        /// Error code 989 ......
        /// </summary>
        public const int BL_ERR_DP_ARRAY_SIZE = 989;
        /// <summary>
        /// Error code 990 ......
        /// </summary>
        public const int BL_ERR_DP_NONAME = 990;
        /// <summary>
        /// Error code 991 indicating that at least one name in the "dp" specification of the SDF file is shorter than 2 characters. (e.g. a signal name)
        /// </summary>
        public const int BL_ERR_DP_NAME_TO_SHORT = 991;
        /// <summary>
        /// Error code 992 indicating that at least one name in the "dp" specification of the SDF file is longer than allowed. (See specification document on max name lenghts)
        /// </summary>
        public const int BL_ERR_DP_NAME_TO_LONG = 992;
        /// <summary>
        /// Error code 997 indicating that the BabyLIN cannot execute  a given channel command because the underlying hardware is not capable of this action. E.g. Reception of master requests in slave mode.
        /// </summary>
        public const int BL_CMD_NOT_SUPPORTED = 997;
        /// <summary>
        /// Error code 998 ......
        /// </summary>
        public const int BL_ERR_UNDEF = 998;
        /// <summary>
        /// Error code 999 ......
        /// </summary>
        public const int BL_ERR_UNKNOWN_CMD = 999;
        /// <summary>
        /// This value is returned if the SDF macro result query returns "macro still running".
        /// </summary>
        public const int BL_OPERATION_PENDING = -1;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "already running"
        /// </summary>
        public const int BL_MACRO_STILL_RUNNING = 150;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "already running"
        /// </summary>
        public const int BL_MACRO_SAME_RUNNING = 151;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "some other macro already running"
        /// </summary>
        public const int BL_MACRO_OTHER_RUNNING = 152;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "failed to start"
        /// </summary>
        public const int BL_MACRO_START_FAIL = 153;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "never executed"
        /// </summary>
        public const int BL_MACRO_NEVER_EXECUTED = 154;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "Return of a macro that is too long".
        /// </summary>
        public const int BL_MACRO_ERRCODE_IN_RESULT = 155;
        /// <summary>
        /// This value is returned if the execution of an SDF macro returned "execution aborted by exception"
        /// </summary>
        public const int BL_MACRO_EXCEPTIONCODE_IN_RESULT = 156;

        /// <summary>
        /// Bus states that StatusToString turns into text, numbered in the order it lists them.
        /// </summary>
        public const int BL_LIN_DISCONNECTED = 0;
        /// <summary>
        /// The bus states run from 0 through 6 with no gaps, so each constant is its predecessor
        /// plus one. A reported state outside 0..6 matches none of these names.
        /// </summary>
        public const int BL_LIN_SLEEP = 1;
        public const int BL_LIN_WAKE_UP = 2;
        public const int BL_LIN_DETECTING_BUS_SPEED = 3;
        public const int BL_LIN_CONNECTING = 4;
        public const int BL_LIN_CONNECTED = 5;
        public const int BL_LIN_DISCONNECTING = 6;

        /// <summary>
        /// Holds only the bare file name; every DllImport below prefixes it with a bitness folder.
        /// It has to stay const because attribute arguments must be compile-time constants, and the
        /// compiler folds each folder-plus-name concatenation into a single literal path.
        /// </summary>
        private const string BABYLIN_DLL_NAME = @"BabyLIN.dll";

        #endregion

        #region Native Interface

        /// <summary>
        /// Returns BLC_ADHOC_PROTOCOL_t by value, so the marshaller copies the native struct into a
        /// fresh managed instance; editing that copy does not touch anything held by the library.
        /// protocol_type is passed through unchanged as a plain int.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DefaultProtocol",
            CharSet = CharSet.Ansi)]
        private static extern BLC_ADHOC_PROTOCOL_t x64_internal_BLC_AdHoc_DefaultProtocol(int protocol_type);

        /// <summary>
        /// x86 twin of the declaration above. Extern methods are bound lazily on their first call,
        /// so declaring both bitness variants loads nothing up front; only the variant actually
        /// invoked is loaded, and invoking the one that does not match the process bitness fails
        /// with BadImageFormatException.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DefaultProtocol",
            CharSet = CharSet.Ansi)]
        private static extern BLC_ADHOC_PROTOCOL_t x86_internal_BLC_AdHoc_DefaultProtocol(int protocol_type);

        /// <summary>
        /// The protocol struct goes in by value, so the library works on a copy and cannot change
        /// the caller's instance. The service struct comes back by value as a new copy, ready to be
        /// passed by ref to BLC_AdHoc_CreateService.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DefaultService",
            CharSet = CharSet.Ansi)]
        private static extern BLC_ADHOC_SERVICE_t x64_internal_BLC_AdHoc_DefaultService(BLC_ADHOC_PROTOCOL_t protocol);

        /// <summary>
        /// Same signature as the x64 declaration; a change to either the struct layout or the
        /// argument list has to be made in both so the two bitness paths stay interchangeable.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DefaultService",
            CharSet = CharSet.Ansi)]
        private static extern BLC_ADHOC_SERVICE_t x86_internal_BLC_AdHoc_DefaultService(BLC_ADHOC_PROTOCOL_t protocol);

        /// <summary>
        /// Takes no arguments and returns a BLC_ADHOC_EXECUTE_t by value. That struct type is the
        /// one BLC_AdHoc_Execute later takes by ref, so its defaults can be adjusted before the
        /// execute call.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DefaultExecute",
            CharSet = CharSet.Ansi)]
        private static extern BLC_ADHOC_EXECUTE_t x64_internal_BLC_AdHoc_DefaultExecute();

        /// <summary>
        /// x86 counterpart; it shares the EntryPoint name with the x64 declaration, and only the
        /// folder in the library path tells them apart.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DefaultExecute",
            CharSet = CharSet.Ansi)]
        private static extern BLC_ADHOC_EXECUTE_t x86_internal_BLC_AdHoc_DefaultExecute();

        /// <summary>
        /// The protocol struct travels by ref, so the library reads it through a pointer and any
        /// field it writes is visible in the caller's variable afterwards. The new protocol handle
        /// comes back through out, so the caller needs no initial value for it. The channel handle
        /// comes first and scopes where the protocol is created.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_CreateProtocol",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_AdHoc_CreateProtocol(IntPtr channel, ref BLC_ADHOC_PROTOCOL_t protocol, out IntPtr protocol_handle);

        /// <summary>
        /// x86 twin of BLC_AdHoc_CreateProtocol with identical parameter order: channel, protocol
        /// struct by ref, then the out handle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_CreateProtocol",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_AdHoc_CreateProtocol(IntPtr channel, ref BLC_ADHOC_PROTOCOL_t protocol, out IntPtr protocol_handle);

        /// <summary>
        /// Requires both a channel handle and a protocol handle, so BLC_AdHoc_CreateProtocol has to
        /// succeed before a service can be created. The service struct is passed by ref like the
        /// protocol struct, and the service handle comes back through out.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_CreateService",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_AdHoc_CreateService(IntPtr channel, IntPtr protocol, ref BLC_ADHOC_SERVICE_t service, out IntPtr service_handle);

        /// <summary>
        /// x86 twin; the handle order channel, protocol, struct, out service must match the x64
        /// declaration.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_CreateService",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_AdHoc_CreateService(IntPtr channel, IntPtr protocol, ref BLC_ADHOC_SERVICE_t service, out IntPtr service_handle);

        /// <summary>
        /// Consumes the three handles created above plus the execute struct by ref. Both payloads
        /// are byte arrays, which the marshaller pins and passes as pointers, so bytes the library
        /// writes into rsp_payload appear directly in the caller's array. The request length is
        /// passed explicitly, while the response length is written back through out; timeout is a
        /// plain int handed through.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_Execute",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_AdHoc_Execute(IntPtr channel, IntPtr protocol, IntPtr service, ref BLC_ADHOC_EXECUTE_t execute, byte[] req_payload, int req_payload_length, byte[] rsp_payload, out int rsp_payload_length, int timeout);

        /// <summary>
        /// x86 twin; since rsp_payload's capacity is not passed as its own argument here, the array
        /// the caller allocates is the only bound on how much response data can land in it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_Execute",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_AdHoc_Execute(IntPtr channel, IntPtr protocol, IntPtr service, ref BLC_ADHOC_EXECUTE_t execute, byte[] req_payload, int req_payload_length, byte[] rsp_payload, out int rsp_payload_length, int timeout);

        /// <summary>
        /// Takes the same channel handle that was used when the protocol was created, together with
        /// the protocol handle itself.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DeleteProtocol",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_AdHoc_DeleteProtocol(IntPtr channel, IntPtr protocol);

        /// <summary>
        /// x86 twin of BLC_AdHoc_DeleteProtocol.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DeleteProtocol",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_AdHoc_DeleteProtocol(IntPtr channel, IntPtr protocol);

        /// <summary>
        /// Takes all three handles, mirroring the argument list of BLC_AdHoc_CreateService, so the
        /// caller has to keep the channel and protocol handles the service was created with.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DeleteService",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_AdHoc_DeleteService(IntPtr channel, IntPtr protocol, IntPtr service);

        /// <summary>
        /// x86 twin of BLC_AdHoc_DeleteService with the same channel, protocol, service order.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_AdHoc_DeleteService",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_AdHoc_DeleteService(IntPtr channel, IntPtr protocol, IntPtr service);

        /// <summary>
        /// major and minor are passed by ref, so the caller's variables are handed over as pointers
        /// and overwritten in place. The function returns void, so there is no status code to check
        /// after it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getVersion",
            CharSet = CharSet.Ansi)]
        private static extern void x64_internal_BLC_getVersion(ref int major, ref int minor);

        /// <summary>
        /// x86 twin; because the parameters are ref rather than out, C# requires both ints to be
        /// assigned before the call.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getVersion",
            CharSet = CharSet.Ansi)]
        private static extern void x86_internal_BLC_getVersion(ref int major, ref int minor);

        /// <summary>
        /// Same pattern as BLC_getVersion with four ref outputs: major, minor, patch and buildrev
        /// are each written in place, and each must be definitely assigned before the call.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getExtendedVersion",
            CharSet = CharSet.Ansi)]
        private static extern void x64_internal_BLC_getExtendedVersion(ref int major, ref int minor, ref int patch, ref int buildrev);

        /// <summary>
        /// x86 twin of BLC_getExtendedVersion.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getExtendedVersion",
            CharSet = CharSet.Ansi)]
        private static extern void x86_internal_BLC_getExtendedVersion(ref int major, ref int minor, ref int patch, ref int buildrev);

        /// <summary>
        /// Returns a raw pointer instead of string on purpose. A string return would make the
        /// marshaller free the native buffer with CoTaskMemFree after copying it; with IntPtr the
        /// caller converts the ANSI text itself, for example with Marshal.PtrToStringAnsi, and the
        /// memory stays with the library.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getVersionString")]
        private static extern IntPtr x64_internal_BLC_getVersionString();

        /// <summary>
        /// x86 twin; this declaration has no CharSet, which does not matter because an IntPtr
        /// return involves no string marshalling.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getVersionString")]
        private static extern IntPtr x86_internal_BLC_getVersionString();

        /// <summary>
        /// [Out] on the struct array makes the marshaller copy the elements back after the call, so
        /// the library's writes show up in portListToBeFilled. pFoundPortCount is ref, so the value
        /// the caller puts in is visible to the library and the value written back replaces it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getBabyLinPorts",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getBabyLinPorts([Out] BLC_portInfo_t[] portListToBeFilled, ref int pFoundPortCount);

        /// <summary>
        /// x86 twin; the array has to be allocated by the caller before the call, since the
        /// marshaller only copies into existing elements.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getBabyLinPorts",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getBabyLinPorts([Out] BLC_portInfo_t[] portListToBeFilled, ref int pFoundPortCount);

        /// <summary>
        /// Same as BLC_getBabyLinPorts with an extra timeoutms argument. EntryPoint must match the
        /// exported symbol letter for letter, including the spelling Timout, or the first call
        /// throws EntryPointNotFoundException.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getBabyLinPortsTimout",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getBabyLinPortsTimout([Out] BLC_portInfo_t[] portListToBeFilled, ref int pFoundPortCount, int timeoutms);

        /// <summary>
        /// x86 twin; the timeout is the last argument, after the ref count.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getBabyLinPortsTimout",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getBabyLinPortsTimout([Out] BLC_portInfo_t[] portListToBeFilled, ref int pFoundPortCount, int timeoutms);

        /// <summary>
        /// Opens a device by port number and returns its handle as IntPtr; calls such as
        /// BLC_getChannelHandle, BLC_flush and BLC_close take that value back.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_open",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_open(int port);

        /// <summary>
        /// x86 twin of BLC_open.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_open",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_open(int port);

        /// <summary>
        /// ip is marshalled as LPStr: the marshaller copies it into a temporary null-terminated
        /// ANSI buffer that lives only for the call, so characters outside the system code page
        /// cannot be represented.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_openNet",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_openNet([In, MarshalAs(UnmanagedType.LPStr)] string ip, int port);

        /// <summary>
        /// x86 twin of BLC_openNet; port is a plain int after the address string.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_openNet",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_openNet([In, MarshalAs(UnmanagedType.LPStr)] string ip, int port);

        /// <summary>
        /// device is passed as an ANSI LPStr like the address in BLC_openNet, and the result is
        /// again a device handle as IntPtr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_openUSB",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_openUSB([In, MarshalAs(UnmanagedType.LPStr)] string device);

        /// <summary>
        /// x86 twin of BLC_openUSB.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_openUSB",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_openUSB([In, MarshalAs(UnmanagedType.LPStr)] string device);

        /// <summary>
        /// Takes BLC_portInfo_t by value, so a full copy of the struct travels to the library.
        /// Values of this type come from BLC_getBabyLinPorts or BLC_convertUrl.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_openPort",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_openPort(BLC_portInfo_t portInfo);

        /// <summary>
        /// x86 twin of BLC_openPort.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_openPort",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_openPort(BLC_portInfo_t portInfo);

        /// <summary>
        /// url has no MarshalAs, but CharSet.Ansi on the attribute makes the marshaller pass it as
        /// an ANSI string anyway. portInfo is out, so the struct is produced entirely by the
        /// library and can then be handed to BLC_openPort.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_convertUrl",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_convertUrl(string url, out BLC_portInfo_t portInfo);

        /// <summary>
        /// x86 twin of BLC_convertUrl.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_convertUrl",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_convertUrl(string url, out BLC_portInfo_t portInfo);

        /// <summary>
        /// Takes one handle returned by an open call and reports the result as an int.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_close",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_close(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_close.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_close",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_close(IntPtr handle);

        /// <summary>
        /// Takes no arguments at all, unlike BLC_close, so it is not tied to any handle the caller
        /// holds.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_closeAll",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_closeAll();

        /// <summary>
        /// x86 twin of BLC_closeAll.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_closeAll",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_closeAll();

        /// <summary>
        /// Takes a device or channel handle as IntPtr; the int result can be checked against
        /// BLC_OK.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_flush",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_flush(IntPtr handle);

        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_flush",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_flush(IntPtr handle);

        /// <summary>
        /// BLC_targetid_t is passed by ref, so the library fills the caller's struct in place; the
        /// caller supplies the storage, typically a default-initialized struct.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getTargetID",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getTargetID(IntPtr handle, ref BLC_targetid_t targetID);

        /// <summary>
        /// x86 twin of BLC_getTargetID.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getTargetID",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getTargetID(IntPtr handle, ref BLC_targetid_t targetID);

        /// <summary>
        /// The hardware type comes back as the int result itself; there is no out parameter, so
        /// value and any error code share the same return.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getHWType",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getHWType(IntPtr handle);

        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getHWType",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getHWType(IntPtr handle);

        /// <summary>
        /// The channel count is returned directly as an int, in the same way as the hardware type
        /// above.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelCount",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getChannelCount(IntPtr handle);

        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelCount",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getChannelCount(IntPtr handle);

        /// <summary>
        /// Turns a device handle and an int channel id into a second IntPtr handle, which callers
        /// then pass to the channel-scoped calls.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelHandle",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_getChannelHandle(IntPtr handle, int channelId);

        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelHandle",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_getChannelHandle(IntPtr handle, int channelId);

        /// <summary>
        /// BLC_channelInfo_t is passed by ref and filled in place, in the same way as
        /// BLC_getTargetID.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getChannelInfo(IntPtr handle, ref BLC_channelInfo_t pinfo);

        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getChannelInfo(IntPtr handle, ref BLC_channelInfo_t pinfo);

        /// <summary>
        /// The StringBuilder is marshalled as a writable ANSI buffer. Native storage is allocated
        /// from the builder's Capacity, so bufferLength should not exceed that capacity, and the
        /// text written back replaces the builder's contents.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getLastError",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getLastError(IntPtr handle, StringBuilder pErrorBuffer, int bufferLength);

        /// <summary>
        /// x86 twin of BLC_getLastError.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getLastError",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getLastError(IntPtr handle, StringBuilder pErrorBuffer, int bufferLength);

        /// <summary>
        /// Maps an int code to text. The result is an IntPtr for the same reason as
        /// BLC_getVersionString: the native string is neither copied nor freed automatically, so
        /// the caller converts it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getErrorString",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_getErrorString(int error_code);

        /// <summary>
        /// x86 twin of BLC_getErrorString.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getErrorString",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_getErrorString(int error_code);

        /// <summary>
        /// Declared once, against the x86 folder, and without CharSet; a StringBuilder parameter
        /// then defaults to ANSI marshalling. name receives the text, buflen gives its capacity,
        /// and reportParameter is passed alongside the error code.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getDetailedErrorString")]
        private static extern int internal_BLC_getDetailedErrorString(int errorCode, int reportParameter, StringBuilder name, int buflen);

        /// <summary>
        /// Takes one handle; the int result is the only outcome reported.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_Reset",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_Reset(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_Reset.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_Reset",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_Reset(IntPtr handle);

        /// <summary>
        /// The delegate is marshalled to a native function pointer that stays valid only while the
        /// delegate object is alive. The garbage collector does not see the library's copy of that
        /// pointer, so the caller has to keep the delegate referenced, for example in a static
        /// field, for as long as callbacks can arrive.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerFrameCallback(IntPtr handle, CallBackFrameDelegate pCallback);

        /// <summary>
        /// x86 twin; the same lifetime rule for the passed delegate applies.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerFrameCallback(IntPtr handle, CallBackFrameDelegate pCallback);

        /// <summary>
        /// Same registration with an extra userdata IntPtr, which the marshaller passes through
        /// untouched. It can carry a GCHandle turned into a pointer with GCHandle.ToIntPtr, letting
        /// the callback recover a managed object with GCHandle.FromIntPtr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataFrameCallback(IntPtr handle, CallBackUserDataFrameDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataFrameCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataFrameCallback(IntPtr handle, CallBackUserDataFrameDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Registers a CallBackJumboFrameDelegate; jumbo frames use their own delegate type rather
        /// than CallBackFrameDelegate, so the two registrations cannot share a handler method
        /// unless its signature fits both.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerJumboFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerJumboFrameCallback(IntPtr handle, CallBackJumboFrameDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerJumboFrameCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerJumboFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerJumboFrameCallback(IntPtr handle, CallBackJumboFrameDelegate pCallback);

        /// <summary>
        /// Jumbo-frame registration with a userdata pointer, following the same pattern as
        /// BLC_registerUserDataFrameCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataJumboFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataJumboFrameCallback(IntPtr handle, CallBackUserDataJumboFrameDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataJumboFrameCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataJumboFrameCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataJumboFrameCallback(IntPtr handle, CallBackUserDataJumboFrameDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Registers the signal handler; the delegate reference has to outlive the registration
        /// just like the frame callback's.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerSignalCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerSignalCallback(IntPtr handle, CallBackSignalDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerSignalCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerSignalCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerSignalCallback(IntPtr handle, CallBackSignalDelegate pCallback);

        /// <summary>
        /// Signal registration with userdata passed through as an opaque IntPtr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataSignalCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataSignalCallback(IntPtr handle, CallBackUserDataSignalDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataSignalCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataSignalCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataSignalCallback(IntPtr handle, CallBackUserDataSignalDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Registers the error handler with a CallBackErrorDelegate.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerErrorCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerErrorCallback(IntPtr handle, CallBackErrorDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerErrorCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerErrorCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerErrorCallback(IntPtr handle, CallBackErrorDelegate pCallback);

        /// <summary>
        /// Error registration with userdata; a GCHandle passed here has to be freed by the caller
        /// once the callback is no longer needed.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataErrorCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataErrorCallback(IntPtr handle, CallBackUserDataErrorDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataErrorCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataErrorCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataErrorCallback(IntPtr handle, CallBackUserDataErrorDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Registers the debug handler with a CallBackDebugDelegate.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerDebugCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerDebugCallback(IntPtr handle, CallBackDebugDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerDebugCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerDebugCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerDebugCallback(IntPtr handle, CallBackDebugDelegate pCallback);

        /// <summary>
        /// Debug registration with userdata passed through unchanged.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataDebugCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataDebugCallback(IntPtr handle, CallBackUserDataDebugDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataDebugCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataDebugCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataDebugCallback(IntPtr handle, CallBackUserDataDebugDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Registers the macro state handler with a CallBackMacroStateDelegate.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerMacroStateCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerMacroStateCallback(IntPtr handle, CallBackMacroStateDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerMacroStateCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerMacroStateCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerMacroStateCallback(IntPtr handle, CallBackMacroStateDelegate pCallback);

        /// <summary>
        /// Macro state registration with userdata.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataMacroStateCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataMacroStateCallback(IntPtr handle, CallBackUserDataMacroStateDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataMacroStateCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataMacroStateCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataMacroStateCallback(IntPtr handle, CallBackUserDataMacroStateDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Registers the DTL request handler; it uses CallBackDTLDelegate, the same delegate type
        /// as the response registration below, so a single method can serve both.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerDTLRequestCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerDTLRequestCallback(IntPtr handle, CallBackDTLDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerDTLRequestCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerDTLRequestCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerDTLRequestCallback(IntPtr handle, CallBackDTLDelegate pCallback);

        /// <summary>
        /// DTL request registration with userdata, using CallBackUserDataDTLDelegate.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataDTLRequestCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataDTLRequestCallback(IntPtr handle, CallBackUserDataDTLDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataDTLRequestCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataDTLRequestCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataDTLRequestCallback(IntPtr handle, CallBackUserDataDTLDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// DTL response registration; same delegate type as the request form, but bound to its own
        /// export.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerDTLResponseCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerDTLResponseCallback(IntPtr handle, CallBackDTLDelegate pCallback);

        /// <summary>
        /// x86 twin of BLC_registerDTLResponseCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerDTLResponseCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerDTLResponseCallback(IntPtr handle, CallBackDTLDelegate pCallback);

        /// <summary>
        /// DTL response registration with userdata.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataDTLResponseCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataDTLResponseCallback(IntPtr handle, CallBackUserDataDTLDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataDTLResponseCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataDTLResponseCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataDTLResponseCallback(IntPtr handle, CallBackUserDataDTLDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// In these declarations the event callback exists only in the userdata form, so a userdata
        /// IntPtr has to be passed, even if it is IntPtr.Zero.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataEventCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_registerUserDataEventCallback(IntPtr handle, CallBackUserDataEventDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_registerUserDataEventCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_registerUserDataEventCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_registerUserDataEventCallback(IntPtr handle, CallBackUserDataEventDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Translates an ANSI name string into a number that comes back as the int result itself;
        /// there is no separate status output.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getNodeNr",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_SDF_getNodeNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// x86 twin of BLC_SDF_getNodeNr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getNodeNr",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_SDF_getNodeNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// Same name-to-number lookup for signals; the int it yields is the kind of signalNr that
        /// BLC_setsig and BLC_getSignalValue take.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getSignalNr",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_SDF_getSignalNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// x86 twin of BLC_SDF_getSignalNr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getSignalNr",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_SDF_getSignalNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// Name-to-number lookup for frames.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getFrameNr",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_SDF_getFrameNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// x86 twin of BLC_SDF_getFrameNr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getFrameNr",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_SDF_getFrameNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// Name-to-number lookup for schedules.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getScheduleNr",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_SDF_getScheduleNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// x86 twin of BLC_SDF_getScheduleNr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getScheduleNr",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_SDF_getScheduleNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// Returns the schedule count as an int; it has no string arguments, which is why the
        /// missing CharSet does not change its marshalling.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getNumSchedules")]
        private static extern int x64_internal_BLC_SDF_getNumSchedules(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_SDF_getNumSchedules.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getNumSchedules")]
        private static extern int x86_internal_BLC_SDF_getNumSchedules(IntPtr handle);

        /// <summary>
        /// Returns the schedule name as a raw IntPtr, pairing with BLC_SDF_getNumSchedules when a
        /// caller walks schedule numbers; the pointer is converted by the caller and is not freed
        /// by the marshaller.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getScheduleName",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_BLC_SDF_getScheduleName(IntPtr handle, int schedule_nr);

        /// <summary>
        /// x86 twin of BLC_SDF_getScheduleName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getScheduleName",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_BLC_SDF_getScheduleName(IntPtr handle, int schedule_nr);

        /// <summary>
        /// Name-to-number lookup for macros; the resulting number is the macro_nr taken by
        /// BLC_macro_result and BLC_getMacroResultString.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getMacroNr",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_SDF_getMacroNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// x86 twin of BLC_SDF_getMacroNr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_SDF_getMacroNr",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_SDF_getMacroNr(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// command is a pinned byte array and length a ref uint, so the library both reads the
        /// length passed in and can write a different value back into the caller's variable.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendRaw",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_sendRaw(IntPtr handle, byte[] command, ref uint length);

        /// <summary>
        /// x86 twin of BLC_sendRaw.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendRaw",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_sendRaw(IntPtr handle, byte[] command, ref uint length);

        /// <summary>
        /// mode is a plain int passed through unchanged.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setDTLMode",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_setDTLMode(IntPtr handle, int mode);

        /// <summary>
        /// x86 twin of BLC_setDTLMode.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setDTLMode",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_setDTLMode(IntPtr handle, int mode);

        /// <summary>
        /// nad is a single byte, so only values 0 to 255 fit; length and data describe the payload,
        /// with data pinned and read through a pointer.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendDTLRequest",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_sendDTLRequest(IntPtr handle, Byte nad, int length, byte[] data);

        /// <summary>
        /// x86 twin of BLC_sendDTLRequest.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendDTLRequest",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_sendDTLRequest(IntPtr handle, Byte nad, int length, byte[] data);

        /// <summary>
        /// Same argument shape as BLC_sendDTLRequest: byte nad, int length, then the data array.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendDTLResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_sendDTLResponse(IntPtr handle, Byte nad, int length, byte[] data);

        /// <summary>
        /// x86 twin of BLC_sendDTLResponse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendDTLResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_sendDTLResponse(IntPtr handle, Byte nad, int length, byte[] data);

        /// <summary>
        /// Three byte arrays, reqdata, reqmask and data, are followed by a single int length; all
        /// three are pinned and passed as bare pointers, so none of them carries its own size
        /// across the boundary.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendRawSlaveResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_sendRawSlaveResponse(IntPtr handle, byte[] reqdata, byte[] reqmask, byte[] data, int length);

        /// <summary>
        /// x86 twin of BLC_sendRawSlaveResponse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendRawSlaveResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_sendRawSlaveResponse(IntPtr handle, byte[] reqdata, byte[] reqmask, byte[] data, int length);

        /// <summary>
        /// data is pinned and count tells the library how many bytes to take from it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendRawMasterRequest",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_sendRawMasterRequest(IntPtr handle, byte[] data, int count);

        /// <summary>
        /// x86 twin of BLC_sendRawMasterRequest.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendRawMasterRequest",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_sendRawMasterRequest(IntPtr handle, byte[] data, int count);

        /// <summary>
        /// Takes only a handle; the status is the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getDTLRequestStatus",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getDTLRequestStatus(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_getDTLRequestStatus.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getDTLRequestStatus",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getDTLRequestStatus(IntPtr handle);

        /// <summary>
        /// Response-side counterpart of BLC_getDTLRequestStatus, also reporting through the int
        /// result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getDTLResponseStatus",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getDTLResponseStatus(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_getDTLResponseStatus.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getDTLResponseStatus",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getDTLResponseStatus(IntPtr handle);

        /// <summary>
        /// data is pinned, so bytes the library writes land directly in the caller's array; length
        /// is passed by value alongside it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getRawSlaveResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getRawSlaveResponse(IntPtr handle, byte[] data, int length);

        /// <summary>
        /// x86 twin of BLC_getRawSlaveResponse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getRawSlaveResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getRawSlaveResponse(IntPtr handle, byte[] data, int length);

        /// <summary>
        /// Takes only a handle and returns an int.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_updRawSlaveResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_updRawSlaveResponse(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_updRawSlaveResponse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_updRawSlaveResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_updRawSlaveResponse(IntPtr handle);

        /// <summary>
        /// Answers through the int result alone; the answer-retrieval calls below read the data it
        /// refers to.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_lastAnswerHasData",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_lastAnswerHasData(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_lastAnswerHasData.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_lastAnswerHasData",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_lastAnswerHasData(IntPtr handle);

        /// <summary>
        /// type and length both travel by ref, so the library writes the type and size of the named
        /// answer into the caller's variables; that size can then be used to allocate the buffer
        /// for BLC_getAnswerByName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerTypeByName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getAnswerTypeByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, ref BLC_ANSWER_TYPE type, ref uint length);

        /// <summary>
        /// x86 twin of BLC_getAnswerTypeByName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerTypeByName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getAnswerTypeByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, ref BLC_ANSWER_TYPE type, ref uint length);

        /// <summary>
        /// nameBuffer is a writable ANSI buffer and nameBufferLength a ref uint, so the capacity
        /// goes in and the library can write a new length back; the StringBuilder's Capacity has to
        /// cover the length passed.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerNameByIndex",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getAnswerNameByIndex(IntPtr handle, int index, StringBuilder nameBuffer, ref uint nameBufferLength);

        /// <summary>
        /// x86 twin of BLC_getAnswerNameByIndex; index is a signed int here while
        /// BLC_getAnswerTypeByIndex takes a uint.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerNameByIndex",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getAnswerNameByIndex(IntPtr handle, int index, StringBuilder nameBuffer, ref uint nameBufferLength);

        /// <summary>
        /// [In] on a value-type argument matches the default behaviour, so index is simply copied
        /// in; type and length are filled in place as in the by-name form.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerTypeByIndex",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getAnswerTypeByIndex(IntPtr handle, [In] uint index, ref BLC_ANSWER_TYPE type, ref uint length);

        /// <summary>
        /// x86 twin of BLC_getAnswerTypeByIndex.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerTypeByIndex",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getAnswerTypeByIndex(IntPtr handle, [In] uint index, ref BLC_ANSWER_TYPE type, ref uint length);

        /// <summary>
        /// buffer is pinned and written in place, while length is a uint passed by value, so the
        /// library learns the capacity but cannot report back through this argument how much it
        /// wrote.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerByName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getAnswerByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, byte[] buffer, uint length);

        /// <summary>
        /// x86 twin of BLC_getAnswerByName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerByName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getAnswerByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string name, byte[] buffer, uint length);

        /// <summary>
        /// Index-based counterpart of BLC_getAnswerByName with the same buffer-plus-capacity pair.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerByIndex",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getAnswerByIndex(IntPtr handle, [In] uint index, byte[] buffer, uint length);

        /// <summary>
        /// x86 twin of BLC_getAnswerByIndex.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getAnswerByIndex",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getAnswerByIndex(IntPtr handle, [In] uint index, byte[] buffer, uint length);

        /// <summary>
        /// The command text goes over as a temporary ANSI LPStr buffer; the int result is the only
        /// feedback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendCommand",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_sendCommand(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string command);

        /// <summary>
        /// x86 twin of BLC_sendCommand.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_sendCommand",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_sendCommand(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string command);

        /// <summary>
        /// value is a 64-bit ulong regardless of the signal's width, so a caller passing a signed
        /// value has to cast it, and the library receives all 64 bits.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setsig",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_setsig(IntPtr handle, int signalNr, ulong value);

        /// <summary>
        /// x86 twin of BLC_setsig.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setsig",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_setsig(IntPtr handle, int signalNr, ulong value);

        /// <summary>
        /// databytes is an int array, so each element occupies four bytes in the memory the library
        /// reads, not one; len is passed separately as an int.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_mon_set",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_mon_set(IntPtr handle, int frameid, int[] databytes, int len);

        /// <summary>
        /// x86 twin of BLC_mon_set.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_mon_set",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_mon_set(IntPtr handle, int frameid, int[] databytes, int len);

        /// <summary>
        /// frameid and slottime are plain ints passed through unchanged.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_mon_xmit",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_mon_xmit(IntPtr handle, int frameid, int slottime);

        /// <summary>
        /// x86 twin of BLC_mon_xmit.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_mon_xmit",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_mon_xmit(IntPtr handle, int frameid, int slottime);

        /// <summary>
        /// Combines the arguments of BLC_mon_set and BLC_mon_xmit in one call: frame id, int data
        /// array, length, then slot time.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_mon_set_xmit",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_mon_set_xmit(IntPtr handle, int frameid, int[] databytes, int len, int slottime);

        /// <summary>
        /// x86 twin of BLC_mon_set_xmit.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_mon_set_xmit",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_mon_set_xmit(IntPtr handle, int frameid, int[] databytes, int len, int slottime);

        /// <summary>
        /// return_value is out long, so the caller needs no initial value; timeout_ms is unsigned,
        /// so a negative int cannot be passed without a cast. The int result is where codes such as
        /// BL_OPERATION_PENDING and the BL_MACRO_ values fit.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_macro_result",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_macro_result(IntPtr handle, int macro_nr, out long return_value, uint timeout_ms);

        /// <summary>
        /// x86 twin of BLC_macro_result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_macro_result",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_macro_result(IntPtr handle, int macro_nr, out long return_value, uint timeout_ms);

        /// <summary>
        /// Writes the macro result text into buffer; bufferLength should match the StringBuilder's
        /// Capacity, and the int result is separate from the text.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getMacroResultString",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getMacroResultString(IntPtr handle, int macro_nr, StringBuilder buffer, int bufferLength);

        /// <summary>
        /// x86 twin of BLC_getMacroResultString.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getMacroResultString",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getMacroResultString(IntPtr handle, int macro_nr, StringBuilder buffer, int bufferLength);

        /// <summary>
        /// dstbuf is pinned, so bytes the library reads out of the variable are written straight
        /// into the caller's array; length gives its size.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_varRead",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_varRead(IntPtr handle, int signal_nr, byte[] dstbuf, int length);

        /// <summary>
        /// x86 twin of BLC_varRead.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_varRead",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_varRead(IntPtr handle, int signal_nr, byte[] dstbuf, int length);

        /// <summary>
        /// Same signature as BLC_varRead, but here the array named dstbuf is the source the library
        /// reads from.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_varWrite",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_varWrite(IntPtr handle, int signal_nr, byte[] dstbuf, int length);

        /// <summary>
        /// x86 twin of BLC_varWrite.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_varWrite",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_varWrite(IntPtr handle, int signal_nr, byte[] dstbuf, int length);

        /// <summary>
        /// filename is passed as an ANSI LPStr; the answer comes back as the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_isSDFOnDevice",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_isSDFOnDevice(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename);

        /// <summary>
        /// x86 twin of BLC_isSDFOnDevice.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_isSDFOnDevice",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_isSDFOnDevice(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename);

        /// <summary>
        /// configFile is passed as an ANSI LPStr alongside the handle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingStart",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_loggingStart(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile);

        /// <summary>
        /// x86 twin of BLC_loggingStart.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingStart",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_loggingStart(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile);

        /// <summary>
        /// Takes only the handle, in contrast to BLC_loggingStopGlobal below, which takes none.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingStop",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_loggingStop(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_loggingStop.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingStop",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_loggingStop(IntPtr handle);

        /// <summary>
        /// Takes a handle and an ANSI string; the parameter carries the name configFile, as in
        /// BLC_loggingStart.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingAddComment",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_loggingAddComment(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile);

        /// <summary>
        /// x86 twin of BLC_loggingAddComment.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingAddComment",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_loggingAddComment(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string configFile);

        /// <summary>
        /// Takes no arguments, so it is not scoped to a handle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingStopGlobal",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_loggingStopGlobal();

        /// <summary>
        /// x86 twin of BLC_loggingStopGlobal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loggingStopGlobal",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_loggingStopGlobal();

        /// <summary>
        /// baudrate, bitwidth, stopbits and parity are four plain ints, passed in that order;
        /// swapping two of them still compiles because they share a type.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmStart",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_dmStart(IntPtr handle, int baudrate, int bitwidth, int stopbits, int parity);

        /// <summary>
        /// x86 twin of BLC_dmStart.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmStart",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_dmStart(IntPtr handle, int baudrate, int bitwidth, int stopbits, int parity);

        /// <summary>
        /// Only int arguments, so the lack of CharSet on this declaration has no effect.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmReportConfig")]
        private static extern int x64_internal_BLC_dmReportConfig(IntPtr handle, int timeout, int bytes);

        /// <summary>
        /// x86 twin of BLC_dmReportConfig.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmReportConfig")]
        private static extern int x86_internal_BLC_dmReportConfig(IntPtr handle, int timeout, int bytes);

        /// <summary>
        /// data is pinned and dataSize gives how many bytes to read from it, as an unsigned count.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmWrite")]
        private static extern int x64_internal_BLC_dmWrite(IntPtr handle, byte[] data, uint dataSize);

        /// <summary>
        /// x86 twin of BLC_dmWrite.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmWrite")]
        private static extern int x86_internal_BLC_dmWrite(IntPtr handle, byte[] data, uint dataSize);

        /// <summary>
        /// Unlike the byte[] calls, buffer is a raw IntPtr, so the caller has to supply memory that
        /// stays put during the call, such as Marshal.AllocHGlobal storage or a pinned array, and
        /// copy the data out afterwards; bufferSize gives its capacity.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmRead")]
        private static extern int x64_internal_BLC_dmRead(IntPtr handle, IntPtr buffer, uint bufferSize);

        /// <summary>
        /// x86 twin of BLC_dmRead.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmRead")]
        private static extern int x86_internal_BLC_dmRead(IntPtr handle, IntPtr buffer, uint bufferSize);

        /// <summary>
        /// Same buffer rules as BLC_dmRead plus an unsigned millisecond timeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmReadTimeout")]
        private static extern int x64_internal_BLC_dmReadTimeout(IntPtr handle, IntPtr buffer, uint bufferSize, uint timeout_ms);

        /// <summary>
        /// x86 twin of BLC_dmReadTimeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmReadTimeout")]
        private static extern int x86_internal_BLC_dmReadTimeout(IntPtr handle, IntPtr buffer, uint bufferSize, uint timeout_ms);

        /// <summary>
        /// lowtime_us and paddingtime_us are unsigned microsecond counts.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmPulse")]
        private static extern int x64_internal_BLC_dmPulse(IntPtr handle, uint lowtime_us, uint paddingtime_us);

        /// <summary>
        /// x86 twin of BLC_dmPulse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmPulse")]
        private static extern int x86_internal_BLC_dmPulse(IntPtr handle, uint lowtime_us, uint paddingtime_us);

        /// <summary>
        /// Takes only the handle that BLC_dmStart was given.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmStop",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_dmStop(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_dmStop.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmStop",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_dmStop(IntPtr handle);

        /// <summary>
        /// paddingtime_us is an unsigned microsecond count, matching the padding argument of
        /// BLC_dmPulse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmDelay",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_dmDelay(IntPtr handle, uint paddingtime_us);

        /// <summary>
        /// x86 twin of BLC_dmDelay.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmDelay",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_dmDelay(IntPtr handle, uint paddingtime_us);

        /// <summary>
        /// mode is a single byte, so only values 0 to 255 can be passed.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmPrepare",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_dmPrepare(IntPtr handle, byte mode);

        /// <summary>
        /// x86 twin of BLC_dmPrepare.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_dmPrepare",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_dmPrepare(IntPtr handle, byte mode);

        /// <summary>
        /// Opens a file by ANSI name and returns a file handle; it comes from a different function
        /// family than device handles and is passed as sdfhandle to the SDF_ calls below.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_open",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_SDF_open([In, MarshalAs(UnmanagedType.LPStr)] string filename);

        /// <summary>
        /// x86 twin of SDF_open.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_open",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_SDF_open([In, MarshalAs(UnmanagedType.LPStr)] string filename);

        /// <summary>
        /// Same shape as SDF_open, returning an IntPtr file handle from an ANSI file name.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_openLDF",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_SDF_openLDF([In, MarshalAs(UnmanagedType.LPStr)] string filename);

        /// <summary>
        /// x86 twin of SDF_openLDF.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_openLDF",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_SDF_openLDF([In, MarshalAs(UnmanagedType.LPStr)] string filename);

        /// <summary>
        /// This declaration is bound to the SDF_close export.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_close",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_SDF_close(IntPtr handle);

        /// <summary>
        /// x86 twin of SDF_close.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_close",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_SDF_close(IntPtr handle);

        /// <summary>
        /// Takes the file handle first and the device handle second; both are IntPtr, so swapping
        /// them compiles and only fails at run time. mode is a plain int.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_downloadToDevice",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_SDF_downloadToDevice(IntPtr sdfhandle, IntPtr blchandle, int mode);

        /// <summary>
        /// x86 twin of SDF_downloadToDevice.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_downloadToDevice",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_SDF_downloadToDevice(IntPtr sdfhandle, IntPtr blchandle, int mode);

        /// <summary>
        /// Pairs a file or section handle with a channel handle, in that order.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_downloadSectionToChannel",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_SDF_downloadSectionToChannel(IntPtr sdfhandle, IntPtr channelhandle);

        /// <summary>
        /// x86 twin of SDF_downloadSectionToChannel.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_downloadSectionToChannel",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_SDF_downloadSectionToChannel(IntPtr sdfhandle, IntPtr channelhandle);

        /// <summary>
        /// The section count comes back as the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_getSectionCount",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_SDF_getSectionCount(IntPtr sdfhandle);

        /// <summary>
        /// x86 twin of SDF_getSectionCount.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_getSectionCount",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_SDF_getSectionCount(IntPtr sdfhandle);

        /// <summary>
        /// Returns a section handle for a section number; that handle is what SDF_getSectionInfo
        /// takes.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_getSectionHandle",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x64_internal_SDF_getSectionHandle(IntPtr sdfhandle, int sectionNr);

        /// <summary>
        /// x86 twin of SDF_getSectionHandle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_getSectionHandle",
            CharSet = CharSet.Ansi)]
        private static extern IntPtr x86_internal_SDF_getSectionHandle(IntPtr sdfhandle, int sectionNr);

        /// <summary>
        /// SDF_sectionInfo_t is passed by ref and filled in place, using the section handle rather
        /// than the file handle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_getSectionInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_SDF_getSectionInfo(IntPtr sectionhandle, ref SDF_sectionInfo_t sectionInfo);

        /// <summary>
        /// x86 twin of SDF_getSectionInfo.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "SDF_getSectionInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_SDF_getSectionInfo(IntPtr sectionhandle, ref SDF_sectionInfo_t sectionInfo);

        /// <summary>
        /// path is an ANSI LPStr, and the new handle comes back through out IntPtr, so the caller
        /// needs no initial value; the int result is reported separately from the handle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_createHandle",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_createHandle(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, out IntPtr result);

        /// <summary>
        /// x86 twin of BLC_createHandle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_createHandle",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_createHandle(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, out IntPtr result);

        /// <summary>
        /// Takes a single handle and returns an int.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_destroy",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_destroy(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_destroy.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_destroy",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_destroy(IntPtr handle);

        /// <summary>
        /// Takes a single handle, with the same shape as BLC_destroy but bound to its own export.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_releaseHandle",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_releaseHandle(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_releaseHandle.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_releaseHandle",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_releaseHandle(IntPtr handle);

        /// <summary>
        /// resultBuffer is a writable ANSI buffer and resultLength a ref uint, so the capacity goes
        /// in and the library can write back a different length; the StringBuilder's Capacity has
        /// to cover the value passed.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_discover",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_discover(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, StringBuilder resultBuffer, ref uint resultLength);

        /// <summary>
        /// x86 twin of BLC_discover.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_discover",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_discover(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, StringBuilder resultBuffer, ref uint resultLength);

        /// <summary>
        /// The number read at path comes back through out long, so it is 64-bit signed and needs no
        /// initial value.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, out long result);

        /// <summary>
        /// x86 twin of BLC_getSignedNumber.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, out long result);

        /// <summary>
        /// Unsigned counterpart returning a 64-bit ulong through out.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getUnsignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getUnsignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, out ulong result);

        /// <summary>
        /// x86 twin of BLC_getUnsignedNumber.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getUnsignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getUnsignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, out ulong result);

        /// <summary>
        /// result is pinned and written in place; resultLength is ref uint, so it carries the
        /// capacity in and a length back out.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getBinary",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getBinary(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, byte[] result, ref uint resultLength);

        /// <summary>
        /// x86 twin of BLC_getBinary.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getBinary",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getBinary(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, byte[] result, ref uint resultLength);

        /// <summary>
        /// Writes a 64-bit signed value to path.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setSignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_setSignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, long value);

        /// <summary>
        /// x86 twin of BLC_setSignedNumber.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setSignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_setSignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, long value);

        /// <summary>
        /// Writes a 64-bit unsigned value to path.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setUnsignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_setUnsignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, ulong value);

        /// <summary>
        /// x86 twin of BLC_setUnsignedNumber.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setUnsignedNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_setUnsignedNumber(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, ulong value);

        /// <summary>
        /// value is pinned and valueLength tells the library how many bytes to take; it is passed
        /// by value, so nothing comes back through it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setBinary",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_setBinary(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, byte[] value, uint valueLength);

        /// <summary>
        /// x86 twin of BLC_setBinary.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setBinary",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_setBinary(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, byte[] value, uint valueLength);

        /// <summary>
        /// Binds a CallBackUserDataUnifiedAccessDelegate to a path; the delegate has to stay
        /// referenced for as long as the library can call it, and userdata is passed through as an
        /// opaque pointer.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_setCallback(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, CallBackUserDataUnifiedAccessDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// x86 twin of BLC_setCallback.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_setCallback",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_setCallback(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path, CallBackUserDataUnifiedAccessDelegate pCallback, IntPtr userdata);

        /// <summary>
        /// Runs the element at path and reports through the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_execute",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_execute(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path);

        /// <summary>
        /// x86 twin of BLC_execute.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_execute",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_execute(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path);

        /// <summary>
        /// Same arguments as BLC_execute but bound to the asynchronous export.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_execute_async",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_execute_async(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path);

        /// <summary>
        /// x86 twin of BLC_execute_async.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_execute_async",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_execute_async(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string path);

        /// <summary>
        /// download is an int rather than bool, so a flag value is passed as 0 or nonzero; filename
        /// goes over as ANSI LPStr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loadSDF",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_loadSDF(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename, int download);

        /// <summary>
        /// x86 twin of BLC_loadSDF.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loadSDF",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_loadSDF(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename, int download);

        /// <summary>
        /// Same shape as BLC_loadSDF, including the int download flag.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loadLDF",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_loadLDF(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename, int download);

        /// <summary>
        /// x86 twin of BLC_loadLDF.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_loadLDF",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_loadLDF(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string filename, int download);

        /// <summary>
        /// mode is a plain int passed through unchanged.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_downloadSDF",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_downloadSDF(IntPtr handle, int mode);

        /// <summary>
        /// x86 twin of BLC_downloadSDF.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_downloadSDF",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_downloadSDF(IntPtr handle, int mode);

        /// <summary>
        /// BLC_sdfInfo_t is passed by ref and filled in the caller's variable.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSDFInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSDFInfo(IntPtr handle, ref BLC_sdfInfo_t pSDFInfo);

        /// <summary>
        /// x86 twin of BLC_getSDFInfo.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSDFInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSDFInfo(IntPtr handle, ref BLC_sdfInfo_t pSDFInfo);

        /// <summary>
        /// The section number is an int, and BLC_sectionInfo_t is filled by ref; note this BLC_
        /// struct differs from the SDF_sectionInfo_t used by SDF_getSectionInfo.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSectionInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSectionInfo(IntPtr handle, int infoAboutSectionNr, ref BLC_sectionInfo_t pSectionInfo);

        /// <summary>
        /// x86 twin of BLC_getSectionInfo.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSectionInfo",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSectionInfo(IntPtr handle, int infoAboutSectionNr, ref BLC_sectionInfo_t pSectionInfo);

        /// <summary>
        /// Returns the description as a raw IntPtr for the caller to convert; the marshaller does
        /// not free it.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelSectionDescription")]
        private static extern IntPtr x64_internal_BLC_getChannelSectionDescription(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_getChannelSectionDescription.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getChannelSectionDescription")]
        private static extern IntPtr x86_internal_BLC_getChannelSectionDescription(IntPtr handle);

        /// <summary>
        /// The node count is the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNodeCount",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNodeCount(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_getNodeCount.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNodeCount",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNodeCount(IntPtr handle);

        /// <summary>
        /// idx selects the node and dstbuf receives its name; buflen should not exceed the
        /// StringBuilder's Capacity.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNodeName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNodeName(IntPtr handle, int idx, StringBuilder dstbuf, int buflen);

        /// <summary>
        /// x86 twin of BLC_getNodeName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNodeName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNodeName(IntPtr handle, int idx, StringBuilder dstbuf, int buflen);

        /// <summary>
        /// The frame count is the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameCount",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getFrameCount(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_getFrameCount.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameCount",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getFrameCount(IntPtr handle);

        /// <summary>
        /// Same buffer pattern as BLC_getNodeName, indexed by frame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getFrameName(IntPtr handle, int idx, StringBuilder dstbuf, int buflen);

        /// <summary>
        /// x86 twin of BLC_getFrameName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getFrameName(IntPtr handle, int idx, StringBuilder dstbuf, int buflen);

        /// <summary>
        /// The signal count is the int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalCount",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalCount(IntPtr handle);

        /// <summary>
        /// x86 twin of BLC_getSignalCount.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalCount",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalCount(IntPtr handle);

        /// <summary>
        /// Same buffer pattern as BLC_getNodeName, indexed by signal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalName(IntPtr handle, int idx, StringBuilder dstbuf, int buflen);

        /// <summary>
        /// x86 twin of BLC_getSignalName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalName(IntPtr handle, int idx, StringBuilder dstbuf, int buflen);

        /// <summary>
        /// Answers through the int result rather than a bool, so the caller interprets the value.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_isSignalEmulated",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_isSignalEmulated(IntPtr handle, int idx);

        /// <summary>
        /// x86 twin of BLC_isSignalEmulated.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_isSignalEmulated",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_isSignalEmulated(IntPtr handle, int idx);

        /// <summary>
        /// The signal size is the int result for the given index.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalSize",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalSize(IntPtr handle, int idx);

        /// <summary>
        /// x86 twin of BLC_getSignalSize.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalSize",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalSize(IntPtr handle, int idx);

        /// <summary>
        /// The number of signals in frameIndex comes back as the int result; it bounds signalIndex
        /// for BLC_getSignalInFrame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalsInFrameCount",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalsInFrameCount(IntPtr handle, int frameIndex);

        /// <summary>
        /// x86 twin of BLC_getSignalsInFrameCount.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalsInFrameCount",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalsInFrameCount(IntPtr handle, int frameIndex);

        /// <summary>
        /// Takes a frame index and a position within that frame, and returns an int for that
        /// position.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalInFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalInFrame(IntPtr handle, int frameIndex, int signalIndex);

        /// <summary>
        /// x86 twin of BLC_getSignalInFrame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalInFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalInFrame(IntPtr handle, int frameIndex, int signalIndex);

        /// <summary>
        /// Four ref ints, pbusid, psize, pnodenum and pframetype, are each written in place, so one
        /// call yields all four details; each must be assigned before the call because they are
        /// ref.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameDetails",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getFrameDetails(IntPtr handle, int idx, ref int pbusid, ref int psize, ref int pnodenum, ref int pframetype);

        /// <summary>
        /// x86 twin of BLC_getFrameDetails.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameDetails",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getFrameDetails(IntPtr handle, int idx, ref int pbusid, ref int psize, ref int pnodenum, ref int pframetype);

        /// <summary>
        /// Maps a signal number to an int result.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNodeForSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNodeForSignal(IntPtr handle, int signalNr);

        /// <summary>
        /// x86 twin of BLC_getNodeForSignal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNodeForSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNodeForSignal(IntPtr handle, int signalNr);

        /// <summary>
        /// frameId is a uint, while the reverse lookup below takes its number as a byte.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameNrForFrameId",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getFrameNrForFrameId(IntPtr handle, uint frameId);

        /// <summary>
        /// x86 twin of BLC_getFrameNrForFrameId.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameNrForFrameId",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getFrameNrForFrameId(IntPtr handle, uint frameId);

        /// <summary>
        /// frameNr is a byte, so only numbers 0 to 255 can be passed.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameIdForFrameNr",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getFrameIdForFrameNr(IntPtr handle, byte frameNr);

        /// <summary>
        /// x86 twin of BLC_getFrameIdForFrameNr.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getFrameIdForFrameNr",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getFrameIdForFrameNr(IntPtr handle, byte frameNr);

        /// <summary>
        /// BLC_frame_t is filled by ref for the frame number given.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getLastFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getLastFrame(IntPtr handle, int frameNr, ref BLC_frame_t framedata);

        /// <summary>
        /// x86 twin of BLC_getLastFrame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getLastFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getLastFrame(IntPtr handle, int frameNr, ref BLC_frame_t framedata);

        /// <summary>
        /// Takes no frame number; one BLC_frame_t is filled by ref, and the int result tells
        /// whether it was, for example BLC_NO_DATA.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextFrame(IntPtr handle, ref BLC_frame_t framedata);

        /// <summary>
        /// x86 twin of BLC_getNextFrame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextFrame(IntPtr handle, ref BLC_frame_t framedata);

        /// <summary>
        /// Jumbo variant filling a BLC_jumboframe_t instead.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextJumboFrame(IntPtr handle, ref BLC_jumboframe_t framedata);

        /// <summary>
        /// x86 twin of BLC_getNextJumboFrame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextJumboFrame(IntPtr handle, ref BLC_jumboframe_t framedata);

        /// <summary>
        /// [Out] makes the marshaller copy the array elements back after the call, and size is ref,
        /// so the caller passes a count in and the library can write a new count back.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFrames",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextFrames(IntPtr handle, [Out] BLC_frame_t[] framedata, ref int size);

        /// <summary>
        /// x86 twin of BLC_getNextFrames.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFrames",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextFrames(IntPtr handle, [Out] BLC_frame_t[] framedata, ref int size);

        /// <summary>
        /// Jumbo variant of BLC_getNextFrames with the same [Out] array and ref size.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFrames",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextJumboFrames(IntPtr handle, [Out] BLC_jumboframe_t[] framedata, ref int size);

        /// <summary>
        /// x86 twin of BLC_getNextJumboFrames.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFrames",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextJumboFrames(IntPtr handle, [Out] BLC_jumboframe_t[] framedata, ref int size);

        /// <summary>
        /// Single-frame read with an int millisecond timeout after the ref struct.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFrameTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextFrameTimeout(IntPtr handle, ref BLC_frame_t framedata, int timeout_ms);

        /// <summary>
        /// x86 twin of BLC_getNextFrameTimeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFrameTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextFrameTimeout(IntPtr handle, ref BLC_frame_t framedata, int timeout_ms);

        /// <summary>
        /// Jumbo variant of BLC_getNextFrameTimeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFrameTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextJumboFrameTimeout(IntPtr handle, ref BLC_jumboframe_t framedata, int timeout_ms);

        /// <summary>
        /// x86 twin of BLC_getNextJumboFrameTimeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFrameTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextJumboFrameTimeout(IntPtr handle, ref BLC_jumboframe_t framedata, int timeout_ms);

        /// <summary>
        /// Here timeout_ms comes before the ref size, the reverse of the order a caller might
        /// expect from BLC_getNextFrames plus a trailing timeout; both are int, so swapping them
        /// still compiles.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFramesTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextFramesTimeout(IntPtr handle, [Out] BLC_frame_t[] framedata, int timeout_ms, ref int size);

        /// <summary>
        /// x86 twin of BLC_getNextFramesTimeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextFramesTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextFramesTimeout(IntPtr handle, [Out] BLC_frame_t[] framedata, int timeout_ms, ref int size);

        /// <summary>
        /// Jumbo variant with the same timeout-before-size order.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFramesTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextJumboFramesTimeout(IntPtr handle, [Out] BLC_jumboframe_t[] framedata, int timeout_ms, ref int size);

        /// <summary>
        /// x86 twin of BLC_getNextJumboFramesTimeout.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextJumboFramesTimeout",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextJumboFramesTimeout(IntPtr handle, [Out] BLC_jumboframe_t[] framedata, int timeout_ms, ref int size);

        /// <summary>
        /// Fills one BLC_signal_t by ref.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextSignal(IntPtr handle, ref BLC_signal_t signaldata);

        /// <summary>
        /// x86 twin of BLC_getNextSignal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextSignal(IntPtr handle, ref BLC_signal_t signaldata);

        /// <summary>
        /// [Out] array plus ref size, as in BLC_getNextFrames.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextSignals",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextSignals(IntPtr handle, [Out] BLC_signal_t[] signaldata, ref int size);

        /// <summary>
        /// x86 twin of BLC_getNextSignals.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextSignals",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextSignals(IntPtr handle, [Out] BLC_signal_t[] signaldata, ref int size);

        /// <summary>
        /// size is passed by value here, not by ref, so the library cannot report a count back
        /// through it; signalNumber is last.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextSignalsForNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextSignalsForNumber(IntPtr handle, [Out] BLC_signal_t[] signaldata, int size, int signalNumber);

        /// <summary>
        /// x86 twin of BLC_getNextSignalsForNumber.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextSignalsForNumber",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextSignalsForNumber(IntPtr handle, [Out] BLC_signal_t[] signaldata, int size, int signalNumber);

        /// <summary>
        /// Fills one BLC_error_t by ref.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextBusError",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextBusError(IntPtr handle, ref BLC_error_t errordata);

        /// <summary>
        /// x86 twin of BLC_getNextBusError.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextBusError",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextBusError(IntPtr handle, ref BLC_error_t errordata);

        /// <summary>
        /// Fills one BLC_dtl_t by ref.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextDTLRequest",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextDTLRequest(IntPtr handle, ref BLC_dtl_t frame);

        /// <summary>
        /// x86 twin of BLC_getNextDTLRequest.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextDTLRequest",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextDTLRequest(IntPtr handle, ref BLC_dtl_t frame);

        /// <summary>
        /// Response side, same BLC_dtl_t struct type as the request read.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextDTLResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getNextDTLResponse(IntPtr handle, ref BLC_dtl_t frame);

        /// <summary>
        /// x86 twin of BLC_getNextDTLResponse.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getNextDTLResponse",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getNextDTLResponse(IntPtr handle, ref BLC_dtl_t frame);

        /// <summary>
        /// value is a ref ulong written in place, so it must be assigned before the call, and the
        /// full 64 bits are returned.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalValue",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalValue(IntPtr handle, int signalNr, ref ulong value);

        /// <summary>
        /// x86 twin of BLC_getSignalValue.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalValue",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalValue(IntPtr handle, int signalNr, ref ulong value);

        /// <summary>
        /// Adds a ref ulong timestamp written alongside the value.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalValueWithTimestamp",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalValueWithTimestamp(IntPtr handle, int signalNr, ref ulong value, ref ulong timestamp);

        /// <summary>
        /// x86 twin of BLC_getSignalValueWithTimestamp.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalValueWithTimestamp",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalValueWithTimestamp(IntPtr handle, int signalNr, ref ulong value, ref ulong timestamp);

        /// <summary>
        /// Looks the signal up by ANSI name instead of number, avoiding a separate
        /// BLC_SDF_getSignalNr call.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalValueByName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalValueByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string signalName, ref ulong value);

        /// <summary>
        /// x86 twin of BLC_getSignalValueByName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalValueByName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalValueByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string signalName, ref ulong value);

        /// <summary>
        /// array is pinned and written in place, but its length is not passed, so the library
        /// cannot learn the size from this call and the caller has to allocate enough for the whole
        /// signal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalArray",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalArray(IntPtr handle, int signalNr, byte[] array);

        /// <summary>
        /// x86 twin of BLC_getSignalArray.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalArray",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalArray(IntPtr handle, int signalNr, byte[] array);

        /// <summary>
        /// Same array rule as BLC_getSignalArray, plus a ref ulong timestamp.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalArrayWithTimestamp",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalArrayWithTimestamp(IntPtr handle, int signalNr, byte[] array, ref ulong timestamp);

        /// <summary>
        /// x86 twin of BLC_getSignalArrayWithTimestamp.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalArrayWithTimestamp",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalArrayWithTimestamp(IntPtr handle, int signalNr, byte[] array, ref ulong timestamp);

        /// <summary>
        /// Name-based form; the array again has no accompanying length.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalArrayByName",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalArrayByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string signalName, byte[] array);

        /// <summary>
        /// x86 twin of BLC_getSignalArrayByName.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalArrayByName",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalArrayByName(IntPtr handle, [In, MarshalAs(UnmanagedType.LPStr)] string signalName, byte[] array);

        /// <summary>
        /// Answers through the int result, which tells a caller whether to use the value or the
        /// array readers.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_isSignalArray",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_isSignalArray(IntPtr handle, int idx);

        /// <summary>
        /// x86 twin of BLC_isSignalArray.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_isSignalArray",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_isSignalArray(IntPtr handle, int idx);

        /// <summary>
        /// Two writable ANSI buffers, encSignal and encUnit, each come with their own ref uint
        /// length, so both capacities go in and both lengths can come back; each StringBuilder's
        /// Capacity has to cover its length.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_encodeSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_encodeSignal(IntPtr handle, int signalNr, ulong value, StringBuilder encSignal, ref uint buffLen0, StringBuilder encUnit, ref uint buffLen1);

        /// <summary>
        /// x86 twin of BLC_encodeSignal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_encodeSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_encodeSignal(IntPtr handle, int signalNr, ulong value, StringBuilder encSignal, ref uint buffLen0, StringBuilder encUnit, ref uint buffLen1);

        /// <summary>
        /// The reverse of BLC_encodeSignal: an ANSI string goes in and the value comes back through
        /// out long, signed here although BLC_encodeSignal takes a ulong.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_decodeSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_decodeSignal(IntPtr handle, int signalNr, [In, MarshalAs(UnmanagedType.LPStr)] string encSignal, out long value);

        /// <summary>
        /// x86 twin of BLC_decodeSignal.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_decodeSignal",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_decodeSignal(IntPtr handle, int signalNr, [In, MarshalAs(UnmanagedType.LPStr)] string encSignal, out long value);

        /// <summary>
        /// [Out] copies the filled BLC_signal_t elements back; signalListLen is passed by value, so
        /// it states the capacity without carrying a count back.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x64\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalsInFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x64_internal_BLC_getSignalsInFrame(IntPtr handle, int frameNr, [Out] BLC_signal_t[] signalList, int signalListLen);

        /// <summary>
        /// x86 twin of BLC_getSignalsInFrame.
        /// </summary>
        [DllImport(@"BabyLIN-DLL x86\" + BABYLIN_DLL_NAME, EntryPoint = "BLC_getSignalsInFrame",
            CharSet = CharSet.Ansi)]
        private static extern int x86_internal_BLC_getSignalsInFrame(IntPtr handle, int frameNr, [Out] BLC_signal_t[] signalList, int signalListLen);
        #endregion
    }
}
