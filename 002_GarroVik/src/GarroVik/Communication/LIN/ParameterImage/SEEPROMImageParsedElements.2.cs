using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using static GarroVik.Communication.Base.DataTypes.HardwareInfo;

namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
///     EEPROM image structure
///     0x0000 bits of meta data
///     0x0001 mirror of bit count of meta data
///     0x0002+1 bits configuration version (major, minor) + build
///     0x0004 high bits parameter password or bits backward compatibility version (only in old format), low bits branding
///     0x0005 start of payload data, minimum size 4 words (8 bytes)
///     0x0009 start of meta data (8bits-ID, 8bits-Length (bytes), 16bits-Description, data, CRC
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SEEPROMImageParsedElements
{
    /// <summary>
    /// Result of parsing an image. Pointers are offsets within the image, and OverallCrc holds the
    /// CRC value itself.
    /// </summary>
    public EFWParameterGroupType ImageType;

    public SFirmwareIdentity FirmwareIdentity;

    public int PointerToMftCRC;

    public int PointerToOverAllCRC;

    public Version ConfigVersion;

    public int ConfigBuild;

    /// <summary>
    /// When this is false, ConfigVersion and ConfigBuild were not taken from the image and should
    /// not be relied on.
    /// </summary>
    public bool ConfigVersionApplicable;

    /// <summary>
    /// The same word may instead hold a backward compatibility version in the old format, as the
    /// layout above states.
    /// </summary>
    public int Password;

    public int Branding;

    public int PointerToPayloadDataStart;

    public int PointerToMetadataStart;

    public int AlignmentLimit;

    public EAlignmentModel AlignmentModel;

    public int ImageVersion;

    public int EpromImageSize;

    public int OverallCrc;
}
