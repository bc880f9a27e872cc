' Actions of the example: ports, open/close, detect, connect, alive check, production data.
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.DataTypes

Public Module ConnectionActions

    ''' <summary>ports [method]: the ports CommHigh's port list finds with the detection method
    ''' (WMI_PnPEntity as set by the start; SerialPort_PortNames lists only the OS's serial ports).</summary>
    Public Sub PortsAction()
        If ActionArgs.Length > 0 Then Ports.PortDetectionMethod = CType([Enum].Parse(GetType(EPortDetectionMethod), ActionArgs(0)), EPortDetectionMethod)
        Ports.AcquireAvailableCOMPorts()
        Console.WriteLine("detection method: " & Ports.PortDetectionMethod.ToString())
        Console.WriteLine("ports: " & String.Join(", ", Ports.COMPorts.ToPortNameList()))
        Show("port " & Port & " listed", Ports.COMPorts.ToPortNameList().Contains(Port))
    End Sub

    ''' <summary>open: opens and closes the port through CommBase.</summary>
    Public Sub OpenCloseAction()
        Dim iOpen As Integer = Cmd.OpenCOMPort()
        Console.WriteLine("OpenCOMPort: " & iOpen)
        Show("open " & Port, Cmd.CommHandler.IsCOMPortOpen)
        Cmd.CloseCOMPort()
        Show("closed " & Port, Not Cmd.CommHandler.IsCOMPortOpen)
    End Sub

    ''' <summary>detect: opens the port and looks for XCP boxes.</summary>
    Public Sub DetectAction()
        If Show("detect", Cmd.InitControlboxOpenPort(False, DeviceClasses())) Then
            Console.WriteLine("  " & Cmd.CommHandler.FirstConnectedControlboxInfo.CBShortInfoDisplayString)
        End If
    End Sub

    ''' <summary>connect: detect, connect, alive check, disconnect.</summary>
    Public Sub ConnectAction()
        If Not DetectAndConnect(DeviceClasses()) Then Return
        Show("alive", Cmd.SetFirst().CheckCBIsAlive(False).OverallResult.Item1)
        Show("disconnect", Cmd.SetFirst().DisconnectControlbox().OverallResult.Item1)
    End Sub

    ''' <summary>production: detect, connect, read the production data.</summary>
    Public Sub ProductionAction()
        If Not DetectAndConnect(DeviceClasses()) Then Return
        Dim lstData As List(Of (clsConnectedControlboxInfo, String)) = Nothing
        If Show("production data", Cmd.ReadProductionData(lstData).OverallResult.Item1) Then
            For Each oItem In lstData
                Console.WriteLine("  " & oItem.Item2)
            Next
        End If
    End Sub

    ''' <summary>
    ''' watch [seconds] [all]: a CommGUI made with its connection-check thread (as a GUI start makes it);
    ''' the thread reports each state change to the callback; halfway the box stops answering
    ''' (unplugged), then answers again. Without a database the session knows no box type, so a box
    ''' found is reported with InvalidBranding; "all" sets the start's setting
    ''' CommBase.IsRecognitionOfAllCBAllowed, with which every box is taken.
    ''' </summary>
    Public Sub WatchAction()
        Dim iSeconds As Integer = If(ActionArgs.Length > 0, Integer.Parse(ActionArgs(0)), 4)
        CommBase.IsRecognitionOfAllCBAllowed = ActionArgs.Contains("all")
        Dim oGui As New CommGUI(Session, Port, True)
        oGui.CommHandler.ConnectionCheckThread.addInfoCOMStatusDelegate(AddressOf ShowCOMStatus)
        Threading.Thread.Sleep(iSeconds * 1000)
        If Box IsNot Nothing Then
            Console.WriteLine("-- box unplugged")
            Box.Answering = False
            Threading.Thread.Sleep(iSeconds * 1000)
            Console.WriteLine("-- box plugged in")
            Box.Answering = True
            Threading.Thread.Sleep(iSeconds * 1000)
        End If
        oGui.CommHandler.ConnectionCheckThread.StopCBCheckThread()
        Show("box reported at the end", LastStatus.Any(Function(o) o.Connection OrElse o.InvalidBranding))
    End Sub

    ''' <summary>The last list of devices the connection-check thread reported.</summary>
    Private LastStatus As New List(Of GarroVik.CommHigh.SConnectedDeviceInfo)

    ''' <summary>The callback given to addInfoCOMStatusDelegate: prints each report.</summary>
    Private Sub ShowCOMStatus(lstInfo As List(Of GarroVik.CommHigh.SConnectedDeviceInfo))
        LastStatus = lstInfo
        Console.WriteLine("status: " & String.Join("; ", lstInfo.Select(Function(o) If(o.Connection, "connected ", "not connected ") & o.DeviceInfo.ConnectionType.ToString() & " " & o.DisplayNameAndVersion & If(o.InvalidBranding, " (invalid branding)", ""))))
    End Sub

    ''' <summary>The box classes of the port: XCP on LIN for LIN ports, XCP on UART else.</summary>
    Public Function DeviceClasses() As EDeviceClasses
        Return If(Port.StartsWith("LIN", StringComparison.OrdinalIgnoreCase), EDeviceClasses.XCPOnLINDevices, EDeviceClasses.XCPDevices)
    End Function

    ''' <summary>Detects the devices of the classes given on the port (CommCMD) and connects the first; False when none is found.</summary>
    Public Function DetectAndConnect(classes As EDeviceClasses) As Boolean
        If Not Show("detect", Cmd.InitControlboxOpenPort(False, classes)) Then Return False
        Show("connect", Cmd.SetFirst().ConnectControlbox().OverallResult.Item1)
        Return True
    End Function

End Module
