using System;
using System.Linq;
using GarroVik.FlashTool.DataTypes;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// This record contains information about the firmware running on an LSP device and is 
    /// sent in as part of XCP CTO messages.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SFirmwareIdentity
    {
        /// <summary>
        /// Number of bytes that make up the stuct in bytes.
        /// </summary>
        public const int C_FIRMWARE_IDENTITY_SIZE = 4; //bytes
        /// <summary>
        /// True, if the firmware identity could not be successfully parsed.
        /// </summary>
        public bool Invalid;
        /// <summary>
        /// The product variant the FW is running on.
        /// </summary>
        public EInternalProductVariant ProductVariant;
        /// <summary>
        /// The internal product type the FW is running on
        /// </summary>
        public EInternalProductType InternalProductType;
        /// <summary>
        /// The platform the FW is running on
        /// </summary>
        public EFWPlatformType FirmwarePlatformType;
        /// <summary>
        /// The product line the FW is running on.
        /// </summary>
        public EProductLine ProductLine;
        /// <summary>
        /// 4 bit unused.
        /// </summary>
        public byte UnusedData;
     
        /// <summary>
        /// Constructor which takes a hex string and tries to parse it to a firmware identity.
        /// </summary>
        /// <param name="sFirmwareIdentity">The hex string to parse. (Upper- and LowerCase are accepted. Must be 8 characters long)</param>
        public SFirmwareIdentity(string sFirmwareIdentity)
            : this(EInternalProductVariant.STANDARD, EInternalProductType.UNKNOWN, EFWPlatformType.UNKNOWN, EProductLine.UNKNOWN, 0)
        {
            // Only an exact length of 8 characters is parsed; any other length leaves the defaults
            // from the chained constructor and sets Invalid. A null string throws here, since it
            // is not caught.
            if (sFirmwareIdentity.Length == C_FIRMWARE_IDENTITY_SIZE * 2)
            {
                byte[] btar = new byte[C_FIRMWARE_IDENTITY_SIZE];
                for (int i = 0; i < C_FIRMWARE_IDENTITY_SIZE; i++)
                {
                    // Each pair of characters becomes one byte in string order, so "12345678"
                    // gives 0x12, 0x34, 0x56, 0x78. A non-hex pair throws a FormatException that
                    // is not caught, so bad characters do not set Invalid.
                    btar[i] = Convert.ToByte(sFirmwareIdentity.Substring(i * 2, 2), 16);
                }
                ParseFirmwareIdentity(btar);
            }
            else
            {
                this.Invalid = true;
            }
        }

        /// <summary>
        /// Constructor which takes a byte array and tries to parse it to a firmware identity.
        /// </summary>
        /// <param name="btar">Byte array (direct from can message, etc.) which identifies the firmware (i.e. 32Bit)</param>
        public SFirmwareIdentity(byte[] btar)
            : this(EInternalProductVariant.STANDARD, EInternalProductType.UNKNOWN, EFWPlatformType.UNKNOWN, EProductLine.UNKNOWN, (byte)0)
        {
            // The chained constructor sets the defaults first, so an array that cannot be parsed
            // still leaves every field set.
            ParseFirmwareIdentity(btar);
        }


        /// <summary>
        /// Creates a firmware identity directly based on the information given.
        /// </summary>
        /// <param name="oProductVariant">Sets the productvariant in the firmware identity.</param>
        /// <param name="oInternalProductType"></param>
        /// <param name="oFirmwarePlatformType"></param>
        /// <param name="oProductLine"></param>
        /// <param name="iUnused4BitData"></param>
        public SFirmwareIdentity(EInternalProductVariant oProductVariant,
                                 EInternalProductType oInternalProductType,
                                 EFWPlatformType oFirmwarePlatformType,
                                 EProductLine oProductLine,
                                 byte iUnused4BitData)
        {
            this.ProductVariant= oProductVariant;
            this.InternalProductType = oInternalProductType;
            this.FirmwarePlatformType = oFirmwarePlatformType;
            this.ProductLine = oProductLine;
            this.UnusedData = iUnused4BitData;
            this.Invalid = false;
        }

        /// <summary>
        /// Identifies the productvariant as a string.
        /// </summary>
        public string ProductVariantAsString
        {
            get
            {
                string sProductVariant = "NOT DEFINED: " + this.ProductVariant.ToString();
                // Only variants listed for this product type get a registered name; any other
                // value is shown as "NOT DEFINED: " plus the enum name.
                if (GarroVik.Communication.Base.DataTypes.ProductVariant.GetProductVariant(this.InternalProductType).Contains(this.ProductVariant))
                {
                    foreach (GarroVik.Communication.Base.DataTypes.ProductVariant.SProductVariant PV in GarroVik.Communication.Base.DataTypes.ProductVariant.GetProductVariantRegister(this.InternalProductType))
                    {
                        // No break: if several entries match, the name of the last one is used.
                        if (PV.ProductVariant == this.ProductVariant)
                        {
                            sProductVariant = PV.Name;
                        }
                    }
                }
                return sProductVariant;
            }
        }

        /// <summary>
        /// Tries to parse the firmware identity from a byte array.
        /// </summary>
        /// <param name="btar">Byte array (direct from can message, etc.)which identifies the firmware (i.e. 32Bit)</param>
        private void ParseFirmwareIdentity(byte[] btar)
        {
            // An array shorter than 4 bytes throws IndexOutOfRangeException and ends in the catch,
            // which sets Invalid. A null array does the same through NullReferenceException. Bytes
            // beyond index 3 are ignored.
            try
            {
                EProductLine productLine = (EProductLine)(btar[3] & 0x0F);
                EFWPlatformType firmwarePlatformType = (EFWPlatformType)btar[2];
                // The product type is 12 bits: the high nibble of byte 0 gives the low 4 bits and
                // byte 1 gives the high 8. For example, bytes 0x5A, 0x12 give type 0x125 and
                // variant 0xA.
                EInternalProductType internalProductType = (EInternalProductType)((btar[0] >> 4) + (btar[1] << 4));
                EInternalProductVariant variant = (EInternalProductVariant)(btar[0] & 0x0F);
                // The high nibble of byte 3 holds the 4 unused bits. The low nibble is the product
                // line.
                byte unusedData = (byte)((byte)(btar[3] & 0xF0) >> 4);


                // Fields are assigned only after all values are decoded, so a failed parse keeps
                // the previous values.
                this.ProductVariant = variant;
                this.InternalProductType = internalProductType;
                this.FirmwarePlatformType = firmwarePlatformType;
                this.ProductLine = productLine;
                this.UnusedData = unusedData;

                this.Invalid = false;
            }
            catch (Exception ex)
            {
                this.Invalid = true;

            }
        }

        /// <summary>
        /// Check if a string is hex.
        /// </summary>
        /// <param name="sHexString"></param>
        /// <param name="iByteLength"></param>
        /// <returns></returns>
        public static bool CheckHexString(string sHexString, int iByteLength = -1)
        {
            bool bValid = false;

            // The non-short-circuit "|" still reads Length when iByteLength is negative, so a null
            // string always throws here.
            if ((iByteLength < 0) | (sHexString.Length == iByteLength))
            {
                bValid = true;
                for (int i = 0; i < sHexString.Length; i++)
                {
                    if (!"0123456789ABCDEF".ToUpper().Contains(sHexString[i].ToString().ToUpper()))
                    {
                        bValid = false;
                    }
                    if (!bValid)
                    {
                        break;
                    }
                }
            }
            else
            {
                bValid = false;
            }
            return bValid;
        }

        /// <summary>
        /// Converts the struct to a byte array.
        /// </summary>
        /// <returns></returns>
        public byte[] ToByteArray()
        {
            byte[] result = new byte[C_FIRMWARE_IDENTITY_SIZE];
            if (!Invalid)
            {
                // This is the reverse of ParseFirmwareIdentity. Only the low 12 bits of the
                // product type survive the round trip: the low nibble goes to byte 0 and the next
                // 8 bits to byte 1. The platform type is truncated to one byte.
                result[0] = (byte)(((int)this.ProductVariant & 0x0F) + (((int)this.InternalProductType & 0x0F) << 4));
                result[1] = (byte)((int)this.InternalProductType >> 4);
                result[2] = (byte)this.FirmwarePlatformType;
                result[3] = (byte)(((int)this.ProductLine & 0x0F) + ((this.UnusedData & 0x0F) << 4));
            }
            // An invalid identity gives four zero bytes and not an exception.
            return result;
        }

        /// <summary>
        /// Converts the struct to a hex string.
        /// </summary>
        /// <returns></returns>
        public string ToHexString()
        {
            if (!Invalid)
            {
                try
                {
                    return BitConverter.ToString(this.ToByteArray()).Replace("-", "");
                }
                catch (Exception ex)
                {
                    Invalid = true;
                    // An invalid identity is shown as "00000000", the same as an identity whose
                    // fields are all zero.
                    return "".PadLeft(C_FIRMWARE_IDENTITY_SIZE * 2, '0');
                }

            }
            else
            {
                return "".PadLeft(C_FIRMWARE_IDENTITY_SIZE * 2, '0'); 

            }
        }

        public override string ToString()
        {
            return ToHexString();
        }
    }
}
