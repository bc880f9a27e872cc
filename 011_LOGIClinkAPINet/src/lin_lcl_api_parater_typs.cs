using System.Runtime.InteropServices;

#region Structures LinAPI

namespace LOGIClinkAPINet
{
    public enum ll_lin_mode : byte
    {
        /// <summary>
        /// Numbering matches the byte sent to the LIN layer.
        /// </summary>
        LIN_MASTER_MODE = 0,
        LIN_SLAVE_MODE = 1
    };
    public enum ll_lin_msg_direction : byte
    {
        LIN_MSG_DIR_OUT = 0,
        LIN_MSG_DIR_IN = 1
    };

    //Vendor specific
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct LINResponse
    {
        /// <summary>
        /// LIN protected identifier byte for this frame.
        /// </summary>
        public byte pid;
        /// <summary>
        /// Managed array; length gives the number of valid bytes.
        /// </summary>
        public byte[] data;
        public byte length;
    }
}

#endregion Structures LinAPI
