' Lets the handset layer drive a virtual handset through an XCP control box rather than a serial
' port. Connect ignores its port argument and connects the XCP device, retrying on failure.
' Disconnect and IsAlive hand off to that same device. SendHandsetCommand puts the ECU debug
' string command byte in front of each handset command and sends it one of two ways, chosen by
' UseXcpDaqWhileDriving. XCPDAQDevice must be assigned before any of these calls.
Imports System.ComponentModel
Imports System.Threading
Imports GarroVik.Communication.VerboseDebugging


Namespace GarroVik.Communication
    <EditorBrowsable(EditorBrowsableState.Always)>
    Partial Public Class clsDORTERIOVirtualHandsetXCP
        Inherits DORTERIOVirtualHandset

        ''' <summary>
        ''' Source tag that every logging and trace helper below passes to VerboseDebugging.
        ''' </summary>
        Private Shared ReadOnly C_DEBUG_NAME As String = "LDPVHSXCP"

        ''' <summary>
        ''' Each helper adds C_DEBUG_NAME and forwards its arguments unchanged to the matching
        ''' VerboseDebugging overload.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)

            VerboseDebugging.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)

        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)

            VerboseDebugging.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)

        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As System.Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)

            VerboseDebugging.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)

        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)

            VerboseDebugging.ShowTraceMessage(C_DEBUG_NAME, s)

        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)

            VerboseDebugging.ShowTraceMessage(C_DEBUG_NAME, s, b)

        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As System.Exception, ByVal s As String)

            VerboseDebugging.ShowTraceMessage(C_DEBUG_NAME, e, s)

        End Sub

        ''' <summary>
        ''' Connect and Disconnect DirectCast this to ControlBoxXCP, so the assigned object must be
        ''' of that type for those calls to succeed.
        ''' </summary>
        Public Property XCPDAQDevice As UnknownXCPControlbox
            Get
                Return oXCPDAQDevice
            End Get
            Set(ByVal value As UnknownXCPControlbox)
                oXCPDAQDevice = value
            End Set
        End Property

        Public Overrides Property DisplayDigits As Integer
            Get
                Return _DisplayDigits
            End Get
            Set(ByVal value As Integer)
                _DisplayDigits = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False because traffic goes over the XCP device, not a serial protocol.
        ''' </summary>
        Public Overrides ReadOnly Property ProtocolSerial As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Leaves XCPDAQDevice as Nothing, so IsAlive returns False and SendHandsetCommand reports
        ''' Disconnect until a device is assigned.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal oXCPDevice As UnknownXCPControlbox, ByVal UseXcpDaqWhileDriving As Boolean)
            Me.XCPDAQDevice = oXCPDevice
            Me.UseXcpDaqWhileDriving = UseXcpDaqWhileDriving
        End Sub

        Friend Function ConnectXCPDAQDevice() As SCommunicationError
            Dim uError As New SCommunicationError(ECommunicationError.Success)

            '================================================================================
            ' Init XCP Connection (Connect)
            XCPDAQDevice.ConnectMode = ControlBoxXCP.EnumConnectMode.Normal
            ' Makes up to four attempts with a 100 ms pause after each failure, so at most 400 ms
            ' is spent sleeping; the error from the last attempt is returned.
            For i As Integer = 0 To 3
                uError = DirectCast(XCPDAQDevice, ControlBoxXCP).Connect()
                If Not uError.IsError Then Exit For
                Thread.Sleep(100)
            Next
            ' The mode is set back to UserDefined whether or not any attempt connected.
            XCPDAQDevice.ConnectMode = ControlBoxXCP.EnumConnectMode.UserDefined
            Return uError

        End Function

        ''' <summary>
        ''' ComPort is not used, because the XCP device already defines the link.
        ''' </summary>
        Public Overrides Function Connect(ByVal ComPort As String) As SCommunicationError
            Return ConnectXCPDAQDevice()
        End Function

        Public Overrides Function Disconnect() As SCommunicationError
            Try
                ' Any exception here, including one from the cast, is caught and returned as a
                ' SendData error with the exception attached.
                Return DirectCast(XCPDAQDevice, ControlBoxXCP).Disconnect()
            Catch ex As System.Exception
                Return New SCommunicationError(ECommunicationError.SendData, ex)
            End Try
        End Function

        ''' <summary>
        ''' Returns False when no device is assigned instead of throwing.
        ''' </summary>
        Public Function IsAlive(SendWakeUpBurst As Boolean) As Boolean
            Dim Result As Boolean = False
            If Not XCPDAQDevice Is Nothing Then
                Result = XCPDAQDevice.IsAlive(SendWakeUpBurst)
            End If
            Return Result
        End Function


        ''' <summary>
        ''' Sends the defined handset command to the Virtual Handset
        ''' </summary>
        ''' <param name="aDataToSend">Datas which are sended</param>
        ''' <returns>SCommunicationError</returns>
        Protected Overrides Function SendHandsetCommand(ByVal aDataToSend() As Byte) As SCommunicationError
            Dim uError As New SCommunicationError(ECommunicationError.Success)
            ' One-byte buffer that only fills the receive argument; its contents are never read.
            Dim aReceiveData() As Byte = {0} 'Not used
            If Not XCPDAQDevice Is Nothing Then
                ' Modify the Command to use the ECU DEBUG STRING
                Dim aNewCommandBuffer(aDataToSend.Length) As Byte
                aNewCommandBuffer(0) = CByte(EXCPDAQCommands.CMD_ECU_DEBUG_STRING)
                System.Array.Copy(aDataToSend, 0, aNewCommandBuffer, 1, aDataToSend.Length)

                If UseXcpDaqWhileDriving Then
                    ' Not all XCP-Controlboxes are able to send debugstrings without wait for answer  -> must use Data Transfer
                    XCPDAQDevice.DontClearBuffer = True
                    uError = XCPDAQDevice.TransferDataTransferDataTimeoutWait(aNewCommandBuffer, aReceiveData, 0)
                    XCPDAQDevice.DontClearBuffer = False
                Else
                    uError = XCPDAQDevice.TransferData(aNewCommandBuffer, aReceiveData, 1)
                End If
            Else
                ' Without a device nothing is sent, and a Disconnect error is returned.
                uError = New SCommunicationError(ECommunicationError.Disconnect)
            End If
            Return uError
        End Function

    End Class
End Namespace
