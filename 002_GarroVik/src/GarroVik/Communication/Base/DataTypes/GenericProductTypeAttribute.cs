/*
 * Declares an attribute with no members, for use on fields only, kept visible in editor
 * completion.
 */
using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    [AttributeUsage(AttributeTargets.Field)]
    public class GenericProductTypeAttribute : Attribute
    {
    }
}
