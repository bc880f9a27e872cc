/*
 * Virtual PDP handset variant bound to a shared LIN port wrapper in which every communication
 * operation is refused. Connect and Disconnect log an information message and then throw
 * NotSupportedException. Both Parse overloads, SendHandsetCommand and SendRAW throw that exception
 * at once. Callers holding the PDPVirtualHandset base type must therefore be ready for it from any
 * of these calls.
 */
namespace GarroVik.Communication.VirtualHandset.PDP
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.Base.DataTypes.Debug;
    using GarroVik.Communication.Wrapper.Interfaces;
    using GarroVik.Communication.Wrapper.LIN;
    using System;
    using System.Runtime.CompilerServices;

    public class PDPVirtualHandsetXCP : PDPVirtualHandset
    {
        #region /// - - - - - - - - - - - - - - - - - LOCAL CLASS DECLARATIONS - - - - - - - - - - - - - - - - -
        //......................................................................................................
        private void ShowAndLogDebugMessage(String s,
                                                EDebugLevel iDebugLevel,
                                                Exception e = null,
                                                [CallerFilePath] String filePath = "",
                                                [CallerMemberName] String memberName = "",
                                                [CallerLineNumber] int callingLineNum = -1)
        {
            // Forwards the caller details captured at its own call site, so the log entry names
            // the original caller; the port argument is null.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        //......................................................................................................
        private static void ShowAndLogDebugMessageStatic(String s,
                                                         EDebugLevel iDebugLevel,
                                                         IPortIdentifier port,
                                                         Exception e = null,
                                                         [CallerFilePath] String filePath = "",
                                                         [CallerMemberName] String memberName = "",
                                                         [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the finished string in a Lazy, so every string overload funnels into the Lazy
            // overload.
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Final stage that all other logging helpers reach; it adds the module tag and thread id.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<String> s,
                                                         EDebugLevel iDebugLevel,
                                                         IPortIdentifier port,
                                                         Exception e = null,
                                                         [CallerFilePath] String filePath = "",
                                                         [CallerMemberName] String memberName = "",
                                                         [CallerLineNumber] int callingLineNum = -1)
        {
            // Tag, thread id and message are all passed as Lazy values, so their text is produced
            // only when the central logger reads them.
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(
                new Lazy<string>(() => { return C_DEBUG_NAME; }),
                new Lazy<string>(() => { return Communication.GetThreadID(); }),
                s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        //......................................................................................................
        private void ShowAndLogDebugMessage(String s,
                                                EDebugLevel iDebugLevel,
                                                byte[] data,
                                                [CallerFilePath] String filePath = "",
                                                [CallerMemberName] String memberName = "",
                                                [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => {
                    // Appends the bytes as hyphenated hex: 0x0A,0xFF gives "msg : 0A-FF", and null
                    // or zero-length data gives "msg : null|empty".
                    return s + " : " + ((data?.Length > 0) ? BitConverter.ToString(data) : "null|empty");
                }), iDebugLevel, null, null, filePath, memberName, callingLineNum);
        }


        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - - OWN FUNCTIONS  - - - - - - - - - - - - - - - - - - -
        //......................................................................................................
        public PDPVirtualHandsetXCP(ISharedPortWrapperLIN oPort)
        {
            // The port is required here, unlike the LIN variant, which also offers a parameterless
            // constructor.
            this.oPort = oPort;
        }
        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - INHERITANCE FUNCTIONS - - - - - - - - - - - - - - - - -

        //......................................................................................................
        public override SCommunicationError Connect(string ComPort)
        {
            // The log entry is written before the exception, so a refused connect still appears in
            // the debug log.
            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            // Throws instead of returning an SCommunicationError, so no error value ever reaches
            // the caller.
            throw new NotSupportedException();
        }
        //......................................................................................................
        public override SCommunicationError Disconnect()
        {
            // As in Connect, the message is logged first and the call then always throws.
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            throw new NotSupportedException();
        }

        //......................................................................................................
        public override object Parse(byte[] aData)
        {
            // Throws whatever the array length or content is; no parsing happens.
            throw new NotSupportedException();
        }

        //......................................................................................................
        public override byte[] Parse(IPDPCommand PDPObject)
        {
            // No frame is built, and the command object is never read.
            throw new NotSupportedException();
        }

        //......................................................................................................
        public override SCommunicationError SendHandsetCommand(byte[] aData)
        {
            // Nothing is sent and no error value is returned; only the exception reports the
            // refusal.
            throw new NotSupportedException();
        }
        //......................................................................................................
        public override SCommunicationError SendRAW(byte[] aPID, byte[] aData)
        {
            // Both arguments are ignored and the call throws.
            throw new NotSupportedException();
        }
        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - LOCAL CLASS ATTRIBUTES - - - - - - - - - - - - - - - - -
        /// <summary>
        /// Tag that identifies this class in the central log, distinct from the LIN variant's tag.
        /// </summary>
        private const String C_DEBUG_NAME = "VIRTUALHS_PDP_XCP";
        private ISharedPortWrapperLIN oPort;
        #endregion ------------------------------------------------------------------------------------------
    }
}
