/*
 * Represents the CBX-i control box. Unlike CBX1 and CBX2 it derives from UnknownLogicXControlbox,
 * passing the port wrapper, EDevice.CBXI and the "CBX-i" identifier; the internal constants repeat
 * those values.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.Legacy
{
     [EditorBrowsable(EditorBrowsableState.Always)]
     public class CBXi : UnknownLogicXControlbox
     {
          internal const string C_CONTROLBOX_IDENTIFIER = "CBX-i";
          internal const EDevice C_CONTROLBOX_ENUM = EDevice.CBXI;

          public CBXi(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, EDevice.CBXI, C_CONTROLBOX_IDENTIFIER)
          {
          }
     }
}
