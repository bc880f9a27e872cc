' Declares the CAN slave search for control boxes with several devices: Search4Slaves fills a list
' of byte-array slave entries and reports CAN problems as a flag set.
Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Partial Public Interface IMultiDeviceControlbox

#Region "Enumerations"

        <Flags>
        Enum EnumCANError
            NONE = 0
            UNKNOWN = (1 << 0)
            ''' <summary>
            ''' Bits combine, so duplicate TX and RX addresses together give 2 Or 4 = 6, and NONE
            ''' (0) means no bit is set.
            ''' </summary>
            DUPLICATE_TX_ADDRESS_ERROR = (1 << 1)
            DUPLICATE_RX_ADDRESS_ERROR = (1 << 2)
            DIFFERENT_NUMBER_OF_SLAVES_DETECTED = (1 << 3)
        End Enum

#End Region

#Region "Public Interface"

        Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByRef oResult As EnumCANError) As Integer

#End Region

    End Interface

End Namespace
