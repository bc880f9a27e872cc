namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    /// <summary>
    /// Beschreibt ein Bitfeld (Property, Bitposition und Bitlänge) innerhalb eines FW-Parameters.
    /// </summary>
    public class BitFieldDefinition
    {
        /// <summary>
        /// Names the property that holds this bit field's value inside the enclosing firmware
        /// parameter.
        /// </summary>
        public string PropertyName { get; set; }
        /// <summary>
        /// BitOffset counts bits from the least significant bit; BitLength is the number of bits.
        /// </summary>
        public int BitOffset { get; set; }
        public int BitLength { get; set; }
    }
}
