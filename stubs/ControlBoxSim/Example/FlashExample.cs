// Flash action of the example program (CommExample): flashes a firmware file into a simulated device
// whose flash holds no application yet, so it sits in its bootloader (SimLDBootloader, SimCypressBootloader
// or SimMISADEXBootloader behind SimSerialPort, the BabyLIN bus or the USB2LOGICdrive adapter). The
// library's own classes do the work: clsFlasher with the file parsers (IntelHexFileParser for .hex,
// CypressParser for .cyacd, SolleDex for .jos containers), Communication (port, bootloader detection),
// the port flashers (FlasherCOM, FlasherCAN), the bootloader protocols (LDBootloader, LDCANBootloader,
// CypressBootloaderOnUART, UnknownMISADEXBootloaderOnUART/OnLIN) and the flashers (LDFlasher,
// LDCypressFlasher, MISADEXFlasher); the program prints what they report and what the device holds.
// Usage: mono CommExample.exe COMn flash <file.hex|file.cyacd|file.jos|file.tea> [noise|silent]
//        mono CommExample.exe LIN1 flash <file.jos> [noise|silent]       (MISADEX on the BabyLIN bus)
//        mono CommExample.exe CAN-COMn flash <file.hex>                  (LD bootloader on CAN)
//        mono CommExample.exe LIN1 flash <file.hex>                      (LD bootloader on LIN, the adapter in UART mode)
//        mono CommExample.exe CAN-COMn|COMn flash app_pic.hex          (a handset's PIC bootloader, SimPICBootloader: flashed
//                                                                         on the adapter's HS bus, detected on UART)
//        mono CommExample.exe USB-LL0 flash <file.bin>                   (the LOGIClink dongle's own firmware, LOGIClinkHexFileParser)
//        mono CommExample.exe CAN-COMn flash app_ps.hex                  (an image whose app header names the power supply: the
//                                                                         LOGICpower on the adapter's HS bus, its LD bootloader)
//   noise: the line corrupts one block of program data; silent: the bootloader does not answer;
//   running: the box runs its application until the flasher has it enter its bootloader.
using System;
using System.IO;
using ControlBoxSim;
using GarroVik.Communication;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.Communication.LIN.BL;
using GarroVik.Communication.UART.BL;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.FlashTool;
using GarroVik.FlashTool.FlashData;
using GarroVik.FlashTool.Flasher;
using GarroVik.FlashTool.Parser;

namespace CommExample
{
    public static class FlashExample
    {
        public static bool Handles(string action) => action == "flash";

        public static int Run(string[] args)
        {
            if (args.Length < 3)
            {
                Console.WriteLine("usage: CommExample.exe COMn|LIN1 flash <file.hex|file.cyacd|file.jos> [noise|silent|running]");
                return 1;
            }
            string port = args[0], file = args[2], mode = args.Length > 3 ? args[3] : "";
            clsFlasher flasher = Read(file);
            if (flasher == null) return 2;
            IHexFileParser parser = flasher.FlashImageParser;
            if (port.StartsWith("USB-LL", StringComparison.OrdinalIgnoreCase)) return FlashLOGIClink(port, flasher) == ECommunicationError.OK ? 0 : 2;
            // the bootloader the image is for: Cypress rows, an encrypted (TEA) container image for MISADEX, else LD
            bool cypress = CypressRows(parser) != null;
            bool misadex = (parser.FlashData as FlashDataJos)?.ImageFormat == SolleDex.EFlashImageFormat.TEA_BASE64 || parser is TeaHexFileParser;
            bool lin = port.StartsWith("LIN", StringComparison.OrdinalIgnoreCase);
            // CAN-COMn: a USB2LOGICdrive adapter on COMn with a CAN box behind it (an FM3, MB9BF504N, pages of 64 bytes)
            bool can = port.StartsWith("CAN-", StringComparison.OrdinalIgnoreCase);
            if (can) port = port.Substring(4);
            // app_pic*.hex: a handset's PIC bootloader (PIC18F46K22), on UART or (CAN-COMn) on the adapter's HS bus
            bool pic = Path.GetFileName(file).StartsWith("app_pic", StringComparison.OrdinalIgnoreCase);
            // an image for the power supply (LOGICDRIVE_PWR_SUPPLY in its app header): a LOGICpower running its application on the HS bus
            SimPowerSupply supply = can && parser is IntelHexFileParser && parser.AppInfoHeader.isProductTypeSupported(EProductType.LOGICDRIVE_PWR_SUPPLY) ? new SimPowerSupply() : null;
            SimBootloader bootloader = supply != null ? supply.Bootloader : pic ? new SimPICBootloader() : cypress ? new SimCypressBootloader() : misadex ? new SimMISADEXBootloader(lin)
                : can ? new SimLDBootloader(0x1017, 6, 1024)
                // LIN1 with a hex file: the LD bootloader on LIN (an STM8S005K6, pages of 128 bytes from 0x8400, error answer 0x55)
                : lin ? new SimLDBootloader(0x0A10, 7, 248) { ErrorAnswer = 0x55 } : (SimBootloader)new SimLDBootloader();
            // running: the box runs its application, the flasher has it enter its bootloader (XCP PROGRAM_START)
            bootloader.Active = mode != "running" && supply == null;
            bootloader.CorruptNextPage = mode == "noise";
            bootloader.Answering = mode != "silent";
            var box = new SimControlBox(0, 0x5EED0002, lin ? SimControlBox.EFamily.Lin : can ? SimControlBox.EFamily.Can : SimControlBox.EFamily.Uart) { Bootloader = bootloader };
            if (lin) SimLinBus.Attach(box);
            using (lin ? null : supply != null ? new SimUsb2LogicDrive(new SimControlBox[0], port) { PowerSupply = supply } : can ? new SimUsb2LogicDrive(new[] { box }, port) : new SimSerialPort(box, port))
            {
                ECommunicationError result = Flash(port, flasher, supply != null ? EBootloaderClasses.LD_HSBUS__STM8 : pic ? (can ? EBootloaderClasses.PIC_HSBUS : EBootloaderClasses.PIC) : can ? EBootloaderClasses.LD_CAN__FM3 : cypress ? EBootloaderClasses.LD_CYPRESS
                    : misadex ? (lin ? EBootloaderClasses.MISADEX_LIN : EBootloaderClasses.MISADEX_UART) : lin ? EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8 : EBootloaderClasses.LD__R8C_STM32_FM4_STM8);
                if (!cypress)
                {
                    // the image as it lies in the device's flash (erased bytes after its end)
                    byte[] image = new byte[bootloader.Flash.Length];
                    int start = bootloader is SimLDBootloader && lin ? 0x8400 : 0;   // page 0 of the LD bootloader on LIN
                    for (int i = 0; i < image.Length; i++) image[i] = start + i < parser.FlashData.FlashImageData.Length ? parser.FlashData.FlashImageData[start + i] : (byte)0xFF;
                    Console.WriteLine("image CRC " + SimBootloader.Crc16(image, 0, image.Length, 0xFFFF).ToString("X4"));
                }
                Console.WriteLine("device: " + (bootloader.Active ? "in its bootloader" : "left its bootloader, runs the application")
                    + ", " + (cypress ? "rows" : misadex ? "blocks" : "pages") + " programmed " + bootloader.PagesProgrammed + ", checksum errors " + bootloader.CrcErrors
                    + ", flash CRC " + bootloader.FlashCrc.ToString("X4"));
                return result == ECommunicationError.OK ? 0 : 2;
            }
        }

        private static string Text(ECommunicationError error) => error == ECommunicationError.OK ? "ok" : error.ToString();

        /// <summary>Reads the file through clsFlasher with the parser its kind asks for; the example images carry no application header.</summary>
        private static clsFlasher Read(string file)
        {
            clsFlasher flasher;
            ECommunicationError error;
            switch (Path.GetExtension(file).ToLowerInvariant())
            {
                case ".cyacd":
                    flasher = new clsFlasher(new CypressParser());
                    error = flasher.ReadFlashImageFile(file, true);
                    break;
                case ".tea":
                    // the encrypted image as it is (TeaHexFileParser)
                    flasher = new clsFlasher(new TeaHexFileParser());
                    error = flasher.ReadFlashImageFile(file, true);
                    break;
                case ".bin":
                    // a LOGIClink firmware file, checked by the LOGIClink API (the programs pick this parser for .bin)
                    flasher = new clsFlasher(new LOGIClinkHexFileParser());
                    error = flasher.ReadFlashImageFile(file);
                    break;
                case ".jos":
                    // a container file is read as its text
                    flasher = new clsFlasher(new SolleDex());
                    error = flasher.ReadFlashImageString(File.ReadAllText(file), true);
                    break;
                default:
                    // with its app header (app_lin.hex names an STM8); a file without one is read without the check
                    flasher = new clsFlasher(new IntelHexFileParser());
                    error = flasher.ReadFlashImageFile(file, false);
                    if (error != ECommunicationError.OK) error = flasher.ReadFlashImageFile(file, true);
                    break;
            }
            Console.WriteLine("read " + Path.GetFileName(file) + " (" + flasher.FlashImageParser.GetType().Name + "): " + Text(error));
            return error == ECommunicationError.OK ? flasher : null;
        }

        private static System.Collections.Generic.List<CypressBootloader.SCypressDataLine> CypressRows(IHexFileParser parser)
        {
            return (parser as CypressParser)?.CypressFlashImage ?? (parser.FlashData as FlashDataJos)?.CypressFlashImage;
        }

        /// <summary>
        /// The flash job as the programs run it (clsFlasher with the open port: the flasher of the port type
        /// finds the device or its bootloader, has it enter its bootloader and flashes), for the LD bootloader.
        /// FlasherCOM/FlasherLIN pick the Cypress and MISADEX bootloaders from the product the image's app
        /// header names; the example images carry none, so those go through the bootloader the detection
        /// finds and the concrete flasher of that bootloader, as the port flashers hand them on.
        /// </summary>
        private static ECommunicationError Flash(string port, clsFlasher flasher, EBootloaderClasses kind)
        {
            var comm = new Communication();
            SCommunicationError open = comm.Open(port);
            Console.WriteLine("open " + port + ": " + (open.IsError ? "error " + open.ErrorCode : "ok"));
            if (open.IsError) return open.ErrorCode;
            try
            {
                // the Cypress probe is one of the legacy probes
                Communication.LegacyDeviceDetection = kind == EBootloaderClasses.LD_CYPRESS || kind == EBootloaderClasses.PIC || kind == EBootloaderClasses.PIC_HSBUS;
                ECommunicationError error;
                if (kind == EBootloaderClasses.LD__R8C_STM32_FM4_STM8 || kind == EBootloaderClasses.LD_CAN__FM3 || kind == EBootloaderClasses.LD_HSBUS__STM8
                    || kind == EBootloaderClasses.PIC || kind == EBootloaderClasses.PIC_HSBUS)
                {
                    // on UART the PIC bootloader is found by the detection (the COM flasher picks it only for an HSTOUCH box)
                    if (kind == EBootloaderClasses.PIC) { comm.GetConnectedBootloader(kind); ShowBootloader(comm.Bootloader); }
                    flasher.CBCommunicationObject = comm;
                    flasher.PercentageUpdateDelegate = p => { if (p == 100) Console.WriteLine("  100 %"); };
                    // on the adapter's COM port the XCP-on-CAN device class chooses the CAN flasher
                    // PIC-HSBUS: the adapter recognised, the port counts as USB2LOGICdrive and its flasher (FlasherCAN) searches all CAN classes
                    if (kind == EBootloaderClasses.PIC_HSBUS) GarroVik.Communication.Wrapper.Adapter.USB2LOGICdrive.Connect(comm.SerialPort);
                    // the power supply: its device class (LOGICpower's) takes the CAN flasher on the adapter's COM port
                    error = kind == EBootloaderClasses.LD_CAN__FM3 ? flasher.FlashFirmware(EDeviceClasses.XCPOnCANDevices)
                        : kind == EBootloaderClasses.LD_HSBUS__STM8 ? flasher.FlashFirmware(EDeviceClasses.PowerSupply) : flasher.FlashFirmware();
                    ShowBootloader(comm.Bootloader);
                }
                else
                {
                    comm.GetConnectedBootloader(kind);
                    IBootloader bootloader = comm.Bootloader;
                    ShowBootloader(bootloader);
                    SCommunicationError info = new SCommunicationError(ECommunicationError.OK);
                    if (bootloader == null || bootloader.GetType() == typeof(UnknownBootloader))
                    {
                        // nothing answered the detection: the bootloader of that kind is asked once more for its info
                        bootloader = kind == EBootloaderClasses.LD_CYPRESS ? (comm.SerialPort is ISharedPortWrapperLIN ? new CypressBootloaderOnLIN(comm.SerialPort) : (IBootloader)new CypressBootloaderOnUART(comm.SerialPort))
                            : kind == EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8 ? new LDBootloaderOnLIN(comm.SerialPort)
                            : kind == EBootloaderClasses.MISADEX_LIN ? new UnknownMISADEXBootloaderOnLIN((ISharedPortWrapperLIN)comm.SerialPort, 0) : (IBootloader)new UnknownMISADEXBootloaderOnUART(comm.SerialPort, 0);
                        bootloader.InitSerialInterface();
                        info = bootloader.GetBootloaderInfo(out StructBootloaderInfo _);
                        Console.WriteLine("bootloader info: " + (info.IsError ? "error " + info.ErrorCode : "ok"));
                    }
                    if (info.IsError) error = info.ErrorCode;
                    else
                    {
                        bootloader.PercentageUpdate = p => { if (p == 100) Console.WriteLine("  100 %"); };
                        // the LD bootloader on LIN: FlasherLIN hands no LD bootloader on, the flasher of the LD bootloaders takes it
                        IConcreteFlasher concrete = kind == EBootloaderClasses.LD_CYPRESS ? new LDCypressFlasher(bootloader, flasher.FlashImageParser.FlashData)
                            : kind == EBootloaderClasses.LD_LIN__R8C_STM32_FM4_STM8 ? new LDFlasher(bootloader, flasher.FlashImageParser.FlashData)
                            : (IConcreteFlasher)new MISADEXFlasher(bootloader, flasher.FlashImageParser.FlashData);
                        error = concrete.FlashFirmware();
                    }
                }
                Console.WriteLine("flash: " + Text(error));
                return error;
            }
            finally
            {
                comm.Close();
            }
        }

        /// <summary>
        /// The dongle's firmware update as the programs run it: clsFlasher on the open USB-LL port takes
        /// FlasherLOGIClink, which updates through the LOGIClink API (LOGIClinkFlasher, the dongle its own bootloader).
        /// </summary>
        private static ECommunicationError FlashLOGIClink(string port, clsFlasher flasher)
        {
            var header = ((LOGIClinkHexFileParser)flasher.FlashImageParser).LOGIClinkAppHeader;
            Console.WriteLine("image: " + header.DeviceInterface + ", version " + header.AppVersion + ", internal version " + header.Version + ", hardware revision " + header.MinHWRev + ".." + header.MaxHWRev);
            var comm = new Communication();
            SCommunicationError open = comm.Open(port);
            Console.WriteLine("open " + port + ": " + (open.IsError ? "error " + open.ErrorCode : "ok"));
            if (open.IsError) return open.ErrorCode;
            try
            {
                var dongle = new GarroVik.Communication.Accessory.LOGIClink(comm.SerialPort);
                dongle.Connect();
                dongle.GetVersion(out Version before);
                Console.WriteLine("firmware before: " + before);
                flasher.CBCommunicationObject = comm;
                flasher.PercentageUpdateDelegate = p => { if (p == 100) Console.WriteLine("  100 %"); };
                ECommunicationError error = flasher.FlashFirmware();
                Console.WriteLine("flash: " + Text(error));
                // the flash ends with the API connection closed: connect again to read what the dongle runs now
                dongle.Connect();
                dongle.GetVersion(out Version _);
                ShowBootloader(dongle);
                return error;
            }
            finally
            {
                comm.Close();
            }
        }

        private static void ShowBootloader(IBootloader bootloader)
        {
            StructBootloaderInfo version = bootloader?.BootloaderVersionInfo ?? new StructBootloaderInfo(true);
            Console.WriteLine("bootloader: " + (bootloader == null || bootloader.GetType() == typeof(UnknownBootloader) ? "none found"
                : bootloader.GetType().Name + ", version " + version.SWVersion + ", " + version.BootloaderType + " (" + version.MCUModel + ")" + Geometry(version.SpecificBootloaderInfo)));
        }

        private static string Geometry(object specific)
        {
            if (specific is PICBootloader.StructPICBootloaderInfo p) return ", " + p.DeviceDB.PartName + ", boot block " + p.StartBootAddress.ToString("X4") + ".." + (p.EndBootAddress - 1).ToString("X4");
            if (specific is UnknownLDBootloader.SLDBootloaderInfo ld) return ", page size " + ld.PageSize;
            if (specific is CypressBootloader.SCypressBootloaderInfo cy) return ", rows " + cy.PagesStartNum + ".." + cy.PagesEndNum;
            if (specific is UnknownMISADEXBootloader.SXModemBootloaderInfo x) return ", page size " + x.PageSize + ", " + x.PagesNum_App + " application pages, " + x.ProductLine;
            return "";
        }
    }
}
