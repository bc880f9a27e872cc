// Stand-in program for a UART control box: serves one simulated box (SimControlBox) on a
// pseudo-terminal linked as the COM name given, until Enter is pressed or the process ends.
// Usage: mono ControlBoxSim.exe COM7   (then open COM7 from the same folder under
// LD_PRELOAD=libptyserial.so, see SimSerialPort). LIN boxes live in the program that uses the bus
// (SimLinBus), since the simulated LIN bus is a library within that process.
using System;
using System.Threading;

namespace ControlBoxSim
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length < 1 || !args[0].StartsWith("COM", StringComparison.OrdinalIgnoreCase))
            {
                Console.WriteLine("usage: ControlBoxSim.exe COMn");
                return 1;
            }
            using (var port = new SimSerialPort(new SimControlBox(0, 0x5EED0001, SimControlBox.EFamily.Uart), args[0]))
            {
                Console.WriteLine(port.PortName + " -> " + port.Device);
                if (Console.IsInputRedirected) Thread.Sleep(Timeout.Infinite);
                Console.ReadLine();
            }
            return 0;
        }
    }
}
