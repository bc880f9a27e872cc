using System;
using System.Linq;

using GarroVik.FlashTool.FlashData;
using GarroVik.Communication.Accessory;
using static GarroVik.Communication.Accessory.LOGIClink;
using GarroVik.Communication.Base.DataTypes;
using System.ComponentModel;
using GarroVik.FlashTool.AppHeader;

namespace GarroVik.FlashTool.Parser
{
    /// <summary>
    /// A parser class for loading a hex file.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LOGIClinkHexFileParser : IHexFileParser
    {
        /// <summary>
        /// Header values filled from the LOGIClink API for files, or mostly zero placeholders for
        /// embedded base64 data.
        /// </summary>
        public struct SLOGIClinkAppHeader
        {
            public Int32 Version;
            public EInterface DeviceInterface;
            public byte MinHWRev;
            public byte MaxHWRev;
            public byte LocalChanges;
            public System.Version AppVersion;
        }

        /// <summary>
        /// Create new instance of the Hexfile parser.
        /// </summary>
        public LOGIClinkHexFileParser()
        {
        }

        /// <summary>
        /// Create new instance of the Hexfile parser and sets the file path.
        /// </summary>
        /// <param name="sFilePath">The file path to use.</param>
        public LOGIClinkHexFileParser(string sFilePath)
        {
            FilePath = sFilePath;
        }

        /// <summary>
        /// Create new instance of the Hexfile parser and passes the already created flash data object.
        /// </summary>
        /// <param name="oFlashDataObject">A flash data object to work on.</param>
        public LOGIClinkHexFileParser(ref FlashDataAbstract oFlashDataObject)
        {
            FlashData = oFlashDataObject;
        }

        /// <summary>
        /// Create new instance of the Hexfile parser, passes the flash data object and sets the file path.
        /// </summary>
        /// <param name="sFilePath">The file path to use.</param>
        /// <param name="oFlashDataObject">A flash data object to work on.</param>
        public LOGIClinkHexFileParser(string sFilePath, ref FlashDataAbstract oFlashDataObject)
        {
            FilePath = sFilePath;
            FlashData = oFlashDataObject;
        }

        /// <summary>
        /// The loaded app info header.
        /// IMPORTANT NOTE: do NOT read app version before reading file!
        /// </summary>
        public IAppInfoHeader AppInfoHeader
        {
            get
            {
                return FlashData.AppHeaderInfoParser.AppInfoHeader;
            }
        }

        /// <summary>
        /// Returns a list of device classess that is supported by the hex file.
        /// It may also return an EDeviceClasses::None if no matching hardware was found.
        /// </summary>
        /// <returns></returns>
        public EDeviceClasses getSupportedDeviceClasses()
        {
            return EDeviceClasses.LOGIClink;
        }

        public SolleDex.EFlashImageType getAvailableFlashImageTypes()
        {
            //We only have application available here!
            return SolleDex.EFlashImageType.APPLICATION;
        }
        /// <summary>
        /// Public get- and setter for the Flash Data object.
        /// </summary>
        public FlashDataAbstract FlashData { get; set; } = new GarroVik.FlashTool.FlashData.FlashData(EBootloader.LOGIClinkAPI);

        public SLOGIClinkAppHeader LOGIClinkAppHeader { get; set; }

        public string FilePath { get; set; } = "";

        /// <summary>
        /// Reads the flash data from a string (hex data string). May return an error.
        /// </summary>
        /// <param name="strHexData">The hex data as string.</param>
        public ECommunicationError readHexData(string strHexData)
        {
            FilePath = "embedded";
            byte[] data = Convert.FromBase64String(strHexData);
            return parseBinaryImage(data);
        }

        public ECommunicationError readHexData(string strHexData, bool bIgnoreAppHeaderCheck)
        {
            return readHexData(strHexData);
        }

        /// <summary>
        /// Loads the flash data from a file (hex file). May return an error.
        /// </summary>
        /// <param name="strPath">The file path to a hex file.</param>
        public ECommunicationError readHexFile(string strPath, bool bIgnoreAppHeaderCheck)
        {
            return readHexFile(strPath);
        }

        /// <summary>
        /// The bytes are read first, so a missing or unreadable file returns READ_ERROR before the
        /// API is called. The image data is stored only after the API accepts the file. FilePath is
        /// set even when the read fails.
        /// </summary>
        public ECommunicationError readHexFile(string strPath)
        {
            FilePath = strPath;
            byte[] imagebyte;
            try
            {
                // The full path resolves relative paths against the current directory.
                imagebyte = System.IO.File.ReadAllBytes(System.IO.Path.GetFullPath(strPath));
            }
            catch (Exception)
            {
                return ECommunicationError.FLASHIMAGE_READ_ERROR;
            }

            ECommunicationError eRetVal = parseBinaryImage(strPath);
            if (eRetVal == ECommunicationError.OK)
                FlashData.FlashImageData = imagebyte;
            return eRetVal;
        }
        /// <summary>
        /// Obtains information from the hex/bin file by the LOGIClink API
        /// </summary>
        /// <param name="sFlashFilePath"></param>
        private ECommunicationError parseBinaryImage(string sFlashFilePath)
        {
            ECommunicationError errorStatus = ECommunicationError.OK;

            EInterface devInterface = EInterface.LOGIClink_Core;
            UInt32 version = 0;
            byte LocalChanges = 0;
            byte MinHWRev = 0;
            byte MaxHWRev = 0;
            System.Version AppVersion = new System.Version();
            try
            {
                // Header fields are replaced only on success. On error the previous
                // LOGIClinkAppHeader stays in place.
                if (!LOGIClink.GetFWFileInfo(sFlashFilePath, out devInterface, out version, out LocalChanges, out MinHWRev, out MaxHWRev, out AppVersion).IsError)
                {
                    // version is unsigned, so a value above Int32.MaxValue becomes negative in
                    // this cast.
                    SLOGIClinkAppHeader tmpAppHeader = new SLOGIClinkAppHeader
                    {
                        Version = (int)version,
                        DeviceInterface = devInterface,
                        MinHWRev = MinHWRev,
                        MaxHWRev = MaxHWRev,
                        LocalChanges = LocalChanges,
                        AppVersion = AppVersion
                    };
                    LOGIClinkAppHeader = tmpAppHeader;
                    errorStatus = ECommunicationError.OK;
                }
                else
                {
                    errorStatus = ECommunicationError.FLASHIMAGE_READ_ERROR;
                }
            }
            catch (Exception)
            {
                errorStatus = ECommunicationError.FLASHIMAGE_READ_ERROR;
            }

            return errorStatus;
        }

        /// <summary>
        /// Only the first byte is taken, as the device interface. Every other header field is set
        /// to zero. An empty array throws, and the exception is returned as READ_ERROR.
        /// </summary>
        private ECommunicationError parseBinaryImage (byte[] btarImage)
        {
            ECommunicationError errorStatus = ECommunicationError.OK;
            try
            {
                SLOGIClinkAppHeader tmpAppHeader = new SLOGIClinkAppHeader
                {
                    Version = 0,
                    DeviceInterface = (EInterface)btarImage[0],
                    MinHWRev = 0,
                    MaxHWRev = 0,
                    LocalChanges = 0,
                    AppVersion = new Version(0, 0, 0, 0)
                };

                LOGIClinkAppHeader = tmpAppHeader;
                FlashData.FlashImageData = btarImage;
            }
            catch (Exception)
            {
                errorStatus = ECommunicationError.FLASHIMAGE_READ_ERROR;
            }
            return errorStatus;
        }


        /// <summary>
        /// Returns a string representation of the current data for log or debug purpose.
        /// </summary>
        /// <returns>The current data as string.</returns>
        public override string ToString()
        {
            string resultString = "";
            try
            {
                resultString += "File Type:\tEncrypted LOGIClink BIN Image file (not verified/CRC)\r\n\r\n";
                resultString += "File:\t" + FilePath + "\r\n\r\n";
                resultString += "Device/Interface:\t\t";
                // Undefined interface values are shown as the raw number with a note, and defined
                // ones as the name followed by the number.
                resultString += (!Enum.IsDefined(typeof(EInterface), LOGIClinkAppHeader.DeviceInterface)) ? ((int)LOGIClinkAppHeader.DeviceInterface).ToString() + " (Enum not defined)" : LOGIClinkAppHeader.DeviceInterface.ToString() + " (" + ((int)LOGIClinkAppHeader.DeviceInterface).ToString() + ")";
                resultString += "\r\n";
                resultString += "AppVersion:\t\t" + (LOGIClinkAppHeader.AppVersion != null ? LOGIClinkAppHeader.AppVersion.ToString() : "") + "\r\n";
                resultString += "Version:\t\t\t" + LOGIClinkAppHeader.Version.ToString() + "\r\n";
                resultString += "Supported HW Rev.:\t" + "Rev. " + LOGIClinkAppHeader.MinHWRev.ToString() + " up to Rev. " + LOGIClinkAppHeader.MaxHWRev.ToString() + "\r\n";
                resultString += "Local Changes:\t\t" + LOGIClinkAppHeader.LocalChanges.ToString() + "\r\n";
            }
            catch (Exception)
            {
                // Only reached if something in the try block throws. The partial text built so far
                // is kept, and the path and fallback message are appended after it.
                resultString += "File:\t\t" + FilePath + "\r\n\r\n";
                resultString += "No further info available!";
            }

            return resultString;
        }
    }
}
