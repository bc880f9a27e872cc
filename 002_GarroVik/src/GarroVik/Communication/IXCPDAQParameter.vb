Imports System.ComponentModel
Namespace GarroVik.Communication
''' <summary>
''' UsedBytes rounds partial bytes up: BitCount 4 gives 1 byte and BitCount 12 gives 2 bytes.
''' </summary>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface IXCPDAQParameter

    ''' <summary>
    ''' Members have no explicit values, so TINYTASK is 0 and the default. Reordering changes the
    ''' stored numbers.
    ''' </summary>
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Enum enDAQTimeInterval
        TINYTASK
        SHORTTASK
        MAINTASK
        DRIVETESTTASK
        LONGTASK
    End Enum


#Region "Properties"

    ''' <summary>Gets or sets the visibility</summary>
    Property IsInternal As Boolean

    ''' <summary>Gets or sets the name of the parameter</summary>
    Property ParameterName As String

    ''' <summary>Gets or sets the parameters short name</summary>
    Property ShortName As String

    ''' <summary>Gets or sets the axis the parameter is linked to</summary>
    Property AxisName As String

    ''' <summary>Gets the name of the unit used to display the parameter</summary>
    ReadOnly Property UnitString As String

    ''' <summary>Gets or sets the PC time interval at which to measure the DAQ parameter</summary>
    Property DAQTimeInterval As enDAQTimeInterval

    ''' <summary>Gets the parameters start address</summary>
    ReadOnly Property BaseAddress As Integer

    ''' <summary>Gets the parameters address offset</summary>
    ReadOnly Property AddressOffset As Integer

    ''' <summary>Gets the parameters complete address. Address = BaseAddress + AddressOffset </summary>
    ReadOnly Property Address As Integer

    ''' <summary>Gets a value, if the parameter holds signed data.</summary>
    ReadOnly Property Signed As Boolean

    ''' <summary>Gets or sets the number of bits of the parameter.</summary>
    Property BitCount As Integer

    ''' <summary>Gets the number of bytes that this parameter uses.</summary>
    ''' <remarks>Parameters that partially use a byte (e.g. 4 bits) always need one byte to transmit.</remarks>
    ReadOnly Property UsedBytes As Integer

    ''' <summary>Gets or sets the parameters bitmask, which can be used to get the desired information from the received data.</summary>
    Property BitMask As String

    ''' <summary>
    ''' Gets the bits, which are discarded by the bitmask
    ''' e.g.
    ''' 0b11001010 = 202
    ''' 0b01111000 = 120
    ''' Values of the first byte will be cut off from the right side, which aren't represented in the bitmask
    ''' This ist he case with the first byte.
    ''' These discarded values will be held here
    ''' </summary>
    ReadOnly Property BitOffset As Integer

    ''' <summary>
    ''' An unsigned raw value up to 64 bits converts here without narrowing.
    ''' </summary>
    Function Calculate(ByVal u64Value As ULong) As Decimal

    ''' <summary>
    ''' With Option Strict On, an Integer argument widens to Long and lands on this signed overload,
    ''' not the ULong one.
    ''' </summary>
    Function Calculate(ByVal lngValue As Long) As Decimal

    'Gets if the parameter measured by this DAQ is ID-Data
    ReadOnly Property IsIDData As Boolean

    'Gets or sets to which ID value the parameter belongs to

    Property IDDataID As Integer

#End Region

End Interface
End Namespace
