' Adapts the Cypress bootloader to a LIN interface. Both constructors mark the instance as LIN.
' Port setup sets 19200 baud, 8 data bits, even parity and one stop bit, then asks the shared LIN
' wrapper to switch into UART mode before the port is flagged for bootloader use. Online detection
' reuses the base class version read as a ping, so any successful reply means the device is in its
' bootloader. The transfer timeout is stretched from the number of lines to send, and the debug
' and trace helpers forward to the shared Communication routines under one tag.
Option Explicit On
Option Strict On
Option Infer On

Namespace GarroVik.Communication
    Public Class CypressBootloaderOnLIN
        Inherits CypressBootloader

        ''' <summary>
        ''' Estimated milliseconds per line sent; SetCommunicationTimeout multiplies it by the line
        ''' count.
        ''' </summary>
        Private Const PACKAGES_PROCEDURE_TIME As Integer = 450

#Region "GarroVikTrace"

        ''' <summary>
        ''' Tag passed with every message from the helpers below, so output from this class can be
        ''' told apart from other classes.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "CYPRESSBLONLIN"

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(ByVal e As System.Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal e As System.Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub
#End Region


#Region "Constructors & Initialisation"
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance)

            ' Marks this instance as using the LIN layer; both constructors set it only after the
            ' base constructor has returned.
            Me.CommunicationLayerLIN = True
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As System.Action(Of String), ByVal dPercentageUpdate As System.Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)

            Me.CommunicationLayerLIN = True
        End Sub

#End Region

#Region "Init the Serial Interface"

        'From here Bootloader on LIN communication
        Protected Overrides Function InitSerialInterface() As SCommunicationError      ' As Boolean
            ' Instance entry point: applies the shared setup to this object's own port, with its
            ' own read and write timeouts instead of the defaults.
            Return InitSerialInterface(Me.Serial, Me.iTimeoutRead, Me.iTimeoutWrite)
        End Function

        ''' <summary>
        ''' Shared, so IsAlive(oSerial) can prepare any port without an instance. Failures come back
        ''' as a result rather than an exception; the defaults are 100 ms read and 50 ms write.
        ''' </summary>
        Public Overloads Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = 100, Optional ByVal iWriteTimeout As Integer = 50) As SCommunicationError        'As Boolean
            Try

                With oSerialPort
                    ' Stale bytes are dropped before the line settings change, so they can't be
                    ' read later as part of a reply.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()

                    .BaudRate = 19200
                    .Parity = SerialPortWrapper.EParity.Even
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One

                    .ReadTimeout = iReadTimeout
                    .WriteTimeout = iWriteTimeout

                    'Power Cycle the Device if needed and switch the Device to Uart Mode
                    If CType(oSerialPort, ISharedPortWrapperLIN).SwitchMode(oSerialPort, ISharedPortWrapperLIN.enumLINType.UART).IsError Then
                        ' Reached when the wrapper reports that it could not enter UART mode; the
                        ' settings above stay applied but the port mode below is not set. If the
                        ' port does not implement ISharedPortWrapperLIN, the cast throws and the
                        ' Catch block handles it.
                        Return New SCommunicationError(CType(-(EAT4K_CommunicationErrorBase + (ECommunicationError.COMINITERROR Or ECommError_CommunicationInterfaceError.RS232_NOBAUDRATE_ERROR)), ECommunicationError))
                    End If

                    ' Set only once the mode switch has succeeded.
                    .ActivePortMode = IPortWrapper.EPortMode.BABYLIN_UART_HS_BOOTLOADER

                End With

            Catch ex As System.Exception                       'Catches Exceptions that might occure due to communication problems
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
                ' Any exception, including a failed cast, becomes a serial port error that carries
                ' the exception, so callers only ever see a result.
                Return New SCommunicationError(CType(-(EAT4K_CommunicationErrorBase + (ECommunicationError.ERR_SERIALPORTCOMMUNICATION Or ECommError_CommunicationInterfaceError.SERIALPORT_ERROR)), ECommunicationError), ex)
            End Try

            Return New SCommunicationError(ECommunicationError.Success)
        End Function

#End Region

#Region "CypressBootloader Class"
        Public Overrides Function IsAlive() As Boolean
            Return MyBase.IsAlive()
        End Function

        ''' <summary>
        ''' Check for a bare port: a failed setup counts as not alive, and otherwise the answer
        ''' comes from the version ping.
        ''' </summary>
        Private Overloads Shared Function IsAlive(ByVal oSerial As IPortWrapper) As Boolean
            Dim oReturn As SCommunicationError

            oReturn = InitSerialInterface(oSerial)
            If oReturn.IsError Then
                Return False
            Else
                Return IsOnline(oSerial)
            End If
        End Function

        Protected Overrides Function IsOnline() As Boolean
            Return IsOnline(Me.Serial)
        End Function

        Private Overloads Shared Function IsOnline(ByVal oSerial As IPortWrapper) As Boolean
            Dim oReturn As New SCommunicationError(ECommunicationError.Success)

            'Try to ping
            Dim oBootloaderVersion As New Version(0, 0)
            Dim oApplicationVersion As New Version(0, 0)

            ' The version values are filled but not used here; only whether the read succeeded
            ' decides the answer.
            oReturn = CypressBootloader.ReadVersion(oSerial, oBootloaderVersion, oApplicationVersion)
            If oReturn.IsError Then
                'Negative Answer on ping: we are in the application
                Return False
            Else
                'Positive Answer on ping: we are in the bootloader
                Return True
            End If
        End Function

        ''' <summary>
        ''' Only LIN wrappers get a timeout; for any other port this does nothing.
        ''' </summary>
        Protected Overrides Sub SetCommunicationTimeout(ByVal iLinesToSend As Integer)
            Dim iProcedureTiming As Integer = 0

            If TypeOf Me.Serial Is ISharedPortWrapperLIN Then
                ' Worked numbers: 100 lines give 45000 ms, which is 45 s, plus 5 gives 50. For 3
                ' lines, 1350 ms is 1.35 s, which CInt rounds to 1, so the result is 6. CInt
                ' rounds halves to even, so 1.5 s becomes 2 and 2.5 s also becomes 2.
                iProcedureTiming = iLinesToSend * PACKAGES_PROCEDURE_TIME

                CType(Me.Serial, ISharedPortWrapperLIN).SetCommunicationTimeout(CInt(iProcedureTiming / 1000) + 5) ' Grace of 5 second Added to the ProcedureTiming
            End If
        End Sub

#End Region

    End Class
End Namespace
