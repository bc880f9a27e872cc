/*
 * Value struct describing where a CRC sits in a flash image and how long it is. A default instance
 * has all lengths zero, no hex modification, and CRC16CCITT, the zero member of ECRCType.
 */
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract
{
    #region CRC Block Organization Structure
    /// <summary>
    /// CRC block Block Organization Structure
    /// </summary>
    public struct SCRCBlockOrganization
    {
        public int iTotalImageLength;
        public int iBytesBetweenCRCAndFlashImageStart; 
        public int iLengthOfFlashInfoImage; 
        public int iLengthOfCRC;
        public int iLengthOfCRCHeader;
        public bool bModifyHexFile;
        public ECRCType CRCType;
    }
    #endregion
}
