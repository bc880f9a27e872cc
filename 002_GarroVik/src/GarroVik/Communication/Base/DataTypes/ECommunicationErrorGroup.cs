/*
 * Error group codes stored as 16-bit values. Every member sets only the high byte and leaves the
 * low byte zero: for example, USER is 0x3f00 and GENERAL is 0x0100.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum ECommunicationErrorGroup : short
{
    NONE = 0x0000,
    USER = 0x3f00,
    LICENSE = 0x3e00,
    CONFIGURATION = 0x3d00,
    DATABASE = 0x3c00,
    WORKFLOW = 0x3b00,
    INFO = 0x3a00,
    FILE = 0x3900,
    PARAMETERFILE = 0x3800,
    IMPORT = 0x3700,
    CONVERT = 0x3600,
    COMPARER = 0x3500,
    MODFILE = 0x3400,
    EPROMIMAGE = 0x3200,
    FLASHIMAGE = 0x3100,
    FLASHPARSER = 0x3000,
    DONGLE = 0x2700,
    FLASHING = 0x2600,
    BOOTLOADER = 0x2500,
    CONTROLBOX = 0x2400,
    CONTROLBOX_CONFIGURATION = 0x2300,
    CONTROLBOX_INFO = 0x2200,
    COMMCHECK = 0x2100,
    COMMUNICATION = 0x2000,
    PORT = 0x1100,
    COMLIB = 0x1000,
    COMLIB_COMMITSUBERRORS = 0x0900,
    CMDSERVER = 0x0700,
    DRIVETEST = 0x0600,
    CONFIGTEST = 0x0500,
    GENERAL = 0x0100,
    /// <summary>
    /// CRITICAL has the same value as NONE, 0x0000, so the two compare equal and a zero value
    /// cannot tell them apart.
    /// </summary>
    CRITICAL = 0x0000,
}
