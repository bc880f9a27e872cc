/*
 * Exposes a PDP command code together with its raw byte package; both are read-only.
 */
using GarroVik.Communication.VirtualHandset.PDP.DataTypes;

namespace GarroVik.Communication.VirtualHandset.PDP
{
    public interface IPDPCommand
    {
        EPDPCommands Command { get; }
        byte[] RawPackage { get; }
    }
}
