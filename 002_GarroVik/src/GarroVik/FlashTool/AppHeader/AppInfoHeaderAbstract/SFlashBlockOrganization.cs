/*
 * Value struct locating one flash block by 32-bit start address and length. A default instance has
 * type UNKNOWN, because UNKNOWN is 0.
 */
using GarroVik.FlashTool.DataTypes;
using System;

namespace GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract
{
    #region Flash Block Organization Class
    /// <summary>
    /// Flash block Block Organization Class
    /// </summary>
    public struct SFlashBlockOrganization
    {
        public UInt32 dwStartAddress;
        public UInt32 dwLength;
        public EFlashBlockType enFlashBlockType;
    }
    #endregion
}
