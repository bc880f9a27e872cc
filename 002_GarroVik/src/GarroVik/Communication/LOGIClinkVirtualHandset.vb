' Drives a handset-interface device through the LOGIClinkAPI library. Connect finds a device
' address in one of two ways: by parsing a serial-number string, or by resetting the device and
' scanning for handset-interface devices. It then connects and installs the library's handset
' callbacks. The drive, S0, move-to and height methods each forward one call to the library
' instance, and a nonzero ll_status_t becomes a LOGIClinkError result. Height and error handlers
' are attached to the library instance itself, so they stay attached until they are deregistered.
Imports LOGIClinkAPINet

Namespace GarroVik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class LOGIClinkVirtualHandset

    Public Const C_PORTNAME_PREFIX As String = "LOGICLINKHS"
    ''' <summary>
    ''' Filled only during a scan in Connect. It maps generated names such as LOGICLINKHS0 to the ID
    ''' bytes the scan callback reports, and it is recreated on every scan, so names from earlier
    ''' scans are dropped.
    ''' </summary>
    Private dicDetectedLOGIClink As Dictionary(Of String, Byte())

    ''' <summary>
    ''' Fetched from getInstance on every access rather than stored in a field.
    ''' </summary>
    Private ReadOnly Property LOGIClink As LOGIClinkAPI
        Get
            Return LOGIClinkAPI.getInstance
        End Get
    End Property

    Private Address(0) As Byte
    ''' <summary>
    ''' Set only by Connect, to true when the library returned status 0, and cleared by Disconnect.
    ''' The drive and height methods do not check it.
    ''' </summary>
    Private bConnected As Boolean = False
    Public ReadOnly Property Connected As Boolean
        Get
            Return Me.bConnected
        End Get
    End Property



    Public Sub New()
    End Sub

    ''' <summary>
    ''' A string containing ':' or '-' is treated as a serial number. Any other string is treated as
    ''' a name produced by the scan that this call runs.
    ''' </summary>
    Public Function Connect(ByVal ComPort As String) As SCommunicationError
        Dim b As SCommunicationError
        Dim st As ll_status_t = ll_status_t.LL_SUCCESS
        Dim adress() As Byte

        If (ComPort.Contains(":") OrElse ComPort.Contains("-")) Then
            ' The first six characters (the length of "USB-LL") are dropped whatever they are, and
            ' each remaining part is read as a hex byte. For example, "USB-LL0A:1B" gives {&H0A,
            ' &H1B}. A part that is not valid hex makes Convert.ToByte throw a FormatException.
            Dim SerialNumberStr() As String = ComPort.Remove(0, "USB-LL".Length).Split(":"c, "-"c)
            ReDim adress(SerialNumberStr.Length - 1)
            For idx = 0 To SerialNumberStr.Length - 1
                adress(idx) = Convert.ToByte(SerialNumberStr(idx), 16)
            Next
        Else 'COM9X format


            ' A fresh dictionary, so names are numbered from zero for this scan only.
            ' Ll_ScanCBEvent adds to it while it is registered.
            dicDetectedLOGIClink = New Dictionary(Of String, Byte())

            ' 1. step: reset the device
            st = LOGIClink.ResetDevice(ll_intf.LL_HS)

            System.Threading.Thread.Sleep(10)
            ' 2. step: register callback for scan results
            LOGIClink.RegisterScanCallback(AddressOf Ll_ScanCBEvent)

            ' 3. step: start the scan
            st = LOGIClink.Scan()
            System.Threading.Thread.Sleep(10)
            ' 4. step: deregister callback again
            LOGIClink.DeregisterScanCallback(AddressOf Ll_ScanCBEvent)

            'return result
            If dicDetectedLOGIClink.Keys.Count Then
                ' The name must be non-empty and match a key created during this scan, for example
                ' "LOGICLINKHS0" for the first handset-interface result.
                If (ComPort.Length AndAlso dicDetectedLOGIClink.ContainsKey(ComPort)) Then
                    adress = dicDetectedLOGIClink(ComPort)
                Else
                    Return New SCommunicationError(ECommunicationError.ucx_eComPortNotFound)
                End If

            Else
                Return New SCommunicationError(ECommunicationError.ucx_eNoPortDetected)
            End If
        End If

        ' The serial-number branch always yields at least one byte. So ucx_eNoDeviceAddress can
        ' only come from a scan entry whose ID is empty.
        If adress.Length Then
            st = LOGIClink.Connect(ll_intf.LL_HS, adress)
            ' Handset callbacks are installed whether or not the connect succeeded.
            LOGIClink.SetOnHandSetCallbacks()

            ' Only status 0 counts as connected. Any other status is wrapped in an
            ' SErrorSpecifier, so the caller can read the library's code.
            bConnected = (st = 0)
            Return If(st = 0, New SCommunicationError(ECommunicationError.ucx_NONE), _
                                   New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(st)))

        End If
        Return New SCommunicationError(ECommunicationError.ucx_eNoDeviceAddress)
    End Function

    Private Sub Ll_ScanCBEvent(ByVal sender As Object, ByVal e As ll_scan_result)
        If e.intf = ll_intf.LL_HS Then
            ' Keys are built from the current count, so the first handset-interface result becomes
            ' LOGICLINKHS0 and the second LOGICLINKHS1. Results for other interfaces are skipped
            ' and leave no gap in the numbering.
            Me.dicDetectedLOGIClink.Add(C_PORTNAME_PREFIX & Me.dicDetectedLOGIClink.Keys.Count, e.ID)
        End If

    End Sub

    Public Function Disconnect() As SCommunicationError
        Dim Status As ll_status_t = 0
        ' The library is called only while connected. The flag is cleared even if Disconnect
        ' returns an error, so a second call returns ucx_NONE without touching the device.
        If bConnected Then
            Status = LOGIClink.Disconnect()
            bConnected = False
        End If
        If Status Then
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(Status))
        End If

        Return New SCommunicationError(ECommunicationError.ucx_NONE)
    End Function

    ''' <param name="iMotorGroup">relevant only for MC</param> 
    Public Function SendMoveUpCmd(Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
        Dim Status As ll_status_t
        Status = LOGIClink.DriveUp()

        ' The status is tested as a truth value: 0 gives ucx_NONE, and any other value comes back
        ' as a LOGIClinkError carrying that status.
        If Status Then
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(Status))
        End If

        Return New SCommunicationError(ECommunicationError.ucx_NONE)

    End Function


    ''' <param name="iMotorGroup">relevant only for MC</param>
    Public Function SendMoveDownCmd(Optional ByVal iMotorGroup As Integer = 0) As SCommunicationError
        Dim Status As ll_status_t
        Status = LOGIClink.DriveDown()

        If Status Then
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(Status))
        End If

        Return New SCommunicationError(ECommunicationError.ucx_NONE)

    End Function

    Public Function SendS0() As SCommunicationError
        Dim Status As ll_status_t
        Status = LOGIClink.SendS0()

        If Status Then
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(Status))
        End If

        Return New SCommunicationError(ECommunicationError.ucx_NONE)

    End Function

    Public Function MoveToX(ByVal iPosition As Integer) As Integer
        ' CUShort throws an OverflowException for positions below 0 or above 65535. The return
        ' value is 0 in every case.
        LOGIClink.MoveToX(CUShort(iPosition))
        Return 0
    End Function

    Public Function GetHeight(ByRef sHeight As UInt16, ByRef sTime As UInt32) As Integer
        ' sHeight and sTime are passed by reference straight through, so they hold whatever the
        ' library writes into them.
        LOGIClink.GetHeight(sHeight, sTime)
        Return 0
    End Function

    Public Sub RegisterHeightUpdate(ByVal oHandler As System.EventHandler(Of UInt16))
        ' The delegate is stored by the library instance, not by this object. Pass the same
        ' delegate to DeregisterHeightUpdate to stop the updates.
        LOGIClink.RegisterHeightUpdate(oHandler)
    End Sub

    Public Sub DeregisterHeightUpdate(ByVal oHandler As System.EventHandler(Of UInt16))
        LOGIClink.DeregisterHeightUpdate(oHandler)
    End Sub

    Public Sub RegisterErrorUpdate(ByVal oHandler As System.EventHandler(Of ll_error_t))
        LOGIClink.RegisterErrorUpdate(oHandler)
    End Sub

    Public Sub DeregisterErrorUpdate(ByVal oHandler As System.EventHandler(Of ll_error_t))
        LOGIClink.DeregisterErrorUpdate(oHandler)
    End Sub


End Class
End Namespace
