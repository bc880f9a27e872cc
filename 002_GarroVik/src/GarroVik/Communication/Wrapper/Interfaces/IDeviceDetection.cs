using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;

namespace GarroVik.Communication.Wrapper.Interfaces
{
    /// <summary>
    /// This Interface defines the methods that can be invoked on the wrapper for the device manager dll
    /// </summary>
    public interface IDeviceDetection
    {
        /// <summary>
        /// Attach, removal and cache each have their own filter property, so each one must be set
        /// separately.
        /// </summary>
        SPortFilter PortDeviceAttachedFilter { get; set; }
        SPortFilter PortDeviceRemoveFilter { get; set; }
        SPortFilter PortDeviceCacheFilter { get; set; }

        /// <summary>
        /// Is invooked if a new device is detected
        /// </summary>
        event Communication.PortDeviceEventHandler PortDeviceAttached;

        /// <summary>
        /// Is invooked if a device is removed
        /// </summary>
        event Communication.PortDeviceEventHandler PortDeviceRemoved;
    }

}
