/*
 * Broad device kind; Handset and PowerSupply both equal 2, so they compare equal.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceType {
    Unknown = 0,
    Controlbox = 1,
    Handset = 2,
    PowerSupply = 2
}
