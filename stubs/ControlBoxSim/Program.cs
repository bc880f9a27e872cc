// Stand-in program for a UART control box, or for a USB2LOGICdrive adapter with two CAN boxes, or
// for a USB2LOGICdrive adapter with an HS-Touch handset on its HS bus (SimHsTouch):
// serves the simulated device on a pseudo-terminal linked as the COM name given, until Enter is
// pressed or the process ends.
// Usage: mono ControlBoxSim.exe COM7  |  mono ControlBoxSim.exe CAN-COM8  |  mono ControlBoxSim.exe HS-COM1
// (then open COM7/COM8 from the same folder under LD_PRELOAD=libptyserial.so, see SimSerialPort).
// LIN boxes live in the program that uses the bus (SimLinBus), since the simulated LIN bus is a
// library within that process.
using System;
using System.Threading;

namespace ControlBoxSim
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            bool can = args.Length > 0 && args[0].StartsWith("CAN-COM", StringComparison.OrdinalIgnoreCase);
            bool hs = args.Length > 0 && args[0].StartsWith("HS-COM", StringComparison.OrdinalIgnoreCase);
            if (args.Length < 1 || !(can || hs || args[0].StartsWith("COM", StringComparison.OrdinalIgnoreCase)))
            {
                Console.WriteLine("usage: ControlBoxSim.exe COMn | CAN-COMn | HS-COMn");
                return 1;
            }
            SimSerialPort port = hs ? new SimUsb2LogicDrive(new SimControlBox[0], args[0].Substring(3)) { Handset = new SimHsTouch() }
                : can
                ? new SimUsb2LogicDrive(new[] { new SimControlBox(0, 0x11223344, SimControlBox.EFamily.Can), new SimControlBox(1, 0x55667788, SimControlBox.EFamily.Can) }, args[0].Substring(4))
                : new SimSerialPort(new SimControlBox(0, 0x5EED0001, SimControlBox.EFamily.Uart), args[0]);
            using (port)
            {
                Console.WriteLine(port.PortName + " -> " + port.Device);
                if (Console.IsInputRedirected) Thread.Sleep(Timeout.Infinite);
                Console.ReadLine();
            }
            return 0;
        }
    }
}
