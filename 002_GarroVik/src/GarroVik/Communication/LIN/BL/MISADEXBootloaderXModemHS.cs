/*
 * Defines a high-speed MISADEX XModem bootloader variant for LIN that takes its flow from
 * UnknownMISADEXBootloaderOnLIN. It supplies its own flash-phase values of 20000 baud, a read
 * timeout of 30 and a write timeout of 20. It also replaces the timeout recalculation with one
 * that uses a single fixed minimum. Constructors forward unchanged to the base, and the finalizer
 * calls Disconnect and ignores any exception. Debug messages go through a static overload that
 * adds this variant's tag and the thread ID and defers the text in a Lazy.
 */
using System;
using System.ComponentModel;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.Communication.Base;

namespace GarroVik.Communication.LIN.BL
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class MISADEXBootloaderXModemHS : UnknownMISADEXBootloaderOnLIN
    {
        #region constructor/destructor
        /// <summary>
        /// Explicitly forwarding the caller-info values keeps the real call site in the log instead
        /// of this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
            [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port,
            Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath,
                memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port,
            Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            S_DEBUG.ShowAndLogDebugMessage(new Lazy<string>(() => { return C_DEBUG_NAME; }),
                new Lazy<string>(() => { return S_DEBUG.GetThreadID(); }), s, iDebugLevel, port, e, filePath, memberName,
                callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Hex formatting is deferred to the lambda; e.g. {0x10, 0x02} is logged as "10-02",
            // and null or empty data as "null|empty".
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => { return s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty"); }),
                iDebugLevel,
                Serial, null, filePath, memberName, callingLineNum);
        }

        public MISADEXBootloaderXModemHS(ISharedPortWrapperLIN oSerialInterfaceInstance, byte bNodeAddress) : base(
            oSerialInterfaceInstance, bNodeAddress)
        {
        }

        public MISADEXBootloaderXModemHS(ISharedPortWrapperLIN oSerialInterfaceInstance, byte bNodeAddress,
            Action<string> dInfoUpdate, Action<int> dPercentageUpdate) :
            base(oSerialInterfaceInstance, bNodeAddress, dInfoUpdate, dPercentageUpdate)
        {
        }

        public MISADEXBootloaderXModemHS(ISharedPortWrapperLIN oSerialInterfaceInstance, 
            Action<string> dInfoUpdate, Action<int> dPercentageUpdate) :
            base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
        }

        /// <summary>
        /// The empty catch stops an exception from Disconnect from leaving the finalizer thread,
        /// where it would terminate the process.
        /// </summary>
        ~MISADEXBootloaderXModemHS()
        {
            try
            {
                this.Disconnect();
            }
            catch (Exception)
            {
            }
        }
        #endregion
        #region properties

        /// <summary>
        /// Tag passed to S_DEBUG for every log line from this variant.
        /// </summary>
        private static string C_DEBUG_NAME = "MISADEX_BL_XMODEM_HS";

        #endregion

        /// <summary>
        /// These overrides take the place of the base flash-phase values, and their setters allow
        /// changes after construction.
        /// </summary>
        internal override int FlashBaudRate { get; set; } = 20000;
        internal override int FlashReadTimeout { get; set; } = 30;
        internal override int FlashWriteTimeout { get; set; } = 20;

        /// <summary>
        /// The block size and bLastRunWasRead are ignored, so the timeouts do not scale with the
        /// transfer; e.g. a 1024-byte block with iMinTime 50 sets both the read and write timeout
        /// to 50. The values are applied to LINSerial, not to Serial.
        /// </summary>
        protected override void RecalcTimeoutForTranferData(int iFlashBlockSize, bool bLastRunWasRead, int iMinTime)
        {
            this.LINSerial.ReadTimeout = iMinTime;
            this.LINSerial.WriteTimeout = iMinTime;
        }
    }
}
