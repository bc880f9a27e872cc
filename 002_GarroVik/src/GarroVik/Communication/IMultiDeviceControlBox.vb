Imports System.ComponentModel

Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface IMultiDeviceControlbox

    ''' <summary>
    ''' Several errors can be reported at once, e.g. DUPLICATE_TX_ADDRESS_ERROR Or
    ''' DUPLICATE_RX_ADDRESS_ERROR = 2 + 4 = 6. Test single bits with And, because an equality check
    ''' misses combined results.
    ''' </summary>
    <Flags()>
    Enum EnumMultiDeviceError
        NONE = 0
        UNKNOWN = 1
        DUPLICATE_TX_ADDRESS_ERROR = 2
        DUPLICATE_RX_ADDRESS_ERROR = 4
        DIFFERENT_NUMBER_OF_SLAVES_DETECTED = 8
        DUPLICATE_NODE_ADDRESS_ERROR = 16
    End Enum

    ''' <summary>
    ''' Search for Slaves detection of LIN / RS485 Driver Wrapper
    ''' </summary>
    ''' <param name="lbSlaveList"> List of achieved rx addresses</param>
    ''' <returns></returns>
    Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByRef oResult As EnumMultiDeviceError) As SCommunicationError

End Interface
End Namespace
