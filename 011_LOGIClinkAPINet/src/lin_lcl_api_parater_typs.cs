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
        LIN_SLAVE_MODE = 1,
        // names the communication library uses
        ll_lin_master_mode = LIN_MASTER_MODE,
        ll_lin_slave_mode = LIN_SLAVE_MODE
    };
    public enum ll_lin_msg_direction : byte
    {
        LIN_MSG_DIR_OUT = 0,
        LIN_MSG_DIR_IN = 1,
        // names the communication library uses
        LL_LIN_DIR_SEND = LIN_MSG_DIR_OUT,
        LL_LIN_DIR_RECV = LIN_MSG_DIR_IN
    };
    /// <summary>
    /// Subscription value handed to RegisterEvent.
    /// </summary>
    public enum ll_event_notify_value : byte
    {
        ll_event_notify_nack = 0,
        ll_event_notify_ack_required = 1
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

    /// <summary>
    /// Event data of a finished LIN wake-up pulse; the event itself is the message.
    /// </summary>
    public struct LINWakeUp
    {
    }

    /// <summary>
    /// Event data of a finished jumbo packet transmission; the event itself is the message.
    /// </summary>
    public struct LINJumboComplete
    {
    }
}

#endregion Structures LinAPI
