/*
 * Represents the display height packet: a 16-bit height, a percentage byte, and one byte that
 * packs the display format with the position flag. Parsing and serialising use the same offsets,
 * so bytes 1–3 and the used bits of byte 4 round-trip. The unit and decimal-point properties are
 * derived from the format alone.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    public class DisplayHeight : HSControlCommand
    {
        private short sHeight;
        private byte bPercentHeight;
        private EDisplayFormat enDisplayFormate;
        private EPositionRepresents enPositionRepresents;

        public DisplayHeight()
        { }
        
        public DisplayHeight(byte[] aData)
            : base(aData)
        {
            // Big-endian height from bytes 1 and 2; for example, 0x00, 0x64 gives 100. The base
            // constructor has already been given the same frame.
            sHeight = (short)((aData[1] << 8) + aData[2]);
            bPercentHeight = aData[3];
            // Only the low nibble holds the format. Bits 5–7 of byte 4 are ignored here and
            // written back as zero.
            enDisplayFormate = (EDisplayFormat)(aData[4] & 0x0F);
            // The position flag is bit 4.
            enPositionRepresents = (EPositionRepresents)((aData[4] & 0x10) >> 4);
        }

        public DisplayHeight(short sHeight, byte bPercentHeight, EDisplayFormat enDisplayFormate, EPositionRepresents enPositionRepresents, ETransmissionType enTransmissionType, bool bActive)
            : base(enTransmissionType, bActive)
        {
            this.sHeight = sHeight;
            this.bPercentHeight = bPercentHeight;
            this.enDisplayFormate = enDisplayFormate;
            this.enPositionRepresents = enPositionRepresents;
        }

        public override EPDPCommands Command => EPDPCommands.DisplayHeight;

        public override byte[] RawPackage
        {
            get
            {
                // Indices 0–4 are overwritten below, so any further bytes keep what the base
                // package put there.
                byte[] aRaw = base.RawPackage;

                aRaw[0] = (byte)Command;
                aRaw[1] = (byte)((sHeight & 0xFF00) >> 8);
                aRaw[2] = (byte)(sHeight & 0x00FF);
                aRaw[3] = bPercentHeight;
                // The position value is shifted left 4 then masked with 0x10, so it occupies bit 4
                // above the format nibble.
                aRaw[4] = (byte)(((byte)enDisplayFormate & 0x0F) | ((byte)enPositionRepresents << 4 & 0x10));

                return aRaw;
            }
        }

        public short Height => sHeight;
        public byte PercentHeight => bPercentHeight;

        public EDisplayFormat DisplayFormate => enDisplayFormate;
        /// <summary>
        /// A format outside the four named values makes Unit_Centimeter, Unit_Inch and
        /// ShowDecimalPoint all false.
        /// </summary>
        public bool Unit_Centimeter =>
            (enDisplayFormate == EDisplayFormat.Centimeters || enDisplayFormate == EDisplayFormat.Centimeters1Deci);
        public bool Unit_Inch =>
            (enDisplayFormate == EDisplayFormat.Inches || enDisplayFormate == EDisplayFormat.Inches1Deci);
        public bool ShowDecimalPoint =>
            (enDisplayFormate == EDisplayFormat.Centimeters1Deci || enDisplayFormate == EDisplayFormat.Inches1Deci);

        public EPositionRepresents PositionRepresents => enPositionRepresents;
    }
}
