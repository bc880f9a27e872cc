/*
 * Binds one handset type to the shared control-unit base class. The constructor passes this unit's
 * device class, device enum and identifier text to the base constructor. Alive checks, version
 * reads and simple version strings all go through the base helpers, with the HSCLAZ control type
 * ID selecting the device. It reports the shared bootloader class and declares the identify
 * command unsupported.
 */
namespace GarroVik.Communication.UART.Accessory
{
	using GarroVik.Communication.Base.Accessory;
	using GarroVik.Communication.Base.DataTypes;
	using GarroVik.Communication.Wrapper.Interfaces;
	using System.ComponentModel;

	[EditorBrowsable(EditorBrowsableState.Always)]
	public class HSCLAZ : UnknownDORTERIOControlUnit
	{
		internal const string C_CONTROLBOX_IDENTIFIER = "HSC-LAZ";

		internal const GarroVik.Communication.Base.DataTypes.EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.HSCLAZ;

		internal const GarroVik.Communication.Base.DataTypes.EDeviceClasses C_DEVICECLASS_TYPE = GarroVik.Communication.Base.DataTypes.EDeviceClasses.DORTERIOHandsetDevices;

		public HSCLAZ(IPortWrapper oSerialInterfaceInstance)
			: base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
		{
		}

		public override EBootloaderClasses SupportedBootloader => HSCLAZ.SupportedBootloaderStatic;

		/// <summary>
		/// The static form lets callers learn the bootloader class before creating an instance, and
		/// the instance property returns this same value.
		/// </summary>
		public static EBootloaderClasses SupportedBootloaderStatic => EBootloaderClasses.LD__R8C_STM32_FM4_STM8;

		internal override bool SupportIdentifyCommand => false;

		public override bool IsAlive()
		{
			return base.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.HSCLAZ);
		}

		public override SCommunicationError GetVersion(out GarroVik.Communication.Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			return GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.HSCLAZ, out SVersionInfo);
		}

		internal string GetVersionSimple()
		{
			return GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.HSCLAZ);
		}
	}
}
