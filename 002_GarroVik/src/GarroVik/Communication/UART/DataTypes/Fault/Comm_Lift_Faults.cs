namespace GarroVik.Communication.UART.DataTypes.Fault
{
}
