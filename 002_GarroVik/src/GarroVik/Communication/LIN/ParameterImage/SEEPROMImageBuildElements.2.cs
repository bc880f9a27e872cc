/*
 * Plain container for the values used to build an EEPROM image signature: image type, CRC, payload
 * and metadata pointers, config version and build, password and branding.
 */
using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using static GarroVik.Communication.Base.DataTypes.HardwareInfo;

namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
///     Data structure holding elements for build signature
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SEEPROMImageBuildElements
{
    public EFWParameterGroupType ImageType;

    public int PointerToOverAllCRC;

    /// <summary>
    /// Version is a class, so in a default instance this is null.
    /// </summary>
    public Version ConfigVersion;

    public int ConfigBuild;

    public int Password;

    public int Branding;

    public int PointerToPayloadDataStart;

    public int PointerToMetadataStart;
}
