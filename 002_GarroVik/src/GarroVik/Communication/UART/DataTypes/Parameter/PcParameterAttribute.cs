using System;

namespace GarroVik.Communication.UART.DataTypes.Parameter
{

    /// <summary>
    /// Attribute markiert eine Property als "PC-Parameter" und speichert dazu Metadaten.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PcParameterAttribute : Attribute
    {
        /// <summary>
        /// ID des Parameters im System (z. B. EFactoryPCParameterID)
        /// </summary>
        public EFactoryPCParameterID ID { get; set; }
        /// <summary>
        /// Anzeigename für die GUI
        /// </summary>
        public string DisplayName { get; set; }
        /// <summary>
        /// Einheit (z. B. °C, %)
        /// </summary>
        public string Unit { get; set; } = "";
        /// <summary>
        /// Anzahl Nachkommastellen für GUI-Anzeige
        /// Optional: Wenn `EnumType` gesetzt ist, werden `EnumType` Werte für die GUI-Anzeigegenommen
        /// </summary>
        public int Decimals { get; set; }
        /// <summary>
        /// Optional: Enum-Typ für Parameterelemente, die über eine definierte Enumeration gesetzt werden können
        /// Die Enum-Werte werden in der GUI als Combobox angezeigt
        /// </summary>
        public Type EnumType { get; set; }
    }
}
