using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Legacy
{
    /// <summary>
    /// C# side of the legacy LogicX boxes (LogicB/K/S, CBXi, Flex). Their serial protocol stands in
    /// UnknownLogicXControlbox.vb of the VB side and is not ported yet; this class gives them their place
    /// in the device tables.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownLogicXControlbox : ControlBox
    {
        public UnknownLogicXControlbox(IPortWrapper oSerialInterfaceInstance)
            : this(oSerialInterfaceInstance, EDevice.UnknownLogicX, "UnknownLogicX")
        {
        }

        protected UnknownLogicXControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName)
            : base(EDeviceClasses.LogicXDevices, oCBType, sCBName)
        {
            this.Serial = oSerialInterfaceInstance;
        }

        /// <summary>The boxes of this family by the name they report; their product data stands in the VB tables.</summary>
        public static new Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>
            {
                { "LogicB", EDevice.LogicB },
                { "LogicK", EDevice.LogicK },
                { "LogicS", EDevice.LogicS },
                { "CBX-i", EDevice.CBXI },
                { "FLEX", EDevice.FLEX },
            };
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            return new Dictionary<EDevice, SProduct>();
        }
    }
}
