using System;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;

namespace GarroVik.Communication.Example
{
    /// <summary>
    /// Lists the ports GarroVik.Communication detects here, then opens each port named on the command line
    /// (default: COM1, LIN1, USB-LL0) through Communication.PortName / Open(), shows the wrapper the
    /// name chose and closes it again.
    /// </summary>
    internal static class Program
    {
        private static int Main(string[] args)
        {
            Communication oComm = new Communication();

            Console.WriteLine("Detected ports:");
            foreach (string sPort in oComm.DetectCommunicationPorts(EPortDetectionMethod.SerialPort_PortNames))
            {
                Console.WriteLine("  " + sPort);
            }

            string[] saNames = (args.Length > 0) ? args : new[] { "COM1", "LIN1", "USB-LL0" };
            foreach (string sName in saNames)
            {
                oComm.PortName = sName;
                Console.Write(sName + ": " + oComm.SerialPort.GetType().Name + " (" + oComm.SerialPort.PortType + "), open: ");
                SCommunicationError oError = oComm.Open();
                Console.Write(oError.IsError ? oError.ErrorCode.ToString() : "ok");
                Console.Write(", is open: " + oComm.PortIsOpen);
                oComm.Close();
                Console.WriteLine(", closed, is open: " + oComm.PortIsOpen);
            }
            return 0;
        }
    }
}
