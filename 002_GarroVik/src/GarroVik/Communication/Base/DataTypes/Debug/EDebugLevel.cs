namespace GarroVik.Communication.Base.DataTypes.Debug
{
    /// <summary>
    /// enum to define debug level for debug out
    /// </summary>
    [System.Serializable]
    public enum EDebugLevel
    {
        /// <summary>
        /// Negative levels are failures and warnings; zero and above rise in detail, so a threshold
        /// comparison on the integer value selects output.
        /// </summary>
        CRITICAL = -3,      //will NOT be ignored | severe error, mostly connection lost
        ERROR = -2,         //slight errors, wil not be ignored | occured #connection errors or not as expected
        WARNING = -1,       //maybe slightly not as expected, will be ignored, still no error

        /// <summary>
        /// Written in binary, but the value is simply 0.
        /// </summary>
        RAW_COM = 0b000,      //only real communication results/errors like timeout, communication failure

        INFORMATION = 1,      //something special going on, in case of up- or download - fw version number
        RAW_DEVICE = 2,       //only values read from device
        VERBOSE = 3           //every step and info
    }
}
