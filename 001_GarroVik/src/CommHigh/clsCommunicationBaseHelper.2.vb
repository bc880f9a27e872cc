' Holds the state of one link to a control box: a lazily created Communication object, port and
' connection settings, image byte arrays, flashers, and a locked list of connected control box
' info that is refilled with one fresh entry whenever it would be empty. A private probe
' SerialPort lets checkIsCOMPortUsed test whether another process holds a COM port, and it is
' closed again after every probe.
Imports System.IO.Ports
Namespace CommHigh
    Public Class clsCommunicationBaseHelper

        Private oComm As Communication.Communication
        Private lstConnectedControlboxInfo As New List(Of clsConnectedControlboxInfo)

        Private WithEvents oSerialNet As System.IO.Ports.SerialPort

        Friend Const C_DEFAULT_COMPORT As String = "COM1"
        Friend Const C_USB_HID_NAME As String = "USB0"

        Friend Property CommHigh As clsCommHigh = Nothing
        ''' <summary>
        ''' CommHigh must be set here because createNewConnectedControlboxInfo reads its
        ''' SessionData.
        ''' </summary>
        Friend Sub New(oCommHigh As clsCommHigh) ' << This gives you access to CommHigh
            Me.CommHigh = oCommHigh
        End Sub

        ''' <summary>
        ''' Reading this never yields Nothing: after it is set to Nothing, the next read builds a
        ''' new Communication object.
        ''' </summary>
        Public Property CBCommunicationObject As Communication.Communication
            Get
                If oComm Is Nothing Then
                    oComm = New Communication.Communication
                End If
                Return oComm
            End Get
            Set(value As Communication.Communication)
                oComm = value
            End Set
        End Property

        Public Property SwitchingCOMPort As Boolean

        Public Property ArquiredSystemPortsHandler As New SortedList(Of String, String)

        Public Property COMPorts As String() = {}
        Public ReadOnly Property IsCOMPortOpen As Boolean
            Get
                If Not CBCommunicationObject Is Nothing Then
                    Return CBCommunicationObject.PortIsOpen
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property COMPort As String = C_DEFAULT_COMPORT
        Public Property DontOpenCOMPort As Boolean

        Public Property IsUSB2LogicDriveConverterConnected As Boolean
        ''' <summary>
        ''' True only when the wrapped port reports the Ethernet port type.
        ''' </summary>
        Public ReadOnly Property IsLOGIClinkAdapterConnected As Boolean
            Get
                Return Not CBCommunicationObject Is Nothing AndAlso
                   Not CBCommunicationObject.SerialPort Is Nothing AndAlso
                   CBCommunicationObject.SerialPort.PortType = Communication.IPortWrapper.EPortType.Ethernet
            End Get
        End Property
        Public Property IsUSBHIDConnection As Boolean

        Public Enum enConnectionType
            COM_PORT
            USB_HID
        End Enum

        Public Property ConnectionType As enConnectionType = enConnectionType.COM_PORT


        ''' <summary>
        ''' The lock is Shared, so it serialises list access across every helper instance, not just
        ''' this one.
        ''' </summary>
        Private Shared ReadOnly oConnCBInfoPadLock As New Object
        Friend Property ConnectedControlboxInfoList As List(Of clsConnectedControlboxInfo)
            Get
                SyncLock oConnCBInfoPadLock
                    ' The getter calls createNewConnectedControlboxInfo while already holding the
                    ' lock; this works because SyncLock lets the same thread enter again.
                    If lstConnectedControlboxInfo Is Nothing OrElse lstConnectedControlboxInfo.Count = 0 Then
                        createNewConnectedControlboxInfo()
                    End If
                    Return lstConnectedControlboxInfo
                End SyncLock
            End Get
            Set(value As List(Of clsConnectedControlboxInfo))
                SyncLock oConnCBInfoPadLock
                    ' An empty or Nothing list is never stored; it is replaced by a new one-entry
                    ' list instead.
                    If Not value Is Nothing AndAlso value.Count > 0 Then
                        lstConnectedControlboxInfo = value
                    Else
                        createNewConnectedControlboxInfo()
                    End If
                End SyncLock
            End Set
        End Property

        Public Sub createNewConnectedControlboxInfo()
            SyncLock oConnCBInfoPadLock
                lstConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)( _
                    {New clsConnectedControlboxInfo(New Communication.ControlBox, Me.CommHigh.SessionData)} _
                )
            End SyncLock
        End Sub


        Public Property EpromImage() As Byte()
        Public Property AdaptiveImage() As Byte()
        Public Property FactoryImage() As Byte()
        Public Property LCLImage() As Byte()
        Public Property DongleDataImage() As Byte()

        Public Property Flasher As New List(Of FlashTool.IFlasher)


        ''' <summary>
        ''' Returns False for the port this helper already has open, so its own connection does not
        ''' count as busy.
        ''' </summary>
        Friend Function checkIsCOMPortUsed(strCOMPort As String) As Boolean
            Dim bIsPortInUse As Boolean = True
            If Me.CBCommunicationObject.PortName = strCOMPort AndAlso
                Me.CBCommunicationObject.PortIsOpen Then Return False
            ' Names that do not start with "COM" in any case, such as C_USB_HID_NAME "USB0", are
            ' reported as free without probing.
            If Not strCOMPort.ToUpper.StartsWith("COM") Then Return False

            If oSerialNet Is Nothing Then
                oSerialNet = New System.IO.Ports.SerialPort
            End If

            Dim oStream As System.IO.Stream = Nothing
            Try
                ' Example: a free "COM3" opens without error, bIsPortInUse stays False and the
                ' function returns False; if another process holds it, Open throws
                ' UnauthorizedAccessException and the result is True.
                oSerialNet.PortName = strCOMPort
                bIsPortInUse = oSerialNet.IsOpen
                If Not bIsPortInUse Then oSerialNet.Open()
                If oSerialNet.IsOpen Then oStream = oSerialNet.BaseStream
            Catch ex As ObjectDisposedException
                bIsPortInUse = True
            Catch ex As UnauthorizedAccessException
                bIsPortInUse = True
            Catch ex As Exception
                bIsPortInUse = True
            Finally
                ' Both closes run in their own Try blocks, so a failure while closing the stream
                ' cannot stop the port itself from being closed.
                Try
                    If Not oStream Is Nothing Then oStream.Close()
                Catch ex As Exception
                End Try
                Try
                    oSerialNet.Close()
                Catch ex As ObjectDisposedException
                Catch ex As UnauthorizedAccessException
                Catch ex As Exception
                End Try
            End Try
            Return bIsPortInUse
        End Function
        ''' <summary>
        ''' Serial errors raised by the probe port are received here and ignored.
        ''' </summary>
        Protected Sub oSerialNetDisposed(sender As Object, e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles oSerialNet.ErrorReceived
        End Sub

    End Class


End Namespace
