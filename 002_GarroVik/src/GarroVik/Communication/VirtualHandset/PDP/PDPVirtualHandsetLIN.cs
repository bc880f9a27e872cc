/*
 * Drives a virtual PDP handset as a LIN slave over a shared port wrapper. Outgoing commands become
 * eight-byte frames: byte 0 is random, byte 1 is zero, and bytes 2 to 7 hold the six-byte PDP
 * package. Each frame is handed to the port under the single send PID and withdrawn by
 * StopCommandExecution. Incoming packages arrive through the port's SlaveReceivePackage event,
 * limited by one filter per receive PID, and are re-raised as ReceivedPackage. SendPID and
 * ReceivePID must be set before Connect or any send.
 */
namespace GarroVik.Communication.VirtualHandset.PDP
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.Base.DataTypes.Debug;
    using GarroVik.Communication.Wrapper.DataTypes;
    using GarroVik.Communication.Wrapper.Interfaces;
    using GarroVik.Communication.Wrapper.LIN;
    using GarroVik.Communication.Wrapper.LIN.DataTypes;
    using System;
    using System.Runtime.CompilerServices;
    using System.Threading;

    public class PDPVirtualHandsetLIN : PDPVirtualHandset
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
            // Passes on the caller details it received, so the log names this helper's caller
            // rather than the helper; no port is attached.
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
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<String> s,
                                                         EDebugLevel iDebugLevel,
                                                         IPortIdentifier port,
                                                         Exception e = null,
                                                         [CallerFilePath] String filePath = "",
                                                         [CallerMemberName] String memberName = "",
                                                         [CallerLineNumber] int callingLineNum = -1)
        {
            // Tag, thread id and message go to the central logger as Lazy values, so none is built
            // until the logger reads its Value.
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
                    // Formats data as hyphenated hex: message "Rx" with bytes 0x01,0xAB yields "Rx
                    // : 01-AB", and a null or empty array yields "Rx : null|empty".
                    return s + " : " + ((data?.Length > 0) ? BitConverter.ToString(data) : "null|empty");
                }), iDebugLevel, null, null, filePath, memberName, callingLineNum);
        }


        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - - - PROPERTIES  - - - - - - - - - - - - - - - - - - - -

        //......................................................................................................
        public virtual byte[] SendPID
        {
            get { return aSendPID; }
            // Stored as given; IsSendAddressSet and the send and stop methods accept exactly one
            // byte only, such as {0x10} but not null or {0x10, 0x11}.
            set { aSendPID = value; }
        }
        //......................................................................................................
        public virtual byte[] ReceivePID
        {
            get { return aReceivePID; }
            // Each byte is a PID; Connect and Disconnect both iterate this array, so it must be
            // non-null when they run.
            set { aReceivePID = value; }
        }

        public bool IsSendAddressSet { get { return aSendPID != null && aSendPID.Length == 1; } }

        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - - EVENT FUNCTIONS  - - - - - - - - - - - - - - - - - -

        //......................................................................................................
        public event EventHandler<LINEventArgs> ReceivedPackage;
        /// <summary>
        /// Attached in Connect and detached in Disconnect; forwards the original sender and
        /// arguments, and does nothing when there are no subscribers.
        /// </summary>
        protected void ReceivedPackageFunc(Object sender, LINEventArgs e)
        {
            ReceivedPackage?.Invoke(sender, e);
        }

        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - - OWN FUNCTIONS  - - - - - - - - - - - - - - - - - - -

        //......................................................................................................
        public PDPVirtualHandsetLIN(ISharedPortWrapperLIN oPort)
        {
            this.oPort = oPort;
        }
        //......................................................................................................
        public PDPVirtualHandsetLIN()
        {

        }
        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - INHERITANCE FUNCTIONS - - - - - - - - - - - - - - - - -

        //......................................................................................................
        public override SCommunicationError Connect(String ComPort)
        {
            // Connects to ComPort as a LIN slave and registers a receive filter for each receive
            // PID. Returns the first error met; a filter failure disconnects first.
            SCommunicationError oError = new SCommunicationError();

            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            // Reopens only when the port is closed or bound to another name; String.Equals is
            // ordinal and case-sensitive, so "COM3" versus "com3" forces a reopen.
            if (!oPort.IsOpen || !oPort.PortName.Equals(ComPort))
            {
                if (oPort.IsOpen)
                    oPort.Close();

                oPort.PortName = ComPort;
                oPort.Open();
            }

            // Checked again after the open attempt; a port that is still closed returns
            // EE_PortNotOpen before any mode change.
            if (!oPort.IsOpen)
            {
                return new(ECommunicationError.EE_PortNotOpen);
            }

            // Slave mode is set before the handler and filters are installed; if it fails, the
            // port is closed and that error is returned.
            oError = oPort.SwitchMode(ELINType.LIN_Slave);

            if (oError.IsError)
            {
                oPort.Close();
                return oError;
            }
            // Slave Freischaltung
            Thread.Sleep(500);

            // Attached before the filters, so the Disconnect below detaches it again if a filter
            // fails.
            oPort.SlaveReceivePackage += ReceivedPackageFunc;

            foreach (Byte id in ReceivePID)
            {
                oError = oPort.SetFilter(id);

                if (oError.IsError)
                {
                    // Disconnect clears every receive filter, even ones not yet set, and closes
                    // the port; its result is dropped, so the SetFilter error is what gets
                    // returned.
                    Disconnect();
                    break;
                }
            }

            return oError;
        }
        //......................................................................................................
        public override SCommunicationError Disconnect()
        {
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            // Filters are cleared in array order before the handler is detached and the port
            // closed; a fresh default SCommunicationError is returned.
            foreach (Byte id in ReceivePID)
            {
                oPort.ClearFilter(id);
            }
            oPort.SlaveReceivePackage -= ReceivedPackageFunc;

            oPort.Close();

            return new();
        }

        //......................................................................................................
        public override SCommunicationError SendHandsetCommand(Byte[] aData)
        {
            // For null, null != 1 is true, so both null and multi-byte arrays yield
            // EE_LinAddressInvalid.
            if (aSendPID?.Length != 1)
            {
                return new(ECommunicationError.EE_LinAddressInvalid);
            }
            // Byte 1 stays zero and the payload starts at byte 2: a six-byte PDP package fills
            // bytes 2 to 7, a shorter one leaves trailing zeros, and more than six bytes makes
            // Array.Copy throw.
            Byte[] fullPackage = new Byte[8];
            // Random.Next(0, 255) excludes its upper bound, so byte 0 is 0 to 254; the generator
            // is seeded with the current millisecond, 0 to 999.
            fullPackage[0] = (Byte)oRandom.Next(0, 255);
            Array.Copy(aData, 0, fullPackage, 2, aData.Length);
            // Only aSendPID[0] keys the frame in the port; StopCommandExecution removes it by that
            // same key.
            oPort.AddSendPackageToDevice(aSendPID[0], fullPackage);

            return new();
        }

        //......................................................................................................
        public override SCommunicationError SendRAW(Byte[] aPID, Byte[] aData)
        {
            // Unlike SendHandsetCommand, copies aData from byte 0 with no random byte and no PID
            // length check: up to eight bytes, zero-padded, and only aPID[0] is used.
            Byte[] fullPackage = new Byte[8];
            Array.Copy(aData, 0, fullPackage, 0, aData.Length);
            oPort.AddSendPackageToDevice(aPID[0], fullPackage);
            return new();
        }
        //......................................................................................................
        public virtual SCommunicationError StopCommandExecution()
        {
            // Same single-PID check as SendHandsetCommand before removing the frame registered
            // under that PID.
            if (aSendPID?.Length != 1)
            {
                return new(ECommunicationError.EE_LinAddressInvalid);
            }
            return StopCommandExecution(aSendPID);
        }
        //......................................................................................................
        public virtual SCommunicationError StopCommandExecution(Byte[] aPID)
        {
            return oPort.RemoveSendPackageToDevice(aPID[0]);
        }
        //......................................................................................................
        public virtual SCommunicationError WakeUpMaster()
        {
            return oPort.WakeUpMaster();
        }

        //......................................................................................................
        public override object Parse(Byte[] aData)
        {
            Byte[] data = new Byte[6];
            // An eight-byte frame drops its random and zero bytes 0 and 1, and a six-byte package
            // is copied unchanged, so ParseRaw always gets the PDP layout.
            if (aData.Length == 8)
            {
                Array.Copy(aData, 2, data, 0, 6);
            }
            else if (aData.Length == 6)
            {
                Array.Copy(aData, 0, data, 0, 6);
            }
            else
            {
                // Any other length returns this message as the result instead of throwing, so
                // callers must check whether the returned object is a string.
                return "Wrong size of packges! (8 or 6 bytes!)";
            }

            return ParseRaw(data);
        }
        //......................................................................................................
        public override Byte[] Parse(IPDPCommand PDPObject)
        {
            // Builds the same frame as SendHandsetCommand without sending it; byte 0 is random on
            // each call, so Up at speed 0x20 gives {r, 0, Up, 0, 0, 0x20, state byte, mask}.
            Byte[] data = PDPObject.RawPackage;
            Byte[] fullPackage = new Byte[8];
            fullPackage[0] = (Byte)oRandom.Next(0, 255);
            Array.Copy(data, 0, fullPackage, 2, data.Length);
            return fullPackage;
        }
        #endregion ------------------------------------------------------------------------------------------

        #region /// - - - - - - - - - - - - - - - - - LOCAL CLASS ATTRIBUTES - - - - - - - - - - - - - - - - -

        private const String C_DEBUG_NAME = "VIRTUALHS_PDP_LIN";
        private ISharedPortWrapperLIN oPort;
        /// <summary>
        /// Single-byte send PID; any other length makes the send and stop calls fail with
        /// EE_LinAddressInvalid.
        /// </summary>
        private Byte[] aSendPID;
        private Byte[] aReceivePID;

        //......................................................................................................
        private readonly Random oRandom = new(System.DateTime.Now.Millisecond);

        #endregion ------------------------------------------------------------------------------------------
    }
}
