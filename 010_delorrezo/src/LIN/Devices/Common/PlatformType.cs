namespace de.lorrezo.LIN.Devices.Common
{
    /// <summary>
    /// Processor platform choice; the order sets the values AnyCPU = 0, x86 = 1, x64 = 2.
    /// </summary>
    public enum PlatformType
    {
        AnyCPU, x86, x64
    }
} // END namespace de.lorrezo.LIN.Devices.Common
