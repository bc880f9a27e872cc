/*
 * Flag set of network number kinds; PARAMETER is 0, so it means no bit is set and
 * HasFlag(PARAMETER) is always true.
 */
using System;

namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    [Flags]
    public enum ENetworkNumberTypes
    {
        NETWORKNUMBERTYPE_PARAMETER = 0b0000_0000,
        NETWORKNUMBERTYPE_UNIQUEIDHASH = 0b0000_0001,
        NETWORKNUMBERTYPE_NODE_NUMBER = 0b0000_0010,
    };
}
