namespace GarroVik.Communication.Base.BL.DataTypes
{
    /// <summary>
    /// MCU identification a MISADEX bootloader answers to BL_CMD_MCU: four bytes read little-endian; the
    /// high word names the customer, the low word the MCU/F-code.
    /// </summary>
    public struct SCustomerID
    {
        public SCustomerID(int iValue)
        {
            this.Value = iValue;
        }

        public int Value { get; }

        public ushort Customer => (ushort)((uint)this.Value >> 16);

        public ushort Identification => (ushort)(this.Value & 0xFFFF);

        public override string ToString() => string.Format("{0:X4}-{1:X4}", this.Customer, this.Identification);
    }
}
