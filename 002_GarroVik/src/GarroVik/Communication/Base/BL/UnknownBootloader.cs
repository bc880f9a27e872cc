using System;
using System.ComponentModel;
using System.Threading;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Base.BL
{
    /// <summary>
    /// Base of every bootloader class (LD, MISADEX, Cypress, STM32 ...). Used as is for a bootloader
    /// that answered but whose protocol is not known yet (Communication.GetConnectedBootloader): it holds
    /// the port, the timeouts and retries, the progress delegates and the version info; the protocol
    /// classes override the transfer and identification methods.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownBootloader : IBootloader
    {
        #region Variables

        protected const int TIMEOUT_READ = 1000;
        protected const int TIMEOUT_WRITE = 1000;
        protected const int RECEIVE_THREAD_SLEEP_TIME = 1;

        protected internal int iTimeoutRead = TIMEOUT_READ;
        protected internal int iTimeoutWrite = TIMEOUT_WRITE;
        protected int iTransferRetriesData = 3;
        protected int iTransferRetriesRawPacket = 3;
        /// <summary>Number of the device in a multicast set; shown in the progress texts when HasDeviceNumber.</summary>
        protected int iDeviceNumber = -1;
        private int iSavedReadTimeout = -1;

        #endregion

        #region Constructors

        protected UnknownBootloader()
        {
        }

        public UnknownBootloader(IPortWrapper oSerialInterfaceInstance)
        {
            this.Serial = oSerialInterfaceInstance;
        }

        public UnknownBootloader(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate)
            : this(oSerialInterfaceInstance)
        {
            this.InfoUpdateDelegate = dInfoUpdate;
            this.PercentageUpdate = dPercentageUpdate;
        }

        #endregion

        #region Properties

        public IPortWrapper Serial { get; protected set; }

        public IPortWrapper Port => this.Serial;

        public Action<string> InfoUpdateDelegate { get; set; }

        public Action<int> PercentageUpdate { get; set; }

        /// <summary>Same delegate as PercentageUpdate (name of the protocol classes).</summary>
        public Action<int> PercentageUpdateDelegate
        {
            get { return this.PercentageUpdate; }
            set { this.PercentageUpdate = value; }
        }

        /// <summary>Pages that hold only 0xFF are flashed too (else skipped).</summary>
        public bool FlashEmptyPages { get; set; }

        /// <summary>Flash address that page number 0 stands for.</summary>
        public int BaseAddressForPageNum { get; set; }

        public bool HasDeviceNumber => this.iDeviceNumber >= 0;

        public int MaxDataSize { get; set; } = 64;

        public virtual int ReadTimeout
        {
            get { return this.iTimeoutRead; }
            set { this.iTimeoutRead = value; }
        }

        public virtual int WriteTimeout
        {
            get { return this.iTimeoutWrite; }
            set { this.iTimeoutWrite = value; }
        }

        public int TransferRetriesRawPacket
        {
            get { return this.iTransferRetriesRawPacket; }
            set { this.iTransferRetriesRawPacket = value; }
        }

        public int TransferRetriesData
        {
            get { return this.iTransferRetriesData; }
            set { this.iTransferRetriesData = value; }
        }

        public StructBootloaderInfo BootloaderVersionInfo { get; set; }

        public virtual byte AddressOffset => 0;

        public byte[] SendAddressPPPMulticast { get; set; } = new byte[0];

        public byte[] ReceiveAddressPPPMulticast { get; set; } = new byte[0];

        #endregion

        #region Progress

        protected internal void DoInvokeInfoUpdate(string sInfo)
        {
            this.InfoUpdateDelegate?.Invoke(sInfo);
        }

        protected internal void DoInvokePercentageUpdate(int iPercent)
        {
            this.PercentageUpdate?.Invoke(Math.Max(0, Math.Min(100, iPercent)));
        }

        #endregion

        #region Helpers

        /// <summary>Waits until iBytesToReceive bytes are buffered; the elapsed ms, or -1 after the read timeout.</summary>
        protected internal virtual long WaitForBytesReceived(int iBytesToReceive)
        {
            DateTime dtStart = DateTime.Now;
            while (this.Serial.BytesToRead < iBytesToReceive)
            {
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME);
                if ((DateTime.Now - dtStart).TotalMilliseconds >= this.iTimeoutRead)
                {
                    return -1;
                }
            }
            return (long)(DateTime.Now - dtStart).TotalMilliseconds;
        }

        /// <summary>True when aFlashData[iStartOffset..+iLength) holds a byte other than 0xFF.</summary>
        protected static bool CheckForNonFF(byte[] aFlashData, int iStartOffset, int iLength)
        {
            for (int i = iStartOffset; i < iStartOffset + iLength; i++)
            {
                if (aFlashData[i] != 0xFF) return true;
            }
            return false;
        }

        /// <summary>16-bit sum of the first iLength bytes (additional checksum of the LD CAN frames).</summary>
        protected static int CalculateAdditionalCheckSum(byte[] aData, int iLength)
        {
            int iSum = 0;
            for (int i = 0; i < iLength; i++)
            {
                iSum = (iSum + aData[i]) & 0xFFFF;
            }
            return iSum;
        }

        /// <summary>CRC-16/XMODEM style (polynomial 0x1021, not reflected) over the first iLength bytes, starting with iStartValue.</summary>
        protected static ushort CalculateCRC16XMODE1021(byte[] aData, int iLength, int iStartValue)
        {
            return CalculateChecksumCRC16CCITT(aData, 0, iLength, iStartValue);
        }

        /// <summary>CRC-16/X-25 (reflected polynomial 0x8408, start 0xFFFF, final xor 0xFFFF) over iLength bytes from iStart.</summary>
        protected static int CalculateChecksumCRC16X25(byte[] aData, int iStart, int iLength)
        {
            ushort uiCrc = 0xFFFF;
            for (int i = iStart; i < iStart + iLength; i++)
            {
                uiCrc ^= aData[i];
                for (int b = 0; b < 8; b++)
                {
                    uiCrc = (ushort)(((uiCrc & 0x0001) != 0) ? ((uiCrc >> 1) ^ 0x8408) : (uiCrc >> 1));
                }
            }
            return (ushort)~uiCrc;
        }

        #endregion

        #region IDevice

        /// <summary>Opens the port if it is closed.</summary>
        public virtual SCommunicationError InitSerialInterface()
        {
            if (this.Serial == null)
            {
                return new SCommunicationError(ECommunicationError.PORT_NOT_OPEN);
            }
            try
            {
                if (!this.Serial.IsOpen)
                {
                    this.Serial.Open();
                }
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.PORT_NOT_OPEN, e);
            }
        }

        public virtual SCommunicationError Connect()
        {
            SCommunicationError oError = InitSerialInterface();
            if (oError.IsError) return oError;
            return IsAlive() ? new SCommunicationError(ECommunicationError.NO_ERROR) : new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
        }

        public virtual SCommunicationError Disconnect()
        {
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>An unknown bootloader answers to nothing it could be asked.</summary>
        public virtual bool IsAlive()
        {
            return IsOnline();
        }

        /// <summary>The bootloader answers its info request (a bootloader whose protocol is not known answers none).</summary>
        protected virtual bool IsOnline()
        {
            try
            {
                return !GetBootloaderInfo(out StructBootloaderInfo _, this.ReadTimeout).IsError;
            }
            catch (Exception)
            {
                return false;
            }
        }

        #endregion

        #region IBootloader

        public bool SetTimeout(int intTimeout)
        {
            if (this.iSavedReadTimeout < 0) this.iSavedReadTimeout = this.ReadTimeout;
            this.ReadTimeout = intTimeout;
            return true;
        }

        public bool RestoreTimeout()
        {
            if (this.iSavedReadTimeout < 0) return false;
            this.ReadTimeout = this.iSavedReadTimeout;
            this.iSavedReadTimeout = -1;
            return true;
        }

        public bool GetVersion(out Version oBootloaderVersion)
        {
            return GetVersion(out oBootloaderVersion, out StructBootloaderInfo _);
        }

        public bool GetVersion(out StructBootloaderInfo oBootloaderInfo)
        {
            return GetVersion(out Version _, out oBootloaderInfo);
        }

        public bool GetVersion(out Version oBootloaderVersion, out StructBootloaderInfo oBootloaderInfo)
        {
            SCommunicationError oError = GetBootloaderInfo(out oBootloaderInfo);
            oBootloaderVersion = oBootloaderInfo.SWVersion;
            return !oError.IsError;
        }

        public virtual SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo)
        {
            return GetBootloaderInfo(out oBootloaderInfo, this.ReadTimeout);
        }

        public virtual SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout)
        {
            oBootloaderInfo = this.BootloaderVersionInfo;
            return new SCommunicationError(ECommunicationError.BOOTLOADER_NOT_SUPPORTED);
        }

        public virtual EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.Unknown;
        }

        public virtual SCommunicationError DownloadKeySetEncrytped(byte[] bArray)
        {
            return new SCommunicationError(ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED);
        }

        public virtual SCommunicationError StartApplication()
        {
            return new SCommunicationError(ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED);
        }

        public virtual bool SetAddress(byte aAddress)
        {
            return false;
        }

        #endregion

        /// <summary>CRC-16/CCITT (polynomial 0x1021) over iLength bytes of aData from iStart, starting with uiStartValue, as the LD bootloaders check it.</summary>
        public static ushort CalculateChecksumCRC16CCITT(byte[] aData, int iStart, int iLength, int uiStartValue)
        {
            ushort uiCrc = (ushort)uiStartValue;
            for (int i = iStart; i < iStart + iLength; i++)
            {
                uiCrc ^= (ushort)(aData[i] << 8);
                for (int b = 0; b < 8; b++)
                {
                    uiCrc = (ushort)(((uiCrc & 0x8000) != 0) ? ((uiCrc << 1) ^ 0x1021) : (uiCrc << 1));
                }
            }
            return uiCrc;
        }

        public override string ToString()
        {
            return GetDeviceType().ToString();
        }
    }
}
