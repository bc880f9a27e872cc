/*
 * Describes a port by name and EPortType, carries a settable Tag object, and compares against
 * strings.
 */
using System;
using System.Collections.Generic;

namespace GarroVik.Communication.USB
{
    public interface IPort : IComparable<string>, IComparer<string>, IComparable
    {
        string PortName { get; }
        EPortType PortType { get; }
        object Tag { get; set; }
    }
}
