/*
 * Plain holder for seven byte settings with no logic; each starts at 0.
 */
namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// Extended parameter for HSTouch button image
    /// </summary>
    public class SImmunityParameter
    {
        /// <summary>
        /// SButtonImage writes these fields in declaration order, followed by their XOR checksum.
        /// </summary>
        public byte  SendKeyDelay;

        public byte  SendKeyDelayHighNoise;

        public byte  KeyDetectionDelay;

        public byte  KeyHistory;
        
        public byte  SelfTouchNoiseThreshLow;

        public byte  SelfTouchNoiseThreshHigh;

        public byte SelfTouchNoiseThreshBlock;
    }
}
