using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.Base.DataTypes
{
    /// <summary>
    /// Enumeration to hold the port types that are available
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EPortType
    {
        /// <summary>
        /// default value
        /// </summary>
        UNKNOWN,
        /// <summary>
        /// „normal“ serial port
        /// </summary>
        SERIALPORT,
        /// <summary>
        /// for logicdrive
        /// </summary>
        USB2LOGICDRIVE,
        /// <summary>
        /// wrapper for logictools
        /// </summary>
        BABYLIN_II_DIRECTMODE_WRAPPER,
        /// <summary>
        /// wrapper dlls for the logiclinks 
        /// </summary>
        LOGICLINK_WRAPPER,
        /// <summary>
        /// wrapper dlls for the logiclinks with LIN bus support
        /// </summary>
        LOGICLINK_TUNNELING_LIN_WRAPPER,
        /// <summary>
        /// chantal programming
        /// </summary>
        CHANTAL,
        /// <summary>
        /// usniff logging
        /// </summary>
        USNIFF,
        /// <summary>Multiplexer boxes the USB2LOGICdrive adapter checks for.</summary>
        MULTIPLEX = 100,
        MULTIPLEX_HEATER = 101,

        // Names 001 and 009 use that no 002 source defines. Values are chosen, not from a device.
        CAN = 28672,
        LIN = 28673,
        LIN_Peak = 28674,
        LIN_Vector = 28675,
        SocketCAN = 28676,
        SocketLIN = 28677,
        BLE = 28678,
        BaBy_LIN_on_CAN_SUB_D9 = 28679,
        BaBy_LIN_on_LIN_SUB_D9 = 28680,
        Bluetooth = 28681,
        Bootloader = 28682,
        CAN2LOGIC = 28683,
        CAN_ETHERNET_Interface = 28684,
        CAN_Net = 28685,
        CV_Bluetooth = 28686,
        CV_USB = 28687,
        Can_CVIL_LAN = 28688,
        Can_CVIL_USB = 28689,
        Can_LAN = 28690,
        Can_USB_COM = 28691,
        ComLinSimulator = 28692,
        Cyl20Connector_at_LOGICboard = 28693,
        ETH = 28694,
        ETHERNET_Interface = 28695,
        FTDI = 28696,
        HS_TOUCH = 28697,
        LIBUSB = 28698,
        LIBUSB1 = 28699,
        LIN2LOGIC = 28700,
        LINCAB = 28701,
        LINCAN_DP = 28702,
        LINCAN_DP_1Kb = 28703,
        LINCAN_DP_9Kb = 28704,
        LINCAN_SP = 28705,
        LIN_ADC = 28706,
        LIN_CAP = 28707,
        LIN_PRT = 28708,
        LIN_SCI = 28709,
        LL = 28710,
        LOGIClink = 28711,
        LinSimulator = 28712,
        MiniEVAL = 28713,
        NETFLIX = 28714,
        PEAKCAN = 28715,
        PIF2LOGIC = 28716,
        RS485 = 28717,
        SERIAL_PORT_CB = 28718,
        SERIAL_PORT_CBCEPLUS = 28719,
        SERIAL_PORT_CBCL = 28720,
        SERIAL_PORT_PCANCBCLMOCOM = 28721,
        SERIAL_PORT_SBCPLUS = 28722,
        SPI = 28723,
        SimulationHardware = 28724,
        TCPIP = 28725,
        TP_LOGICLAMP = 28726,
        TP_LOGICLAMP_BBR_RO = 28727,
        TP_LOGICLAMP_BR = 28728,
        TP_LOGICLAMP_BR_RO = 28729,
        TP_LOGICLAMP_RO = 28730,
        UART = 28731,
        USB2LIN = 28732,
        USB2LOGICdriveConverter = 28733,
        USB2MiniEVAL = 28734,
        USBCAN = 28735,
        USBToSerialConverter = 28736,
        USB_CDC_Interface = 28737,
        USB_RNDIS_Interface = 28738,
        USB_TTL2 = 28739,
        W4P_USB = 28740,
        W6_UDP_OVER_USB = 28741,
        W6_UDP_OVER_USB_EDIT_MODE = 28742,
        WiFi = 28743,
        Wireless_Dongle = 28744,
        _Bluetooth = 28745,
        _Bluetooth_BLE = 28746,
        _Dongle = 28747,
        _SerialPort = 28748,
        _TCPClient = 28749,
        _USB = 28750,
        serial_at_Flasher_box = 28751,
    }
}
