/*
 * Loads a flash image container stored as XML, from a file or from an XML string, and turns its
 * image elements into flash data objects. readHexFile deserializes the file, writes it back to XML
 * text and passes that text to readHexData, so both entry points build data through the same
 * routine. readHexData makes the first image element the root FlashData and appends every later
 * element to its AdditionalDataBlocks. The container and FlashData are shared state that
 * AppInfoHeader, BootloaderOnly, getSupportedDeviceClasses, getAvailableFlashImageTypes and
 * ToString read afterwards. Read and parse failures are returned as ECommunicationError values.
 */
using System;
using System.Linq;
using System.Text;

using System.IO;
using System.Xml.Serialization;
using System.ComponentModel;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.FlashData;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.CB;

namespace GarroVik.FlashTool.Parser
{
    /// <summary>
    /// This class start parsing the JosFile, returns the application and flash data object, which it has understood.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class SolleDex : IHexFileParser
    {
 
        /// <summary>
        /// Several names share one value: BINARY equals BINARY_BASE64 (2), and TEA, ENCRYPTED and
        /// ENCRYPTED_BASE64 all equal TEA_BASE64 (3), so Enum.ToString on such a value may print
        /// any of the aliased names.
        /// </summary>
        public enum EFlashImageFormat
        {
            Unknown = 0x00,
            /// <summary>
            /// NONE is -1 and stays distinct from Unknown, which is 0.
            /// </summary>
            NONE = -1,
            INTELHEX = 1,
            BINARY_BASE64 = 2,
            BINARY = BINARY_BASE64,
            TEA_BASE64 = 3,
            TEA = TEA_BASE64,
            ENCRYPTED = TEA_BASE64,
            ENCRYPTED_BASE64 = TEA_BASE64,
            CYPRESS = 4,
        }

        /// <summary>
        /// Bit flags, so types combine with |; for example APPLICATION | BOOTLOADER is 3.
        /// </summary>
        [FlagsAttribute]
        public enum EFlashImageType
        {
            Unknown = 0x00,
            APPLICATION = 1 << 0,
            BOOTLOADER = 1 << 1,
            INITSECTION = 1 << 2,
            FACTORY_PARAM = 1 << 3,
            GLOBAL_PARAM = 1 << 4
        }

        //Instanztiate Flashimagecontainerfile
        private FlashImageContainerFile flashImageContainerFile;
        /// <summary>
        /// readHexFile sets this once the file has loaded; readHexData leaves it unchanged.
        /// </summary>
        public string FilePath{get; set; } = "";
        /// <summary>
        /// Initializes a new instance of the <see cref="SolleDex"/> class.
        /// </summary>
        public SolleDex() { }

        /// <summary>
        /// Container File for jos Flash process
        /// </summary>
        public FlashImageContainerFile FlashContainerFile { get { return flashImageContainerFile; } }

        public IAppInfoHeader AppInfoHeader
        {
            get
            {
                try
                {
                    // The container is null until readHexData or readHexFile has run.
                    if (flashImageContainerFile != null)
                    {
                        //if Appheader is not supported directly append
                        //the generic approach
                        if (flashImageContainerFile.FlashImageList[0].AppHeader?.AppHeaderParser == null)
                        {
                            // Only the first FlashImageList entry supplies the header; an empty
                            // list throws, and the catch below also answers with the not-supported
                            // header.
                            return new AppInfoHeaderNotSupported();
                        }
                        //other directly return the appinfo
                        return flashImageContainerFile.FlashImageList[0].AppHeader.AppHeaderParser.AppInfoHeader;
                    }

                    return new AppInfoHeaderNotSupported();
                }
                catch (Exception)
                {
                    return new AppInfoHeaderNotSupported();
                }

            }
        }

        public FlashDataAbstract FlashData { get; set; }

        /// <summary>
        /// True only when FlashData is a FlashDataJos marked as bootloader and every additional
        /// block that is a FlashDataJos is a bootloader too; blocks of other types are skipped. A
        /// bootloader root with one application block gives false.
        /// </summary>
        public bool BootloaderOnly
        {
            get
            {
                FlashDataJos tmpFlashData = FlashData as FlashDataJos;
                if(tmpFlashData != null)
                {
                    if(!tmpFlashData.IsBootloader)
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
                
                // A null block list counts as having no further blocks.
                if(tmpFlashData.AdditionalDataBlocks != null)
                {
                    foreach (FlashDataAbstract item in tmpFlashData.AdditionalDataBlocks)
                    {
                        FlashDataJos tmpFlashDataBlock = item as FlashDataJos;
                        if(tmpFlashDataBlock != null)
                        {
                            if(!tmpFlashDataBlock.IsBootloader)
                            {
                                return false;
                            }
                        }
                    }
                }
                return true;
            }
        }

        /// <summary>
        /// Return the application flash data.
        /// </summary>
        /// <param name="strHexData"></param>
        /// <returns></returns>
        public ECommunicationError readHexData(string strHexData)
        {
            return readHexData(strHexData, false);
        }

        public ECommunicationError readHexData(string strHexData, bool bIgnoreAppHeaderCheck)
        {
            ECommunicationError errorStatus = ECommunicationError.OK;
            try
            {
                // A new container replaces the old one before parsing; if parsing fails, this
                // empty container remains while FlashData keeps its previous value.
                flashImageContainerFile = new FlashImageContainerFile();
                //Parse XML
                if (ParseRawXML(strHexData, ref flashImageContainerFile))
                {
                    // The nested lists are flattened: two list entries with two images each give
                    // one root object plus three additional blocks, each carrying the header
                    // parser of its own list entry.
                    bool first = true;
                    foreach (FlashImageContainerFile.FlashImageDataType item in flashImageContainerFile.FlashImageList)
                    {
                        foreach (FlashImageContainerFile.FlashImageElement flashImage in item.FlashImageData)
                        {
                            //Check the decoded flash image
                            if (flashImage.ImageBinary == null || flashImage.ImageBinary.Length == 0)
                            {
                                try
                                {
                                    // An element without ImageBinary must carry a non-empty
                                    // CypressFlashImage; with the non-short-circuit | a null list
                                    // throws on Count, and the catch returns the same parsing
                                    // error.
                                    if (flashImage.CypressFlashImage == null | flashImage.CypressFlashImage.Count == 0)
                                    {
                                        return ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                                    }
                                }
                                catch (Exception)
                                {
                                    return ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                                }

                            }
                            // An early return above leaves FlashData built only from the elements
                            // that came before the failing one.
                            if (first)
                            {
                                FlashData = new FlashDataJos(flashImage.Type, flashImage.Format, flashImage.ImageBinary, flashImage.AddressStart, flashImage.AddressEnd,
                                    flashImage.CypressFlashImage, item.AppHeader?.AppHeaderParser);
                                first = false;
                            }
                            else
                            {
                                FlashData.AdditionalDataBlocks.Add(new FlashDataJos(flashImage.Type, flashImage.Format, flashImage.ImageBinary, flashImage.AddressStart, flashImage.AddressEnd,
                                    flashImage.CypressFlashImage, item.AppHeader?.AppHeaderParser));
                            }
                        }
                    }

                    // An empty FlashImageList also returns OK here, without setting FlashData.
                    return errorStatus;
                }
                else
                {
                    errorStatus = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }
            }
            catch (Exception)
            {
                errorStatus = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
            }
            return errorStatus;
        }


        /// <summary>
        /// Loads the flash data from a file (hex file). May return an error.
        /// </summary>
        /// <param name="strPath">The file path to a hex file.</param>
        public ECommunicationError readHexFile(string strPath, bool bIgnoreAppHeaderCheck)
        {
            ECommunicationError errorStatus = ECommunicationError.OK;
            try
            {
                // This container is replaced again inside readHexData when the re-serialized XML
                // is parsed.
                flashImageContainerFile = new FlashImageContainerFile();
                //Check if we can load the file
                if (LoadRawFile(strPath, ref flashImageContainerFile))
                {
                    // The path is kept as soon as the file loads, even if the second parse then
                    // fails.
                    FilePath = strPath;
                    string sXml = "";
                    if (BuildRawXML(ref sXml, flashImageContainerFile))
                        errorStatus = readHexData(sXml, bIgnoreAppHeaderCheck);
                    else
                        errorStatus = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }
                else
                {
                    errorStatus = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }
            }
            catch (Exception)
            {
                errorStatus = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                return errorStatus;
            }
            return errorStatus;

        }

        public ECommunicationError readHexFile(string strPath)
        {
            return readHexFile(strPath, false);
        }

        /// <summary>
        /// Returns false on any exception; fileData is assigned only when deserialization
        /// completes.
        /// </summary>
        public static bool ParseRawXML(string sFileContent, ref FlashImageContainerFile fileData)
        {
            try
            {
                using (var stringReader = new StringReader(sFileContent))
                {
                    // FromTypes returns one serializer per type passed, so index 0 is the one for
                    // FlashImageContainerFile.
                    XmlSerializer xml = XmlSerializer.FromTypes(new[] { typeof(FlashImageContainerFile) })[0];
                    fileData = (FlashImageContainerFile)xml.Deserialize(stringReader);
                    stringReader.Close();
                }
            }
            catch (System.Exception)
            {
                return false;
            }
            return true;
        }
        public static bool BuildRawXML(ref string sXML, FlashImageContainerFile fileData)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                using (StringWriter stringWriter = new StringWriter(sb))
                {
                    XmlSerializer xml = XmlSerializer.FromTypes(new[] { typeof(FlashImageContainerFile) })[0];
                    XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                    // An empty prefix mapped to an empty namespace keeps XmlSerializer from
                    // writing the default xsi and xsd declarations on the root element.
                    ns.Add("", "");
                    xml.Serialize(stringWriter, fileData, ns);
                    stringWriter.Close();
                }
                sXML = sb.ToString();
            }
            catch (System.Exception)
            {
                return false;
            }
            return true;
        }

        public static bool LoadRawFile(string sFilePath, ref FlashImageContainerFile fileData)
        {
            try
            {
                // FileShare.Read lets other readers open the file while it is being deserialized.
                using (FileStream fs = new FileStream(sFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {

                    XmlSerializer xml = XmlSerializer.FromTypes(new[] { typeof(FlashImageContainerFile) })[0];
                    fileData = (FlashImageContainerFile)xml.Deserialize(fs);

                    fs.Close();
                }
            }
            catch (System.Exception)
            {
                return false;
            }
            return true;

        }

        public static bool SaveRawFile(string sFilePath, FlashImageContainerFile fileData)
        {
            try
            {
                // File.Create truncates an existing file, so a serialization error can leave a
                // partly written file behind.
                using (FileStream fs = File.Create(sFilePath))
                {
                    //erstelle den Serialisierer
                    XmlSerializer xml = XmlSerializer.FromTypes(new[] { typeof(FlashImageContainerFile) })[0];
                    XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                    ns.Add("", "");
                    //serializiere das File in den Stream
                    xml.Serialize(fs, fileData, ns);
                    fs.Close();
                }
            }
            catch (System.Exception)
            {
                return false;
            }
            return true;

        }

        /// <summary>
        /// Each product type in the header that matches a device's InternalProductType adds that
        /// device's class; the enums are compared as ints because they are different types. With no
        /// match the result stays None.
        /// </summary>
        public EDeviceClasses getSupportedDeviceClasses()
        {
            EDeviceClasses oLimitToDeviceClass = EDeviceClasses.None;
            if (FlashData != null)
            {
                foreach (AppInfoHeaderAbstract.clsProductInfoTableEntry oPITE in AppInfoHeader.SupportedProductInfoList)
                    ControlBox.SupportedDevices.ForEach((oDeviceEntry) =>
                    {
                        if ((int)oPITE.ProductType == (int)oDeviceEntry.InternalProductType)
                            oLimitToDeviceClass |= oDeviceEntry.DeviceClass;
                    });
            }
            return oLimitToDeviceClass;
        }

        public EFlashImageType getAvailableFlashImageTypes()
        {
            EFlashImageType oAvailableFlashImageTypes = EFlashImageType.Unknown;
            try
            {
                if (FlashData != null)
                {
                    // If the root or any additional block is not a FlashDataJos, the as cast
                    // yields null, the access throws and the catch returns Unknown. A root
                    // APPLICATION with a BOOTLOADER block gives 3.
                    oAvailableFlashImageTypes |= (FlashData as FlashDataJos).FlashDataType;
                    if (FlashData?.AdditionalDataBlocks != null)
                        foreach (FlashDataAbstract oFlashDataEntry in FlashData.AdditionalDataBlocks)
                            oAvailableFlashImageTypes |= (oFlashDataEntry as FlashDataJos).FlashDataType;
                }
            }
            catch (System.Exception)
            {
                return EFlashImageType.Unknown;
            }
            return oAvailableFlashImageTypes;
        }


        /// <summary>
        /// If FlashData is null the last line throws; the lines already appended stay, and the
        /// fallback text is added after them.
        /// </summary>
        public override string ToString()
        {
            string resultString = "";
            try
            {
                resultString += "File Type:\tJos Flash Container file\r\n\r\n";
                resultString += "File:\t" + FilePath + "\r\n\r\n";
                resultString += AppInfoHeader.ToString() + "\r\n";
                resultString += "FlashData:\r\n" + FlashData.ToString();
            }
            catch (Exception)
            {
                resultString += "File:\t\t" + FilePath + "\r\n\r\n";
                resultString += "No further info available!";
            }

            return resultString;
        }
    }
}
