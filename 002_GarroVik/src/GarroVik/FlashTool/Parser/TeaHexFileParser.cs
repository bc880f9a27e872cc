using System;
using System.ComponentModel;
using System.IO;
using static GarroVik.FlashTool.Parser.SolleDex;

using GarroVik.FlashTool.FlashData;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.FlashTool.Parser
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class TeaHexFileParser : IHexFileParser
    {
        /// <summary>
        /// The default data object assumes the MISADEX bootloader until a caller supplies its own
        /// FlashData.
        /// </summary>
        public FlashDataAbstract FlashData { get; set; } = new GarroVik.FlashTool.FlashData.FlashData(EBootloader.MISADEX);

        public String FilePath { get; set; } = "";

        public TeaHexFileParser()
        {
        }

        public TeaHexFileParser(String sFilePath)
        {
            FilePath = sFilePath;
        }

        public TeaHexFileParser(ref FlashDataAbstract oFlashDataObject)
        {
            FlashData = oFlashDataObject;
        }

        public TeaHexFileParser(String sFilePath, ref FlashDataAbstract oFlashDataObject)
        {
            FilePath = sFilePath;
            FlashData = oFlashDataObject;
        }

        /// <summary>
        /// This throws if FlashData or its AppHeaderInfoParser is null.
        /// </summary>
        public IAppInfoHeader AppInfoHeader
        {
            get
            {
                return FlashData.AppHeaderInfoParser.AppInfoHeader;
            }
        }

        public EDeviceClasses getSupportedDeviceClasses() //get Supported Features serial interface works with
        {
            return EDeviceClasses.XCPOnLINDevices;
        }

        /// <summary>
        /// TEA CoS2 FlashImages in both LOGIClink and controlbox require
        /// a dedicated FlashTool implementation/strategy.
        /// </summary>
        public EFlashImageType getAvailableFlashImageTypes() //get Supported Features serial interface works with
        {
            return EFlashImageType.Unknown;
        }

        /// <summary>
        /// returns ECommunicationError.OK unless the image cannot be stored
        /// 
        /// This is because checking the content is done anywhere else
        /// </summary>
        public ECommunicationError readHexData(String strHexData) //reads the Hex file and generates the Payload-Array to be send
        {
            // An image given as text has no file, so the path is set to this placeholder; it is
            // what ToString and the flasher later see.
            FilePath = "embedded";

            // The text must be valid Base64. Invalid input throws here, because the conversion
            // sits outside any try.
            Byte[] arrBuffer = Convert.FromBase64String(strHexData);

            return parseBinaryImage(arrBuffer);
        }

        public ECommunicationError readHexData(string strHexData, bool bIgnoreAppHeaderCheck)
        {
            return readHexData(strHexData);
        }

        public ECommunicationError readHexFile(string strPath, bool bIgnoreAppHeaderCheck)
        {
            return readHexFile(strPath);
        }

        public ECommunicationError readHexFile(String strPath)
        {
            FilePath = strPath;
            Byte[] arrBuffer;

            try
            {
                // Read failures such as a missing file or denied access all become
                // FLASHIMAGE_READ_ERROR, and FlashData is left unchanged.
                arrBuffer = File.ReadAllBytes(System.IO.Path.GetFullPath(strPath));
            }
            catch (Exception) { return ECommunicationError.FLASHIMAGE_READ_ERROR; }

            // Contents are not validated here; the bytes are stored as they are and checked
            // elsewhere, as the summary says.
            ECommunicationError retVal = parseBinaryImage(strPath);

            if (retVal == ECommunicationError.OK)
                FlashData.FlashImageData = arrBuffer;

            return retVal;
        }

        private ECommunicationError parseBinaryImage(String sFlashFilePath)
        {
            ECommunicationError retVal = ECommunicationError.OK;

            try
            {
                retVal = ECommunicationError.OK;
            }
            catch (Exception)
            {
                retVal = ECommunicationError.FLASHIMAGE_READ_ERROR;
            }

            return retVal;
        }

        private ECommunicationError parseBinaryImage(Byte[] btarImage)
        {
            ECommunicationError retVal = ECommunicationError.OK;

            try
            {
                this.FlashData.FlashImageData = btarImage;

               
            }
            catch (Exception)
            {
                retVal = ECommunicationError.FLASHIMAGE_READ_ERROR;
            }

            return retVal;
        }

        public override String ToString() //displays a string with information about the loaded Flash-File
        {
            String sText = "";

            try
            {
                // The image is encrypted and not parsed, so only the type and path can be shown.
                sText += "File Type:\tEncrypted TEA Image file (not verified/CRC)\r\n\r\n";
                sText += "File:\t" + FilePath + "\r\n\r\n";
            }
            catch (Exception) 
            {
                sText += "File:\t\t" + FilePath + "\r\n\r\n";
                sText += "No further info available!";
            }

            return sText;
        }
    }
}
