/*
 * Port interface exposing a name, a kind and a settable Tag, and comparable against strings.
 */
using System.Collections.Generic;

namespace GarroVik.Communication.USB
{
  public interface IPort : System.IComparable<string>, IComparer<string>, System.IComparable
  {
    string PortName { get; }

    EPortType PortType { get; }

    object Tag { get; set; }
  }
}
