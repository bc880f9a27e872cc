/*
 * Flag set of access rights, where READ_WRITE equals READ | WRITE.
 */
using System;

namespace GarroVik.Communication.LIN.ParameterImage
{
    [Flags]
    public enum EAccessControls
    {
        NO_ACCESS = 0,
        READ = 1,
        WRITE = 2,
        READ_WRITE = 3
    }
}
