/*
 * Event data for one LIN frame: its PID byte, a timestamp and the data bytes. Every property can
 * be set, and the data array is stored as given, not copied. The parameterless constructor leaves
 * PID 0, Timestamp at DateTime.MinValue and Data null.
 */
using System;

namespace GarroVik.Communication.Wrapper.DataTypes
{
    public class LINEventArgs : EventArgs
    {
        private Byte iPID;
        private DateTime dtTimestamp;
        private Byte[] aData;

        public LINEventArgs()
        {
        }

        public LINEventArgs(Byte iPID, DateTime dtTimestamp, Byte[] aData)
        {
            this.iPID = iPID;
            this.dtTimestamp = dtTimestamp;
            this.aData = aData;
        }

        public Byte PID
        {
            get { return iPID; }
            set { iPID = value; }
        }

        public DateTime Timestamp
        {
            get { return dtTimestamp; }
            set { dtTimestamp = value; }
        }

        public Byte[] Data
        {
            get { return aData; }
            set { aData = value; }
        }
    }
}
