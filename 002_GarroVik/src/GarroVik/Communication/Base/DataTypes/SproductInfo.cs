/*
 * Holds descriptive records for device classification, display names, external device items and
 * products, plus per-hardware layout settings. The properties of each struct have internal
 * setters, so code outside the assembly only reads them, and the constructors set them. The
 * "other, ..." constructors copy an existing value first and then apply the passed fields.
 * HardwareInfo carries mutable settings with constructor defaults. It derives a firmware identity
 * from the product that ControlBox.GetSupportedProduct returns for its device type, and records in
 * a bit mask which parts were known.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;

using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.Base.DataTypes
{

    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SDeviceClassification
    {
        /// <summary>
        /// Struct assignment copies every property value. A reference-typed property would be
        /// shared between the copies rather than duplicated.
        /// </summary>
        public SDeviceClassification(SDeviceClassification other)
        {
            this = other;
        }

        /// <summary>
        /// The chained constructor runs first, then `this = other` copies everything, and the
        /// explicit arguments are applied again afterwards, so they replace the copied values;
        /// values not passed are kept from other. The same holds for every "other, ..."
        /// overload below.
        /// </summary>
        public SDeviceClassification(SDeviceClassification other, EDeviceClasses oDeviceClass
                                    , EInternalProductType oProductType, EDevice oDeviceType
                                    , EProductLine oProductLine, EFWPlatformType oFirmwarePlatformType)
            : this(oDeviceClass, oProductType, oDeviceType, oProductLine, oFirmwarePlatformType, false)
        {
            this = other;
            this.DeviceClass = oDeviceClass;
            this.InternalProductType = oProductType;
            this.DeviceType = oDeviceType;
            this.ProductLine = oProductLine;
            this.FirmwarePlatformType = oFirmwarePlatformType;
        }

        /// <summary>
        /// Chains to the full constructor with MultiDeviceSupport set to false.
        /// </summary>
        public SDeviceClassification(EDeviceClasses oDeviceClass, EInternalProductType oProductType, EDevice oDeviceType
                                    , EProductLine oProductLine, EFWPlatformType oFirmwarePlatformType)
            : this(oDeviceClass, oProductType, oDeviceType, oProductLine, oFirmwarePlatformType, false)
        {
        }

        /// <summary>
        /// Unlike the five-argument copy overload, this one also replaces MultiDeviceSupport
        /// instead of keeping the copied value.
        /// </summary>
        public SDeviceClassification(SDeviceClassification other, EDeviceClasses oDeviceClass
                                    , EInternalProductType oProductType, EDevice oDeviceType
                                    , EProductLine oProductLine, EFWPlatformType oFirmwarePlatformType
                                    , bool bMultiDeviceSupport)
            : this(oDeviceClass, oProductType, oDeviceType, oProductLine, oFirmwarePlatformType, bMultiDeviceSupport)
        {
            this = other;
            this.DeviceClass = oDeviceClass;
            this.InternalProductType = oProductType;
            this.DeviceType = oDeviceType;
            this.ProductLine = oProductLine;
            this.FirmwarePlatformType = oFirmwarePlatformType;
            this.MultiDeviceSupport = bMultiDeviceSupport;
        }

        /// <summary>
        /// Every non-copy constructor chains here, and this is the only place all six properties
        /// are set from arguments.
        /// </summary>
        public SDeviceClassification(EDeviceClasses oDeviceClass, EInternalProductType oProductType, EDevice oDeviceType
                                    , EProductLine oProductLine, EFWPlatformType oFirmwarePlatformType
                                    , bool bMultiDeviceSupport)
        {
            this.DeviceClass = oDeviceClass;
            this.InternalProductType = oProductType;
            this.DeviceType = oDeviceType;
            this.ProductLine = oProductLine;
            this.FirmwarePlatformType = oFirmwarePlatformType;
            this.MultiDeviceSupport = bMultiDeviceSupport;
        }

        /// <summary>
        /// The internal setters let code in this assembly change a copy. Because these are structs,
        /// the change affects only that copy.
        /// </summary>
        public EInternalProductType InternalProductType
        {
            get;
            internal set;
        }

        public EDeviceClasses DeviceClass
        {
            get;
            internal set;
        }

        public EDevice DeviceType
        {
            get;
            internal set;
        }

        public bool MultiDeviceSupport
        {
            get;
            internal set;
        }

        public EProductLine ProductLine
        {
            get;
            internal set;
        }

        public EFWPlatformType FirmwarePlatformType
        {
            get;
            internal set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SDeviceDisplay
    {
        public SDeviceDisplay(SDeviceDisplay other)
        {
            this = other;
        }

        /// <summary>
        /// Copies other and then replaces all four values, including MFChannels.
        /// </summary>
        public SDeviceDisplay(SDeviceDisplay other, EDevice oDeviceType, int iNumberOfMFChannels
                                     , string sDisplayName, string sDongleDisplayName)
            : this(oDeviceType, iNumberOfMFChannels, sDisplayName, sDongleDisplayName)
        {
            this = other;
            this.DeviceType = oDeviceType;
            this.DisplayName = sDisplayName;
            this.DongleDisplayName = sDongleDisplayName;
            this.MFChannels = iNumberOfMFChannels;
        }

        public SDeviceDisplay(EDevice oDeviceType, int iNumberOfMFChannels
                                     , string sDisplayName, string sDongleDisplayName)
        {
            this.DeviceType = oDeviceType;
            this.DisplayName = sDisplayName;
            this.DongleDisplayName = sDongleDisplayName;
            this.MFChannels = iNumberOfMFChannels;
        }

        /// <summary>
        /// The chained call sets MFChannels to 0, but `this = other` overwrites it and the channel
        /// count is not applied again. So other.MFChannels = 4 yields 4, not 0.
        /// </summary>
        public SDeviceDisplay(SDeviceDisplay other, EDevice oDeviceType, string sDisplayName, string sDongleDisplayName)
            : this(oDeviceType, 0, sDisplayName, sDongleDisplayName)
        {
            this = other;
            this.DeviceType = oDeviceType;
            this.DisplayName = sDisplayName;
            this.DongleDisplayName = sDongleDisplayName;
        }

        /// <summary>
        /// Sets MFChannels to 0.
        /// </summary>
        public SDeviceDisplay(EDevice oDeviceType, string sDisplayName, string sDongleDisplayName)
            : this(oDeviceType, 0, sDisplayName, sDongleDisplayName)
        {
        }

        public EDevice DeviceType
        {
            get;
            internal set;
        }

        public string DisplayName
        {
            get;
            internal set;
        }

        public string DongleDisplayName
        {
            get;
            internal set;
        }

        public int MFChannels
        {
            get;
            internal set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SExtDeviceItem
    {
        public SExtDeviceItem(SExtDeviceItem other)
        {
            this = other;
        }

        /// <summary>
        /// Like the other copy overloads, this one copies `other` first and then applies the
        /// arguments, so the new type and versions replace the copied ones.
        /// </summary>
        public SExtDeviceItem(SExtDeviceItem other, EProductType iInternalProductType
                                        , System.Version oFWVersion, System.Version oConfigVersion)
        {
            this = other;
            this.InternalProductType = iInternalProductType;
            this.FWVersion = oFWVersion;
            this.ConfigVersion = oConfigVersion;
        }

        /// <summary>
        /// InternalProductType here is an EProductType, not the EInternalProductType used by the
        /// other structs.
        /// </summary>
        public SExtDeviceItem(EProductType iInternalProductType
                                        , System.Version oFWVersion, System.Version oConfigVersion)
        {
            this.InternalProductType = iInternalProductType;
            this.FWVersion = oFWVersion;
            this.ConfigVersion = oConfigVersion;
        }

        public EProductType InternalProductType
        {
            get;
            internal set;
        }

        public System.Version FWVersion
        {
            get;
            internal set;
        }

        public System.Version ConfigVersion
        {
            get;
            internal set;
        }

        /// <summary>
        /// Prints one line per property. A null version prints as empty text.
        /// </summary>
        public string ToFullString()
        {
            System.Text.StringBuilder oSb = new System.Text.StringBuilder();
            oSb.AppendLine("InternalProductType:" + new String('\t', 1) + this.InternalProductType.ToString());
            oSb.AppendLine("FWVersion:" + new String('\t', 3) + this.FWVersion?.ToString());
            oSb.AppendLine("ConfigVersion:" + new String('\t', 2) + this.ConfigVersion?.ToString());
            return oSb.ToString();
        }

        public override string ToString()
        {
            return "ProdType: " + this.InternalProductType.ToString()
                    + " FW-Rev. " + this.FWVersion?.ToString()
                    + " Config-Rev. " + this.ConfigVersion?.ToString();
        }
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SProduct
    {
        /// <summary>
        /// The copy shares the ProductVariants list instance with other, so adding or removing
        /// variants through one is seen through the other.
        /// </summary>
        public SProduct(SProduct other)
        {
            this = other;
        }

        /// <summary>
        /// The arguments are applied again after `this = other`, so they replace the copied
        /// values.
        /// </summary>
        public SProduct(SProduct other, EInternalProductType oProductType,
                        List<EInternalProductVariant> lstProductVariants,
                        EFWPlatformType oFWPlatform, EProductLine oProductLine)
            : this(oProductType, lstProductVariants, oFWPlatform, oProductLine)
        {
            this = other;
            this.InternalProductType = oProductType;
            this.ProductVariants = lstProductVariants;
            this.FWPlatformType = oFWPlatform;
            this.ProductLine = oProductLine;
        }

        /// <summary>
        /// Stores the list reference as given, without copying it.
        /// </summary>
        public SProduct(EInternalProductType oProductType,
                        List<EInternalProductVariant> lstProductVariants,
                        EFWPlatformType oFWPlatform, EProductLine oProductLine)
        {
            this.InternalProductType = oProductType;
            this.ProductVariants = lstProductVariants;
            this.FWPlatformType = oFWPlatform;
            this.ProductLine = oProductLine;
        }

        public EInternalProductType InternalProductType
        {
            get;
            internal set;
        }

        /// <summary>
        /// FirmwareIdentity in HardwareInfo reads Count from this list without a null check, so a
        /// product used there needs a non-null list.
        /// </summary>
        public List<EInternalProductVariant> ProductVariants
        {
            get;
            internal set;
        }

        public EFWPlatformType FWPlatformType
        {
            get;
            internal set;
        }

        public EProductLine ProductLine
        {
            get;
            internal set;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public class HardwareInfo
    {
        public enum EMagicNumber
        {
            STANDARD = 0x102,
            COMPACT = 0x101,
            LOGICDRIVE1 = 0xBAAE,

            // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
            eFeatureSet = 47791,
        }

        public enum EAlignmentModel
        {
            LINEAR = 0,
            // The EEPROM image families (001) set this where the firmware gives no model.
            UNKNOWN = -1
        }

        private enum EPaddingByte : byte
        {
            BYTE_00 = 0x00,
            BYTE_A5 = 0xA5,
            BYTE_FF = 0xFF
        }

        public enum EFWParameterGroupType
        {
            FACTORY = 0,
            GLOBAL = 1,
            LCL = 2,
        }

        public EDevice DeviceType { get; set; }
        public EMagicNumber MagicNumber { get; set; }
        public EEndian Endian { get; set; }
        public Int32 PointerLength { get; set; }
        public Int32 MaxEpromImageSize { get; set; }
        public Boolean UseFixedEpromImageSize { get; set; }

        /// <summary>
        /// Starts from an unknown device type, the STANDARD magic number, little-endian, 2-byte
        /// pointers and a fixed image size of 1024.
        /// </summary>
        public HardwareInfo()
        {
            this.DeviceType = EDevice.Unknown;
            this.MagicNumber = EMagicNumber.STANDARD;
            this.Endian = EEndian.LittleEndian;
            this.PointerLength = 2;
            this.MaxEpromImageSize = 1024;
            this.UseFixedEpromImageSize = true;
        }

        /// <summary>
        /// These are not set in the constructor, so they start at the type defaults: UseAlignment
        /// false, AlignmentModel LINEAR (value 0), AlignmentLimit 0 and PaddingByte 0x00.
        /// </summary>
        public bool UseAlignment { get; set; }
        public EAlignmentModel AlignmentModel { get; set; }
        public Int32 AlignmentLimit { get; set; }
        public Byte PaddingByte { get; set; }

        /// <summary>
        /// The identity is recomputed on every read from the product found for DeviceType. Bits of
        /// byIdentifiedBy mark what was known: 0x01 variant, 0x02 product type, 0x04 firmware
        /// platform, 0x08 product line. For example, two variants with a known type and platform
        /// but an unknown line gives variant STANDARD and mask 0x06.
        /// </summary>
        public SFirmwareIdentity FirmwareIdentity
        {
            get
            {
                Byte byIdentifiedBy = 0;
                SProduct oProduct = GarroVik.Communication.Base.CB.ControlBox.GetSupportedProduct(this.DeviceType);
                EInternalProductType iProductType = EInternalProductType.UNKNOWN;
                EInternalProductVariant iProductVariant = EInternalProductVariant.STANDARD;
                EFWPlatformType iFWPlatformType = EFWPlatformType.UNKNOWN;
                EProductLine iProductLine = EProductLine.UNKNOWN;
                // The variant is taken only when exactly one is listed. Zero or several variants
                // leave STANDARD in place without setting bit 0x01.
                if (oProduct.ProductVariants.Count == 1) 
                {
                    iProductVariant = oProduct.ProductVariants[0];
                    byIdentifiedBy |= 0x01;
                }
                // Type, platform and line are copied unconditionally. Only their bits depend on
                // whether they differ from UNKNOWN.
                iProductType = oProduct.InternalProductType;
                iFWPlatformType = oProduct.FWPlatformType;
                iProductLine = oProduct.ProductLine;

                if (iProductType != EInternalProductType.UNKNOWN)
                {
                    byIdentifiedBy |= 0x02;
                }

                if (iFWPlatformType != EFWPlatformType.UNKNOWN)
                {
                    byIdentifiedBy |= 0x04;
                }

                if (iProductLine != EProductLine.UNKNOWN)
                {
                    byIdentifiedBy |= 0x08;
                }

                return new SFirmwareIdentity(iProductVariant, iProductType, iFWPlatformType, iProductLine, byIdentifiedBy);
            }
        }

        /// <summary>
        /// Returns a new array filled with PaddingByte. For example, PaddingByte 0xFF with 3 gives
        /// FF FF FF, and 0 gives an empty array. A negative count throws OverflowException when the
        /// array is created.
        /// </summary>
        public byte[] getPaddingBytes(Int32 iPaddingBytes)
        {
            Byte[] abyPaddingBytes = new Byte[iPaddingBytes];
            for (int iByte = 0; iByte < iPaddingBytes; iByte++)
            {
                abyPaddingBytes[iByte] = this.PaddingByte;
            }
            return abyPaddingBytes;
        }
    }
}
