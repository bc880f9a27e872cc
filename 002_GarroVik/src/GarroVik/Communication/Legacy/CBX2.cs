/*
 * Represents the CBX-2 control box. Its constructor passes the port wrapper, EDevice.CBX2 and the
 * "CBX-2" identifier to UnknownCBXXControlbox; the two internal constants repeat those values for
 * code in this assembly.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.Legacy
{
     [EditorBrowsable(EditorBrowsableState.Always)]
     public class CBX2 : UnknownCBXXControlbox
     {
          internal const string C_CONTROLBOX_IDENTIFIER = "CBX-2";
          internal const EDevice C_CONTROLBOX_ENUM = EDevice.CBX2;

          public CBX2(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, EDevice.CBX2, C_CONTROLBOX_IDENTIFIER)
          {
          }
     }
}
