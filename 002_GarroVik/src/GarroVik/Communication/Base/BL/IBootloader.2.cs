using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.BL.DataTypes;
using System.ComponentModel;

namespace GarroVik.Communication.Base.BL
{
    /// <summary>
    /// Interface for using Bootloaders
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public interface IBootloader : IDevice
    {
        #region Methods

        /// <summary>
        /// Change communication timeout dynamically 
        /// Setter/Getter have to be implemented first
        /// </summary>
        bool SetTimeout (int intTimeout);
        /// <summary>
        /// Returns the timeout to the value in effect before SetTimeout, so calls should be paired.
        /// </summary>
        bool RestoreTimeout ();

        /// <summary>
        /// Gets the version of the bootloader
        /// </summary>
        bool GetVersion (out System.Version oBootloaderVersion);
        bool GetVersion (out StructBootloaderInfo oBootloaderInfo);
        bool GetVersion (out System.Version oBootloaderVersion, out StructBootloaderInfo  oBootloaderInfo);
        /// <summary>
        /// The overload with iTimeout lets slow bootloaders answer without changing ReadTimeout
        /// permanently.
        /// </summary>
        SCommunicationError GetBootloaderInfo (out StructBootloaderInfo oBootloaderInfo);
        SCommunicationError GetBootloaderInfo (out StructBootloaderInfo oBootloaderInfo, int iTimeout);

        /// <summary>
        /// Returns a flag class, so callers can test membership in groups such as
        /// ALL_SERIALPORT_BOOTLOADER.
        /// </summary>
        EBootloaderClasses GetDeviceType();

        /// <summary>
        /// Downloads an android key to the FASTLIN flash
        /// </summary>
        /// <param name="bArray">Byte array containing the android key</param>
        SCommunicationError DownloadKeySetEncrytped(byte[] bArray);

        /// <summary>
        /// Starts the application/jumps to app.
        /// </summary>
        SCommunicationError StartApplication ();

        /// <summary>
        /// Selects which bus node the bootloader addresses; AddressOffset relates logical to bus
        /// addresses.
        /// </summary>
        bool SetAddress(byte aAddress);
        #endregion

        #region Properties
        System.Action<string> InfoUpdateDelegate
        {
            get; set;
        }

        System.Action<int> PercentageUpdate
        {
            get; set;
        }

        IPortWrapper Port
        {
            get;
        }

        /// <summary>
        /// Upper bound for the payload of one data packet; larger transfers must be split.
        /// </summary>
        int MaxDataSize
        {
            get; set;
        }

        int ReadTimeout
        {
            get; set;
        }

        int WriteTimeout
        {
            get; set;
        }

        /// <summary>
        /// Retries for a single raw packet, separate from the retries of a whole data transfer.
        /// </summary>
        int TransferRetriesRawPacket
        {
            get; set;
        }

        int TransferRetriesData
        {
            get; set;
        }

        StructBootloaderInfo BootloaderVersionInfo
        {
            get; set;
        }

        byte AddressOffset
        {
            get;
        }

        /// <summary>
        /// PPP multicast addresses let one frame reach several bootloaders at once.
        /// </summary>
        byte [] SendAddressPPPMulticast
        {
            get; set;
        }

        byte [] ReceiveAddressPPPMulticast
        {
            get; set;
        }
        #endregion
    }
}
