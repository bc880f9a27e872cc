using de.lorrezo.BabyLIN;
using System;
using System.Runtime.InteropServices;
using System.Text;

using BLC_HANDLE = System.IntPtr;

namespace de.lorrezo.BLC
{
    /// <summary>
    /// Provides methods for controlling the BabyLIN
    /// </summary>
    public static partial class BabyLin
    {
        #region Properties

        /// <summary>
        /// Looks up the node for a signal number. The returned value is both the result and the
        /// code that goes to the exception handler.
        /// </summary>
        public static int BLC_getNodeForSignal(BLC_HANDLE handle, Int32 signalNr)
        {
            int retVal = internal_BLC_getNodeForSignal(handle, signalNr);
            // The extra flag tells the exception handler to treat only values below -1 as errors,
            // because the return value also carries the node for the signal (-1 for a virtual
            // signal).
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNodeForSignal", true, retVal < -1);
            return (retVal);
        }
        private static Int32 internal_BLC_getNodeForSignal(BLC_HANDLE handle, Int32 signalNr)
        {
            // IntPtr.Size is 8 only in a 64-bit process. Every internal_ dispatcher uses this test
            // to pick the matching native driver, because loading a driver of the other bitness
            // fails.
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNodeForSignal(handle, signalNr);
            else
                return x86_internal_BLC_getNodeForSignal(handle, signalNr);
        }

        /// <summary>
        /// Maps a frame ID to the frame number used by the frame functions, and returns a negative
        /// value on error.
        /// </summary>
        public static int BLC_getFrameNrForFrameId(BLC_HANDLE handle, UInt32 frameId)
        {
            int retVal = internal_BLC_getFrameNrForFrameId(handle, frameId);
            // Valid frame numbers are zero or positive. The extra flag tells the exception handler
            // to treat only negative values as errors, so a non-zero frame number is not mistaken
            // for a failure.
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getFrameNrForFrameId", true, retVal < 0);
            return (retVal);
        }
        private static Int32 internal_BLC_getFrameNrForFrameId(BLC_HANDLE handle, UInt32 frameId)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getFrameNrForFrameId(handle, frameId);
            else
                return x86_internal_BLC_getFrameNrForFrameId(handle, frameId);
        }

        /// <summary>
        /// Maps a frame number back to its frame ID, and returns a negative value on error.
        /// </summary>
        public static int BLC_getFrameIdForFrameNr(BLC_HANDLE handle, byte frameNr)
        {
            int retVal = internal_BLC_getFrameIdForFrameNr(handle, frameNr);
            // As with the frame number lookup, a frame ID of zero or above is a result and only
            // negative values count as errors.
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getFrameIdForFrameNr", true, retVal < 0);
            return (retVal);
        }
        private static Int32 internal_BLC_getFrameIdForFrameNr(BLC_HANDLE handle, byte frameNr)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getFrameIdForFrameNr(handle, frameNr);
            else
                return x86_internal_BLC_getFrameIdForFrameNr(handle, frameNr);
        }
        #endregion

        /// <summary>
        /// Converts a return value of a Baby-LIN-commander-function to a human-readable string
        /// </summary>
        /// <param name="value">the return value</param>
        /// <returns></returns>
        [Obsolete("This function is deprecated and will not be developed any further. Please use BL_getLastError().")]
        public static string ReturnValueToString(int value)
        {
            // These are name strings for known return codes only. Any unlisted code falls through
            // to the default and keeps its number in the text.
            switch (value)
            {
                // The wrapper-specific error code is matched first, alongside the native codes, so
                // that it is reported under its own name.
                case BLC.BabyLin.BLC_DOT_NET_WRAPPER_ERROR: return "BLC_DOT_NET_WRAPPER_ERROR";
                case BabyLin.BLC_OK: return "BL_OK";

                case BabyLin.BLC_PC_SIDE_ERRORS: return "BL_PC_SIDE_ERRORS";
                case BabyLin.BLC_RESOURCE_ERROR: return "BL_RESOURCE_ERROR";
                case BabyLin.BLC_HANDLE_INVALID: return "BL_HANDLE_INVALID";
                case BabyLin.BLC_NO_CONNECTION: return "BL_NO_CONNECTION";
                case BabyLin.BLC_SERIAL_PORT_ERROR: return "BL_SERIAL_PORT_ERROR";
                case BabyLin.BLC_CMD_SYNTAX_ERROR: return "BL_CMD_SYNTAX_ERROR";
                case BabyLin.BLC_NO_ANSWER: return "BL_NO_ANSWER";
                case BabyLin.BLC_FILE_ERROR: return "BL_FILE_ERROR";
                case BabyLin.BLC_WRONG_PARAMETER: return "BL_WRONG_PARAMETER";
                case BabyLin.BLC_NO_DATA: return "BL_NO_DATA";
                case BabyLin.BLC_NO_SDF: return "BL_NO_SDF";
                case BabyLin.BLC_DP_MSG_ERROR: return "BL_DP_MSG_ERROR";
                case BabyLin.BLC_SIGNAL_NOT_EXISTENT: return "BL_SIGNAL_NOT_EXISTENT";
                case BabyLin.BLC_SIGNAL_IS_SCALAR: return "BL_SIGNAL_IS_SCALAR";
                case BabyLin.BLC_SIGNAL_IS_ARRAY: return "BL_SIGNAL_IS_ARRAY";
                case BabyLin.BLC_SDF_INSUFFICIENT_FIRMWARE: return "BL_SDF_INSUFFICIENT_FIRMWARE";
                case BabyLin.BLC_ENCODING_NOT_EXISTENT: return "BL_ENCODING_NOT_EXISTENT";
                case BabyLin.BLC_BUFFER_TOO_SMALL: return "BL_BUFFER_TOO_SMALL";
                case BabyLin.BLC_NO_ANSWER_DATA: return "BL_NO_ANSWER_DATA";
                case BabyLin.BLC_ANSWER_DATA_NOT_EXISTENT: return "BL_ANSWER_DATA_NOT_EXISTENT";
                case BabyLin.BLC_NO_CHANNELS_AVAILABLE: return "BL_NO_CHANNELS_AVAILABLE";
                case BabyLin.BLC_UNKNOWN_COMMAND: return "BL_UNKNOWN_COMMAND";
                case BabyLin.BLC_TIMEOUT: return "BL_TIMEOUT";
                case BabyLin.BLC_SDF_INCOMPATIBLE: return "BLC_SDF_INCOMPATIBLE";
                case BabyLin.SDF_HANDLE_INVALID: return "SDF_HANDLE_INVALID";
                case BabyLin.SDF_IN_USE: return "SDF_IN_USE";
                case BabyLin.BLC_DOWNLOAD_IN_PROGRESS: return "BLC_DOWNLOAD_IN_PROGRESS";

                // Unknown codes are shown with their numeric value, so no information is lost when
                // a new native code is not listed here.
                default: return "UNKNOWN ERROR: " + value.ToString();
            }
        }

        /// <summary>
        /// Converts a return value of a Baby-LIN-commander-function to a human-readable message
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        [Obsolete("This function is deprecated and will not be developed any further. Please use BL_getLastError().")]
        public static string ReturnValueToMessage(int value)
        {
            // This is the message counterpart of ReturnValueToString and uses the same set of
            // codes. Keep the two switches in step when a code is added.
            switch (value)
            {
                case BLC_DOT_NET_WRAPPER_ERROR: return "An error specific to the .net Wrapper DLL";
                case BabyLin.BLC_OK: return "Function successfully completed.";

                case BabyLin.BLC_PC_SIDE_ERRORS: return "Limit for separating BabyLIN- and PC-side errors; below there are all PC-side ones.";
                case BabyLin.BLC_RESOURCE_ERROR: return "Internal resource allocation problem. Maybe out of memory/handles/etc.";
                case BabyLin.BLC_HANDLE_INVALID: return "Specified handle invalid.";
                case BabyLin.BLC_NO_CONNECTION: return "There is no connection open.";
                case BabyLin.BLC_SERIAL_PORT_ERROR: return "Serial port couldn't be opened or closed.";
                case BabyLin.BLC_CMD_SYNTAX_ERROR: return "BabyLIN command syntax error.";
                case BabyLin.BLC_NO_ANSWER: return "BabyLIN doesn't answer within timeout.";
                case BabyLin.BLC_FILE_ERROR: return "Unable to open a file.";
                case BabyLin.BLC_WRONG_PARAMETER: return "Wrong parameter given to function.";
                case BabyLin.BLC_NO_DATA: return "No data available upon request.";
                case BabyLin.BLC_NO_SDF: return "No SDF was loaded previously.";
                case BabyLin.BLC_DP_MSG_ERROR: return "Internal message format error.";
                case BabyLin.BLC_SIGNAL_NOT_EXISTENT: return "The given signal_nr or name does not exist in loaded SDF.";
                case BabyLin.BLC_SIGNAL_IS_SCALAR: return "The signal chosen is a scalar, but an array function was called.";
                case BabyLin.BLC_SIGNAL_IS_ARRAY: return "The signal chosen is an array, but an scalar function was called.";
                case BabyLin.BLC_SDF_INSUFFICIENT_FIRMWARE: return "The SDF is unsupported by connected Baby-LIN.";
                case BabyLin.BLC_ENCODING_NOT_EXISTENT: return "The given signal has no encoding.";
                case BabyLin.BLC_BUFFER_TOO_SMALL: return "The given buffer is too small.";
                case BabyLin.BLC_NO_ANSWER_DATA: return "There is no additional answer data present from last sendCommand-call.";
                case BabyLin.BLC_ANSWER_DATA_NOT_EXISTENT: return "Additional data with given index/name not present.";
                case BabyLin.BLC_NO_CHANNELS_AVAILABLE: return "Device Supported no Channels.";
                case BabyLin.BLC_UNKNOWN_COMMAND: return "Unknown command passed to sendCommand.";
                case BabyLin.BLC_TIMEOUT: return "A sendCommand message timed out.";
                case BabyLin.BLC_SDF_INCOMPATIBLE: return "SDF can not be loaded to a the device due to incompatibibility ( incompatible SDFV3 to SDFV2 device )";
                case BabyLin.SDF_HANDLE_INVALID: return "The value passed as a SDF handle is not valid.";
                case BabyLin.SDF_IN_USE: return "The sdf can not be unloaded as the SDF is in use on a device.";
                // This message text is the same as the one for BLC_SDF_INCOMPATIBLE.
                case BabyLin.BLC_DOWNLOAD_IN_PROGRESS: return "SDF can not be loaded to a the device due to incompatibibility ( incompatible SDFV3 to SDFV2 device )";

                // Unknown codes are formatted into the message together with their numeric value.
                default: return String.Format("An unknown error {0} occurred. Please check the parameters of the function.", value);
            }
        }

        /// <summary>
        /// Gibt einen den Verbindungsstatus repräsentierenden Text für Verbindungsstatus zurück
        /// </summary>
        /// <param name="status">Zu konvertierender Verbindungsstatus</param>
        /// <returns>Status des BabyLINs </returns>
        public static string StatusToString(int status)
        {
            // Bus states are checked first. Any value that is not one of the listed states is
            // passed on as a return code, so error codes passed in here still produce text.
            switch (status)
            {
                case BL_LIN_DISCONNECTED: return "disconnected from bus";
                case BL_LIN_SLEEP: return "sleep mode";
                case BL_LIN_WAKE_UP: return "waking up";
                case BL_LIN_DETECTING_BUS_SPEED: return "detecting bus speed";
                case BL_LIN_CONNECTING: return "connecting to bus";
                case BL_LIN_CONNECTED: return "connected to bus";
                case BL_LIN_DISCONNECTING: return "disconnecting from bus";
                // Falling back to ReturnValueToString means an unknown value comes out as "UNKNOWN
                // ERROR: " followed by the number.
                default: return ReturnValueToString(status);
            }
        }

        #region functions eco
        /// <summary>
        /// Liest einen LIN frame
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="frameNr">Frame Index</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getLastFrame(BLC_HANDLE handle, int frameNr, ref BLC_frame_t framedata)
        {
            // framedata is passed by ref and filled in by the native call. The return code is
            // checked afterwards, so on failure the struct may hold partial or stale data.
            int retVal = internal_BLC_getLastFrame(handle, frameNr, ref framedata);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getLastFrame");
            return (retVal);
        }
        private static int internal_BLC_getLastFrame(BLC_HANDLE handle, int frameNr, ref BLC_frame_t framedata)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getLastFrame(handle, frameNr, ref framedata);
            else
                return x86_internal_BLC_getLastFrame(handle, frameNr, ref framedata);
        }

        /// <summary>
        /// Liest die Daten des Frame der am längsten in seriellen Eingangsbuffer wartet
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <returns>Datenstruktur mit Werten des nächsten Frame</returns>
        public static int BLC_getNextFrame(BLC_HANDLE handle, ref BLC_frame_t framedata)
        {
            // Takes the oldest frame waiting in the receive buffer.
            int retVal = internal_BLC_getNextFrame(handle, ref framedata);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextFrame");
            return (retVal);
        }
        private static int internal_BLC_getNextFrame(BLC_HANDLE handle, ref BLC_frame_t framedata)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextFrame(handle, ref framedata);
            else
                return x86_internal_BLC_getNextFrame(handle, ref framedata);
        }

        /// <summary>
        /// Liest die Daten des Frame der am längsten in seriellen Eingangsbuffer wartet
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <returns>Datenstruktur mit Werten des nächsten Frame</returns>
        public static int BLC_getNextJumboFrame(BLC_HANDLE handle, ref BLC_jumboframe_t framedata)
        {
            // This is the jumbo-frame variant of BLC_getNextFrame and uses BLC_jumboframe_t
            // instead of BLC_frame_t.
            int retVal = internal_BLC_getNextJumboFrame(handle, ref framedata);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextJumboFrame");
            return (retVal);
        }
        private static int internal_BLC_getNextJumboFrame(BLC_HANDLE handle, ref BLC_jumboframe_t framedata)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextJumboFrame(handle, ref framedata);
            else
                return x86_internal_BLC_getNextJumboFrame(handle, ref framedata);
        }

        /// <summary>
        /// Liest mehrere Frames
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <param name="size">Eingabe: Array Groesse; Rückgabe: Anzahl aller empfangen Frames</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextFrames(BLC_HANDLE handle, [Out] BLC_frame_t[] framedata, ref int size)
        {
            // size goes in as the number of elements in the array and comes back as the number of
            // frames received. It must not be larger than framedata.Length.
            int retVal = internal_BLC_getNextFrames(handle, framedata, ref size);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextFrames");
            return (retVal);
        }
        private static int internal_BLC_getNextFrames(BLC_HANDLE handle, [Out] BLC_frame_t[] framedata, ref int size)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextFrames(handle, framedata, ref size);
            else
                return x86_internal_BLC_getNextFrames(handle, framedata, ref size);
        }

        /// <summary>
        /// Liest mehrere Frames
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <param name="size">Eingabe: Array Groesse; Rückgabe: Anzahl aller empfangen Frames</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextJumboFrames(BLC_HANDLE handle, [Out] BLC_jumboframe_t[] framedata, ref int size)
        {
            // This is the jumbo-frame counterpart of BLC_getNextFrames, with the same rule for
            // size on input and output.
            int retVal = internal_BLC_getNextJumboFrames(handle, framedata, ref size);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextJumboFrames");
            return (retVal);
        }
        private static int internal_BLC_getNextJumboFrames(BLC_HANDLE handle, [Out] BLC_jumboframe_t[] framedata, ref int size)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextJumboFrames(handle, framedata, ref size);
            else
                return x86_internal_BLC_getNextJumboFrames(handle, framedata, ref size);
        }

        /// <summary>
        /// Liest die Daten des nächsten Frame, mit Timeout, im Puffer
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <param name="timeout_ms">Timeout in ms</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextFrameTimeout(BLC_HANDLE handle, ref BLC_frame_t framedata, int timeout_ms)
        {
            // Waits up to timeout_ms milliseconds for the next frame.
            int retVal = internal_BLC_getNextFrameTimeout(handle, ref framedata, timeout_ms);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextFrameTimeout");
            return (retVal);
        }
        private static int internal_BLC_getNextFrameTimeout(BLC_HANDLE handle, ref BLC_frame_t framedata, int timeout_ms)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextFrameTimeout(handle, ref framedata, timeout_ms);
            else
                return x86_internal_BLC_getNextFrameTimeout(handle, ref framedata, timeout_ms);
        }

        /// <summary>
        /// Liest die Daten des nächsten Frame, mit Timeout, im Puffer
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <param name="timeout_ms">Timeout in ms</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextJumboFrameTimeout(BLC_HANDLE handle, ref BLC_jumboframe_t framedata, int timeout_ms)
        {
            // This is the jumbo-frame variant of BLC_getNextFrameTimeout.
            int retVal = internal_BLC_getNextJumboFrameTimeout(handle, ref framedata, timeout_ms);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextJumboFrameTimeout");
            return (retVal);
        }
        private static int internal_BLC_getNextJumboFrameTimeout(BLC_HANDLE handle, ref BLC_jumboframe_t framedata, int timeout_ms)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextJumboFrameTimeout(handle, ref framedata, timeout_ms);
            else
                return x86_internal_BLC_getNextJumboFrameTimeout(handle, ref framedata, timeout_ms);
        }

        /// <summary>
        /// Liest Frames im Puffer mit Timeout ab Aufruf dieser Funktion
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <param name="timeout_ms">Timeout in ms</param>
        /// <param name="size">Eingabe: Array Groesse; Rückgabe: Anzahl aller empfangen Frames</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextFramesTimeout(BLC_HANDLE handle, [Out] BLC_frame_t[] framedata, int timeout_ms, ref int size)
        {
            // The timeout starts when this function is called. size is the array capacity on input
            // and the number of frames received on output.
            int retVal = internal_BLC_getNextFramesTimeout(handle, framedata, timeout_ms, ref size);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextFramesTimeout");
            return (retVal);
        }
        private static int internal_BLC_getNextFramesTimeout(BLC_HANDLE handle, [Out] BLC_frame_t[] framedata, int timeout_ms, ref int size)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextFramesTimeout(handle, framedata, timeout_ms, ref size);
            else
                return x86_internal_BLC_getNextFramesTimeout(handle, framedata, timeout_ms, ref size);
        }

        /// <summary>
        /// Liest JumboFrames im Puffer mit Timeout ab Aufruf dieser Funktion
        /// </summary>
        /// <param name="handle">Ein gültiges BabyLIN handle</param>
        /// <param name="framedata">Datenstruktur mit Identifier, Daten und Zeitstempel</param>
        /// <param name="timeout_ms">Timeout in ms</param>
        /// <param name="size">Eingabe: Array Groesse; Rückgabe: Anzahl aller empfangen Frames</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextJumboFramesTimeout(BLC_HANDLE handle, [Out] BLC_jumboframe_t[] framedata, int timeout_ms, ref int size)
        {
            // This is the jumbo-frame variant of BLC_getNextFramesTimeout, with the same rules for
            // size and the timeout.
            int retVal = internal_BLC_getNextJumboFramesTimeout(handle, framedata, timeout_ms, ref size);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextJumboFramesTimeout");
            return (retVal);
        }
        private static int internal_BLC_getNextJumboFramesTimeout(BLC_HANDLE handle, [Out] BLC_jumboframe_t[] framedata, int timeout_ms, ref int size)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextJumboFramesTimeout(handle, framedata, timeout_ms, ref size);
            else
                return x86_internal_BLC_getNextJumboFramesTimeout(handle, framedata, timeout_ms, ref size);
        }
        #endregion

        #region functions sdf

        /// <summary>
        /// Reads the next signal from the receiving signal buffer.
        /// Supports scalar and array signals.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signaldata">Data structure with signal id, data and time stamp</param>
        /// <returns>filled-in signal datastructure on successful execution</returns>
        public static int BLC_getNextSignal(BLC_HANDLE handle, ref BLC_signal_t signaldata)
        {
            int retVal = internal_BLC_getNextSignal(handle, ref signaldata);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextSignal");
            return (retVal);
        }
        private static int internal_BLC_getNextSignal(BLC_HANDLE handle, ref BLC_signal_t signaldata)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextSignal(handle, ref signaldata);
            else
                return x86_internal_BLC_getNextSignal(handle, ref signaldata);
        }

        /// <summary>
        /// Reads the next multiple signals from the receiving signal buffer.
        /// Supports scalar and array signals.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signaldata">Data structure with signal id, data and time stamp</param>
        /// <param name="size">(given:) Number of array components && (received:) Real number of signals read</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextSignals(BLC_HANDLE handle, [Out] BLC_signal_t[] signaldata, ref int size)
        {
            // size goes in as the array capacity and comes back as the number of signals actually
            // read.
            int retVal = internal_BLC_getNextSignals(handle, signaldata, ref size);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextSignals");
            return (retVal);
        }
        private static int internal_BLC_getNextSignals(BLC_HANDLE handle, [Out] BLC_signal_t[] signaldata, ref int size)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextSignals(handle, signaldata, ref size);
            else
                return x86_internal_BLC_getNextSignals(handle, signaldata, ref size);
        }

        /// <summary>
        /// Reads the next multiple signals from the receiving signal buffer with a particular signal number.
        /// Supports scalar and array signals.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signaldata">Data structure with signal id, data and time stamp</param>
        /// <param name="size">Number of array components</param>
        /// <param name="signalNumber">Signal number</param>
        /// <returns>testete Datenstruktur bei erfolgreicher Ausführung</returns>
        public static int BLC_getNextSignalsForNumber(BLC_HANDLE handle, [Out] BLC_signal_t[] signaldata, int size,
                                                        Int32 signalNumber)
        {
            // Unlike BLC_getNextSignals, size is passed by value here, so the count read is not
            // reported back through it.
            int retVal = internal_BLC_getNextSignalsForNumber(handle, signaldata, size, signalNumber);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextSignalsForNumber");
            return (retVal);
        }
        private static int internal_BLC_getNextSignalsForNumber(BLC_HANDLE handle, [Out] BLC_signal_t[] signaldata,
                                                                    int size, Int32 signalNumber)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextSignalsForNumber(handle, signaldata, size, signalNumber);
            else
                return x86_internal_BLC_getNextSignalsForNumber(handle, signaldata, size, signalNumber);
        }

        /// <summary>
        /// Reads the next bus error from the receiving error buffer.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="errordata">Data structure with error id, data and time stamp</param>
        /// <returns>filled-in Fehler signal datastructure on successful execution</returns>
        public static int BLC_getNextBusError(BLC_HANDLE handle, ref BLC_error_t errordata)
        {
            // Reads one entry from the bus error buffer, not from the signal buffer.
            int retVal = internal_BLC_getNextBusError(handle, ref errordata);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextBusError");
            return (retVal);
        }
        private static int internal_BLC_getNextBusError(BLC_HANDLE handle, ref BLC_error_t errordata)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextBusError(handle, ref errordata);
            else
                return x86_internal_BLC_getNextBusError(handle, ref errordata);
        }

        /// <summary>
        /// Reads the next entry from the SLAVE->MASTER receiving buffer for dynamically fetching the slave data.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="frame">The complete LIN request message of frame 0x3D.</param>
        /// <returns>The NAD and the complete data-frame</returns>
        public static int BLC_getNextDTLRequest(BLC_HANDLE handle, ref BLC_dtl_t frame)
        {
            // Returns the next request entry for frame 0x3D. BLC_getNextDTLResponse returns the
            // matching slave response.
            int retVal = internal_BLC_getNextDTLRequest(handle, ref frame);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextDTLRequest");
            return (retVal);
        }
        private static int internal_BLC_getNextDTLRequest(BLC_HANDLE handle, ref BLC_dtl_t frame)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextDTLRequest(handle, ref frame);
            else
                return x86_internal_BLC_getNextDTLRequest(handle, ref frame);
        }

        /// <summary>
        /// Reads the next entry from the SLAVE->MASTER receiving buffer for dynamically fetching the slave data.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="frame">The complete LIN response from the slave for frame 0x3D.</param>
        /// <returns>The NAD and the complete data-frame</returns>
        public static int BLC_getNextDTLResponse(BLC_HANDLE handle, ref BLC_dtl_t frame)
        {
            // Returns the next slave response entry for frame 0x3D.
            int retVal = internal_BLC_getNextDTLResponse(handle, ref frame);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getNextDTLResponse");
            return (retVal);
        }
        private static int internal_BLC_getNextDTLResponse(BLC_HANDLE handle, ref BLC_dtl_t frame)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getNextDTLResponse(handle, ref frame);
            else
                return x86_internal_BLC_getNextDTLResponse(handle, ref frame);
        }

        /// <summary>
        /// Reads the last received value of a scalar signal.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">Signal number/id</param>
        /// <param name="value">Placeholder for the received value</param>
        /// <returns>Zero on success</returns>
        public static int BLC_getSignalValue(BLC_HANDLE handle, int signalNr, ref UInt64 value)
        {
            // Use this for scalar signals only. Array signals have their own functions,
            // BLC_getSignalArray and the related calls.
            int retVal = internal_BLC_getSignalValue(handle, signalNr, ref value);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalValue");
            return (retVal);
        }
        private static int internal_BLC_getSignalValue(BLC_HANDLE handle, Int32 signalNr, ref UInt64 value)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalValue(handle, signalNr, ref value);
            else
                return x86_internal_BLC_getSignalValue(handle, signalNr, ref value);
        }

        /// <summary>
        /// Reads the last received value of a scalar signal.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">Signal number/id</param>
        /// <param name="value">Placeholder for the received value</param>
        /// <param name="timestamp">Placeholder for the uil64 timestamp of the signal inside the signals time resolution</param>
        /// <returns>timestamp == 0  =>  no valid signal value received <br />
        ///          returns number of microseconds according to the signals time resolution (see SDF file for details).</returns>
        public static int BLC_getSignalValueWithTimestamp(BLC_HANDLE handle, int signalNr, ref UInt64 value, ref UInt64 timestamp)
        {
            // A timestamp of 0 means no valid value has been received yet, even when the return
            // code reports success.
            int retVal = internal_BLC_getSignalValueWithTimestamp(handle, signalNr, ref value, ref timestamp);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalValueWithTimestamp");
            return (retVal);
        }
        private static int internal_BLC_getSignalValueWithTimestamp(BLC_HANDLE handle, Int32 signalNr, ref UInt64 value, ref UInt64 timestamp)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalValueWithTimestamp(handle, signalNr, ref value, ref timestamp);
            else
                return x86_internal_BLC_getSignalValueWithTimestamp(handle, signalNr, ref value, ref timestamp);
        }

        /// <summary>
        /// Reads the last received value of a scalar signal.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalName">Signal-name</param>
        /// <param name="value">Placeholder for the received value</param>
        /// <returns>Zero on success</returns>
        public static int BLC_getSignalValueByName(BLC_HANDLE handle, [In] [MarshalAs(UnmanagedType.LPStr)] String signalName, ref UInt64 value)
        {
            // signalName is marshalled as an ANSI, zero-terminated string.
            int retVal = internal_BLC_getSignalValueByName(handle, signalName, ref value);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalValueByName");
            return (retVal);
        }
        private static int internal_BLC_getSignalValueByName(BLC_HANDLE handle, [In] [MarshalAs(UnmanagedType.LPStr)] String signalName, ref UInt64 value)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalValueByName(handle, signalName, ref value);
            else
                return x86_internal_BLC_getSignalValueByName(handle, signalName, ref value);
        }

        /// <summary>
        /// Reads the last received value of a signal array.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">Signal number</param>
        /// <param name="array">Values for all array components</param>
        /// <returns>Zero on success</returns>
        public static int BLC_getSignalArray(BLC_HANDLE handle, Int32 signalNr, Byte[] array) // reads a signal array
        {
            // The native side fills array, so it must be large enough for every component of the
            // signal.
            int retVal = internal_BLC_getSignalArray(handle, signalNr, array);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalArray");
            return (retVal);
        }
        private static int internal_BLC_getSignalArray(BLC_HANDLE handle, Int32 signalNr, Byte[] array)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalArray(handle, signalNr, array);
            else
                return x86_internal_BLC_getSignalArray(handle, signalNr, array);
        }

        /// <summary>
        /// Reads the last received value of a signal array and its timestamp.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">Signal number</param>
        /// <param name="array">Values for all array components</param>
        /// <param name="timestamp">Placeholder for the uil64 timestamp of the signal inside the signals time resolution</param>
        /// <returns>timestamp == 0  =>  no valid signal value received <br />
        ///          returns number of microseconds according to the signals time resolution (see SDF file for details).</returns>
        public static int BLC_getSignalArrayWithTimestamp(BLC_HANDLE handle, Int32 signalNr, Byte[] array, ref UInt64 timestamp) 
        {
            // As with the scalar variant, a timestamp of 0 means no valid value has been received
            // yet.
            int retVal = internal_BLC_getSignalArrayWithTimestamp(handle, signalNr, array, ref timestamp);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalArrayWithTimestamp");
            return (retVal);
        }
        private static int internal_BLC_getSignalArrayWithTimestamp(BLC_HANDLE handle, Int32 signalNr, Byte[] array, ref UInt64 timestamp)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalArrayWithTimestamp(handle, signalNr, array, ref timestamp);
            else
                return x86_internal_BLC_getSignalArrayWithTimestamp(handle, signalNr, array, ref timestamp);
        }

        /// <summary>
        /// Reads the last received value of a signal array.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalName">Signal-name</param>
        /// <param name="array">Values for all array components</param>
        /// <returns>Zero on success</returns>
        public static int BLC_getSignalArrayByName(BLC_HANDLE handle, 
            [In] [MarshalAs(UnmanagedType.LPStr)] String signalName, Byte[] array) // reads a signal array
        {
            // signalName is marshalled as an ANSI string. array must be large enough for every
            // component of the signal.
            int retVal = internal_BLC_getSignalArrayByName(handle, signalName, array);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalArrayByName");
            return (retVal);
        }
        private static int internal_BLC_getSignalArrayByName(
            BLC_HANDLE handle, [In] [MarshalAs(UnmanagedType.LPStr)] String signalName, Byte[] array)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalArrayByName(handle, signalName, array);
            else
                return x86_internal_BLC_getSignalArrayByName(handle, signalName, array);
        }

        /// <summary>
        /// Checks if a signal is a single bit signal or an array signal.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="idx">signal number or name</param>
        /// <returns>0 = no array, 1 = array</returns>
        public static int BLC_isSignalArray(BLC_HANDLE handle, int idx) // returns 0 if not an array signal
        {
            int retVal = internal_BLC_isSignalArray(handle, idx);
            // Any value other than 0 or 1 is treated as an error code. The 0 and 1 themselves pass
            // through as the answer to whether the signal is an array.
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_isSignalArray", true, (retVal != 0 && retVal != 1));
            return retVal;
        }
        private static int internal_BLC_isSignalArray(BLC_HANDLE handle, int idx)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_isSignalArray(handle, idx);
            else
                return x86_internal_BLC_isSignalArray(handle, idx);
        }

        /// <summary>
        /// Converts a given signal value to its corresponding raw signal value and corresponding unit as a string.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">signal (for encoding) used in the conversion</param>
        /// <param name="value">value to be converted to a encoded string</param>
        /// <param name="encSignal">placeholder for the output encoded signal on success</param>
        /// <param name="encUnit"> placeholder for the physical unit (for encoded signal) </param>
        /// <returns></returns>
        public static int BLC_encodeSignal(BLC_HANDLE handle,Int32 signalNr, UInt64 value, out String encSignal, out String encUnit)
        {
            // Both buffers start at 1024 characters, and that same number is passed to the native
            // call as the size of each buffer. The call reads these in/out lengths as the room
            // available, so the capacity and the passed length must stay equal.
            const uint MAX_CAPACITY = 1024;
            StringBuilder sbEncSignal = new StringBuilder((int)MAX_CAPACITY);
            StringBuilder sbEncUnit = new StringBuilder((int)MAX_CAPACITY);
            uint out_sizeOfsbEncSignal = MAX_CAPACITY;
            uint out_sizeOfsbEncUnit = MAX_CAPACITY;
            // The overload with StringBuilder parameters is called directly here. It has no
            // exception handling of its own, so errors are checked on the lines that follow.
            int errorCode = BLC_encodeSignal(handle, signalNr, value,
                                            sbEncSignal, ref out_sizeOfsbEncSignal, sbEncUnit, ref out_sizeOfsbEncUnit);
            // A non-zero code first goes to the exception handler. If the handler returns without
            // throwing, both buffers and both lengths are cleared, so the out strings come back
            // empty and never hold part of a result.
            if (errorCode != 0)
            {
                BabyLinException.HandleExceptionThrowingForBLC(handle, errorCode, "BLC_encodeSignal");
                sbEncSignal.Remove(0, sbEncSignal.Length);
                out_sizeOfsbEncSignal = 0;
                sbEncUnit.Remove(0, sbEncUnit.Length);
                out_sizeOfsbEncUnit = 0;

            }
            // The native call writes back a length through its ref argument, and that length can
            // differ from the StringBuilder's actual length. Taking the minimum keeps Substring
            // within range in either direction. For example, a reported 12 with only 10 characters
            // present yields 10 characters, not an ArgumentOutOfRangeException.
            Int32 length0 = Math.Min((Int32)out_sizeOfsbEncSignal, sbEncSignal.Length);
            Int32 length1 = Math.Min((Int32)out_sizeOfsbEncUnit, sbEncUnit.Length);
            encSignal = sbEncSignal.ToString().Substring(0, length0);
            encUnit = sbEncUnit.ToString().Substring(0, length1);
            // The return value is the raw native code, so callers get 0 on success even after the
            // strings have been trimmed.
            return errorCode;
        }

        /// <summary>
        /// Converts a given signal value to its corresponding raw signal value and corresponding unit as a string.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">signal (for encoding) used in the conversion</param>
        /// <param name="value">value to be converted to a encoded string</param>
        /// <param name="encSignal">placeholder for the output encoded signal on success</param>
        /// <param name="buffLen0">buffer length of the encoded signal </param>
        /// <param name="encUnit ">output string - placeholder for the output encoded unit (unit of the signal value) on success  </param>
        /// <param name="buffLen1">buffer length of the encoded unit </param>
        /// <returns></returns>
        [Obsolete("Please use the other BLC_encodeSignal() function. That function is easier to use and more fail-safe.")]
        public static int BLC_encodeSignal(BLC_HANDLE handle,
            Int32 signalNr, UInt64 value, StringBuilder encSignal, ref uint buffLen0, StringBuilder encUnit, ref uint buffLen1)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_encodeSignal(handle, signalNr, value, encSignal, ref buffLen0, encUnit, ref buffLen1);
            else
                return x86_internal_BLC_encodeSignal(handle, signalNr, value, encSignal, ref buffLen0, encUnit, ref buffLen1);
        }

        /// <summary>
        /// Converts a given encoded signal (from a string) to its corresponding raw signal value.
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="signalNr">signal (for encoding) used in the conversion</param>
        /// <param name="encSignal">Encoded signal value to be converted to a raw value</param>
        /// <param name="value">Placeholder for the received raw value on success</param>
        /// <returns></returns>
        public static int BLC_decodeSignal(BLC_HANDLE handle, 
            Int32 signalNr, String encSignal, out UInt64 value)
        {
            // The native decode writes a signed 64-bit value. It is cast to UInt64 without a range
            // check, so a negative result such as -1 comes back as 18446744073709551615.
            Int64 _value;
            int retVal = internal_BLC_decodeSignal(handle, signalNr, encSignal, out _value);
            // The value is assigned before the error check, because out parameters must be set
            // before any throw can leave the method. On failure the caller still receives whatever
            // the native side wrote.
            value = (UInt64)_value;
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_decodeSignal");
            return (retVal);
        }
        private static int internal_BLC_decodeSignal(BLC_HANDLE handle, Int32 signalNr,
                                                    [In] [MarshalAs(UnmanagedType.LPStr)]  String encSignal, out Int64 value)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_decodeSignal(handle, signalNr,encSignal, out value);
            else
                return x86_internal_BLC_decodeSignal(handle, signalNr, encSignal, out value);
        }
        
        /// <summary>
        /// Reads all Signals in frame signalList
        /// </summary>
        /// <param name="handle">A valid handle</param>
        /// <param name="frameNr">Number/id of frame where the signals are collected from</param>
        /// <param name="signalList">Output parameter for the found signals</param>
        /// <param name="signalListLen">At most <paramref name="signalListLen"/> signals are put into the list</param>
        /// <returns>Number of signals in frame</returns>
        public static int BLC_getSignalsInFrame(BLC_HANDLE handle, int frameNr, 
            [Out] BLC_signal_t[] signalList, int signalListLen) 
        {
            // At most signalListLen entries are written. The return value is the number of signals
            // in the frame, which can be larger than signalListLen.
            int retVal = internal_BLC_getSignalsInFrame(handle, frameNr, signalList, signalListLen);
            BabyLinException.HandleExceptionThrowingForBLC(handle, retVal, "BLC_getSignalsInFrame");
            return (retVal);
        }
        private static int internal_BLC_getSignalsInFrame(
            BLC_HANDLE handle, int frameNr,[Out] BLC_signal_t[] signalList, int signalListLen)
        {
            if (IntPtr.Size == 8)
                return x64_internal_BLC_getSignalsInFrame(handle, frameNr, signalList, signalListLen);
            else
                return x86_internal_BLC_getSignalsInFrame(handle, frameNr, signalList, signalListLen);
        }

        #endregion

        #region internal functions
        /// <summary>
        /// This is a 64-entry table, one entry for each 6-bit LIN frame ID from 0 to 63, indexed by
        /// that ID.
        /// </summary>
        private static byte[] lookuoTableForProtectedIDs = new byte[64] { 
                            0x80, 0xC1, 0x42, 0x03, 0xC4, 0x85, 0x06, 0x47, 
                            0x08, 0x49, 0xCA, 0x8B, 0x4C, 0x0D, 0x8E, 0xCF, 
                            0x50, 0x11, 0x92, 0xD3, 0x14, 0x55, 0xD6, 0x97, 
                            0xD8, 0x99, 0x1A, 0x5B, 0x9C, 0xDD, 0x5E, 0x1F, 
                            0x20, 0x61, 0xE2, 0xA3, 0x64, 0x25, 0xA6, 0xE7, 
                            0xA8, 0xE9, 0x6A, 0x2B, 0xEC, 0xAD, 0x2E, 0x6F, 
                            0xF0, 0xB1, 0x32, 0x73, 0xB4, 0xF5, 0x76, 0x37, 
                            0x78, 0x39, 0xBA, 0xFB, 0x3C, 0x7D, 0xFE, 0xBF};
        #endregion

        #region adhoc protocol flags

        /// <summary>
        /// Generic flags of an AdHoc protocol, packed into a 32 bit value
        /// </summary>
        public struct BLC_ADHOC_PROTOCOL_FLAGS_GENERIC_t
        {
            /// <summary>
            /// All flags share this one 32-bit word, so the struct keeps the layout the native side
            /// expects. Each property below reads or writes a bit range given as a start position
            /// and a width.
            /// </summary>
            private uint __mem;

            public AdHocProtocolType ProtocolType
            {
                // Bits 0 to 5 hold the protocol type, so only values from 0 to 63 can be stored.
                get { return (AdHocProtocolType)GetField(__mem, 0, 6); }
                set { SetField(ref __mem, (uint)value, 0, 6); }
            }
            public uint Unused1
            {
                get { return GetField(__mem, 6, 5); }
                set { SetField(ref __mem, value, 6, 5); }
            }
            /// <summary>
            /// Bit 11 holds TxShortenSF, at the same position as in the LIN flags struct.
            /// </summary>
            public uint TxShortenSF
            {
                get { return GetField(__mem, 11, 1); }
                set { SetField(ref __mem, value, 11, 1); }
            }
            public uint TxShortenLCF
            {
                get { return GetField(__mem, 12, 1); }
                set { SetField(ref __mem, value, 12, 1); }
            }
            public uint Unused2
            {
                get { return GetField(__mem, 13, 3); }
                set { SetField(ref __mem, value, 13, 3); }
            }
            public uint UseStdPosRsp
            {
                get { return GetField(__mem, 16, 1); }
                set { SetField(ref __mem, value, 16, 1); }
            }
            public uint UseStdNegativeRsp
            {
                get { return GetField(__mem, 17, 1); }
                set { SetField(ref __mem, value, 17, 1); }
            }
            public uint IsSlaveProtocol
            {
                get { return GetField(__mem, 18, 1); }
                set { SetField(ref __mem, value, 18, 1); }
            }
            public uint ExpectShortenedSF
            {
                // Bits 19 and 20 form a two-bit field, so it holds values from 0 to 3 rather than
                // just on or off.
                get { return GetField(__mem, 19, 2); }
                set { SetField(ref __mem, value, 19, 2); }
            }
            public uint ExpectShortenedLCF
            {
                get { return GetField(__mem, 21, 2); }
                set { SetField(ref __mem, value, 21, 2); }
            }
            public uint Unused3
            {
                get { return GetField(__mem, 23, 5); }
                set { SetField(ref __mem, value, 23, 5); }
            }
            /// <summary>
            /// AcceptAnyContainerSize is bit 28. Bits 23 to 27 are the Unused3 field just above it.
            /// </summary>
            public uint AcceptAnyContainerSize
            {
                get { return GetField(__mem, 28, 1); }
                set { SetField(ref __mem, value, 28, 1); }
            }
            public uint TxShortenedFlowcontrol
            {
                get { return GetField(__mem, 29, 1); }
                set { SetField(ref __mem, value, 29, 1); }
            }
        }

        /// <summary>
        /// LIN specific flags of an AdHoc protocol, packed into a 32 bit value
        /// </summary>
        public partial struct BLC_ADHOC_PROTOCOL_FLAGS_LIN_t
        {
            /// <summary>
            /// This uses a single 32-bit word like the generic flags. The low 6 bits and bit 11 sit
            /// at the same positions in both structs.
            /// </summary>
            private uint __mem;

            public AdHocProtocolType ProtocolType
            {
                get { return (AdHocProtocolType)GetField(__mem, 0, 6); }
                set { SetField(ref __mem, (uint)value, 0, 6); }
            }
            public uint Unused1
            {
                get { return GetField(__mem, 6, 2); }
                set { SetField(ref __mem, value, 6, 2); }
            }
            /// <summary>
            /// Bit 8 holds the transmit checksum type.
            /// </summary>
            public uint TxChecksumType
            {
                get { return GetField(__mem, 8, 1); }
                set { SetField(ref __mem, value, 8, 1); }
            }
            /// <summary>
            /// Bits 9 and 10 hold the expected checksum type, so it takes values from 0 to 3.
            /// </summary>
            public uint ExpectChecksumType
            {
                get { return GetField(__mem, 9, 2); }
                set { SetField(ref __mem, value, 9, 2); }
            }
            public uint TxShortenSF
            {
                get { return GetField(__mem, 11, 1); }
                set { SetField(ref __mem, value, 11, 1); }
            }
        }

        #endregion
    }
}
