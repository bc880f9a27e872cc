Option Explicit On
Option Strict On

Imports LOGIClinkAPINet
Imports Lipowsky.LIN.Devices

Namespace GarroVik.Communication
    ''' <summary>
    ''' Used for devices transferring their Bootloader on Logic LIN
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class LDBootloaderOnLIN
        Inherits LDBootloader

        ''' <summary>
        ''' Taken version of debug name
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "LDBOOTLOADERONLIN"
        ''' <summary>
        ''' Shows a normal debug message if the verbose level is high enough
        ''' </summary>
        ''' <param name="s">String to show</param>
        ''' <param name="iDebugLevel">Threshold level of verbose level</param>
        ''' <param name="bTrace">Enables MethodTraceCalls</param>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            ' Each class declares its own private shared helpers so its messages are tagged with
            ' its own C_DEBUG_NAME.
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' Shows a normal debug message if the verbose level is high enough
        ''' </summary>
        ''' <param name="s">String to show</param>
        ''' <param name="b">Byte array</param>
        ''' <param name="iDebugLevel">Threshold level of verbose level</param>
        ''' <param name="bTrace">Enables MethodTraceCalls</param>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' Shows a normal debug message if the verbose level is high enough
        ''' </summary>
        ''' <param name="e">Exception</param>
        ''' <param name="s">String to show</param>
        ''' <param name="iDebugLevel">Threshold level of verbose level</param>
        ''' <param name="bTrace">Enables MethodTraceCalls</param>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' Shows a trace message if verbose level is high enough
        ''' </summary>
        ''' <param name="s">String to show</param>
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        ''' <summary>
        ''' Shows a trace message if verbose level is high enough
        ''' </summary>
        ''' <param name="s">String to show</param>
        ''' <param name="b">Byte array</param>
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        ''' <summary>
        ''' Shows a trace message if verbose level is high enough
        ''' </summary>
        ''' <param name="e">Exception</param>
        ''' <param name="s">String to show</param>
        Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#Region "Constructors"
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance">Handle of initialized serial interface</param>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance)
            ' The same three settings are made in both constructors. Keep them identical when
            ' changing either one.
            CMD_BOOTLOADER_ERROR = New Byte() {85}
            FlashEmptyPages = True
            BaseAddressForPageNum = 33792
        End Sub

        ''' <summary>
        ''' Constructor with Localization
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance">Handle of initialized serial interface</param>
        ''' <param name="dInfoUpdate">Delegate to update information for user</param>
        ''' <param name="dPercentageUpdate">Delegate to update progress bar</param>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
            ' Must match the values set in the other constructor.
            CMD_BOOTLOADER_ERROR = New Byte() {85}
            FlashEmptyPages = True
            BaseAddressForPageNum = 33792
        End Sub

#End Region

        ''' <summary>
        ''' This one value is returned for every device family this class serves.
        ''' </summary>
        Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
            Return Communication.EnumBootloaderClass.LD_LIN__R8C_STM32_FM4_STM8
        End Function

        Protected Overrides Function InitSerialInterface() As SCommunicationError
            Try
                ' Once the port is in bootloader UART mode, the buffers are not discarded and the
                ' settings are not reapplied, so later calls return here at once.
                If Serial.ActivePortMode = IPortWrapper.EPortMode.BABYLIN_UART_HS_BOOTLOADER Then
                    Return New SCommunicationError(ECommunicationError.Success)
                End If
                With Serial
                    ' Pending bytes from the previous port mode are dropped so they cannot be read
                    ' as a bootloader reply.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .BaudRate = 2400
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One
                    ' The read and write timeouts come from the instance fields, not from
                    ' FlashReadTimeout or FlashWriteTimeout.
                    .ReadTimeout = iTimeoutRead
                    .WriteTimeout = iTimeoutWrite

                    ' The mode switch comes after the line settings are applied. A failed switch
                    ' returns before ActivePortMode is set, so the next call tries the whole setup
                    ' again.
                    If DirectCast(Serial, ISharedPortWrapperLIN).SwitchMode(Serial, ISharedPortWrapperLIN.enumLINType.UART).IsError Then
                        Return New SCommunicationError(ECommunicationError.FailedToInitSerialInterface)
                    End If
                    ' Recording the mode here is what makes later calls take the early return
                    ' above.
                    .ActivePortMode = IPortWrapper.EPortMode.BABYLIN_UART_HS_BOOTLOADER
                End With
            Catch ex As Exception
                ' Exceptions are logged and returned as UnhandledException rather than rethrown.
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)

                Return New SCommunicationError(ECommunicationError.UnhandledException, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.Success)
        End Function

        Friend Overrides Function TransferRawPacket(ByRef aPacketToSend As Byte(), ByVal iBytesToSend As Integer,
                                              ByRef aPacketToReceive As Byte(), ByVal iBytesToReceive As Integer) As SCommunicationError

            Serial.Write(aPacketToSend, 0, iBytesToSend)
            ' Fixed 20 ms pause between write and read, so every packet exchange costs at least
            ' this long.
            System.Threading.Thread.Sleep(20)

            ' A negative result from the LIN read is reported as BootloaderUnknownCommand, not as
            ' a timeout.
            Dim iBytesRead As Integer = DirectCast(Serial, ISharedPortWrapperLIN).Read(aPacketToReceive, 0, iBytesToReceive)
            If iBytesRead < 0 Then
                Return New SCommunicationError(ECommunicationError.BootloaderUnknownCommand)
            End If

            ' Success depends on the count Read returned. Only a complete, non-empty reply reports
            ' Success with that count; no reply or a partial one yields TimeOutResponse.
            If iBytesRead > 0 AndAlso iBytesRead >= iBytesToReceive Then
                Return New SCommunicationError(ECommunicationError.Success, iBytesRead)
            Else
                Return New SCommunicationError(ECommunicationError.TimeOutResponse)
            End If
        End Function

        ''' <summary>
        ''' All arguments are ignored. Returning Success with 0 lets the caller's flash sequence
        ''' carry on past this step.
        ''' </summary>
        Public Overrides Function WriteResetVector(ByVal btarFlashData() As Byte, ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian,
                                          ByVal iStartOffset As Integer, ByVal iPageSize As Integer) As SCommunicationError
            ' we skip the step write vectors for the LIN Devices, but we don't return an error
            'LIN devices don't have any reset vector to set
            Return New SCommunicationError(ECommunicationError.Success, 0)
        End Function


    End Class

    ''' <summary>
    ''' Used for transferring a firmware to a MISADEX device in case of a LIN address
    ''' </summary>
    ''' <remarks>Valid for MISADEX c375454210 Rev.2.00</remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class MISADEXBootloaderXModemDMS
        Inherits UnknownMISADEXBootloaderOnLIN


        ''' <summary>
        ''' Taken version of debug name
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "LDSBOOTLOADERXMODEMLDMS"

#Region "XModemDMS constants"
        ''' <summary>
        ''' These shadow the helpers from the base class so messages are tagged with this class's
        ''' debug name.
        ''' </summary>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region

#Region "Properties"
        ''' <summary>
        ''' These replace the base values for this variant; the HS variant uses 20000 baud and a
        ''' write timeout of 20.
        ''' </summary>
        Friend Overrides Property FlashBaudRate() As Integer = 115200
        Friend Overrides Property FlashReadTimeout() As Integer = 30
        Friend Overrides Property FlashWriteTimeout() As Integer = 10

#End Region

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance">Serial port</param>
        ''' <param name="bNodeAddress">LIN Address of UUT</param>
        Public Sub New(ByVal oSerialInterfaceInstance As ISharedPortWrapperLIN, ByVal bNodeAddress As Byte)
            MyBase.New(oSerialInterfaceInstance, bNodeAddress)
        End Sub
        Public Sub New(ByVal oSerialInterfaceInstance As ISharedPortWrapperLIN, ByVal bNodeAddress As Byte, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, bNodeAddress, dInfoUpdate, dPercentageUpdate)
        End Sub
        Public Sub New(ByVal oSerialInterfaceInstance As ISharedPortWrapperLIN, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        End Sub

    End Class

    ''' <summary>
    ''' Used for transferring a firmware to a MISADEX device in case of a LIN address
    ''' </summary>
    ''' <remarks>Valid for all MISADEX which has a Bootloader Version &lt; Vers 1.2 Rev.xxx</remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class MISADEXBootloaderXModemHS
        Inherits UnknownMISADEXBootloaderOnLIN

        ''' <summary>
        ''' Taken version of debug name
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "LDSBOOTLOADERXMODEMLHS"

#Region "XModem constants"
        ''' <summary>
        ''' These shadow the helpers from the base class so messages are tagged with this class's
        ''' debug name.
        ''' </summary>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' These replace the base values for this variant; the DMS variant uses 115200 baud and a
        ''' write timeout of 10.
        ''' </summary>
        Friend Overrides Property FlashBaudRate() As Integer = 20000
        Friend Overrides Property FlashReadTimeout() As Integer = 30
        Friend Overrides Property FlashWriteTimeout() As Integer = 20

#End Region

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance">Serial port</param>
        ''' <param name="bNodeAddress">LIN Address of UUT</param>
        Public Sub New(ByVal oSerialInterfaceInstance As ISharedPortWrapperLIN, ByVal bNodeAddress As Byte)
            MyBase.New(oSerialInterfaceInstance, bNodeAddress)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance">Serial port</param>
        ''' <param name="bNodeAddress">LIN Address of UUT</param>
        Public Sub New(ByVal oSerialInterfaceInstance As ISharedPortWrapperLIN, ByVal bNodeAddress As Byte, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, bNodeAddress, dInfoUpdate, dPercentageUpdate)
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance">Serial port</param>
        Public Sub New(ByVal oSerialInterfaceInstance As ISharedPortWrapperLIN, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        End Sub

        ''' <summary>
        ''' Block size and the last transfer direction are ignored. Both LIN timeouts are simply set
        ''' to iMinTime.
        ''' </summary>
        Protected Overrides Sub RecalcTimeoutForTranferData(ByVal iFlashBlockSize As Integer, ByVal bLastRunWasRead As Boolean, ByVal iMinTime As Integer)
            LINSerial.ReadTimeout = iMinTime
            LINSerial.WriteTimeout = iMinTime
        End Sub

    End Class

End Namespace
