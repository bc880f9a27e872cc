' Adapts the LD bootloader for LIN. Each constructor gives the base a new SerialPortWrapper and
' creates its own BabyLINII direct-mode port wrapper. The class reports a fixed device class and
' prepares the serial port at 115200 baud.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Class LDBootloaderOnLIN
	Inherits LDBootloader

    Public Sub New()
		MyBase.New(New SerialPortWrapper)
        BabyLINII_DirectMode_ProtocolWrapper = New BabyLINII_DirectMode_PortWrapper
	End Sub
	''' <summary>
	''' Builds the same pair of wrappers as the parameterless constructor, and also passes the
	''' info-update delegate on to the base.
	''' </summary>
	Public Sub New(ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
		MyBase.New(New SerialPortWrapper, dInfoUpdate)
        BabyLINII_DirectMode_ProtocolWrapper = New BabyLINII_DirectMode_PortWrapper
    End Sub

    Public Property BabyLINII_DirectMode_ProtocolWrapper As BabyLINII_DirectMode_PortWrapper

    Public Overrides Function GetDeviceType() As EnumBootloaderClass
		Return EnumBootloaderClass.LD_LIN__R8C_STM32_FM4_STM8
	End Function

	''' <summary>
	''' Both buffers are cleared before the baud rate and timeouts are set. Any exception in these
	''' steps returns -10; success returns 0.
	''' </summary>
	Protected Overrides Function InitSerialInterface() As Integer

		Try
            With oSerial
                .DiscardOutBuffer()
                .DiscardInBuffer()
                .BaudRate = 115200
				.ReadTimeout = iTimeoutRead
				.WriteTimeout = iTimeoutWrite
			End With
        Catch ex As Exception
			Return -10
        End Try


        Return 0
	End Function

    Friend Overrides Function TransferData(oBootloaderCommand As UnknownLDBootloader.enBootloaderCommands, ByRef aDataToSend() As Byte, iDataOffsetToSend As Integer, iDataPageSizeOrDataBytesToSend As Integer, iDataPageNumToSend As Integer, oEndian As IBootloader.enEndian, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As Integer

    End Function

End Class
End Namespace
