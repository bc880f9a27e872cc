/*
 * Builds a multicast container from a list of devices, keeping only those that implement
 * IMulticastCBDevice.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace GarroVik.Communication.Base.CB
{
	[EditorBrowsable(EditorBrowsableState.Always)]
	internal class MulticastCBContainerInternal : MulticastCBContainerBase
	{
		/// <summary>
		/// This also requires the runtime type to derive from typeFilterList, so the filter type
		/// itself is excluded.
		/// </summary>
		public MulticastCBContainerInternal(System.Type typeFilterList, List<ControlBox> devices)
			: base(devices.Where(o => o.GetType().IsSubclassOf(typeFilterList) & typeof(IMulticastCBDevice).IsAssignableFrom(o.GetType())).Cast<IMulticastCBDevice>().ToList())
		{
		}

		public MulticastCBContainerInternal(List<ControlBox> devices) : base(devices.OfType<IMulticastCBDevice>().ToList())
		{
		}

		public MulticastCBContainerInternal(List<IMulticastCBDevice> devices) : base(devices)
		{
		}
	}
}
