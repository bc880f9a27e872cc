Namespace Garrovik.Communication
''' <summary>
''' Values are 0, 1 and 2 in declaration order, with 0 for an unknown EEPROM type.
''' </summary>
<System.ComponentModel.EditorBrowsableAttribute()> _
Public Enum enEEPROMType As Integer
    I2C_EEPROM_UNKNOWN = 0
    I2C_EEPROM_24LC16  'I2C_EEPROM_lc_obsolete (ControlBox Firmware Reversion 6 or older)
    I2C_EEPROM_24LC32  'I2C_EEPROM_lc_uhr_obsolete (ControlBox Firmware Reversion 7 or newer)
End Enum
End Namespace
