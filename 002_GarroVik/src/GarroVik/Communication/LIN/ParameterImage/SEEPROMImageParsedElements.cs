/*
 * Holds the fields read back from a parsed image: its type and firmware identity, pointers to both
 * CRCs, the payload and the metadata, configuration version data, alignment settings, image
 * version, size and overall CRC. As a struct it is copied on assignment, but ConfigVersion is a
 * System.Version object and stays shared between copies.
 */
using System;
using System.ComponentModel;

/* Data Structure of an Image
 * [MEMTA_MIC, MEMTA_PC, MEMTA_MR, MEMTA_CS, FWParameterStart, FWParameterEnd, MetadataStart, MetadataEnd, CRC]
*/

namespace GarroVik.Communication.LIN.ParameterImage
{
    using GarroVik.Communication.Base.DataTypes.HardwareInfo;
    using GarroVik.Communication.Base.DataTypes;

    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SEEPROMImageParsedElements
    {
        public EFWParameterGroupType ImageType;
        public SFirmwareIdentity FirmwareIdentity;

        public int PointerToMftCRC;
        public int PointerToOverAllCRC;

        public Version ConfigVersion;
        public int ConfigBuild;
        public bool ConfigVersionApplicable;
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
}
