/*
 * Two attributes that attach a pair of description strings, DescriptionDMUIC and DescriptionDMUIB,
 * to fault entries for Dynamic Motion and DMDinline. Both implement IFaultDescriptor and store
 * their constructor arguments unchanged in settable properties.
 */
using System;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.DataTypes.Fault
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DynamicMotionFaultDescriptionAttribute : Attribute, IFaultDescriptor
    {
        public DynamicMotionFaultDescriptionAttribute(string sDescriptionDMUIC, string sDescriptionDMUIB)
        {
            DescriptionDMUIC = sDescriptionDMUIC;
            DescriptionDMUIB = sDescriptionDMUIB;
        }

        public string DescriptionDMUIC { get; set; }
        public string DescriptionDMUIB { get; set; }
    }

    /// <summary>
    /// Has the same members as the class above; only the attribute type differs.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class DMDinlineFaultDescriptionAttribute : Attribute, IFaultDescriptor
    {
        public DMDinlineFaultDescriptionAttribute(string sDescriptionDMUIC, string sDescriptionDMUIB)
        {
            DescriptionDMUIC = sDescriptionDMUIC;
            DescriptionDMUIB = sDescriptionDMUIB;
        }

        public string DescriptionDMUIC { get; set; }
        public string DescriptionDMUIB { get; set; }
    }

}
