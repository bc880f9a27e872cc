using System;
using System.Linq;
using System.Text;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// Information about the LSP that is sent back as part of XCP CONNECT respose messages (RES[0] is always = [0xFF]).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SInternalProductInfo
    {
        /// <summary>
        /// Number of Bytes that make up this struct.
        /// </summary>
        public const int C_INTERNAL_PRODUCT_INFO_SIZE = 8; //Bytes
        /// <summary>
        /// Number of Bytes that make up the old product type even though the variable for ot is of type Int
        /// </summary>
        public const int C_INTERNAL_OLD_PRODUCT_TYPE_SIZE = 2; //Bytes
        /// <summary>
        /// Number of Bits that make up the part that identifies the product type.
        /// </summary>
        public const int C_INTERNAL_PRODUCT_TYPE_BITSIZE = 12; //Bits
        /// <summary>
        /// Number of Bits that make up the part that identifies the product variant.
        /// </summary>
        public const int C_INTERNAL_PRODUCT_VARIANT_BITSIZE = 4; //Bits
        /// <summary>
        /// Number of Bytes that make up the part that identifies the product type and the product variant.
        /// </summary>
        public const int C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE = 2; //Bytes
        /// <summary>
        /// Number of Nibbles that make up the part that identifies the product variant.
        /// </summary>
        public const int C_INTERNAL_PRODUCT_VARIANT_NIBBLES = 1; //Nibbles
        /// <summary>
        /// Number of Nibbles that make up the part that identifies the product type.
        /// </summary>
        public const int C_INTERNAL_PRODUCT_TYPE_NIBBLES = C_INTERNAL_PRODUCT_VARIANT_NIBBLES + 2; //Nibbles
        /// <summary>
        /// Number of Bytes that make up the part that contains the ECU revision count.
        /// </summary>
        public const int C_INTERNAL_PCB_HARDWARE_REVISION_SIZE = 1; //Byte (00-03)
        /// <summary>
        /// Number of Bytes that make up the part that contains not used data (Serialnumber for LWLP).
        /// </summary>
        public const int C_INTERNAL_UNUSED_DATA_SIZE = 3; //Bytes
        /// <summary>
        /// Number of Bytes that make up the part that contains the number of PWM- and MF-channels.
        /// </summary>
        public const int C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE = 1; //Byte (high nibble = #PWM-channels, low nibble = #MF-channels)
        /// <summary>
        /// Number of Bits that make up the part that contains info if sensors are enabled.
        /// </summary>
        public const int C_INTERNAL_LCDATA_BITSIZE = 1;
        /// <summary>
        /// Number of Bits that make up the part that contains info if sensors are enabled.
        /// </summary>
        public const int C_INTERNAL_SENSOR_BITSIZE = 1;
        /// <summary>
        /// Number of Bits that make up the not reserved part.
        /// </summary>
        public const int C_INTERNAL_RESERVED_DATA_BITSIZE = 6;
        /// <summary>
        /// Number of Bits that make up the part that contains reserved data and is used for the sensor and custom load curve detection.
        /// </summary>
        public const int C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE = 1;  //Byte (byte0=xxxxxx11: Sensor & LC (data on last 2 pages in eeprom); byte0=xxxxxx#1: Sensor, byte0=xxxxxx1#: LC)


        /// <summary>
        /// True, if it could not be decoded successfully.
        /// </summary>
        public bool Invalid;


        private EInternalProductType _InternalProductType;
        private int _InternalProductTypeBigEndian;
        private EInternalProductVariant _ProductVariant;
        private int _PCBRevision;
        private string _PCBRevisionHex;
        private string _UnusedDataHex;
        private int _PWMChannels;
        private string _PWMChannelsHex;
        private int _MFChannels;
        private string _MFChannelsHex;
        private bool _LCDataAllowed;
        private bool _SensorEnabled;
        private string _ReservedDataHex;

        /// <summary>
        /// Create a product info directly from hex-string.
        /// </summary>
        /// <param name="sProductInfoHex">Is a string that must have a size of (8 Byte = 16 Characters). If a string with wrong length is sent this is flagged in invalid but no exception is thrown.</param>
        public SInternalProductInfo(string sProductInfoHex)
        {
            this._PCBRevisionHex = "";
            this._UnusedDataHex = "";
            this._PWMChannelsHex = "";
            this._MFChannelsHex = "";
            this._LCDataAllowed = false;
            this._SensorEnabled = false;
            this._ReservedDataHex = "";
            this._InternalProductType = EInternalProductType.NotDefined;
            this._InternalProductTypeBigEndian = -1;
            this._ProductVariant = EInternalProductVariant.STANDARD;
            this._PCBRevision = -1;
            this._PWMChannels = -1;
            this._MFChannels = -1;
            try
            {
                // A null or wrong-length string, or one that is not hex, sets Invalid without
                // throwing. Every field then keeps the default set above.
                Invalid = !checkHexString(sProductInfoHex, C_INTERNAL_PRODUCT_INFO_SIZE * 2);
                if (!Invalid)
                {
                    string hex = sProductInfoHex.Substring(0, 4).ToUpper();
                    // The first 4 characters are read as the 16-bit value 0xAABB. The product type
                    // is (B low nibble << 8) + AA. For example, "2531" gives type 0x125 and
                    // variant 3. Setting InternalProductTypeHex here may itself set Invalid.
                    InternalProductTypeHex = (((int.Parse(hex, System.Globalization.NumberStyles.HexNumber) & 0x0F) << 8) + ((int.Parse(hex, System.Globalization.NumberStyles.HexNumber) & 0xFF00) >> 8)).ToString("X2");
                    // The variant is the high nibble of the second byte of the string. Its setter
                    // can also set Invalid, and it overwrites any result from the line above.
                    ProductVariantHex = ((int.Parse(hex, System.Globalization.NumberStyles.HexNumber) & 0xF0) >> 4).ToString("X2");
                    // The PCB revision starts at character 4, which is 3 type nibbles plus 1
                    // variant nibble. It is 2 characters long.
                    PCBRevisionHex = sProductInfoHex.Substring((0 + C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES), C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2).ToUpper();
                    // Characters 6 to 11 hold the 3 unused bytes.
                    UnusedDataHex = sProductInfoHex.Substring((C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2 + C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES), C_INTERNAL_UNUSED_DATA_SIZE * 2).ToUpper();
                    // The channel length constant is used here as a character count, so the PWM
                    // count is the single nibble at character 12. MF count is the nibble at
                    // character 13.
                    PWMChannelsHex = sProductInfoHex.Substring((C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2 + C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES + C_INTERNAL_UNUSED_DATA_SIZE * 2), C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper();
                    MFChannelsHex = sProductInfoHex.Substring((C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2 + C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES + C_INTERNAL_UNUSED_DATA_SIZE * 2 + C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE), C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper();
                    // The offset uses the channel size times 2, so the flag byte is read from
                    // characters 14 and 15, the last byte of the record.
                    string pages = sProductInfoHex.Substring((C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2 + C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES + C_INTERNAL_UNUSED_DATA_SIZE * 2 + C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE * 2), C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2).ToUpper();
                    // Bit 0 of the last byte is LC data allowed, bit 1 is sensor enabled, and bits
                    // 2 to 7 are reserved data. For example, 0xFD gives LC true, sensor false and
                    // reserved 0x3F.
                    this._LCDataAllowed = ((int.Parse(pages, System.Globalization.NumberStyles.HexNumber) & 0x01) != 0);
                    this._SensorEnabled = (((int.Parse(pages, System.Globalization.NumberStyles.HexNumber) & 0x02) >> 1) != 0);
                    this._ReservedDataHex = ((int.Parse(pages, System.Globalization.NumberStyles.HexNumber) & 0xFC) >> 2).ToString("X2");
                }
            }
            catch (Exception ex)
            {
                this.Invalid = true;
            }
        }

        /// <summary>
        /// Constructor which creates the struct directly based on the given values.
        /// </summary>
        /// <param name="oInternalProductType"></param>
        /// <param name="oInternalProductVariant"></param>
        /// <param name="sPCBRevisionHex"></param>
        /// <param name="sUnusedDataHex"></param>
        /// <param name="sPWMChannelsHex"></param>
        /// <param name="sMFChannelsHex"></param>
        /// <param name="bLCDataAllowed"></param>
        /// <param name="bSensorEnabled"></param>
        /// <param name="sReservedDataHex"></param>
        public SInternalProductInfo(EInternalProductType oInternalProductType, EInternalProductVariant oInternalProductVariant, string sPCBRevisionHex, string sUnusedDataHex, string sPWMChannelsHex, string sMFChannelsHex, bool bLCDataAllowed, bool bSensorEnabled, string sReservedDataHex)
        {
            this._InternalProductType = oInternalProductType;
            this._ProductVariant = oInternalProductVariant;
            this._PCBRevisionHex = sPCBRevisionHex;
            this._UnusedDataHex = sUnusedDataHex;
            this._PWMChannelsHex = sPWMChannelsHex;
            this._MFChannelsHex = sMFChannelsHex;
            this._LCDataAllowed = bLCDataAllowed;
            this._SensorEnabled = bSensorEnabled;
            this._ReservedDataHex = sReservedDataHex;

            // These integer fields are not derived from the hex arguments and stay at -1. Reading
            // PCBRevision or the channel counts after this constructor gives -1.
            this._InternalProductTypeBigEndian = -1;
            this._PCBRevision = -1;
            this._PWMChannels = -1;
            this._MFChannels = -1;

            this.Invalid = false;
        }

        /// <summary>
        /// Returns the InternalProductType with big endian.
        /// </summary>
        public EInternalProductType InternalProductType
        {
            get { return this._InternalProductType; }
            set { this._InternalProductType = value; }
        }

        /// <summary>
        /// Gets or sets the InternalProductTypeHex in BigEndian ordering format.
        /// </summary>
        public string InternalProductTypeHexBigEndian
        {
            get
            {
                try
                {
                    // This swaps the two bytes of the 4-character little-endian string. A shorter
                    // string throws and yields "0000".
                    return (this.InternalProductTypeHex.Substring(2, 2) + this.InternalProductTypeHex.Substring(0, 2));
                }
                catch (Exception ex)//Bad hex string
                {
                    return "".PadLeft(C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES, '0').ToUpper();
                }
            }
            set
            {
                this.InternalProductTypeHex = (value.Substring(2, 2) + value.Substring(0, 2));
            }
        }

        /// <summary>
        /// Gets or sets the InternalProductType as hexstring with littleendian ordering format.
        /// </summary>
        public string InternalProductTypeHex
        {
            get
            {
                string s = "";
                // Only the two low bytes of the stored int are kept, lowest byte first. For
                // example, a stored value of 0x2501 gives "0125".
                byte[] bites = BitConverter.GetBytes(this._InternalProductTypeBigEndian);
                System.Array.Resize(ref bites, SInternalProductInfo.C_INTERNAL_PRODUCT_TYPE_PRODUCT_VARIANT_SIZE);

                try
                {
                    for (int i = 0; i < bites.Length; i++)
                    {
                        s = s + bites[i].ToString("X2");
                    }
                    return s.PadLeft((C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES), '0').ToUpper();
                }
                catch (Exception ex)//Bad hex string
                {
                    return "".PadLeft((C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES), '0').ToUpper();
                }
            }
            set
            {
                this.Invalid = !checkHexString(value, -1);
                if (!this.Invalid)
                {
                    // Values above 0xFFFF are rejected. That is 12 type bits plus 4 variant bits.
                    this.Invalid = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) > (int)(Math.Pow(2, C_INTERNAL_PRODUCT_TYPE_BITSIZE + C_INTERNAL_PRODUCT_VARIANT_BITSIZE) - 1));
                }
                if (!this.Invalid)
                {
                    try
                    {
                        value = value.PadLeft((C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES), '0');
                        // The input is read as big-endian "AABB" and stored byte-swapped as
                        // 0xBBAA. The enum gets the unswapped value. Short inputs are padded to 4
                        // characters first.
                        this._InternalProductTypeBigEndian = int.Parse(value.Substring(2, 2) + value.Substring(0, 2), System.Globalization.NumberStyles.HexNumber);
                        this._InternalProductType = (EInternalProductType)int.Parse(value, System.Globalization.NumberStyles.HexNumber);
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the product variant.
        /// </summary>
        public EInternalProductVariant ProductVariant
        {
            get { return this._ProductVariant; }
            set { this._ProductVariant = value; }
        }

        /// <summary>
        /// Gets or sets the hexstring of the product variant with littleendian format.
        /// </summary>
        public string ProductVariantHex
        {
            get
            {
                string s = "";
                byte[] bites = BitConverter.GetBytes((int)this._ProductVariant);
                // This keeps a single byte, so s is always 2 characters. Only its low hex digit is
                // returned.
                System.Array.Resize(ref bites, C_INTERNAL_PRODUCT_VARIANT_NIBBLES);
                try
                {
                    for (int i = 0; i < bites.Length; i++)
                    {
                        s = s + bites[i].ToString("X2");
                    }
                    if (s.Length > 1)
                    {
                        s = s.Substring(s.Length - 1, 1);
                    }
                    return s.PadLeft(C_INTERNAL_PRODUCT_VARIANT_NIBBLES, '0').ToUpper();
                }
                catch (Exception ex)
                {
                    return "".PadLeft(C_INTERNAL_PRODUCT_VARIANT_NIBBLES, '0').ToUpper();
                }
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    value = "0";
                }
                this.Invalid = !checkHexString(value);
                if (!this.Invalid)
                {
                    // Only 0 to F are accepted, which fits the 4-bit variant field.
                    this.Invalid = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) > (int)(Math.Pow(2, C_INTERNAL_PRODUCT_VARIANT_BITSIZE) - 1));
                }
                if (!this.Invalid)
                {
                    try
                    {
                        this._ProductVariant = (EInternalProductVariant)int.Parse(value, System.Globalization.NumberStyles.HexNumber);
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the PCB revision (0x00-0x03) which is a 2 digit integer value.
        /// </summary>
        public int PCBRevision
        {
            get { return this._PCBRevision; }
            set
            {
                this._PCBRevision = value;
                // This writes all 4 int bytes in little-endian order, so 3 becomes "03000000".
                // ToHexString then emits 8 characters where the record needs 2.
                this._PCBRevisionHex = BitConverter.ToString(BitConverter.GetBytes(this._PCBRevision)).Replace("-","");
            }
        }

        /// <summary>
        /// Gets or sets the PCB revision (0x00-0x03) hexstring with littleendian ordering.
        /// </summary>
        public string PCBRevisionHex
        {
            get
            {
                if (this._PCBRevisionHex == null)
                {
                    this._PCBRevisionHex = "".PadLeft(C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, '0');
                }
                return this._PCBRevisionHex;
            }
            set
            {
                // Only exactly 2 hex characters are accepted, so the padding below never changes
                // the value. Every setter resets Invalid from its own check, which clears failures
                // from earlier setters.
                this.Invalid = !checkHexString(value, C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2);
                if (!this.Invalid)
                {
                    try
                    {
                        value = value.PadLeft(C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, '0');
                        this._PCBRevisionHex = value.Substring(value.Length - (C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2), (C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2)).ToUpper();
                        this._PCBRevision = int.Parse(this._PCBRevisionHex, System.Globalization.NumberStyles.HexNumber);
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }

                }
            }
        }


        /// <summary>
        /// Gets or sets the UnusedData hex string (in LSLP this is the serial number of the device) with littleendian ordering.
        /// </summary>
        public string UnusedDataHex
        {
            get
            {
                if (this._UnusedDataHex == null)
                {
                    this._UnusedDataHex = "".PadLeft(C_INTERNAL_UNUSED_DATA_SIZE * 2, '0');
                }
                return this._UnusedDataHex;
            }
            set
            {
                // Exactly 6 hex characters are required.
                this.Invalid = !checkHexString(value, C_INTERNAL_UNUSED_DATA_SIZE * 2);
                if (!this.Invalid)
                {
                    try
                    {
                        value = value.PadLeft(C_INTERNAL_UNUSED_DATA_SIZE * 2, '0');
                        this._UnusedDataHex = value.Substring(value.Length - (C_INTERNAL_UNUSED_DATA_SIZE * 2), (C_INTERNAL_UNUSED_DATA_SIZE * 2)).ToUpper();
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the number of PWM channels on the device. This is a 2 digit integer number.
        /// </summary>
        public int PWMChannels
        {
            get { return this._PWMChannels; }
            set
            {
                this._PWMChannels = value;
                // This produces 8 characters, not the single nibble that the hex setter and
                // ToHexString expect.
                this._PWMChannelsHex = BitConverter.ToString(BitConverter.GetBytes(this._PWMChannels)).Replace("-","");
            }
        }

        /// <summary>
        /// Gets or sets the hex representation of the number of PWM channels on the device.
        /// </summary>
        public string PWMChannelsHex
        {
            get
            {
                if (this._PWMChannelsHex == null)
                { 
                    this._PWMChannelsHex = "".PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, '0');
                }
                return this._PWMChannelsHex;
            }
            set
            {
                // Exactly one hex character is required, which fits the single nibble in the
                // record.
                this.Invalid = !checkHexString(value, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE);
                if (!this.Invalid)
                {
                    try
                    {
                        value = value.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, '0');
                        this._PWMChannelsHex = value.Substring(value.Length - C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper();
                        this._PWMChannels = int.Parse(this._PWMChannelsHex, System.Globalization.NumberStyles.HexNumber);
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the number of MF channels on the device. This is a 2 digits integer number.
        /// </summary>
        public int MFChannels
        {
            get { return this._MFChannels; }
            set
            {
                this._MFChannels = value;
                this._MFChannelsHex = BitConverter.ToString(BitConverter.GetBytes(this._MFChannels)).Replace("-","");
            }
        }

        /// <summary>
        /// Gets or sets the number of MF channels as hex on the device.
        /// </summary>
        public string MFChannelsHex
        {
            get
            {
                if (this._MFChannelsHex == null)
                {
                    this._MFChannelsHex = "".PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, '0');
                }
                return this._MFChannelsHex; 
            }
            set
            {
                this.Invalid = !checkHexString(value, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE);
                if (!this.Invalid)
                {
                    try
                    {
                        value = value.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, '0');
                        this._MFChannelsHex = value.Substring(value.Length - C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE).ToUpper();
                        this._MFChannels = int.Parse(this._MFChannelsHex, System.Globalization.NumberStyles.HexNumber);
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets if it is allowed to calibrate the field factors.
        /// </summary>
        public bool LCDataAllowed
        {
            get { return this._LCDataAllowed; }
            set { this._LCDataAllowed = value; }
        }

        /// <summary>
        /// Gets or sets if it is allowed to calibrate the field factors.
        /// </summary>
        public string LCDataAllowedHex
        {
            get
            {
                if (!this._LCDataAllowed)
                {
                    return "0";
                }
                else
                {
                    return "1";
                }
            }
            set
            {
                this.Invalid = !checkHexString(value);
                if (!this.Invalid)
                {
                    // Only "0" or "1" pass. Any higher digit sets Invalid and leaves the flag
                    // unchanged.
                    this.Invalid = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) > (int)(Math.Pow(2, C_INTERNAL_LCDATA_BITSIZE) - 1));
                }
                if (!this.Invalid)
                {
                    this._LCDataAllowed = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) != 0);
                }
            }
        }

        /// <summary>
        /// Gets or sets the boolean flag if custom sensor options are enabled.
        /// </summary>
        public bool SensorEnabled
        {
            get { return this._SensorEnabled; }
            set { this._SensorEnabled = value; }
        }

        /// <summary>
        /// Gets or sets the boolean flag if custom sensor options are enabled as hexstring.
        /// </summary>
        public string SensorEnabledHex
        {
            get
            {
                if (!this._SensorEnabled)
                {
                    return "0";
                }
                else
                {
                    return "1";
                }
            }
            set
            {
                this.Invalid = !checkHexString(value);
                if (!this.Invalid)
                {
                    this.Invalid = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) > (int)(Math.Pow(2, C_INTERNAL_SENSOR_BITSIZE) - 1));
                }
                if (!this.Invalid)
                {
                    this._SensorEnabled = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) != 0);
                }
            }
        }

        /// <summary>
        /// Gets or sets the reserved data in the page infos as hex string.
        /// </summary>
        public string ReservedDataHex
        {
            get
            {
                if (this._ReservedDataHex == null)
                {
                    this._ReservedDataHex = "".PadLeft(C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2, '0');
                }
                return this._ReservedDataHex;
            }
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    value = "0";
                }
                this.Invalid = !checkHexString(value);
                if (!this.Invalid)
                {
                    // Values up to 0x3F are accepted, which fits the 6 reserved bits. The value is
                    // stored padded to 2 characters.
                    this.Invalid = (int.Parse(value, System.Globalization.NumberStyles.HexNumber) > (int)(Math.Pow(2, (C_INTERNAL_RESERVED_DATA_BITSIZE)) - 1));
                }
                if (!this.Invalid)
                {

                    try
                    { 
                        value = value.PadLeft(C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2, '0');
                        this._ReservedDataHex = value.Substring(value.Length - (C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2), (C_INTERNAL_LCDATA_SENSOR_RESERVEDDATA_SIZE * 2)).ToUpper();
                    }
                    catch (Exception ex)
                    {
                        this.Invalid = true;
                    }
                }
            }
        }

        /// <summary>
        /// Check if a string is hex.
        /// </summary>
        /// <param name="sHexString"></param>
        /// <param name="iByteLength"></param>
        /// <returns></returns>
        public static bool checkHexString(string sHexString, int iByteLength = -1)
        {
            bool bValid = false;
            if (string.IsNullOrEmpty(sHexString))
            {
                return false;
            }
            // Unlike CheckHexString in SFirmwareIdentity, this version rejects null or empty
            // strings. It short-circuits, so it never reads the length of a null string.
            if ((iByteLength < 0) || (sHexString.Length == iByteLength))
            {
                bValid = true;
                for (int i = 0; i < sHexString.Length; i++)
                {
                    if (!"0123456789ABCDEF".ToUpper().Contains(sHexString.Substring(i, 1).ToUpper()))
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
            byte[] result = new byte[C_INTERNAL_PRODUCT_INFO_SIZE];
            if (!Invalid)
            {
                for (int i = 0; i < C_INTERNAL_PRODUCT_INFO_SIZE; i++)
                {
                    // The string is rebuilt for each byte. If a field is longer than its slot, the
                    // bytes go out of step with the layout.
                    result[i] = byte.Parse(this.ToHexString().Substring(i * 2, 2), System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture);
                }

            }
            return result;
        }

        /// <summary>
        /// Converts the struct to a hexstring.
        /// </summary>
        /// <returns></returns>
        public string ToHexString()
        {
            if (!Invalid)
            {
                try
                {

                    // This is the reverse of the parse: the low 8 type bits form the first byte,
                    // and the variant nibble plus the type bits 8 to 11 form the second. For
                    // example, type 0x125 with variant 3 gives 0x2531.
                    int productTypeWithProductVariant = (((int)this.InternalProductType & 0xFF) << 8) + ((int)this.ProductVariant << 4) + (((int)this.InternalProductType & 0xF00) >> 8);

                    string hex = productTypeWithProductVariant.ToString("X2").PadLeft(C_INTERNAL_PRODUCT_TYPE_NIBBLES + C_INTERNAL_PRODUCT_VARIANT_NIBBLES, '0').ToUpper();
                    string PCBRevision = this.PCBRevisionHex.PadLeft(C_INTERNAL_PCB_HARDWARE_REVISION_SIZE * 2, '0').ToUpper();
                    string unusedData = this.UnusedDataHex.PadLeft(C_INTERNAL_UNUSED_DATA_SIZE * 2, '0').ToUpper();
                    string PWMChannels = this.PWMChannelsHex.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, '0').ToUpper();
                    string MFChannels = this.MFChannelsHex.PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE, '0').ToUpper();
                    // The reserved value is shifted above the two flag bits. Reserved values above
                    // 0x3F would spill past one byte.
                    int flagsAndReservedData = (int.Parse(ReservedDataHex, System.Globalization.NumberStyles.HexNumber) << 2) + (this.SensorEnabled ? 0x02 : 0x00) + (this.LCDataAllowed ? 0x01 : 0x00);
                    string flagsAndReservedDataString = (flagsAndReservedData).ToString("X2").PadLeft(C_INTERNAL_MFCHANNEL_PWMCHANNEL_DATA_SIZE * 2, '0').ToUpper();
                    // No length check is made. The result is 16 characters only when every hex
                    // field has its nominal width.
                    string hexString = hex + PCBRevision + unusedData + PWMChannels + MFChannels + flagsAndReservedDataString;
                    return hexString;
                }catch(Exception ex)
                {
                    // A parse failure, such as empty reserved data, marks the struct invalid for
                    // all later calls.
                    Invalid = true;
                    return "".PadLeft(C_INTERNAL_PRODUCT_INFO_SIZE *2, '0');
                }
            }
            else
            {
                return "".PadLeft(C_INTERNAL_PRODUCT_INFO_SIZE * 2, '0');

            }
        }

        public override string ToString()
        {
            return ToHexString();
        }
    }
}
