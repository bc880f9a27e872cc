/*
 * Names the I2C EEPROM part, with 0 as the unknown and default value.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EEEPROMType
{
    I2C_EEPROM_UNKNOWN = 0,
    I2C_EEPROM_24LC16 = 1,
    I2C_EEPROM_24LC32 = 2,
}
