/*
 * Adapts a DORTERIO virtual handset so that its commands go through an XCP-over-UART control box
 * held in oXCPDAQDevice. Connect only connects that box, which must already be open, and retries a
 * few times; Disconnect passes the call on and turns exceptions into error values.
 * SendHandsetCommand puts byte 0xC7 in front of each payload and transfers it, and
 * UseXcpDaqWhileDriving decides which transfer call is used. The device comes from the
 * two-argument constructor or the XCPDAQDevice setter. The parameterless constructor leaves it
 * null, so until a device is set, IsAlive returns false and SendHandsetCommand returns a
 * null-reference error. The debug helpers wrap every message in a Lazy string tagged with this
 * class's name and the thread ID.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.UART.Base;
using GarroVik.Communication.Wrapper.Interfaces;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.VirtualHandset.DORTERIO
{
    //-------------------------------------------------------------------------
    public class DORTERIOVirtualHandsetXCP : DORTERIO.DORTERIOVirtualHandset
    {
        /// <summary>
        /// Passed as the source name for every log entry written by this class.
        /// </summary>
        private static string C_DEBUG_NAME = "VIRTUALHS_DORTERIO_XCP";

        /// <summary>
        /// The only channel for all traffic. It is null after the parameterless constructor until
        /// XCPDAQDevice is assigned.
        /// </summary>
        private UnknownXCPOnUARTControlbox oXCPDAQDevice;

        // ====================================================================================================
        // DEBUG
        // ====================================================================================================
        #region DEBUG

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, System.Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // Instance messages are forwarded with a null port, so they never carry a port
            // identifier.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1
            )
        {
            // The finished string is wrapped in a Lazy so that both overloads share one logging
            // path.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => {
                return s;
            }), iDebugLevel, port,
            e,
            filePath,
            memberName,
            callingLineNum);
        }
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1
            )
        {
            // The source name and thread ID are also deferred through Lazy, like the message
            // itself.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => {
                return DORTERIOVirtualHandsetXCP.C_DEBUG_NAME;
            }), new Lazy<string>(() => {
                return Communication.GetThreadID();
            }), s, iDebugLevel, port, e,
            filePath,
            memberName,
            callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex text is built inside the Lazy. BitConverter.ToString joins bytes with
            // hyphens, so "Rx" with {0x01, 0xAB} becomes "Rx : 01-AB", and null or empty data
            // becomes "Rx : null|empty".
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty"); }), iDebugLevel, null, null,
            filePath,
            memberName,
            callingLineNum);
        }
        #endregion DEBUG


        // ####################################################################################################
        // HANDSET INTERFACE
        // ####################################################################################################  
        #region Handset Interface

        /// <summary>
        /// Erstellt ein neues Objekt, welches für die Kommunikation mit Handsets mittels DORTERIO-Protokoll verwendet werden kann. Initial muss mittels Connect(...) eine Verbindung hergestellt werden.
        /// </summary>
        public DORTERIOVirtualHandsetXCP() : base()
        {
        }
        /// <summary>
        /// Erstellt ein neues Objekt, welches für die Kommunikation mit Handsets mittels DORTERIO-Protokoll verwendet werden kann.
        /// </summary>
        public DORTERIOVirtualHandsetXCP(UnknownXCPOnUARTControlbox oXCPDevice, bool UseXcpDaqWhileDriving) : base()
        {
            this.oXCPDAQDevice = oXCPDevice;
            this.UseXcpDaqWhileDriving = UseXcpDaqWhileDriving;

        }

        /// <summary>
        /// Tries up to 4 times and sleeps 100 ms after each failure, including the last one. Four
        /// failures therefore add 400 ms of sleep and return the last error. The first success
        /// stops the loop and returns that result. The method dereferences oXCPDAQDevice without a
        /// null check, so a device must be set first.
        /// </summary>
        internal SCommunicationError ConnectXCPDAQDevice()
        {
            SCommunicationError lRetVal = new SCommunicationError();
            const int cMaxNofRetries = 4;
            const int cDelayMs = 100;

            ShowAndLogDebugMessage("ConnectXCPDAQDevice()", EDebugLevel.VERBOSE);
            // Normal mode is used only for the connect attempts.
            this.oXCPDAQDevice.ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.Normal;
            for (int i = 0; i < cMaxNofRetries; i++)
            {
                lRetVal = oXCPDAQDevice.Connect();
                if (!lRetVal.IsError)
                {
                    break;
                }
                Thread.Sleep(cDelayMs);
            }
            // UserDefined mode is restored after the loop, whether the connection succeeded or
            // not.
            this.oXCPDAQDevice.ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.UserDefined;
            return lRetVal;
        }
        /// <summary>
        /// Baut eine Kommunikationsverbindung mit der Gegenseite auf. Solange im Anschluss SendHandsetCommand verwendet
        /// wird, ist keine weiterer Aufruf von Connect notwendig.
        /// </summary>
        /// <param name="ComPort"></param>
        /// <returns></returns>
        public override SCommunicationError Connect(string ComPort)
        {
            //XCP Controlbox must be open before DORTERIOVirtualHandsetXCP.Connect is called
            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            // ComPort is not passed on; the connection uses whatever port the already-open control
            // box has.
            return ConnectXCPDAQDevice();
        }
        //-------------------------------------------------------------------------
        /// <summary>
        /// Trennt die Verbindung<para/>
        /// </summary>
        public override SCommunicationError Disconnect()
        {
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            try
            {
                return (this.oXCPDAQDevice.Disconnect());
            }
            catch (Exception e)
            {
                // An exception becomes an Exception_Disconnect error that carries the exception,
                // so callers always get a result value.
                return (new SCommunicationError(ECommunicationError.Exception_Disconnect, e));
            }
        }

        /// <summary>
        /// Sendet XCPUARTWakeupStimuli und liefert true, falls ein TL_CMD_CONNECT fehlerfrei gesendet werden konnte, ansonsten false
        /// Die Methode blockiert nicht und gibt auch den Kommunikationsstatus als Fehlerwert zurück
        /// Zweck dieser Methode ist, eine bestehende Kommunikationsverbindung optisch mittels blinkender LEDs zu signalisieren
        /// </summary>
        /// <returns></returns>
        public bool IsAlive(bool SendWakeUpBurst)
        {
            bool lRetVal = false;
            // Without a device, the method returns false and no traffic is sent.
            if (this.oXCPDAQDevice != null)
            {
                lRetVal = this.oXCPDAQDevice.IsAlive(SendWakeUpBurst);
            }
            return (lRetVal);
        }

        public override SCommunicationError SendHandsetCommand(byte[] aDataToSend)
        {
            SCommunicationError lRetVal = new SCommunicationError();
            // The response lands only in this local; callers get just the error status.
            byte[] bHandsetCommandResponse = new byte[1];

            if (this.oXCPDAQDevice != null)
            {
                // Example: payload {0x00, 0x05} becomes {0xC7, 0x00, 0x05}. aDataToSend must not
                // be null, because its Length is read here.
                byte[] abDataXCP = new byte[aDataToSend.Length + 1];
                abDataXCP[0] = 0xC7;
                System.Array.Copy(aDataToSend, 0, abDataXCP, 1, aDataToSend.Length);
                if (this.UseXcpDaqWhileDriving)
                {
                    // The flag is true only around this one transfer and is reset right after, so
                    // later transfers clear the buffer as usual.
                    this.oXCPDAQDevice.DontClearBuffer = true;
                    lRetVal = this.oXCPDAQDevice.TransferDataTransferDataTimeoutWait(abDataXCP, out bHandsetCommandResponse, 0);
                    this.oXCPDAQDevice.DontClearBuffer = false;
                }
                else
                {
                    lRetVal = this.oXCPDAQDevice.TransferData(abDataXCP, out bHandsetCommandResponse, 1);
                }
            }
            else
            {
                // A missing device is reported as an error value instead of being thrown.
                lRetVal = new SCommunicationError(ECommunicationError.Exception_NullReference);
            }

            return (lRetVal);
        }

        #endregion Handset Interface


        /// <summary> 
        /// Gets or sets if XCP-DAQ shall run on the bus while handset is driving 
        /// </summary>
        public bool UseXcpDaqWhileDriving { get; set; }

        /// <summary>
        /// The setter swaps the device without connecting it, so Connect must be called again
        /// afterwards.
        /// </summary>
        public GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox XCPDAQDevice
        {
            get { return this.oXCPDAQDevice; }
            set { this.oXCPDAQDevice = value; }
        }

        /// <summary>
        /// Plain storage; nothing in this class reads it.
        /// </summary>
        public override int DisplayDigits
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the protocol type (DORTERIO 3.0 / DORTERIO 3.1 LS)
        /// </summary>
        public override bool ProtocolSerial
        {
            get
            {
                // This transport always reports false.
                return false;
            }
        }
    }
}
