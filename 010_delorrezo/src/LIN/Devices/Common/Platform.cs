/*
 * Reports a fixed architecture value and turns PlatformType values into their display text.
 */
using System;

namespace de.lorrezo.LIN.Devices.Common
{
    public static class Platform
    {
        public static PlatformType GetArchitecture()
        {
            return PlatformType.AnyCPU;
        }

        public static string GetText(PlatformType platformType)
        {
            switch (platformType)
            {
                case PlatformType.AnyCPU:
                    return "AnyCPU";
                case PlatformType.x86:
                    return "x86";
                case PlatformType.x64:
                    return "x64";
                default:
                    // Any value outside the three named cases, such as an integer cast to
                    // PlatformType, throws a plain Exception instead of returning text.
                    throw new Exception("Unknown platform type");
            }
        }
    }
}
