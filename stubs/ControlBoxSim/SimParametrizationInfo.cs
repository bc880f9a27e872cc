// Stand-in detail of the simulated control box (stubs/ControlBoxSim): the two ID items a PC tool
// writes after a parameter download, who parametrized the box (PARAMETRIZATION_USER_INFO, 0x1C,
// 36 bytes) and when (PARAMETRIZATION_DATE_INFO, 0x1D, 16 bytes), and the name it shows
// (DISPLAYED_PRODUCT_NAME, 0x18, 30 bytes). Every other ID item stays read-only.
using System;
using System.Collections.Generic;

namespace ControlBoxSim
{
    public partial class SimControlBox
    {
        /// <summary>The writable ID items and their lengths.</summary>
        private static readonly Dictionary<int, int> WritableIds = new Dictionary<int, int> { { 0x1C, 36 }, { 0x1D, 16 }, { 0x18, 30 } };

        private bool IsWritableId => mtaSpace == SPACE_ID && WritableIds.ContainsKey((int)mtaAddress);

        /// <summary>DOWNLOAD into a writable ID item at the current offset.</summary>
        private byte[] WriteId(byte[] data)
        {
            int length = WritableIds[(int)mtaAddress];
            if (mtaOffset + data.Length > length) return Error(ERR_OUT_OF_RANGE);
            if (!IdData.TryGetValue((int)mtaAddress, out byte[] item)) IdData[(int)mtaAddress] = item = new byte[length];
            Array.Copy(data, 0, item, mtaOffset, data.Length);
            mtaOffset += data.Length;
            return Ok();
        }
    }
}
