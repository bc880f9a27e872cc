// Stand-in for the parametrization dongle (a device, not rebuilt) that is plugged into a UART
// control box: a small memory holding the dongle data (revision, product, configuration, names,
// parametrization info, CRC) that the box makes reachable through XCP. The box reports whether a
// dongle is plugged in and its revision as ID data and maps the dongle's memory into its memory
// window at address 83 (the address 001 reads and writes the dongle data at; 002 sends these
// locations with the RAM address extension). Without a dongle that window answers out of range.
namespace ControlBoxSim
{
    public class SimDongle
    {
        /// <summary>Address of the dongle data in the box's memory window.</summary>
        public const int Address = 83;
        /// <summary>Largest dongle data (revision 2 layout).</summary>
        public const int Size = 148;

        /// <summary>The dongle's memory at the box's addresses (its data from address 83 on).</summary>
        internal readonly byte[] Window = new byte[Address + Size];
        /// <summary>The dongle data as stored.</summary>
        public byte[] Data(int length) { byte[] a = new byte[length]; System.Array.Copy(Window, Address, a, 0, length); return a; }
        /// <summary>Revision of the dongle hardware (its data layout): 0 or 1 = 145 bytes.</summary>
        public byte Revision { get; set; }
    }

    public partial class SimControlBox
    {
        // ID data of the box about its dongle (the ID numbers 002 asks for)
        public const int ID_DONGLE_CONNECTION_STATE = 16777283, ID_DONGLE_VERSION = 16777334, ID_SUPPORTED_DONGLE_VERSION = 16777392;

        /// <summary>The dongle plugged into the box, or null.</summary>
        public SimDongle Dongle { get; private set; }

        /// <summary>Plugs a dongle in (null pulls it out); the box's dongle IDs follow.</summary>
        public void PlugDongle(SimDongle dongle)
        {
            lock (sync)
            {
                Dongle = dongle;
                SetId(ID_DONGLE_CONNECTION_STATE, (byte)(dongle != null ? 1 : 0));   // 0 not connected, 1 connected
                SetId(ID_SUPPORTED_DONGLE_VERSION, 1);
                if (dongle != null) SetId(ID_DONGLE_VERSION, dongle.Revision); else IdData.Remove(ID_DONGLE_VERSION);
            }
        }

        private bool InDongleWindow => mtaAddress >= SimDongle.Address && mtaAddress < SimDongle.Address + SimDongle.Size;

        /// <summary>The memory the RAM window addresses: the dongle's at address 83 while one is plugged in.</summary>
        private byte[] RamSpace() => !InDongleWindow ? Ram : Dongle?.Window;
    }
}
