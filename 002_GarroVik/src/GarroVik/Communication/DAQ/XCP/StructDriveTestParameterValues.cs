using System.ComponentModel;

namespace GarroVik.Communication.DAQ.XCP {

    /// <summary>
    /// A ParameterValue.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct StructDriveTestParameterValues {
        
        /// <summary>
        /// The Parameter.
        /// </summary>
        public IXCPDAQMeasurement Parameter;

        /// <summary>
        /// The time stamp.
        /// </summary>
        public ulong TimeStamp;

        /// <summary>
        /// The recorded time.
        /// </summary>
        public double Time;
        
        /// <summary>
        /// Gets the recorded time in seconds.
        /// </summary>
        /// <value>The time in seconds.</value>
        public double TimeInSec {
            // Time is divided by 1000 to give seconds, so a Time of 2500 reads as 2.5; only this
            // property converts, and Time itself is stored unscaled.
            get {
                return Time / 1000.0;
            }
        }

        /// <summary>
        /// The recorded value.
        /// </summary>
        public double YValue;
        
        /// <summary>
        /// An array of raw data, if current drive state shall be regared.
        /// </summary>
        public byte[] RawArray;
    }
}
