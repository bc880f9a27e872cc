/*
 * Models a PDP handset accessory whose exact model is not yet known. It maps the product type
 * reported in version info to a display name and to a concrete device enum value, and it offers a
 * static search that counts handset slaves on a serial port. Debug messages go through lazily
 * built strings to the shared Communication logger, tagged with a fixed debug name and the current
 * thread id. Search4Slaves saves eight port settings, reconfigures the port, runs the shared slave
 * search with the handset addresses, and restores the saved settings in a finally block.
 */
using System;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Accessory;

public class UnknownPDPHandsetDevice : UnknownPDPControlUnit
{
    internal const EDevice C_CONTROLBOX_ENUM = EDevice.UnknownPDPHandSetDevice;
    internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPHandsetDevices;
    private static string C_DEBUG_NAME = "UNKNOWN_PDPHS";
    /// <summary>
    /// One-byte handset send address, passed with RECEIVE_ADDRESS to Search4SlavesInternal by
    /// Search4Slaves.
    /// </summary>
    private static byte[] SEND_ADDRESS = new byte[1] { 35 };
    private static byte[] RECEIVE_ADDRESS = new byte[1] { 34 };
    /// <summary>
    /// Logs against this device's own Serial port, so callers need not pass the port.
    /// </summary>
    private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception? e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
    {
        ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
    }

    private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception? e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
    {
        // Wraps an already built string in a Lazy so both message forms end in the same logging
        // overload.
        ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
    }

    private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception? e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
    {
        // The debug name and thread id are passed as Lazy values, so they are only computed when
        // the logger reads them.
        Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
    }

    private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
    {
        // Appends a hex dump of the data to the message. For example, bytes {0x23, 0x22} give
        // "text : 23-22", and null or empty data gives "text : null|empty". The dump is built
        // inside the Lazy, so it only runs if the message is read.
        ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data == null || data.Length == 0) ? "null|empty" : BitConverter.ToString(data))), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
    }

    /// <summary>
    /// Creates the generic handset with the handset device class, the UnknownPDPHandSetDevice type
    /// and the name "Unknown".
    /// </summary>
    public UnknownPDPHandsetDevice(IPortWrapper oSerialInterfaceInstance)
        : base(oSerialInterfaceInstance, EDeviceClasses.PDPHandsetDevices, EDevice.UnknownPDPHandSetDevice, "Unknown")
    {
    }

    /// <summary>
    /// Lets derived device types pass their own class, type and name to the base control unit.
    /// </summary>
    protected UnknownPDPHandsetDevice(IPortWrapper oSerialInterfaceInstance, EDeviceClasses oDeviceClass, EDevice oCBType, string sCBName)
        : base(oSerialInterfaceInstance, oDeviceClass, oCBType, sCBName)
    {
    }

    internal override void SetDeviceDisplayName(ControlBox oDevice, ref StructVersionInfo SVersionInfo)
    {
        SetDeviceDisplayNamePDP(oDevice, ref SVersionInfo);
    }

    /// <summary>
    /// Static so that other code can reuse the same naming table without an instance. Any product
    /// type not listed here falls to the default and gets the display name "Unknown".
    /// </summary>
    public static void SetDeviceDisplayNamePDP(ControlBox oDevice, ref StructVersionInfo SVersionInfo)
    {
        switch (SVersionInfo.ProductType)
        {
            case EProductType.DMUI_HSU:
                SVersionInfo.DisplayName = "DMUI_HSU_FL";
                break;
            case EProductType.DMUI_TOUCH_COMFORT:
                SVersionInfo.DisplayName = "DMUI_C";
                break;
            case EProductType.HS_TOUCH_FX_GD32_LIN:
                SVersionInfo.DisplayName = "TOUCH_FX_GD32";
                break;
            case EProductType.PADDLE_GD32_LIN:
                SVersionInfo.DisplayName = "DMIPaddleGD32";
                break;
            case EProductType.DMIPaddle_Ology_GD32:
                SVersionInfo.DisplayName = "DMIpaddle-x-STC";
                break;
            case EProductType.DMI_HSUF_GD32:
                SVersionInfo.DisplayName = "HSF_GD32_LIN";
                break;
            case EProductType.AiO_Paddle_LIN:
                SVersionInfo.DisplayName = "AiOPaddle";
                break;
            case EProductType.DMI_BLUE:
                SVersionInfo.DisplayName = "DMIBlue";
                break;
            default:
                SVersionInfo.DisplayName = "Unknown";
                break;
        }
    }

    /// <summary>
    /// Every branch overwrites the initial EDevice.Unknown. An unrecognized product type returns
    /// UnknownPDPHandSetDevice, so the device stays classed as a generic PDP handset.
    /// </summary>
    internal override EDevice GetDeviceType(ControlBox oDevice, StructVersionInfo SVersionInfo)
    {
        EDevice eDevice = EDevice.Unknown;
        switch (SVersionInfo.ProductType)
        {
            case EProductType.DMUI_HSU:
                eDevice = EDevice.DMUI_HSU_FL;
                break;
            case EProductType.DMUI_TOUCH_COMFORT:
                eDevice = EDevice.DMUI_C;
                break;
            case EProductType.HS_TOUCH_FX_GD32_LIN:
                eDevice = EDevice.TOUCH_FX_GD32_LIN;
                break;
            case EProductType.PADDLE_GD32_LIN:
                eDevice = EDevice.PADDLE_GD32_LIN;
                break;
            case EProductType.DMIPaddle_Ology_GD32:
                eDevice = EDevice.DMIPaddle_Ology_GD32;
                break;
            case EProductType.DMI_HSUF_GD32:
                eDevice = EDevice.DMI_HSUF_GD32;
                break;
            case EProductType.DMI_BLUE:
                eDevice = EDevice.DMI_BLUE;
                break;
            case EProductType.AiO_Paddle_LIN:
                eDevice = EDevice.AiO_PADDLE_LIN;
                break;
            case EProductType.LOGIC_ISP_D:
                eDevice = EDevice.LOGIC_ISP_D;
                break;
            default:
                eDevice = EDevice.UnknownPDPHandSetDevice;
                break;
        }

        return eDevice;
    }

    public static SCommunicationError Search4Slaves(out int iPDPCount, IPortWrapper oSerial, out EMultiDeviceErrors oResult)
    {
        // The out values are set first so they have defined values on the early error return.
        oResult = EMultiDeviceErrors.NONE;
        iPDPCount = 0;
        bool dtrEnable = oSerial.DtrEnable;
        int baudRate = oSerial.BaudRate;
        global::System.IO.Ports.Parity parity = oSerial.Parity;
        int dataBits = oSerial.DataBits;
        global::System.IO.Ports.StopBits stopBits = oSerial.StopBits;
        int readTimeout = oSerial.ReadTimeout;
        int writeTimeout = oSerial.WriteTimeout;
        EPortMode activePortMode = oSerial.ActivePortMode;
        try
        {
            // If port setup fails, its error is returned and no search is run. The finally block
            // still restores the saved settings.
            SCommunicationError sCommunicationError = InitSerialInterface(oSerial, 40, 40);
            if (sCommunicationError.IsError)
            {
                return sCommunicationError;
            }

            // Search4SlavesInternal fills iPDPCount and oResult, using the handset product line
            // and this class's address bytes.
            return Search4SlavesInternal(EPDPProductLine.Handset, SEND_ADDRESS, RECEIVE_ADDRESS, out iPDPCount, oSerial, out oResult);
        }
        finally
        {
            // The saved settings are written back on a normal return, on an error return and on an
            // exception, so the caller gets the port back as it was.
            oSerial.DtrEnable = dtrEnable;
            oSerial.BaudRate = baudRate;
            oSerial.Parity = parity;
            oSerial.DataBits = dataBits;
            oSerial.StopBits = stopBits;
            oSerial.ReadTimeout = readTimeout;
            oSerial.WriteTimeout = writeTimeout;
            oSerial.ActivePortMode = activePortMode;
        }
    }
}
