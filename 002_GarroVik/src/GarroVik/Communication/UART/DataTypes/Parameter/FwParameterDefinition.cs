using System;
using System.Collections.Generic;

namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    /// <summary>
    /// Describes one firmware field by name, offset and size, with optional converters between raw
    /// bytes and a parameter object of type T; T needs a public parameterless constructor.
    /// </summary>
    public class FwParameterDefinition<T> where T : FactoryPCParameterDefinition, new()
    {

        /// <summary>
        /// Eindeutiger Parametername o. ID
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Offset innerhalb des FW-Images (bzw. relativ zum Payload, falls gewünscht)
        /// </summary>
        public int Offset { get; set; }
        /// <summary>
        /// Größe in Bytes
        /// </summary>
        public int Size { get; set; }
        /// <summary>
        /// Optionales Konvertierungsmuster: 
        /// z. B. wenn FW einen Wert anders darstellen muss als im PC-Parameter.
        /// Falls null: 1:1 Übergabe.
        /// </summary>
        public Func<T, byte[]> PcToFw { get; set; }
        /// <summary>
        /// Muster: baue eine Funktion, die aus Bytes eine PC-Parameter-Float baut (oder gibt die Bytes direkt durch).
        /// </summary>
        public Func<byte[], T> FwToPc { get; set; }

        /// <summary>
        /// Optional: Bitfelder, falls mehrere kleine PC-Parameter auf 1 Byte liegen.
        /// Dann in derselben Definition List<(Offset, Size)>. 
        /// Falls das zu komplex wird, kann man auch mehrere Definition-Objekte haben.
        /// </summary>
        public List<BitFieldDefinition> BitFields { get; set; } = new List<BitFieldDefinition>();
    }
}
