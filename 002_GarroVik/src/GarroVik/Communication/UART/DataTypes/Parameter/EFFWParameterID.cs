namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    //! FF parameter ID's
    public enum EFFWParameterID
    {
        /// <summary>
        /// IDs start at 18000, which keeps them apart from the 17000-based factory PC IDs.
        /// </summary>
        FW18000_DUMMY1 = 18000
    }
}
