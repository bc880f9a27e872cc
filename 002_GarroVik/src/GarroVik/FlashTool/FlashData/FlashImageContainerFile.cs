using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Runtime.Serialization;        //--> [DataContract()], [DataMember()]
using System.Xml;
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL.DataTypes;
using static GarroVik.Communication.Base.BL.CypressBootloader;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.Parser;


namespace GarroVik.FlashTool.FlashData;

/// <summary>
/// The image container file allows to contain multiple images which can be flashed in one blow. <para />
/// Additionally the image container file can have multiple sub sections per image e.g. bootloader code and the real flash image.
/// </summary>
[Serializable]
[EditorBrowsable(EditorBrowsableState.Always)]
[DataContractAttribute(Name = "flashImageContainer", Namespace = "")]
[XmlRootAttribute("flashImageContainer")]
public class FlashImageContainerFile
{
    #region constructor and properties
    /// <summary>
    /// These tag names must match the XML element names in the attributes below.
    /// </summary>
    public const string C_FLASHIMAGECONTAINER_FILE_TAG = "flashImageContainer";
    public const int C_FILE_VERSION = 1;
    public const string C_FLASHIMAGEDATA_TAG = "FlashImageData";
    public const string C_APPHEADER_TAG = "AppHeader";
    public const string C_IMAGE_TAG = "Image";


    /// <summary>
    /// Version must currently be 1!
    /// </summary>
    [DataMember(Name = "Version")]
    [XmlAttribute("Version")]
    public int Version { get; set; } = C_FILE_VERSION;   //--> allow sub sections: false


    /// <summary>
    /// Both timestamps default to the local clock when the object is constructed, and are
    /// overwritten when a file is deserialized.
    /// </summary>
    [DataMember(Name = "CreationDate")]
    [XmlAttribute("CreationDate")]
    public string CreationDate { get; set; } = DateTime.Today.ToString("yyyy.MM.dd");


    [DataMember(Name = "CreationTime")]
    [XmlAttribute("CreationTime")]
    public string CreationTime { get; set; } = DateTime.Now.ToString("HH:mm:ss");


    /// <summary>Create an empty FlashImageContainerFile</summary>
    public FlashImageContainerFile()
    {}


    /// <summary>
    /// Create a FlashImageContainerFile with one flash image and one flash image data
    /// </summary>
    public FlashImageContainerFile(AppHeader appHdr, FlashImageElement flashImageData)
    {
        // The container always starts with exactly one FlashImageDataType here.
        FlashImageList = new List<FlashImageDataType>
        {
            new FlashImageDataType(appHdr, flashImageData)
        };
    }

    /// <summary>
    /// Create a FlashImageContainerFile with one flash image and multiple flash image datas
    /// </summary>
    public FlashImageContainerFile(AppHeader appHdr, List<FlashImageElement> flashImageDataList)
    {
        FlashImageList = new List<FlashImageDataType>
        {
            new FlashImageDataType(appHdr, flashImageDataList)
        };
    }
    /// <summary>
    /// Create a FlashImageContainerFile with one flash image and one flash image datas
    /// </summary>
    public FlashImageContainerFile(FlashImageDataType flashImageData)
    {
        FlashImageList = new List<FlashImageDataType>
        {
            flashImageData
        };
    }

    /// <summary>
    /// Create a FlashImageContainerFile with multiple flash image and multiple flash image datas
    /// </summary>
    public FlashImageContainerFile(List<FlashImageDataType> flashImageDataList)
    {
        // Keeps the caller's list itself, without copying it.
        FlashImageList = flashImageDataList;
    }


    /// <summary>
    /// Must not be stored in a sub section!
    /// </summary>
    [DataMember(Name = "FlashImageData")]
    [XmlElement("FlashImageData")]
    public List<FlashImageDataType> FlashImageList { get; set; }  //--> allow sub sections: false
    #endregion



    /// <summary>
    /// One image with its app header and one or more elements, such as bootloader code and the
    /// application.
    /// </summary>
    [Serializable]
    [DataContractAttribute(Name = "FlashImageData", Namespace = "")]
    [XmlRootAttribute("FlashImageData")]
    public class FlashImageDataType
    {
        #region constructors and properties
        public FlashImageDataType()
        {}


        /// <summary>
        /// Create an FlashImageData with one image.
        /// </summary>
        public FlashImageDataType(AppHeader appHdr, FlashImageElement flashImageData)
        {
            AppHeader = appHdr;
            FlashImageData = new List<FlashImageElement>
            {
                flashImageData
            };
        }

        /// <summary>
        /// Create an FlashImageData with multiple sub Images.
        /// </summary>
        public FlashImageDataType(AppHeader appHdr, List<FlashImageElement> flashImageDataList)
        {
            AppHeader = appHdr;
            // Stores the caller's list reference.
            FlashImageData = flashImageDataList;
        }


        [DataMember(Name = "AppHeader")]
        [XmlElement("AppHeader")]
        public AppHeader AppHeader { get; set; }


        [DataMember(Name = "FlashImageDataElement")]
        [XmlElement("FlashImageDataElement")]
        public List<FlashImageElement> FlashImageData { get; set; } = new List<FlashImageElement>();
        #endregion
    }



    [Serializable]
    [DataContractAttribute(Name = "AppHeader", Namespace = "")]
    [XmlRootAttribute("AppHeader")]
    public class AppHeader
    {
        #region constructor and properties
        public AppHeader()
        { }


        /// <summary>
        /// AppHeaderRAW is set after Format because its setter decodes according to Format.
        /// </summary>
        public AppHeader(SolleDex.EFlashImageFormat formatAppHdr, string image)
        {
            Format = formatAppHdr;
            AppHeaderRAW = image;
        }


        public AppHeader(SolleDex.EFlashImageFormat formatAppHdr, string image, string startAdrAppHeaderBin)
        {
            Format = formatAppHdr;
            // BIN_Address_Start must be set before AppHeaderRAW, since the BINARY_BASE64 decoding
            // reads BINAddressStart.
            BIN_Address_Start = startAdrAppHeaderBin;
            AppHeaderRAW = image;
        }


        [DataMember(Name = "Format")]
        [XmlAttribute("Format")]
        public SolleDex.EFlashImageFormat Format { get; set; }


        /// <summary>
        /// Only used if Format = BINARY_BASE64 is used.
        /// Contains the base 64 encoded string of the app header information. 
        /// It is supported in format of an base64 encoded string as well as stored in CDATA xml section.
        /// </summary>
        private string sAppHeaderRAW = "";

        /// <summary>
        /// Only used if Format = BINARY_BASE64 or TEA_BASE64 is used
        /// </summary>
        private byte[] bAppHeader = new byte[0];


        /// <summary>
        /// Base Address in Bin image from where the AppHeader will be read from.
        /// Only used if Format = BINARY_BASE64 is used
        /// </summary>
        [DataMember(Name = "BIN_Address_Start")]
        [XmlAttribute("BIN_Address_Start")]
        public string BIN_Address_Start { get; set; } = "0x0";   //--> allow sub sections: true


        /// <summary>
        /// Revision Number (8 bit) must be part of the AppHeaderInfo!
        /// </summary>
        [DataMember(Name = "Rev")]
        [XmlAttribute("Rev")]
        public int Rev { get; set; } = -1;


        /// <summary>
        /// Base Address in Bin image from where the AppHeader will be read from.
        /// Only used if Format = BINARY_BASE64 is used.
        /// </summary>
        [XmlIgnore]
        public int BINAddressStart
        {
            get
            {
                // Accepts a hex value with a 0x or 0X prefix, or a decimal one; any other text
                // throws a FormatException, and values beyond the int range throw an
                // OverflowException.
                if (BIN_Address_Start.ToLower().StartsWith("0x"))
                {
                    return Convert.ToInt32(this.BIN_Address_Start.Substring(2), 16);
                }
                else
                {
                    return Convert.ToInt32(this.BIN_Address_Start);
                }
            }
        }


        /// <summary>
        /// Contains the base 64 encoded string of the app header informations. 
        /// It is supported in format of an base64 encoded string as well as stored in CDATA xml section.
        /// - if Format = BINARY_BASE64 it contains the whole FlashImageData
        /// - if Format = TEA_BASE64 it contains the whole FlashImageData
        /// - if Format = INTELHEX it contains the intel hex file content (only the AppHeader part!)
        /// </summary>
        [DataMember(Name = "Image")]
        [XmlIgnore]
        public string AppHeaderRAW
        {
            get { return this.sAppHeaderRAW; }
            set
            {
                // The setter decodes right away, so Format must already be set; during XML
                // deserialization that requires the Format attribute to be read before the Image
                // element. Invalid base64 throws here.
                sAppHeaderRAW = value;
                switch (this.Format)
                {
                    case SolleDex.EFlashImageFormat.BINARY_BASE64:
                        bAppHeader = Convert.FromBase64String(this.sAppHeaderRAW);
                        FlashAppHeaderInfoParser appHeaderParser = new FlashAppHeaderInfoParser(bAppHeader, 0);
                        appHeaderInfoParser = appHeaderParser;

                        ETargetPlatformType oTargetPlatformTypeResult = ETargetPlatformType.Unknown;
                        // The parse result and the detected platform are not checked;
                        // AppHeaderParser is exposed whatever the outcome.
                        appHeaderParser.findAndParseAppHeader(ref oTargetPlatformTypeResult, BINAddressStart);
                        break;

                    case SolleDex.EFlashImageFormat.TEA_BASE64:
                    // No header parser is created for TEA_BASE64 or CYPRESS, so AppHeaderParser
                    // keeps its previous value.
                    case SolleDex.EFlashImageFormat.CYPRESS:
                        this.bAppHeader = Convert.FromBase64String(this.sAppHeaderRAW);
                        break;

                    case SolleDex.EFlashImageFormat.INTELHEX:
                        IntelHexFileParser hexFile = new IntelHexFileParser();
                        // As in ImageRAW, the result of readHexData is checked before reading
                        // hexFile.FlashData.
                        if (hexFile.readHexData(this.sAppHeaderRAW) == ECommunicationError.OK)
                        {
                            this.appHeaderInfoParser = hexFile.FlashData.AppHeaderInfoParser;
                            this.bAppHeader = hexFile.FlashData.FlashImageData;
                        }
                        else
                        {
                            this.appHeaderInfoParser = null;
                            this.bAppHeader = new byte[0];
                        }
                        break;

                    default:
                        // An unknown format leaves an empty array; appHeaderInfoParser is left as
                        // it was.
                        this.bAppHeader = new byte[0];
                        break;
                }
            }
        }


        /// <summary>
        /// Returns a byte[] representation of AppHeaderRAW.
        /// Only used if Format = BINARY_BASE64 or TEA_BASE64 is used.
        /// </summary>
        [XmlIgnore]
        public byte[] AppHeaderBinary { get { return this.bAppHeader; } }


        private FlashAppHeaderInfoParser appHeaderInfoParser = null;


        /// <summary>
        /// Get the application header info parser object.
        /// Only used if Format = BINARY_BASE64 or TEA_BASE64 is used.
        /// </summary>
        [XmlIgnore]
        public FlashAppHeaderInfoParser AppHeaderParser { get { return this.appHeaderInfoParser; } }


        /// <summary>
        /// Contains the base 64 encoded string of the app header informations. 
        /// It is supported in format of an base64 encoded string as well as stored in CDATA xml section.
        /// - if Format = BINARY_BASE64 it contains the whole FlashImageData
        /// - if Format = TEA_BASE64 it contains the whole FlashImageData
        /// - if Format = INTELHEX it contains the intel hex file content (only the AppHeader part!)
        /// </summary>
        [XmlElement("Image")]
        public XmlCDataSection AppHeaderCDATA
        {
            // Wraps the raw text in CDATA so that base64 or hex content is written into XML
            // unescaped; a new XmlDocument is used only as the node factory.
            get
            {
                XmlDocument xmlDoc = new XmlDocument();
                XmlCDataSection result = xmlDoc.CreateCDataSection(this.AppHeaderRAW);

                return result;
            }
            set
            {
                // Routes through AppHeaderRAW so the decoding side effects run on deserialization;
                // a null section would throw.
                this.AppHeaderRAW = value.Value;
            }
        }
        #endregion
    }



    /// <summary>
    /// One sub image; its text payload is decoded into ImageBinary or CypressFlashImage when it is
    /// assigned.
    /// </summary>
    [Serializable]
    [DataContractAttribute(Name = "FlashImageDataElement", Namespace = "")]
    [XmlRootAttribute("FlashImageDataElement")]
    public class FlashImageElement
    {
        #region constructor and properties
        public FlashImageElement()
        {}


        /// <summary>
        /// Addresses are stored as decimal strings; AddressStart parses them back.
        /// </summary>
        public FlashImageElement(SolleDex.EFlashImageType flashType, SolleDex.EFlashImageFormat flashFormat, int startAddr, int endAddr, string image)
        {
            this.Type = flashType;
            this.Format = flashFormat;
            this.Address_Start = startAddr.ToString();
            this.Address_End = endAddr.ToString();
            // ImageRAW is assigned last because its setter decodes according to Format.
            this.ImageRAW = image;
        }


        public FlashImageElement(SolleDex.EFlashImageType flashType, SolleDex.EFlashImageFormat flashFormat, string startAddr, string endAddr, string image)
        {
            this.Type = flashType;
            this.Format = flashFormat;
            this.Address_Start = startAddr.ToString();
            this.Address_End = endAddr.ToString();
            this.ImageRAW = image;
        }


        /// <summary>
        /// Type is serialized twice, as the enum name (TypeEnum) and as a number (Type); whichever
        /// is read later on deserialization wins.
        /// </summary>
        [DataMember(Name = "TypeEnum")]
        [XmlAttribute("TypeEnum")]
        public SolleDex.EFlashImageType Type { get; set; }  //--> allow sub sections: true */


        [DataMember(Name = "Type")]
        [XmlAttribute("Type")]
        public int TypeInt { get { return (int) this.Type; } set { this.Type = (SolleDex.EFlashImageType) value; } }   //--> allow sub sections: true */


        [DataMember(Name = "Format")]
        [XmlAttribute("Format")]
        public SolleDex.EFlashImageFormat Format { get; set; }  //-->allow sub sections: true */


        /// <summary>
        /// Only used if Format = TEA_BASE64 || Format = BINARY_BASE64 is used
        /// </summary>
        [DataMember(Name = "Address_Start")]
        [XmlAttribute("Address_Start")]
        public string Address_Start { get; set; } = "0x0";   //--> allow sub sections: true


        /// <summary>
        /// Only used if Format = TEA_BASE64 || Format = BINARY_BASE64 is used
        /// </summary>
        [XmlIgnore]
        public int AddressStart
        {
            get
            {
                // Same parsing rules as BINAddressStart: 0x-prefixed hex or decimal, and anything
                // else throws.
                if (Address_Start.ToLower().StartsWith("0x"))
                {
                    return Convert.ToInt32(this.Address_Start.Substring(2), 16);
                }
                else
                {
                    return Convert.ToInt32(this.Address_Start);
                }
            }
        }


        /// <summary>
        /// Only used if Format = TEA_BASE64 || Format = BINARY_BASE64 is used
        /// </summary>
        [DataMember(Name = "Address_End")]
        [XmlAttribute("Address_End")]
        public string Address_End { get; set; } = "0x0";   //--> allow sub sections: true


        /// <summary>
        /// Only used if Format = TEA_BASE64 || Format = BINARY_BASE64 is used
        /// </summary>
        [XmlIgnore]
        public int AddressEnd
        {
            get
            {
                if (Address_End.ToLower().StartsWith("0x"))
                {
                    return Convert.ToInt32(this.Address_End.Substring(2), 16);
                }
                else
                {
                  return Convert.ToInt32(this.Address_End);
                }
            }
        }


        private List<SCypressDataLine> liCypressFlashImage = null;

        private string sImageRAW = "";

        private byte[] bImage = new byte[0];

        /// <summary> 
        /// Only used if Format = CYPRESS is used.
        /// If the conversion failed, this property returns null.
        /// </summary>
        [XmlIgnore]
        public List<SCypressDataLine> CypressFlashImage { get { return liCypressFlashImage; } }


        /// <summary>
        /// Contains the base 64 encoded string of the flash image informations. 
        /// It is supported in format of an base64 encoded string as well as stored in CDATA xml section.
        /// - if Format = BINARY_BASE64 it contains the whole FlashImageData
        /// - if Format = TEA_BASE64 it contains the whole FlashImageData
        /// - if Format = CYPRESS it contains the whole FlashImageData
        /// - if Format = INTELHEX it contains the intel hex file content
        /// </summary>
        [DataMember(Name = "Image")]
        [XmlIgnore]
        public string ImageRAW
        {
            get { return this.sImageRAW; }
            set
            {
                // Decodes immediately using the current Format, so Format must be assigned first;
                // invalid base64 throws.
                this.sImageRAW = value;
                switch (this.Format)
                {
                    case SolleDex.EFlashImageFormat.BINARY_BASE64:
                        bImage = Convert.FromBase64String(this.sImageRAW);
                        break;

                    case SolleDex.EFlashImageFormat.TEA_BASE64:
                        bImage = Convert.FromBase64String(this.sImageRAW);
                        break;

                    case SolleDex.EFlashImageFormat.CYPRESS:
                        CypressParser cypressFile = new CypressParser();
                        // CYPRESS leaves ImageBinary empty; the data is held in CypressFlashImage
                        // instead, which is null if parsing fails.
                        bImage = new byte[0];
                        if (cypressFile.readHexData(sImageRAW, true) == ECommunicationError.OK)
                        {
                            liCypressFlashImage = cypressFile.CypressFlashImage;
                        }
                        else
                        {
                            liCypressFlashImage = null;
                        }
                        break;
                    
                    case SolleDex.EFlashImageFormat.INTELHEX:
                        IntelHexFileParser hexFile = new IntelHexFileParser();
                        // When parsing fails, ImageBinary falls back to an empty array instead of
                        // propagating an error.
                        if (hexFile.readHexData(this.sImageRAW, true) == ECommunicationError.OK)
                        {
                            this.bImage = hexFile.FlashData.FlashImageData;
                        }
                        else
                        {
                            bImage = new byte[0];
                        }
                        break;

                    default:
                        bImage = new byte[0];
                        break;
                }
            }
        }


        /// <summary>
        /// Returns a byte[] representation of nodes.
        /// </summary>
        [XmlIgnore]
        public byte[] ImageBinary { get { return bImage; } }


        /// <summary>
        /// Contains the base 64 encoded string of the flash image informations. 
        /// It is supported in format of an base64 encoded string as well as stored in CDATA xml section.
        /// </summary>
        [XmlElement("Image")]
        public XmlCDataSection ImageCDATA
        {
            get
            {
                XmlDocument xmlDoc = new XmlDocument();
                XmlCDataSection result = xmlDoc.CreateCDataSection(this.ImageRAW);

                return result;
            }
            set
            {
                // Going through ImageRAW reruns the decoding when the XML is read.
                this.ImageRAW = value.Value;
            }
        }
        #endregion
    }
}
