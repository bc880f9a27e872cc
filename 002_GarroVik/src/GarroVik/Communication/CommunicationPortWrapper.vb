Imports GarroVik.Communication.USBClassLibrary

Namespace GarroVik.Communication
    ''' <summary>
    ''' Ports need to be Classifiable (inherit from IComparable, IComparer).
    ''' Two ports can be of the same type and port but differ in their unique identifiers.
    ''' Port implementations that have more detailed information of their unique identifier 
    ''' where the port name contains only the device address can derive from these.
    ''' </summary>
    Public Class CommunicationPortWrapper
        Implements System.IComparable(Of String), IComparable, IComparer(Of String), USBClassLibrary.IPort

        Private sPortName As String = ""
        Private sUniqueIdentifier As String = ""
        ''' <summary>
        ''' Without a Tag the wrapper reports PortType SERIAL. These constructors are Friend, so
        ''' outside code gets instances only from the factory methods.
        ''' </summary>
        Friend Sub New(sPortName As String, sUniqueIdentifier As String)
            Me.sPortName = sPortName
            Me.sUniqueIdentifier = sUniqueIdentifier
        End Sub
        Friend Sub New(sPortName As String, sUniqueIdentifier As String, oPort As USBClassLibrary.IPort)
            Me.sPortName = sPortName
            Me.sUniqueIdentifier = sUniqueIdentifier
            Me.Tag = oPort
        End Sub
        Public Shared Function GetPortWrapperFromAddress(portName As String, portAddress As Byte(), usbPort As UsbSerialPort) As CommunicationPortWrapper
            Dim oWrapper As CommunicationPortWrapper = Nothing
            ' The LOGIC link prefixes must be tested before the plain LIN branch, because "LIN-LL"
            ' also starts with "LIN".
            If portName.ToUpper.StartsWith("USB-LL".ToUpper) Or portName.ToUpper.StartsWith("LIN-LL".ToUpper) Then
                Dim sDeviceAsEmbeddedName As String = portName
                Dim sSerialNumberAsHex As String = ""
                Dim sUniqueIdentifier As String = ""
                If portName.ToUpper.StartsWith("LIN-LL".ToUpper) Then
                    ' For LOGIC link names the wrapper's PortName is the name built from portName
                    ' and portAddress, not portName itself.
                    sDeviceAsEmbeddedName = LOGIClink_TunnelWrapper.GetDeviceName(portName, portAddress)
                    sSerialNumberAsHex = LOGIClink_TunnelWrapper.GetDeviceAddressAsHex(sDeviceAsEmbeddedName)
                    ' LIN-LL and USB-LL identifiers parsed from the same address differ only by
                    ' their prefix, so the two kinds never compare equal.
                    sUniqueIdentifier = "LIN-LL".ToUpper & LOGIClink_PortWrapper.GetParsedAddress(sSerialNumberAsHex)
                ElseIf portName.ToUpper.StartsWith("USB-LL".ToUpper) Then
                    sDeviceAsEmbeddedName = LOGIClink_PortWrapper.GetDeviceName(portName, portAddress)
                    sSerialNumberAsHex = LOGIClink_PortWrapper.GetDeviceAddressAsHex(sDeviceAsEmbeddedName)
                    sUniqueIdentifier = "USB-LL".ToUpper & LOGIClink_PortWrapper.GetParsedAddress(sSerialNumberAsHex)
                Else
                    sUniqueIdentifier = portName
                End If
                ' With no usbPort the condition is Nothing, so no wrapper is built here and the
                ' plain COM fallback applies.
                If usbPort?.SerialNumber.Equals(sSerialNumberAsHex) Then
                    oWrapper = New CommunicationPortWrapper(sDeviceAsEmbeddedName, sUniqueIdentifier, usbPort)
                End If
            ElseIf portName.ToUpper.StartsWith("LIN".ToUpper) Then
                ' no need to extract the address of the LIN port
                ' as lin ports can only be connected to one Bus, 
                ' contrary to LOGIC LINk
                If usbPort IsNot Nothing Then
                    oWrapper = New CommunicationPortWrapper(portName.ToUpper, portName.ToUpper, usbPort)
                End If
            ElseIf portName.ToUpper.StartsWith("DMS-PCIA".ToUpper) Or portName.ToUpper.StartsWith("USNIFF".ToUpper) Then
                ' no need to extract the address of the CAN ports
                ' as CAN ports can only be connected to one Bus, 
                ' contrary to LOGIC LINk
                Dim sTunnelPrefix As String = ""
                If portName.ToUpper.StartsWith("DMS-PCIA".ToUpper) Then
                    sTunnelPrefix = "DMS-PCIA".ToUpper
                ElseIf portName.ToUpper.StartsWith("USNIFF".ToUpper) Then
                    sTunnelPrefix = "USNIFF".ToUpper
                End If

                If usbPort IsNot Nothing Then
                    oWrapper = New CommunicationPortWrapper(portName.ToUpper, portName.ToUpper, usbPort)
                End If
            Else
                Try
                    If usbPort IsNot Nothing Then
                        Select Case usbPort.Product
                            Case ESubType.BABYLIN
                                ' Renaming the COM name to the adapter prefix lets a later lookup
                                ' by name reach the matching branch. For example, COM4 becomes
                                ' LIN4, and the LIN branch maps LIN4 back to COM4.
                                portName = portName.ToUpper.Replace("COM", "LIN")
                            Case ESubType.CHANTAL
                                portName = portName.ToUpper.Replace("COM", "DMS-PCIA")
                            Case ESubType.USNIFF
                                portName = portName.ToUpper.Replace("COM", "USNIFF")
                        End Select
                        oWrapper = New CommunicationPortWrapper(portName.ToUpper, portName.ToUpper, usbPort)
                    End If
                Catch ex As Exception
                    oWrapper = Nothing
                End Try
            End If

            ' Every path returns a wrapper, never Nothing. An unmatched name becomes an
            ' upper-cased plain COM port.
            If oWrapper Is Nothing Then
                oWrapper = New CommunicationPortWrapper(portName.ToUpper, portName.ToUpper, New PlainCOMPort(portName.ToUpper))
            End If

            Return oWrapper
        End Function
        Public Shared Function GetPortWrapper(portName As String, usbPort As UsbSerialPort) As CommunicationPortWrapper
            ' The single port goes into a one-item list with an empty sorted list, so the
            ' multi-device disambiguation below never runs for this overload.
            Return GetPortWrapper(portName, New List(Of USBClassLibrary.UsbSerialPort) From {usbPort}, New SortedList(Of String, String))
        End Function
        Public Shared Function GetPortWrapper(portName As String, usbPorts As List(Of UsbSerialPort), liSortedPortList As SortedList(Of String, String)) As CommunicationPortWrapper
            Dim sPortName As String = portName
            Dim oWrapper As CommunicationPortWrapper = Nothing
            ' The LOGIC link prefixes must be tested before the plain LIN branch, because "LIN-LL"
            ' also starts with "LIN".
            If sPortName.ToUpper.StartsWith("USB-LL".ToUpper) Or sPortName.ToUpper.StartsWith("LIN-LL".ToUpper) Then
                Dim sSerialNumberAsHex As String = ""
                Dim sUniqueIdentifier As String = ""
                If sPortName.ToUpper.StartsWith("LIN-LL".ToUpper) Then
                    ' name is LIN-LL-12345678
                    sSerialNumberAsHex = LOGIClink_TunnelWrapper.GetDeviceAddressAsHex(sPortName)
                    sUniqueIdentifier = "LIN-LL".ToUpper & LOGIClink_PortWrapper.GetParsedAddress(sSerialNumberAsHex)
                ElseIf sPortName.ToUpper.StartsWith("USB-LL".ToUpper) Then
                    ' name is USB-LL-12345678
                    sSerialNumberAsHex = LOGIClink_PortWrapper.GetDeviceAddressAsHex(sPortName)
                    sUniqueIdentifier = "USB-LL".ToUpper & LOGIClink_PortWrapper.GetParsedAddress(sSerialNumberAsHex)
                Else
                    sUniqueIdentifier = sPortName
                End If
                For Each item As USBClassLibrary.IPort In usbPorts
                    Dim usbPort As UsbSerialPort = TryCast(item, UsbSerialPort)
                    ' The first device whose serial number equals the hex address wins. Both inner
                    ' branches stop there and differ only in which name the wrapper keeps.
                    If usbPort?.SerialNumber.Equals(sSerialNumberAsHex) Then
                        If usbPort.PortName.Equals(sPortName) Then
                            ' the order of the serial numbers and the com ports should be equal
                            ' or just take not the com port from the item but from the call param
                            oWrapper = New CommunicationPortWrapper(usbPort.PortName, sUniqueIdentifier, item)
                            Exit For
                        Else
                            ' however, just to be on the safe side, put the requested com port
                            ' but the risk is, that the unique identifier and the usb port are not in
                            ' the same logic link
                            oWrapper = New CommunicationPortWrapper(sPortName, sUniqueIdentifier, item)
                            Exit For
                        End If
                    End If
                Next
            ElseIf sPortName.ToUpper.StartsWith("LIN".ToUpper) Then
                ' If no port matches, First throws instead of returning Nothing. The Catch then
                ' leaves oWrapper Nothing, and the plain COM fallback below applies. A Nothing
                ' entry in usbPorts also throws here, on t.PortName, and ends the same way.
                Try
                    ' in some situations, the Where statement threw an exception 
                    ' with "Object reference not set to an instance of an object"
                    ' I can not reproduce this
                    ' it was something with the "where" for more than one item?
                    Dim v As USBClassLibrary.UsbSerialPort = usbPorts _
                        .Where(Function(t) t.PortName.Trim.ToUpper.Equals(sPortName.Trim.ToUpper.Replace("LIN".ToUpper, "COM".ToUpper), StringComparison.InvariantCultureIgnoreCase)) _
                        .First
                    If v IsNot Nothing Then
                        oWrapper = New CommunicationPortWrapper(sPortName.ToUpper, sPortName.ToUpper, v)
                    End If
                Catch ex As Exception
                    oWrapper = Nothing
                End Try
            ElseIf sPortName.ToUpper.StartsWith("DMS-PCIA".ToUpper) Or sPortName.ToUpper.StartsWith("USNIFF".ToUpper) Then
                Dim sTunnelPrefix As String = ""
                If sPortName.ToUpper.StartsWith("DMS-PCIA".ToUpper) Then
                    sTunnelPrefix = "DMS-PCIA".ToUpper
                ElseIf sPortName.ToUpper.StartsWith("USNIFF".ToUpper) Then
                    sTunnelPrefix = "USNIFF".ToUpper
                End If
                Try
                    ' in some situations, the Where statement threw an exception 
                    ' with "Object reference not set to an instance of an object"
                    ' I can not reproduce this
                    ' it was something with the "where" for more than one item?
                    Dim v As USBClassLibrary.UsbSerialPort = usbPorts _
                        .Where(Function(t) t.PortName.Trim.ToUpper.Equals(sPortName.Trim.ToUpper.Replace(sTunnelPrefix, "COM".ToUpper), StringComparison.InvariantCultureIgnoreCase)) _
                        .First
                    If v IsNot Nothing Then
                        oWrapper = New CommunicationPortWrapper(sPortName.ToUpper, sPortName.ToUpper, v)
                    End If
                Catch ex As Exception
                    oWrapper = Nothing
                End Try
            Else
                Try
                    Dim w As IEnumerable(Of USBClassLibrary.UsbSerialPort) = usbPorts _
                        .Where(Function(t) t.PortName.Trim.ToUpper.Equals(sPortName.Trim.ToUpper, StringComparison.InvariantCultureIgnoreCase))
                    If w IsNot Nothing Then
                        If w.Count > 0 Then
                            Dim v As USBClassLibrary.UsbSerialPort = w.First
                            ' Several devices can report the same COM name. The saved port list is
                            ' only consulted when it already holds this name.
                            If w.Count > 1 Then
                                ' more than one port
                                ' check if we have already connected and therefore some port information available
                                If liSortedPortList?.ContainsKey(v.PortName) Then
                                    ' portname is used by the first one of these devices; but maybe that is the wrong one...
                                    Dim serial As String = ""
                                    Dim vid As String = ""
                                    Dim regUSBName As String = ""
                                    ' if the device was dis-and re-connected, the sort order will not be the same
                                    ' as in the SortedPortList.
                                    ' Determine the correct device from the saved list using the VID and the Product ID
                                    If USBClassLibrary.UsbSerialPort.GetSerialNumberFromRegistryName(liSortedPortList(v.PortName), serial, vid, regUSBName) Then
                                        v = w.First(Function(t) t.VID.Equals(vid))
                                    End If
                                End If
                            End If
                            If (v IsNot Nothing) Then
                                ' check if the port is a native LIN port
                                Select Case v.Product
                                    ' Renaming the COM name to the adapter prefix lets a later
                                    ' lookup by name reach the matching branch. For example, COM7
                                    ' becomes USNIFF7, and the CAN branch maps USNIFF7 back to
                                    ' COM7.
                                    Case ESubType.BABYLIN
                                        sPortName = sPortName.ToUpper.Replace("COM", "LIN")
                                    Case ESubType.CHANTAL
                                        sPortName = sPortName.ToUpper.Replace("COM", "DMS-PCIA")
                                    Case ESubType.USNIFF
                                        sPortName = sPortName.ToUpper.Replace("COM", "USNIFF")
                                End Select
                                oWrapper = New CommunicationPortWrapper(sPortName.ToUpper, sPortName.ToUpper, v)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    oWrapper = Nothing
                End Try

            End If

            ' Every path returns a wrapper, never Nothing. An unmatched name becomes an
            ' upper-cased plain COM port.
            If oWrapper Is Nothing Then
                oWrapper = New CommunicationPortWrapper(sPortName.ToUpper, sPortName.ToUpper, New PlainCOMPort(sPortName.ToUpper))
            End If

            Return oWrapper
        End Function
        ''' <summary>
        ''' This could contain the Port Number or the Serial Number or any other unique value
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property PortName As String
            Get
                Return sPortName
            End Get
        End Property
        ''' <summary>
        ''' This should contain a unique number, like the GUID of the Logic Cable or the serial number of the adapter
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property UniqueIdentifier As String
            Get
                ' An empty identifier falls back to PortName, so a wrapper built with "" still has
                ' a usable identifier.
                If sUniqueIdentifier.Equals(String.Empty) Then Return PortName Else Return sUniqueIdentifier
            End Get
        End Property

        Public ReadOnly Property PortType As EPortType Implements IPort.PortType
            Get
                ' A wrapper without an IPort in Tag reports SERIAL. Otherwise the type comes from
                ' the wrapped port.
                If Tag IsNot Nothing AndAlso TypeOf (Tag) Is IPort Then Return CType(Tag, IPort).PortType Else Return EPortType.SERIAL
            End Get
        End Property

        ''' <summary>
        ''' Generic object for something
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public Property Tag As Object = Nothing Implements USBClassLibrary.IPort.Tag
        Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
            Dim sPortWrapper As CommunicationPortWrapper = TryCast(obj, CommunicationPortWrapper)
            If sPortWrapper Is Nothing Then
                ' Nothing and any object that is not a CommunicationPortWrapper compare as equal
                ' (0) to this wrapper.
                Return 0
            Else
                Return Compare(UniqueIdentifier, sPortWrapper.UniqueIdentifier)
            End If
        End Function
        Public Function CompareTo(other As String) As Integer Implements System.IComparable(Of String).CompareTo
            ' A string is compared against the unique identifier, not against the port name.
            Return Compare(Me.UniqueIdentifier, other)
        End Function
        Public Function Compare(x As String, y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare
            ' String.CompareTo compares by the current culture, not ordinally, and throws if x is
            ' Nothing. So ordering of identifiers can change with the thread culture.
            Return x.CompareTo(y)
        End Function
        Public Overloads Function ToFullString() As String
            Return Me.PortType.ToString & ": " & Me.PortName.ToString & " " & Me.UniqueIdentifier.ToString
        End Function
        Public Overrides Function ToString() As String
            ' Only the port name is shown, so two wrappers with the same name but different
            ' identifiers print alike. ToFullString includes type and identifier.
            Return Me.PortName.ToString
        End Function

    End Class
End Namespace
