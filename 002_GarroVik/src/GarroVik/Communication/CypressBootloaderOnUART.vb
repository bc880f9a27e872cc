' Sets up a serial port for a UART Cypress bootloader link and checks whether the bootloader
' answers. The instance overrides call shared helpers that take the port as a parameter.
' InitSerialInterface clears both buffers, then sets 19200 baud, even parity, 8 data bits, one
' stop bit, the timeouts and no port mode. IsOnline counts the device as present when ReadVersion
' succeeds. Both constructors set CommunicationLayerLIN to False after the base constructor has
' run, and every debug message carries this class's debug tag.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading

Namespace GarroVik.Communication
    ''' <summary>
    ''' Cypress Bootloader support for Touch 2 (PRO) with NXP MCUs
    ''' </summary>
    Public Class CypressBootloaderOnUART
        Inherits CypressBootloader

        ''' <summary>
        ''' Tag passed first to every Communication debug and trace call in this class, so its
        ''' output can be told apart from other classes.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "CYPRESSBLONUART"

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#Region " Constructors "
        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance)
            ' Set after MyBase.New, so False wins over any value the base constructor assigned.
            CommunicationLayerLIN = False
        End Sub

        Public Sub New(oSerialInterfaceInstance As IPortWrapper,
                       ByVal dInfoUpdate As System.Action(Of String),
                       ByVal dPercentageUpdate As System.Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
            CommunicationLayerLIN = False
        End Sub
#End Region

        Protected Overrides Function InitSerialInterface() As SCommunicationError
            ' Uses the instance's Serial port and its stored iTimeoutRead and iTimeoutWrite, not
            ' the shared defaults of 100 and 50.
            Return InitSerialInterface(Serial, iTimeoutRead, iTimeoutWrite)
        End Function

        Public Shared Function InitSerialInterface(oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = 100, Optional ByVal iWriteTimeout As Integer = 50) As SCommunicationError
            Try
                With oSerialPort
                    ' Both buffers are emptied before the line settings change, so leftover bytes
                    ' are not read as a reply under the new framing.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .BaudRate = 19200
                    .Parity = SerialPortWrapper.EParity.Even
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One
                    ' first call GET ID and pure Bootloader has the same timeout
                    .ReadTimeout = iReadTimeout  ' 2000 if "SET SES" is used
                    .WriteTimeout = iWriteTimeout
                    .ActivePortMode = IPortWrapper.EPortMode.NONE
                    ' Send/Receive Data as hexadecimal
                End With
            Catch e As System.Exception
                ' Any exception raised while setting up the port is logged at level -1 and
                ' returned as MAIN_INIT_SERIAL_OPEN with the exception attached. The caller gets
                ' an error value, not a thrown exception.
                ShowVerboseDebugMessage(e, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.MAIN_INIT_SERIAL_OPEN, e)
            End Try
            ' A default SCommunicationError is the success result; callers such as
            ' IsAlive(oSerial) test it with IsError.
            Return New SCommunicationError
        End Function

        Public Overrides Function IsAlive() As Boolean
            Return MyBase.IsAlive()
        End Function

        ''' <summary>
        ''' Shared probe for a bare port. It first reapplies the settings with the default timeouts
        ''' and returns False if that fails, then hands over to IsOnline.
        ''' </summary>
        Private Shared Function IsAlive(oSerial As IPortWrapper) As Boolean
            If (InitSerialInterface(oSerial).IsError) Then
                Return False
            End If
            Return IsOnline(oSerial)
        End Function

        Protected Overrides Function IsOnline() As Boolean

            Return IsOnline(Serial)
        End Function

        Private Shared Function IsOnline(oSerial As IPortWrapper) As Boolean

            ' SetSafetySystem()  should be called before
            Dim oRes As New SCommunicationError
            Dim v1 As New Version(0, 0)
            Dim v2 As New Version(0, 0)
            ' Presence rests only on ReadVersion returning without error. The versions read into
            ' v1 and v2 are thrown away.
            oRes = ReadVersion(oSerial, v1, v2)
            If Not oRes.IsError() Then Return True
            Return False
        End Function


        ''' <summary>
        ''' The override has no body, so no timeout change happens here, whatever iLinesToSend is.
        ''' </summary>
        Protected Overrides Sub SetCommunicationTimeout(iLinesToSend As Integer)
            ' nothing to do here for the DID communication
        End Sub


    End Class
End Namespace
