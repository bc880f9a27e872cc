// Stand-in detail of the simulated control box (stubs/ControlBoxSim): single parameters through
// the user commands READ (0x08) / WRITE (0x09) / COMMIT (0x0A) SINGLE_PARAMETER, as 002 sends them
// ([cmd][parameter ID high][low][data]; the commit carries XSAVE and a parameter-type sub command).
// A parameter ID is the parameter's address in the box's parameter image (EEPROM); a read answers
// the four bytes from there; writes collect in the download buffer (while the calibration resource
// is unlocked) and the commit checks the limits and stores them, like a parameter image commit.
using System;

namespace ControlBoxSim
{
    public partial class SimControlBox
    {
        private const byte UC_READ_SINGLE_PARAMETER = 0x08, UC_WRITE_SINGLE_PARAMETER = 0x09, UC_COMMIT_SINGLE_PARAMETER = 0x0A;

        private byte[] SingleParameter(byte[] c)
        {
            if (c.Length < 4 && c[1] != UC_COMMIT_SINGLE_PARAMETER) return Error(ERR_CMD_SYNTAX);
            int address = c.Length >= 4 ? (c[2] << 8) | c[3] : 0;
            switch (c[1])
            {
                case UC_READ_SINGLE_PARAMETER:
                    if (address + 4 > Eeprom.Length) return Error(ERR_OUT_OF_RANGE);
                    return Ok(Eeprom[address], Eeprom[address + 1], Eeprom[address + 2], Eeprom[address + 3]);
                case UC_WRITE_SINGLE_PARAMETER:
                    if ((protection & RESOURCE_CAL) != 0) return Error(ERR_ACCESS_LOCKED);
                    if (address + c.Length - 4 > Eeprom.Length) return Error(ERR_OUT_OF_RANGE);
                    if (downloadBuffer == null) downloadBuffer = (byte[])Eeprom.Clone();
                    Array.Copy(c, 4, downloadBuffer, address, c.Length - 4);
                    return Ok();
                default:
                    return Ok(Commit(0));
            }
        }
    }
}
