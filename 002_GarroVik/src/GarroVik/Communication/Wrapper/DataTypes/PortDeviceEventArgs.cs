/*
 * Event data naming a port and, when one is given, the port object itself. Both values are fixed
 * at construction. With the name-only constructor, Port is null.
 */
using System;
using GarroVik.Communication.USB;

namespace GarroVik.Communication.Wrapper.DataTypes
{
    public class PortDeviceEventArgs : EventArgs
    {
        /// <summary>
        /// Both constructors overwrite this default, so a null name passed in stays null.
        /// </summary>
        private string sPortName = "";
        private IPort oPort = null;



        public PortDeviceEventArgs(string sPortName)
        {
            this.sPortName = sPortName;
        }

        public PortDeviceEventArgs(string sPortName, IPort oPort)
        {
            this.sPortName = sPortName;
            this.oPort = oPort;
        }

        public string PortName
        {
            get { return sPortName;}
        }

        public IPort Port
        {
            get { return oPort; }
        }
    }
}
