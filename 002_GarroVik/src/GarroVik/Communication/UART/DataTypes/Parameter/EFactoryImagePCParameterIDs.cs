/*
 * Two enums: EFactoryImageStructure takes implicit values 0 to 2, and EFactoryPCParameterID holds
 * IDs 17000 to 17004 in sequence.
 */
namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    public enum EFactoryImageStructure
    {
        PLAIN_NOHEADER_CRC,
        VERSION_CRC,
        LD2_STRUCTURE
    }

    public enum EFactoryPCParameterID
    {
        PC17000_DUMMY1 = 17000,
        PC17001_DUMMY2 = 17001,
        PC17002_DUMMY3 = 17002,
        PC17032_DUMMY4 = 17003,
        PC17004_DUMMY5 = 17004
    }
}
