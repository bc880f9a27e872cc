/*
 * Attribute carrying a text description; the constructor stores its argument, and the public
 * setter allows later replacement.
 */
using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes.Fault
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class FaultDescriptionAttribute : Attribute
    {
        public FaultDescriptionAttribute(string sDescription)
        {
            Description = sDescription;
        }

        /// <summary>
        /// Named-argument attribute syntax can overwrite the constructor value.
        /// </summary>
        public string Description { get; set; }
    }
}
