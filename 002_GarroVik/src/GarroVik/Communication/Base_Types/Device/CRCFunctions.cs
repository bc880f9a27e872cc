namespace GarroVik.Communication.Base_Types.Device
{
    /// <summary>CRC helpers of the storage file format.</summary>
    public static class CRCFunctions
    {
        /// <summary>CRC-32 (IEEE 802.3: reflected polynomial 0xEDB88320, start and final xor 0xFFFFFFFF).</summary>
        public static uint CalculateCRC32(byte[] aData)
        {
            uint uiCrc = 0xFFFFFFFF;
            foreach (byte b in aData)
            {
                uiCrc ^= b;
                for (int i = 0; i < 8; i++)
                {
                    uiCrc = ((uiCrc & 1) != 0) ? ((uiCrc >> 1) ^ 0xEDB88320) : (uiCrc >> 1);
                }
            }
            return ~uiCrc;
        }
    }
}
