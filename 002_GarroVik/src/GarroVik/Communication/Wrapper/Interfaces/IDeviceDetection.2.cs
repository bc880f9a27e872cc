using GarroVik.Communication.Wrapper.Base.DataTypes;

namespace GarroVik.Communication.Wrapper.Interfaces
{
    /// <summary>
    /// PNP(Plug &amp; Play) Message = Device events has to be implemented.
    /// Once device was attached or removed, these event is fired.
    /// </summary>
    public interface IDeviceDetection
    {
        /// <summary>
        /// Separate filters decide which ports raise the attach event, which raise the remove
        /// event, and which are cached.
        /// </summary>
        SPortFilter PortDeviceAttachedFilter { get; set; }
        SPortFilter PortDeviceRemoveFilter { get; set; }
        SPortFilter PortDeviceCacheFilter { get; set; }

        event Communication.PortDeviceEventHandler PortDeviceAttached;
        event Communication.PortDeviceEventHandler PortDeviceRemoved;
    }
}
