/*
 * Plain property bags for app header tables. One holds a string id with its relative address; the
 * other holds a product type with the devices and internal variants listed for it.
 */
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract
{
    #region Signal, Alarm And Pulse Message Class
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class clsSignalAlarmPulseMsgTableEntry
    {
        public UInt32 iStringID { get; set; }
        public UInt32 iStringRelAddress { get; set; }
    }
    #endregion

    #region Product Info Class
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class clsProductInfoTableEntry
    {
        public EProductType oProductType { get; set; }
        /// <summary>
        /// Both lists are auto-properties with no initializer, so they are null until a caller
        /// assigns them.
        /// </summary>
        public List<EDevice> ListOfDevices { get; set; }
        public List<EInternalProductVariant>  ListOfInternalProductVariants { get; set; }
    }
    #endregion
}
