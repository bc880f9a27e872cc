/*
 * EEPROM part kinds numbered implicitly 0, 1 and 2; inserting a member shifts all later values.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EEEPROMType {
    I2C_EEPROM_UNKNOWN = 0,
    I2C_EEPROM_24LC16,

    I2C_EEPROM_24LC32
}
