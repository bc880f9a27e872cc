/*
 * A flags set in which NOT_SUPPORTED is the empty value 0. NATIVE | IMAGE_MERGE gives 3, meaning
 * both.
 */
using System;

namespace GarroVik.Communication.Base.CB.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    [Flags]
    public enum ESingleParameterParameterizations
    {
        NOT_SUPPORTED          = 0,
        NATIVE                 = 1,
        IMAGE_MERGE            = 2
    }
}
