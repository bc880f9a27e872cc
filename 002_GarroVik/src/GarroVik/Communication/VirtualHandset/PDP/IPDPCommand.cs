using GarroVik.Communication.VirtualHandset.PDP.DataTypes;

namespace GarroVik.Communication.VirtualHandset.PDP
{
    /// <summary>
    /// interface for objects that can execute a PDP command
    /// </summary>
    public interface IPDPCommand
    {
        /// <summary>
        /// PDP command code
        /// </summary>
        EPDPCommands Command
        {
            // Both members are get-only. Callers cannot change the command code or the raw bytes
            // through this interface.
            get;
        }

        /// <summary>
        /// raw PDP command package
        /// </summary>
        byte[] RawPackage
        {
            get;
        }
    }
}
