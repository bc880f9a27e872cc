using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Legacy
{
    /// <summary>
    /// C# side of the legacy CBX boxes (CBX1, CBX2). Their protocol stands in UnknownCBXXControlbox.vb of
    /// the VB side and is not ported yet; this class gives them their place in the device tables.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownCBXXControlbox : ControlBox
    {
        public UnknownCBXXControlbox(IPortWrapper oSerialInterfaceInstance)
            : this(oSerialInterfaceInstance, EDevice.UnknownCBXX, "UnknownCBXX")
        {
        }

        protected UnknownCBXXControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName)
            : base(EDeviceClasses.CBXxDevices, oCBType, sCBName)
        {
            this.Serial = oSerialInterfaceInstance;
        }

        /// <summary>The boxes of this family by the name they report; their product data stands in the VB tables.</summary>
        public static new Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>
            {
                { "CBX-1", EDevice.CBX1 },
                { "CBX-2", EDevice.CBX2 },
            };
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            return new Dictionary<EDevice, SProduct>();
        }
    }
}
