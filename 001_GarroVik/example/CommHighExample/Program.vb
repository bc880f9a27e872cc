' Example of 001 (CommHigh) against the simulated control box (stubs/ControlBoxSim): it puts a
' simulated box behind the port named (LIN1: a box on the BabyLIN stand-in's bus, node 0; COMn: a
' UART box on a pseudo-terminal linked as COMn in the working folder, run with
' LD_PRELOAD=./libptyserial.so), makes the session (012 clsSessionData) and the command handler
' (CommCMD on the port's CommBase) as a program start would, and runs one job.
' Usage: mono CommHighExample.exe <port> <action> [args] [--nobox]
'   --nobox: nothing answers behind the port (no box connected)
' Each action is one Sub (in its own module file); add one Case line per action.
Imports ControlBoxSim
Imports GarroVik.CommHigh

Public Module Program

    ''' <summary>The port named on the command line (LIN1, COM7, ...).</summary>
    Public Port As String
    ''' <summary>The arguments after the action.</summary>
    Public ActionArgs As String() = {}
    ''' <summary>The simulated box behind the port (Nothing with --nobox or an unknown port).</summary>
    Public Box As SimControlBox
    Public Session As GarroVik.clsSessionData
    Public Cmd As CommCMD
    ''' <summary>Set by an action that failed; the exit code is then 2.</summary>
    Public Failed As Boolean

    Public Function Main(args As String()) As Integer
        Dim lstArgs As List(Of String) = args.Where(Function(a) a <> "--nobox").ToList()
        If lstArgs.Count < 2 Then
            Console.WriteLine("usage: CommHighExample.exe <port> <action> [args] [--nobox]")
            Return 1
        End If
        Port = lstArgs(0)
        Dim action As String = lstArgs(1).ToLowerInvariant()
        ActionArgs = lstArgs.Skip(2).ToArray()

        ' the simulated box behind the port
        Dim oUart As SimSerialPort = Nothing
        If Not args.Contains("--nobox") Then
            If Port.StartsWith("LIN", StringComparison.OrdinalIgnoreCase) Then
                Box = New SimControlBox(0, &H11223344UI)
                SimLinBus.Attach(Box)
            ElseIf Port.StartsWith("COM", StringComparison.OrdinalIgnoreCase) Then
                Box = New SimControlBox(0, &H5EED0001UI, SimControlBox.EFamily.Uart)
                oUart = New SimSerialPort(Box, Port)
            End If
        End If

        ' as a program start: the port settings, the session, then the command handler of the port
        Ports.PortDetectionMethod = GarroVik.Communication.Wrapper.DataTypes.EPortDetectionMethod.WMI_PnPEntity
        Session = New GarroVik.clsSessionData()
        Cmd = New CommCMD(Session, Port, False)
        Try
            Select Case action
                Case "ports" : PortsAction()
                Case "open" : OpenCloseAction()
                Case "detect" : DetectAction()
                Case "connect" : ConnectAction()
                Case "production" : ProductionAction()
                Case "watch" : WatchAction()
                Case "id" : IdAction()
                Case "blversion" : BootloaderVersionAction()
                Case "idreads" : IdReadsAction()
                Case "global" : GlobalImageAction()
                Case "adaptive" : AreaImageAction(False)
                Case "factory" : AreaImageAction(True)
                Case "single" : SingleParameterAction()
                Case "s0" : S0RestartAction()
                Case "image" : ImageAction()
                Case "files" : FilesAction()
                Case "faults" : FaultsAction()
                Case "diagnosis" : DiagnosisAction()
                Case "calibration" : CalibrationAction()
                Case "sound" : SoundAction()
                Case "dongle" : DongleAction()
                Case "flash" : FlashAction()
                Case "logiclink" : LogiclinkAction()
                Case "powersupply" : PowerSupplyAction()
                Case "hstouch" : HsTouchAction()
                Case Else
                    Console.WriteLine("unknown action: " & action)
                    Return 1
            End Select
        Finally
            Cmd.SetAll().DisconnectControlboxCloseCOMPort()
            oUart?.Dispose()
        End Try
        Console.WriteLine(If(Failed, "failed", "done"))
        ' the connection-check threads end with the process
        Environment.Exit(If(Failed, 2, 0))
        Return 0
    End Function

    ''' <summary>Prints a step's result; a result other than OK marks the run failed.</summary>
    Public Function Show(what As String, result As GarroVik.enCommunicationErrors) As Boolean
        Console.WriteLine(what & ": " & result.ToString())
        If result <> GarroVik.enCommunicationErrors.OK Then Failed = True
        Return result = GarroVik.enCommunicationErrors.OK
    End Function

    ''' <summary>Prints a step's outcome; False marks the run failed.</summary>
    Public Function Show(what As String, ok As Boolean) As Boolean
        Console.WriteLine(what & ": " & If(ok, "ok", "failed"))
        If Not ok Then Failed = True
        Return ok
    End Function

End Module
