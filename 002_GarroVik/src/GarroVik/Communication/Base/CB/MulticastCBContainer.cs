/*
 * Builds a multicast container from a device list, keeping only the devices that implement
 * IMulticastCBDevice.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarroVik.Communication.Base.CB
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class MulticastCBContainer : MulticastCBContainerBase
    {
        /// <summary>
        /// Keeps only devices whose runtime type strictly derives from typeFilterList; a device of
        /// exactly that type is excluded.
        /// </summary>
        public MulticastCBContainer(Type typeFilterList, List<ControlBox> devices) :
            base(devices.Where(o => o.GetType().IsSubclassOf(typeFilterList) && typeof(IMulticastCBDevice).IsAssignableFrom(o.GetType())).Cast<IMulticastCBDevice>().ToList())
        {
        }
    
        /// <summary>
        /// OfType also drops null entries.
        /// </summary>
        public MulticastCBContainer(List<ControlBox> devices) : base(devices.OfType<IMulticastCBDevice>().ToList())
        { 
        }

        /// <summary>
        /// Passes the list through unfiltered.
        /// </summary>
        public MulticastCBContainer(List<IMulticastCBDevice> devices) : base(devices) 
        { 
        }
    }

}
