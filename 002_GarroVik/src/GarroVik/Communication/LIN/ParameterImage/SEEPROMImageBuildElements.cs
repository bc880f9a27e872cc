using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes.HardwareInfo;

/* Data Structure of an Image
 * [MEMTA_MIC, MEMTA_PC, MEMTA_MR, MEMTA_CS, FWParameterStart, FWParameterEnd, MetadataStart, MetadataEnd, CRC]
*/

namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// The pointer fields are positions within the image laid out as in the header comment. In a
    /// default instance all pointers are 0 and ConfigVersion is null, because Version is a
    /// reference type.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SEEPROMImageBuildElements
    {
        public EFWParameterGroupType ImageType;
        public int PointerToOverAllCRC;
        public Version ConfigVersion;
        public int ConfigBuild;
        public int Password;
        public int Branding;
        public int PointerToPayloadDataStart;

        public int PointerToMetadataStart;
    }
}
