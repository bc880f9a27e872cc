' Carries PDP packages over a shared LIN port acting as a slave. Connect opens the port, switches
' it to slave mode, subscribes to received frames and sets one receive filter per ReceivePID;
' Disconnect undoes these steps. Outgoing packages are framed into eight bytes and handed to the
' port under the first SendPID. Parse converts in both directions between those frames and
' PDPObjects. SendPID and ReceivePID must be assigned before Connect, Disconnect or any send,
' because those methods read the arrays directly.
Namespace GarroVik.Communication

    Public Class PDPVirtualHandsetLIN
        Inherits PDPVirtualHandset

#Region "Variables"

        Private oPort As ISharedPortWrapperLIN

        ''' <summary>
        ''' A byte array since the LogicMaster can check multiple IDs,
        ''' but currently the DDM just checks one ID.
        ''' </summary>
        ''' <remarks></remarks>
        Private aSendPID As Byte()

        ''' <summary>
        ''' A byte array since the LogicMaster can check multiple IDs,
        ''' but currently the DDM just checks one ID.
        ''' </summary>
        ''' <remarks></remarks>
        Private aReceivePID As Byte()

#End Region

#Region "Properties"

        Public Property SendPID As Byte()
            Get
                Return aSendPID
            End Get
            Set(ByVal value As Byte())
                aSendPID = value
            End Set
        End Property

        Public Property ReceivePID As Byte()
            Get
                Return aReceivePID
            End Get
            Set(ByVal value As Byte())
                aReceivePID = value
            End Set
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Re-raises each SlaveReceivePackage frame as its PID and data bytes. Subscribers get the
        ''' raw data, not a parsed PDP object.
        ''' </summary>
        Public Event ReceivedPackage As Action(Of Byte, Byte())

        Private Sub ReceivedPackageFunc(ByVal sender As Object, ByVal e As LINEventArgs)

            RaiseEvent ReceivedPackage(e.PID, e.Data)

        End Sub

#End Region

#Region "Contructors"

        'LIN speed is always 19200 and Framesize always 8
        Public Sub New(ByVal oPort As ISharedPortWrapperLIN)

            Me.oPort = oPort

        End Sub

#End Region

#Region "Public Methods"

        Public Overrides Function Connect(ByVal ComPort As String) As SCommunicationError

            Dim b As SCommunicationError
            Dim s As New SCommunicationError(ECommunicationError.ucx_NONE)

            oPort.PortName = ComPort
            oPort.Open()

            If oPort.IsOpen = False Then
                Return New SCommunicationError(ECommunicationError.ucx_eComPortOpen)
            End If

            ' If SwitchMode reports an error, Close is called before returning, so a failed mode
            ' switch does not leave the port held open.
            s = oPort.SwitchMode(oPort, ISharedPortWrapperLIN.enumLINType.LIN_Slave)
            If s.IsError = True Then
                oPort.Close()
                Return s
            End If

            'Delay for wake up master or saveguard for synching
            System.Threading.Thread.Sleep(500)

            ' The handler is attached before the filters are set.
            AddHandler oPort.SlaveReceivePackage, AddressOf ReceivedPackageFunc

            For Each bPid As Byte In ReceivePID

                ' Stops at the first failing filter and returns its error. Filters, handler and
                ' port are released through Disconnect first.
                s = oPort.SetFilter(bPid)
                If s.IsError = True Then
                    Disconnect()
                    Exit For
                End If

            Next

            ' The result is ucx_NONE when the port opened, the mode switch worked and every filter
            ' was set. An empty ReceivePID array also gives ucx_NONE.
            b = s

            Return b

        End Function

        Public Overrides Function Disconnect() As SCommunicationError

            ' Clears a filter for every ReceivePID, even when Connect stopped early. It always
            ' reports ucx_NONE, and errors from ClearFilter or Close are not passed back.
            For Each bPid As Byte In ReceivePID
                oPort.ClearFilter(bPid)
            Next

            RemoveHandler oPort.SlaveReceivePackage, AddressOf ReceivedPackageFunc

            Dim bIsOpen As Boolean = oPort.IsOpen
            oPort.Close()

            Return New SCommunicationError(ECommunicationError.ucx_NONE)

        End Function

        ''' <summary>
        ''' One generator, seeded from the current millisecond, supplies byte 0 of every frame built
        ''' by SendCommand and Parse.
        ''' </summary>
        Private oRandom As New Random(DateTime.Now.Millisecond)
        Protected Overrides Function SendCommand(ByVal aData As Byte()) As SCommunicationError

            ' Frame layout: byte 0 is random (Next(0, 255) yields 0 to 254), byte 1 is left at
            ' zero, and bytes 2 to 7 hold the six-byte PDP package. A package longer than six
            ' bytes makes Array.Copy throw; a shorter one leaves trailing zeros.
            Dim aCommand(7) As Byte

            aCommand(0) = CByte(oRandom.Next(0, 255))
            Array.Copy(aData, 0, aCommand, 2, aData.Length)
            ' Only the first SendPID is used.
            oPort.AddSendPackageToDevice(aSendPID(0), aCommand)
            Return New SCommunicationError(ECommunicationError.ucx_NONE)

        End Function

        Public Overrides Function SendRAW(ByVal aPID As Byte(), ByVal aData As Byte()) As SCommunicationError

            Dim aCMD(7) As Byte

            ' Unlike SendCommand, the data goes to offset 0 with no random or zero prefix. The
            ' caller supplies the whole frame of up to eight bytes, and shorter data is
            ' zero-padded.
            Array.Copy(aData, 0, aCMD, 0, aData.Length)

            oPort.AddSendPackageToDevice(aPID(0), aCMD)

            Return New SCommunicationError(ECommunicationError.ucx_NONE)

        End Function

        Public Sub StopCommandExecution()

            StopCommandExecution(aSendPID)

        End Sub

        Public Sub StopCommandExecution(ByVal aPID As Byte())

            ' Only aPID(0) is removed, matching the single PID that frames are added under.
            oPort.RemoveSendPackageToDevice(aPID(0))

        End Sub

        Public Sub WakeUpMaster()

            oPort.WakeUpMaster()

        End Sub

        Public Overrides Function Parse(ByVal aData() As Byte) As Object

            Dim oRet As Object
            Dim aTemp(5) As Byte

            ' An eight-byte frame is read from offset 2, as SendCommand lays it out, and a bare
            ' six-byte package is used as it is. Any other length returns a message string instead
            ' of an object.
            If aData.Length = 8 Then
                Array.Copy(aData, 2, aTemp, 0, 6)
            ElseIf aData.Length = 6 Then
                Array.Copy(aData, 0, aTemp, 0, 6)
            Else
                Return "Wrong size of packges! (8 or 6 bytes!)"
            End If

            oRet = PDPVirtualHandset.ParseRaw(aTemp)

            Return oRet

        End Function

        ''' <summary>
        ''' Builds the same eight-byte frame as SendCommand without sending it. Each call gets a
        ''' fresh random byte 0.
        ''' </summary>
        Public Overrides Function Parse(ByVal PDPObject As PDPObjects.PDPCommand) As Byte()

            Dim aData() As Byte = PDPObject.RawPackage
            Dim aCommand(7) As Byte

            aCommand(0) = CByte(oRandom.Next(0, 255))
            Array.Copy(aData, 0, aCommand, 2, aData.Length)

            Return aCommand

        End Function

#End Region

    End Class

End Namespace
