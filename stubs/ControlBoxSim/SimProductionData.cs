// Stand-in detail of the simulated control box (stubs/ControlBoxSim): the production data a PC tool
// writes into the box's ID items and reads back, each stored with a CRC-16 (CCITT, low byte first)
// the box appends: the IU characteristic (IU_CHARACTERISTIC_WORKING_TABLE, 0x1A, 16 bytes), the
// internal product info (INTERNAL_PRODUCT_INFO, 0x1F, 8 bytes) and the HW calibration data
// (HW_CALIBRATION_DATA_TABLE, 0x72, 56 bytes); and the motor currents the box measures on the
// calibration loads of its outputs (RAM 0x200 + 2 * (channel - 1), 16 bit, 2^-10 A), which the
// shunt calibration reads.
using System;
using System.Collections.Generic;

namespace ControlBoxSim
{
    public partial class SimControlBox
    {
        /// <summary>The production ID items and the length of their data (the CRC follows).</summary>
        private static readonly Dictionary<int, int> ProductionIds = new Dictionary<int, int> { { 0x1A, 16 }, { 0x1F, 8 }, { 0x72, 56 } };

        /// <summary>RAM address of the current the box measures on output 1; output n follows at 2 * (n - 1).</summary>
        public const int RAM_SHUNT_CURRENTS = 0x200;

        private bool IsProductionId => mtaSpace == SPACE_ID && ProductionIds.ContainsKey((int)mtaAddress);

        /// <summary>What the box holds from its production, and the currents of its calibration loads.</summary>
        private void InitProductionData()
        {
            foreach (KeyValuePair<int, int> item in ProductionIds)
            {
                byte[] data = new byte[item.Value];
                for (int i = 0; i < data.Length; i++) data[i] = (byte)(item.Key + i);
                SetProductionItem(item.Key, data);
            }
            for (int channel = 1; channel <= 4; channel++) WriteRam16(RAM_SHUNT_CURRENTS + 2 * (channel - 1), 1024 + 256 * channel);
        }

        /// <summary>The data of a production item without its CRC.</summary>
        public byte[] ProductionItem(int id)
        {
            byte[] data = new byte[ProductionIds[id]];
            Array.Copy(IdData[id], data, data.Length);
            return data;
        }

        private void SetProductionItem(int id, byte[] data)
        {
            ushort crc = SimBootloader.Crc16(data, 0, data.Length, 0xFFFF);
            byte[] item = new byte[data.Length + 2];
            data.CopyTo(item, 0);
            item[data.Length] = (byte)crc;
            item[data.Length + 1] = (byte)(crc >> 8);
            IdData[id] = item;
        }

        /// <summary>DOWNLOAD into a production item at the current offset; the box renews its CRC.</summary>
        private byte[] WriteProductionId(byte[] data)
        {
            int id = (int)mtaAddress;
            if (mtaOffset + data.Length > ProductionIds[id]) return Error(ERR_OUT_OF_RANGE);
            byte[] item = ProductionItem(id);
            Array.Copy(data, 0, item, mtaOffset, data.Length);
            SetProductionItem(id, item);
            mtaOffset += data.Length;
            return Ok();
        }
    }
}
