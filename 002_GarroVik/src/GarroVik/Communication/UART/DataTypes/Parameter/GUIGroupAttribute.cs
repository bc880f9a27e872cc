using System;

namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    /// <summary>
    /// Attribute für Gruppierung und Sortierung im GUI
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class GUIGroupAttribute : Attribute
    {
        /// <summary>
        /// Group names the section a property is shown under; Position orders properties within
        /// that group.
        /// </summary>
        public string Group { get; set; }
        public int Position { get; set; }
    }
}
