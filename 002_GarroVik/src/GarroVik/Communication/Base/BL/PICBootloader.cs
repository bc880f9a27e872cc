using System.ComponentModel;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Base.BL
{
    /// <summary>
    /// C# side of the PIC bootloader, base of PICOnCANBootloaderHSBUS and the bootloader PICFlasher drives.
    /// The PIC protocol stands in PICBootloader.vb of the VB side and is not ported yet; the flash
    /// steps answer BOOTLOADER_CMD_NOT_SUPPORTED until it is.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class PICBootloader : UnknownBootloader
    {
        public PICBootloader(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance)
        {
        }

        public PICBootloader(IPortWrapper oSerialInterfaceInstance, System.Action<string> dInfoUpdate, System.Action<int> dPercentageUpdate)
            : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
        }

        public override EBootloaderClasses GetDeviceType()
        {
            return EBootloaderClasses.PIC;
        }

        public virtual SCommunicationError EraseFlashMemory(StructBootloaderInfo oBootloaderInfo, bool bVerify)
        {
            return new SCommunicationError(ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED);
        }

        public virtual SCommunicationError WriteFlashMemory(StructBootloaderInfo oBootloaderInfo, byte[] aFlashImage)
        {
            return new SCommunicationError(ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED);
        }

        public virtual SCommunicationError EraseEEPROM(StructBootloaderInfo oBootloaderInfo)
        {
            return new SCommunicationError(ECommunicationError.BOOTLOADER_CMD_NOT_SUPPORTED);
        }

        public virtual SCommunicationError RunApplication()
        {
            return StartApplication();
        }
    }
}
