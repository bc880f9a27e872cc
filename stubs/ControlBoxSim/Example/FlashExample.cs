// Flash action of the example program (CommExample): flashes a firmware file into a simulated
// UART box whose flash holds no application yet, so the box sits in its LD bootloader
// (SimLDBootloader behind SimSerialPort). The library's own classes do the work: the file parser
// (Intel hex), Communication (port, bootloader detection), the LD bootloader protocol (LDBootloader)
// and the flasher (LDFlasher); the program prints what they report and what the box holds afterwards.
// Usage: mono CommExample.exe COMn flash <file> [noise|silent]
//   noise: the line corrupts one page (the page's CRC no longer fits); silent: the bootloader does not answer.
using System;
using System.IO;
using ControlBoxSim;
using GarroVik.Communication;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool;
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
                Console.WriteLine("usage: CommExample.exe COMn flash <file> [noise|silent]");
                return 1;
            }
            string port = args[0], file = args[2], mode = args.Length > 3 ? args[3] : "";
            var bootloader = new SimLDBootloader { Active = true, CorruptNextPage = mode == "noise", Answering = mode != "silent" };
            var box = new SimControlBox(0, 0x5EED0002) { Bootloader = bootloader };
            using (new SimSerialPort(box, port))
            {
                ECommunicationError result = Flash(port, file, bootloader.Flash.Length);
                Console.WriteLine("box: " + (bootloader.Active ? "in its bootloader" : "left its bootloader, runs the application")
                    + ", pages programmed " + bootloader.PagesProgrammed + ", CRC errors " + bootloader.CrcErrors
                    + ", flash CRC " + bootloader.FlashCrc.ToString("X4"));
                return result == ECommunicationError.OK ? 0 : 2;
            }
        }

        private static ECommunicationError Flash(string port, string file, int flashSize)
        {
            IHexFileParser parser = Parser(file);
            // the example images carry no application header
            ECommunicationError error = parser.readHexFile(file, true);
            Console.WriteLine("read " + Path.GetFileName(file) + " (" + parser.GetType().Name + "): " + Text(error));
            if (error != ECommunicationError.OK) return error;

            var comm = new Communication();
            SCommunicationError open = comm.Open(port);
            Console.WriteLine("open " + port + ": " + (open.IsError ? "error " + open.ErrorCode : "ok"));
            if (open.IsError) return open.ErrorCode;
            try
            {
                EBootloaderClasses found = comm.GetConnectedBootloader(EBootloaderClasses.LD__R8C_STM32_FM4_STM8);
                Console.WriteLine("bootloader detection: " + found);
                IBootloader bootloader = comm.Bootloader;
                if (found == EBootloaderClasses.None)
                {
                    // detection stops at UnknownBootloader.IsOnline (002), which never asks the device
                    bootloader = new LDBootloader(comm.SerialPort);
                    bootloader.InitSerialInterface();
                }
                SCommunicationError info = bootloader.GetBootloaderInfo(out StructBootloaderInfo version);
                Console.WriteLine("bootloader info: " + (info.IsError ? "error " + info.ErrorCode : "version " + version.SWVersion
                    + ", " + version.BootloaderType + " (" + version.MCUModel + ")"
                    + ", page size " + ((UnknownLDBootloader.SLDBootloaderInfo)version.SpecificBootloaderInfo).PageSize));
                if (info.IsError) return info.ErrorCode;
                bootloader.PercentageUpdate = p => { if (p == 100) Console.WriteLine("  100 %"); };
                error = new LDFlasher(bootloader, parser.FlashData).FlashFirmware();
                Console.WriteLine("flash: " + Text(error));
                Console.WriteLine("image CRC " + SimLDBootloader.Crc16(parser.FlashData.FlashImageData, 0, flashSize, 0xFFFF).ToString("X4"));
                return error;
            }
            finally
            {
                comm.Close();
            }
        }

        private static string Text(ECommunicationError error) => error == ECommunicationError.OK ? "ok" : error.ToString();

        private static IHexFileParser Parser(string file)
        {
            return new IntelHexFileParser();
        }
    }
}
