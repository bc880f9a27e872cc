/*
 * Represents the CBX-1 control box. Its constructor passes the port wrapper, EDevice.CBX1 and the
 * "CBX-1" identifier to UnknownCBXXControlbox; the two internal constants repeat those values for
 * code in this assembly.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.Legacy
{
     [EditorBrowsable(EditorBrowsableState.Always)]
     public class CBX1 : UnknownCBXXControlbox
     {
          internal const string C_CONTROLBOX_IDENTIFIER = "CBX-1";
          internal const EDevice C_CONTROLBOX_ENUM = EDevice.CBX1;

          public CBX1(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, EDevice.CBX1, C_CONTROLBOX_IDENTIFIER)
          {
          }
     }
}
