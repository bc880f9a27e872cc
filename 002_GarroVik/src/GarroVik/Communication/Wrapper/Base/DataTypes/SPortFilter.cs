/*
 * Holds one flag for each kind of port that a port search should include. The constructor with
 * true turns every flag on; with false it turns on everything except Bluetooth and NetCom virtual
 * COM ports.
 */
namespace GarroVik.Communication.Wrapper.Base.DataTypes
{
    public struct SPortFilter
    {
        public bool COMPorts;
        public bool BluetoothVirtualCOMPorts;
        public bool NetComVirtualCOMPorts;
        public bool USBToSerialConverter;
        public bool LOGIClink;
        public bool BabyLIN;
        public bool LOGIClinkLIN;
        public bool Chantal;
        public bool USniff;

        /// <summary>
        /// A struct created without this constructor has every flag false, which matches neither
        /// branch.
        /// </summary>
        public SPortFilter(bool allSupported)
        {
            if (allSupported)
            {
                COMPorts = true;
                BluetoothVirtualCOMPorts = true;
                NetComVirtualCOMPorts = true;
                USBToSerialConverter = true;
                LOGIClink = true;
                BabyLIN = true;
                LOGIClinkLIN = true;
                USniff = true;
                Chantal = true;
            }
            else
            {
                COMPorts = true;
                BluetoothVirtualCOMPorts = false;
                NetComVirtualCOMPorts = false;
                USBToSerialConverter = true;
                LOGIClink = true;
                BabyLIN = true;
                LOGIClinkLIN = true;
                USniff = true;
                Chantal = true;
            }
        }
    }
}
