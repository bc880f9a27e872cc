Option Explicit On
Option Strict On

Imports System.Management
Imports System.Management.Instrumentation


Namespace Garrovik.Communication.TestDevice
  ''' <summary>
  ''' simplifies panel-usage on test-benches, by using a single class mesh
  ''' Notes: This class is NOT Thread-Safe!
  ''' </summary>
  <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> Public Class TestDevice : Implements IDisposable
    ''' <summary>
    ''' This is a public field, so callers can reach the controlbox directly, bypassing the connect
    ''' and disconnect handling here.
    ''' </summary>
    Public Comm As Communication
    Private sComPort As String

    Private bManuallyConnectedToDevice As Boolean = False
    ''' <summary>
    ''' The default of 10 retries gives up to 11 connect attempts. The value may be changed between
    ''' calls.
    ''' </summary>
    Private iConnectRetries As Integer = 10 'default connect 10 times before reporting an error
    Private EConnectMode As EnumConnectMode = EnumConnectMode.Persistent

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    'constructor
    Sub New(ByVal sComPortName As String)
      sComPort = sComPortName
      Comm = New Communication()
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me.disposedValue Then
        If disposing Then
          ' ForceDisconnect is used rather than Disconnect, so the port is released even while the
          ' manual-connect flag is set.
          Call ForceDisconnect()    'make sure it's disconnected!
        End If
      End If
      ' The flag is set even when called from a finalizer path, so a second Dispose does nothing.
      Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' defines the connect mode to use during execution
    ''' </summary>
    Public Enum EnumConnectMode As Byte
      Persistent = 0
      AutoDisconnectOnTimeout = 1
    End Enum
    Property ConnectMode() As EnumConnectMode
      Get
        ConnectMode = EConnectMode
      End Get
      Set(ByVal value As EnumConnectMode)
        EConnectMode = value
      End Set
    End Property
    ''' <summary>
    ''' changes the number of connect retries before reporting a error (default is 10), my be changed on the fly
    ''' </summary>
    Property ConnectRetries() As Integer
      Get
        ConnectRetries = iConnectRetries
      End Get
      Set(ByVal value As Integer)
        iConnectRetries = value
      End Set
    End Property


    ''' <summary> 
    ''' Checks if a connected device was found, and connects to it.
    ''' Always use this function before sending/receiving to/from the device.
    ''' Simply does nothing if already connected!
    ''' </summary>
    ''' <returns>0 on success. Or negative value if no device was found, or an error occured while connecting.</returns>
    Function Connect() As Integer
      ' Any exception maps to -1, which keeps it separate from the -10 and -20 codes of
      ' ConnectInternal.
      Try
        'call internal connect method, without auto-connect support
        Connect = ConnectInternal(False)
      Catch ex As Exception
        Connect = -1
      End Try
    End Function

    ''' <summary>
    ''' Internal connection method, used with default option bDoAutoConnect = true (for internal calls only)
    ''' Checks if a connected device was found, and connects to it.
    ''' Always use this function before sending/receiving to/from the device.
    ''' Simply does nothing if already connected!
    ''' </summary>
    ''' <returns>0 on success. Or negative value if no device was found, or an error occured while connecting.</returns>
    Private Function ConnectInternal(Optional ByVal bDoAutoConnect As Boolean = True) As Integer
      'check first to see if the testdevice is connected, if so, simply exit (is already connected)
      If bDoAutoConnect And bManuallyConnectedToDevice Then Return 0

      ' A negative count is rejected before any port access.
      If ConnectRetries < 0 Then Return -10 'count must be >= 0

      ' The first attempt is not counted as a retry. The default of 10 gives up to 11 attempts,
      ' and 0 gives exactly one.
      Dim iRetries As Integer = ConnectRetries
      Do
        If (ConnectImpl() >= 0) Then Exit Do 'success
        iRetries -= 1
        ' This is reached only after the first attempt plus ConnectRetries further failed
        ' attempts.
        If iRetries < 0 Then Return -20 'max retries reached, couldn't connect to device, return error!
      Loop

      ' Only a manual Connect sets this flag. While it is set, every user method skips its own
      ' connect and disconnect, so the port stays open between calls. Without a manual Connect,
      ' each user method opens and closes the port around its single request.
      If Not bDoAutoConnect Then  'we connected manually!
        bManuallyConnectedToDevice = True
      End If

      'done.
      Return 0
    End Function

    Private Function ConnectImpl() As Integer
      Dim iRet As Integer
      Try
        iRet = Comm.Open(sComPort) 'try to open the port
        If (iRet < 0) Then
          Return -10 'couldn't open port
        End If
      Catch ex As Exception
        Return -10  'couldn't open port
      End Try

      Dim bConnectedFlag As Boolean = False
      If (Comm.GetConnectedDevice(Communication.EnumDeviceClass.DEVICE_CLASS_CONTROLBOX, False, bConnectedFlag) = 0) Then 'search for a connected controlbox
        ' A search result of 0 is treated as no controlbox found. The port is closed so the next
        ' retry can open it again.
        Call Comm.Close()
        Return -20
      End If

      'setup connect mode 
      If EConnectMode = EnumConnectMode.Persistent Then
        ' The found controlbox must be an UnknownXCPControlbox. Otherwise the cast throws and the
        ' exception leaves the retry loop, and the public Connect turns it into -1.
        DirectCast(Comm.ControlBox, UnknownXCPControlbox).ConnectMode = ControlBoxXCP.EnumConnectMode.Normal  'setup to use normal/global connect-mode (default!)
      ElseIf EConnectMode = EnumConnectMode.AutoDisconnectOnTimeout Then
        DirectCast(Comm.ControlBox, UnknownXCPControlbox).ConnectMode = ControlBoxXCP.EnumConnectMode.UserDefined 'enabled tmp-only connect, to avoid permanent-recovery-state during test runtime
      Else
        ' This is reachable only when a Byte value outside the two defined members has been cast
        ' into ConnectMode.
        Throw New Exception("Fatal Error: unknown Connection-Mode supplied!")
      End If


      iRet = Comm.ControlBox.Connect() 'connect to the controlbox
      If (iRet < 0) Then
        ' The port is closed on every failed step, so each retry starts from a closed port.
        Call Comm.Close()
        Return -30  'couldn't connect to the controlbox
      End If

      'success!
      Return 0
    End Function





    ''' <summary>
    ''' disconnects from a previously connected device
    ''' Always use this function after sending/receiving to/from the device.
    ''' Simply does nothing if already disconnected!
    ''' </summary>
    ''' <returns>0 on success, or negative value if an error occured while disconnecting.</returns>
    Function Disconnect() As Integer
      Return DisconnectInternal(False)  'disconnect without using the auto-connect scheme
    End Function



    ''' <summary>
    ''' disconnects from a previously connected device (for internal calls only)
    ''' Always use this function after sending/receiving to/from the device.
    ''' Simply does nothing if already disconnected! 
    ''' Optional parameter bDoAutoDisconnect = true, if false, disconnect flag is changed to true, meaning an auto-disconnect is disabled
    ''' </summary>
    ''' <returns>0 on success, or negative value if an error occured while (dis)connecting.</returns>
    Private Function DisconnectInternal(Optional ByVal bDoAutoDisconnect As Boolean = True) As Integer
      'check first to see if the testdevice is disconnected, if so, simply exit (is already disconnected)
      If (bDoAutoDisconnect And bManuallyConnectedToDevice) Then Return 0  'don't disconnect, because we've manually connected!

      Dim iRet As Integer = 0

      ' Both teardown steps always run, even if the first one throws. If both fail, -20 overwrites
      ' -10.
      Try
        Call Comm.ControlBox.Disconnect()   'disconnect from controlbox
      Catch ex As Exception
        iRet = -10
      End Try

      Try
        Call Comm.Close()    'also close any open comport
      Catch ex As Exception
        iRet = -20
      End Try

      ' Only the public Disconnect clears the manual flag. Internal disconnects made while the
      ' flag is set return at once and leave the port open.
      If bDoAutoDisconnect = False Then
        bManuallyConnectedToDevice = False
      End If


      Return iRet
    End Function


    ''' <summary>
    ''' Forces a disconnect of the currently connected controlbox and comport (any) (best-effort)
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function ForceDisconnect() As Integer
      Dim iRet As Integer = 0

      Try
        Call Comm.ControlBox.Disconnect()   'disconnect from controlbox, ignore any errors
      Catch ex As Exception
        iRet = -10
      End Try

      Try
        Call Comm.Close()    'also close any open comport, ignore any errors
      Catch ex As Exception
        iRet = -20
      End Try

      ' This clears the manual flag even if Connect was called without a matching Disconnect, so
      ' later user methods connect and disconnect again on their own.
      bManuallyConnectedToDevice = False 'disconnect was forced, so it's auto-disconnected! (for the case it was manually connected and disconnect was no called)

      Return iRet   'done.
    End Function

#Region "User methodes.."

    ''' <summary>
    ''' Returns the total number of logged faulds
    ''' </summary>
    ''' <returns>Returns the number of logged faults (0 if none), or negative in error case.</returns>
    Function GetNumberOfLoggedFaults() As Integer
      ' All user methods share -100 for a failed connect and -110 for a failed disconnect. -110
      ' replaces the operation's own result, even one that succeeded.
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'device is connected, do it..
      Dim iNumberOfFaults As Integer = Comm.ControlBox.ReadNumberOfLoggedFaults()

      ' The library's count is passed through unchanged, so a negative library error is returned
      ' as well.
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iNumberOfFaults  'return number of faults
    End Function

    ''' <summary>
    ''' Returns the number of logged faults 
    ''' </summary>
    ''' <param name="SFaultEntries">Is used to return the fault entries</param>
    ''' <returns>Returns the number of logged faults (0 if none), or negative in error case.</returns>
    Function GetLoggedFaults(ByRef SFaultEntries As List(Of IControlBox.StructFaultEntry)) As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'device is connected, do it..
      Dim iNumberOfFaults As Integer = Comm.ControlBox.ReadFaultEntries(SFaultEntries)

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iNumberOfFaults  'return number of faults
    End Function

    ''' <summary>
    ''' Clear all logged faults to 0
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function ClearLoggedFaults() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'device is connected, do it..
      Dim iNumberOfFaults As Integer = Comm.ControlBox.ClearFaultMemory()

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iNumberOfFaults
    End Function


    'id's for fault-triggers
    Enum EnumFaultNumber
      FLT_HWINIT = 20739 '&H5103
    End Enum

    ''' <summary>
    ''' Triggers a fault-number depending to the given fault-number (supports only a limited number of defined test-cases)
    ''' </summary>
    ''' <param name="EFaultNumber">ID of fault-number to be triggered.</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function TriggerFault(ByVal EFaultNumber As EnumFaultNumber) As Integer
      ' The fault id is checked before connecting, so an unsupported id never opens the port.
      If (EFaultNumber <> EnumFaultNumber.FLT_HWINIT) Then Return -10    'unsupported fault-id given!

      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'now trigger the fault
      Dim iRet As Integer
      If EFaultNumber = EnumFaultNumber.FLT_HWINIT Then         'FLT_HWINIT
        ' This sends the same user command byte as TriggerInternalFault.
        iRet = Comm.ControlBox.UserCommand(New Byte() {10})
      Else
        ' This is reached only if a new enum member gets past the check above.
        Throw New Exception("Error: unknown fault-number to trigger! Check source-code!")
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iRet
    End Function

    ''' <summary>
    ''' Triggers a controlled watchdog reset into the bootloader.
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function TriggerWatchdogReset() As Integer
      Dim uzCommand As Byte() = New Byte() {5}      'trigger a watchdog reset user-command

      If (ConnectInternal() < 0) Then Return -100 'connect failed
      Dim iRet As Integer = Comm.ControlBox.UserCommand(uzCommand)
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iRet
    End Function

    ''' <summary>
    ''' Triggers a controlled life cycle check
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function TriggerLifeCycleCheck() As Integer
      Dim uzCommand As Byte() = New Byte() {6}      'trigger a the life-cycle check execution

      If (ConnectInternal() < 0) Then Return -100 'connect failed
      Dim iRet As Integer = Comm.ControlBox.UserCommand(uzCommand)
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iRet
    End Function

    ''' <summary>
    ''' Triggers an internal fault
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function TriggerInternalFault() As Integer
      Dim uzCommand As Byte() = New Byte() {10}      'trigger a the internal fault calling

      If (ConnectInternal() < 0) Then Return -100 'connect failed
      Dim iRet As Integer = Comm.ControlBox.UserCommand(uzCommand)
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed
      Return iRet
    End Function


    Function GetLastResetCause() As Integer
      Dim iRet As Integer
      Dim uzData As Byte() = New Byte(&H800 - 1) {}   'temp. buffer for any reads

      If (ConnectInternal() < 0) Then Return -100 'connect failed


      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzData, &H3F, 1)    'read last ram data 63

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed

      ' A single byte is returned, so a valid cause is 0 to 255, and any negative value means
      ' failure.
      If (iRet = 1) Then Return uzData(0) 'success, return the data found

      Return -1 'failure, help!
    End Function


    Enum RelayClickSpeed
      Normal = 0
      Slow
    End Enum

    Function GetRelayClicks(Optional ByRef RelayClickSpeed As RelayClickSpeed = RelayClickSpeed.Normal) As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim uzData As Byte() = New Byte(2 - 1) {}   'temp. buffer for any reads
      Dim iRet As Integer = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzData, &H70, 2)
      If (iRet >= 0) Then
        ' The first byte at RAM &H70 is the click count (0 to 255). The second byte is cast into
        ' RelayClickSpeed without a range check.
        iRet = uzData(0)
        RelayClickSpeed = CType(uzData(1), RelayClickSpeed)
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  

      Return iRet
    End Function

    Function ClearRelayClicks() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim uzData As Byte() = New Byte(2 - 1) {}   'temp. buffer for any reads
      ' The buffer is freshly allocated and therefore all zeros, so this writes zeros to both
      ' bytes at &H70, the same bytes GetRelayClicks and GetLastRelayClickInfo read.
      Dim iRet As Integer = Comm.ControlBox.Write(IControlBox.EnumDataLocation.RAM, uzData, &H70, 2)

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  

      Return iRet
    End Function


    ''' <summary>
    ''' Clears all Currents to 0
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function ClearLoggedCurrents() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iRet As Integer = Comm.ControlBox.ClearCurrents()

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  

      Return iRet
    End Function


    ''' <summary>
    ''' Clears all drive statistics to 0
    ''' </summary>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function ClearLoggedDriveStatistics() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iRet As Integer = Comm.ControlBox.ClearDriveStatistics()
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return iRet 'done!
    End Function


    ''' <summary>
    '''  Returns the version infos
    ''' </summary>
    ''' <param name="SVersionInfo">Is used to return the version infos</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function GetVersionInfo(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'device is connected, do it..
      Dim iRet As Integer = Comm.ControlBox.GetVersion(SVersionInfo)

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet  'return version info
    End Function

    ''' <summary>
    ''' Returns the internal product info
    ''' </summary>
    ''' <param name="SInternalProductInfo">Is used to return the complete product info</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function GetInternalProductInfo(ByRef SInternalProductInfo As ControlBoxXCP.StructInternalProductInfo) As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'device is connected, do it..
      Dim iRet As Integer = DirectCast(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(SInternalProductInfo)

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet
    End Function

    ''' <summary>
    ''' Writes the given 8 byte long aProductInfo to the internal controlbox eeprom
    ''' </summary>
    ''' <param name="aProductInfo">String of 16 hex-numbers, representing 8 bytes (do only use when flashing test/initial controlboxes!)</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function WriteInternalProductInfo(ByVal aProductInfo As String) As Integer
      Dim uzInternalProductInfo As Byte() = New Byte(30 - 1) {}

      ' Exactly 16 hex characters are required, two per byte, giving 8 bytes.
      If (String.IsNullOrEmpty(aProductInfo) OrElse aProductInfo.Length <> 16) Then
        Return -30
      End If

      For i As Integer = 0 To aProductInfo.Length - 1
        ' The check ignores case, so "0a1B..." is accepted.
        If (("0123456789ABCDEF".ToUpper().Contains(CStr(aProductInfo.Chars(i)).ToUpper()) = False)) Then
          Return -40        'given string-value not fully HEX!
        End If
      Next

      If (ConnectInternal() < 0) Then Return -100 'connect failed


      Dim uzProductInfoHardwareVersion As Byte() = New Byte(16 \ 2 - 1) {}
      For i As Integer = 0 To 7
        ' Each character pair becomes one byte through Val. For example, "0A" gives &H0A and "ff"
        ' gives 255, so "00112233445566FF" gives 00 11 22 33 44 55 66 FF.
        uzProductInfoHardwareVersion(i) = CByte(Val("&H" & aProductInfo.Substring(i * 2, 2)))
      Next

      Dim iRet As Integer = DirectCast(Comm.ControlBox, IControlBox).WriteInternalProductInfo(uzProductInfoHardwareVersion)

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  

      Return iRet
    End Function

    ''' <summary>
    ''' Writes the given aProductName to the internal controlbox memory
    ''' </summary>
    ''' <param name="aProductName">String product-name (blocks are always 30 byte long, so max length is 30 characters!)</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function WriteProductName(ByVal aProductName As String) As Integer
      Dim iRet As Integer
      Dim uzData As Byte() = New Byte(30 - 1) {}   'temp. buffer for any reads

      ' aProductName must not be Nothing. At most 30 characters fit the fixed 30-byte block at RAM
      ' &H18.
      If (aProductName.Length > uzData.Length) Then
        Return -20        'string to long to store!
      End If

      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'convert string to byte-buffer
      Array.Clear(uzData, 0, uzData.Length)

      For i As Integer = 0 To aProductName.Length - 1
        ' Unfilled bytes stay zero, so shorter names are zero-padded. ReadProductName trims these
        ' zeros again.
        uzData(i) = CByte(Asc(aProductName.Chars(i)))
      Next

      iRet = Comm.ControlBox.Write(IControlBox.EnumDataLocation.RAM, uzData, &H18, &H1E)

      ' On success iRet stays 30, the byte count, not 0. Only a short write is mapped to -30.
      If iRet <> 30 Then
        iRet = -30
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 


      Return iRet
    End Function

    ''' <summary>
    ''' Reads the product name form the internal controlbox memory
    ''' </summary>
    ''' <param name="aProductName">Contains the returned string product-name (blocks are always 30 byte long, so max length is 30 characters!)</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function ReadProductName(ByRef aProductName As String) As Integer
      Dim iRet As Integer
      Dim uzData As Byte() = New Byte(30 - 1) {}   'temp. buffer for any reads

      If (ConnectInternal() < 0) Then Return -100 'connect failed

      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzData, &H18, &H1E)

      If iRet <> 30 Then
        iRet = -30
      End If

      ' aProductName is assigned even when the read failed, so check the return value before using
      ' it.
      aProductName = System.Text.Encoding.ASCII.GetString(uzData, 0, 30).Trim(Chr(0))

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return iRet
    End Function


    'Positions
    Function GetActuatorPositions(ByRef aPositions() As Integer) As Integer
      Dim iRet As Integer

      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iHdr As ControlBoxXCP.StructInternalProductInfo
      If DirectCast(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(iHdr) < 0 Then   'hdr info is required as it shows how many Devices are connected to Controlbox
        iRet = -10
      Else
        ' One entry is made per hardware channel reported in the product info. A count of 0 gives
        ' an empty array.
        ReDim aPositions(iHdr.NumMultiFunctionalHardwareChannels - 1)

        ' 10 bytes hold five 16-bit values, so more than five channels would read past this
        ' buffer.
        Dim CalibDataEE(10 - 1) As Byte
        If Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, CalibDataEE, &H45, 10) < 0 Then
          iRet = -20 'Error reading the actuator positions
        Else
          For i As Integer = 0 To aPositions.Length - 1
            ' Each position is a 16-bit signed value in host byte order (little-endian on x86).
            ' For example, bytes 00 F0 give -4096.
            aPositions(i) = BitConverter.ToInt16(CalibDataEE, i * 2)
          Next
          iRet = 0
        End If
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return iRet
    End Function

    Function GetLocalSettings(ByRef aPositions As Byte()) As Integer
      Dim iRet As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      ' The caller supplies the buffer. 192 bytes (&HC0) are requested from EEPARAM offset 0.
      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.EEPARAM, aPositions, &H0, &HC0)


      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return iRet
    End Function

    Function GetNumMultiFunctionalHardwareChannels() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iHrd As ControlBoxXCP.StructInternalProductInfo
      Dim iRet As Integer = DirectCast(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(iHrd)
      If iRet >= 0 Then
        iRet = iHrd.NumMultiFunctionalHardwareChannels
      Else
        ' A failed product-info query also returns -100, the same code as a failed connect.
        iRet = -100
      End If
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return iRet
    End Function

    ''' <summary>
    ''' Obtains the speed and positions of the motors connected to the devices, note pNum_of_channels determines how many channels of min/max speed and positions should be read.
    ''' </summary>
    Function GetActuatorSpeedAndPositions(ByRef aPositions() As Integer, pNum_of_channels As Integer) As Integer
      Dim iRet As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      ' The layout is positions in entries 0 to n-1, then speeds in entries n to 2n-1. For
      ' example, n=3 gives 6 entries: 0 to 2 are positions and 3 to 5 are speeds.
      ReDim aPositions(pNum_of_channels * 2 - 1) 'Speed:0-x, positions:0-x 

      'Positions
      Dim CalibDataEE(10 - 1) As Byte
      If Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, CalibDataEE, &H45, 10) < 0 Then
        Call DisconnectInternal()
        Return -20 'Error reading the actuator positions
      End If

      ' pNum_of_channels must be between 0 and 5. The position buffer and dRet both hold only five
      ' values.
      For i As Integer = 0 To pNum_of_channels - 1
        aPositions(i) = BitConverter.ToInt16(CalibDataEE, i * 2)
      Next

      'Read Speeds
      If iRet < 0 Then Return iRet
      Dim dRet(5 - 1) As Double
      Dim uzCurrNowData(&H800 - 1) As Byte
      Dim iRead As Integer = 0
      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H46, &H0A)
      For i As Integer = 0 To 5 - 1
        iRead = 2 * i
        ' The pair &HFF &HFF marks a channel without a valid speed, and it is reported as 0.
        If (uzCurrNowData(iRead + 0) = &HFF And uzCurrNowData(iRead + 1) = &HFF) Then
          dRet(i) = 0
        Else
          ' This is a little-endian 16-bit value. The next line applies two's complement sign, and
          ' the value is then scaled by 1/64. For example, 80 00 gives 128, which is 2.0, and C0
          ' FF gives -64, which is -1.0.
          Dim iTemp = (CInt(uzCurrNowData(iRead + 1)) << 8) + uzCurrNowData(iRead)
          Dim iTemp2 = CInt(IIf((iTemp And &H8000) = &H8000, -((iTemp Xor &HFFFF) + 1), iTemp))
          dRet(i) = iTemp2 / 64.0
        End If
      Next
      'ret now contains the speeds, which we put in the 5-9 array space of the aPositions
      Dim iSpeedCnt As Integer = 0
      For x As Integer = pNum_of_channels To pNum_of_channels * 2 - 1
        ' CInt rounds to nearest even, so a speed of 2.5 becomes 2 and 3.5 becomes 4.
        aPositions(x) = CInt(dRet(iSpeedCnt))
        iSpeedCnt = iSpeedCnt + 1
      Next


      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      ' The result of the speed read is returned, not a normalised 0.
      Return iRet
    End Function
    Function ReadAddress(ByRef pArray As Byte(), pAddress As Long, pBytesToRead As Integer) As Long
      If (ConnectInternal() < 0) Then Return -100 'connect failed
      Dim iRet As Integer
      ' Unlike the other readers, this one reads EEPROM. A non-negative read result is reported as
      ' 0, and only an error code passes through.
      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.EEPROM, pArray, pAddress, pBytesToRead)
      Dim _Status As Long
      If iRet < 0 Then
        _Status = iRet
      End If


      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return _Status
    End Function

    ''' <summary>
    ''' Obtains the motor group assigment, from the live system
    ''' </summary>
    Function GetMotorGroupAssigment(ByRef aInfo() As Integer) As Integer
      Dim iRet As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iHrd As ControlBoxXCP.StructInternalProductInfo
      If DirectCast(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(iHrd) < 0 Then   'hdr info is required as it shows how many hardware channels are connected
        iRet = -10
      Else
        ReDim aInfo(iHrd.NumMultiFunctionalHardwareChannels - 1)

        Dim CalibDataEE(10 - 1) As Byte
        If Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, CalibDataEE, &H6D, 10) < 0 Then
          iRet = -20 'Error reading the motor group assignment
        Else
          For i As Integer = 0 To aInfo.Length - 1
            ' Group numbers are stored 0-based and returned 1-based, so a stored 0 becomes group
            ' 1.
            aInfo(i) = CalibDataEE(i) + 1
          Next
          iRet = 0
        End If
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed 

      Return iRet
    End Function


    ''' <summary>
    ''' Returns the UI characteristics 
    ''' </summary>
    ''' <returns>Returns the UI characteristics string, or string.empty if in error case.</returns>
    Function GetUICharacteristicsString() As String     'ok
      If (ConnectInternal() < 0) Then Return String.Empty 'connect failed

      Dim uzCurrNowData As Byte() = New Byte(&H800 - 1) {}
      Dim iRet As Integer
      Dim sTemp As String = String.Empty

      'obtain data
      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H1A, 18)   'read in data
      ' The 18 bytes become 36 hex characters with no separators. A short read yields "Err: n",
      ' while a connect or disconnect failure yields an empty string.
      If (iRet = 18) Then
        'build string for UI characteristics
        For iCharP As Integer = 0 To 16 - 1 Step 1
          sTemp += Format(uzCurrNowData(iCharP), "X2")
        Next
        For iCharP As Integer = 16 To 18 - 1 Step 1
          sTemp += Format(uzCurrNowData(iCharP), "X2")
        Next
      Else
        sTemp = "Err: " + iRet.ToString
      End If

      If (DisconnectInternal() < 0) Then Return String.Empty  'disconnect failed  

      Return sTemp 'done, return it
    End Function


    Function GetHWSettingsString() As String    'ok checked!
      If (ConnectInternal() < 0) Then Return String.Empty 'connect failed

      Dim uzCurrNowData As Byte() = New Byte(&H800 - 1) {}
      Dim iRet As Integer
      Dim sTemp As String = String.Empty

      'obtain data
      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H72, 58)   'read in data
      If (iRet = 58) Then
        'build string for HW settings
        sTemp += vbTab + vbTab
        ' The first 56 bytes are printed 16 per row, giving rows of 16, 16, 16 and 8. The last 2
        ' bytes follow as the checksum.
        For iCharP As Integer = 0 To 56 - 1 Step 1
          sTemp += Format(uzCurrNowData(iCharP), "X2")
          If ((iCharP + 1) Mod 16 = 0) Then
            sTemp += vbCrLf + vbTab + vbTab
          End If
        Next
        sTemp += vbCrLf + vbTab + vbTab + "Checksum="
        For iCharP As Integer = 56 To 58 - 1 Step 1
          sTemp += Format(uzCurrNowData(iCharP), "X2")
        Next
      Else
        sTemp = "Err: " + iRet.ToString
      End If

      If (DisconnectInternal() < 0) Then Return String.Empty  'disconnect failed  

      Return sTemp 'done, return it
    End Function

    Function GetNumberOfPowerFailErrors() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim uzCurrNowData As Byte() = New Byte(&H800 - 1) {}
      Dim iRet As Integer

      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H32, 1)   'read in data

      If (iRet = 1) Then            'data found
        iRet = uzCurrNowData(0)
      Else
        iRet = -1
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet 'done, return it
    End Function


    Function GetNumberOfPowerOffs() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim uzCurrNowData As Byte() = New Byte(&H800 - 1) {}
      Dim iRet As Integer

      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H31, 2)   'read in data

      If (iRet = 2) Then            'data found
        ' This is a little-endian 16-bit counter from &H31 and &H32, range 0 to 65535. For
        ' example, 2C 01 gives 300.
        iRet = (CInt(uzCurrNowData(1)) << 8) + uzCurrNowData(0)
      Else
        iRet = -1
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet 'done, return it
    End Function

    Function GetSystemState() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim uzCurrNowData As Byte() = New Byte(&H800 - 1) {}
      Dim iRet As Integer

      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H30, 1)   'read in data

      If (iRet = 1) Then            'data found
        iRet = uzCurrNowData(0)
      Else
        iRet = -1
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet 'done, return it
    End Function


    Function GetLastRelayClickInfo() As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim uzCurrNowData As Byte() = New Byte(&H800 - 1) {}
      Dim iRet As Integer

      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H70, 2)   'read in data

      If (iRet = 2) Then            'data found
        iRet = uzCurrNowData(0)
      Else
        iRet = -1
      End If

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet 'done, return it
    End Function

    Function GetActuatorSpeed(ByRef aPositions() As Double) As Integer
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iRet As Integer
      Dim dRet(5 - 1) As Double
      Dim uzCurrNowData(&H800 - 1) As Byte
      Dim iRead As Integer = 0


      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzCurrNowData, &H46, &H0A)
      For i As Integer = 0 To 5 - 1
        iRead = 2 * i
        ' Speeds are decoded even when the read failed. Check the return value before trusting
        ' aPositions.
        If (uzCurrNowData(iRead + 0) = &HFF And uzCurrNowData(iRead + 1) = &HFF) Then
          dRet(i) = 0
        Else
          Dim iTemp = (CInt(uzCurrNowData(iRead + 1)) << 8) + uzCurrNowData(iRead)
          Dim iTemp2 = CInt(IIf((iTemp And &H8000) = &H8000, -((iTemp Xor &HFFFF) + 1), iTemp))
          dRet(i) = iTemp2 / 64.0
        End If
      Next

      ' Exactly five speeds are always returned, regardless of how many channels exist.
      aPositions = dRet 'return positions

      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  
      Return iRet  'all done!
    End Function

    ''' <summary>
    ''' Sets the actuator-position.
    ''' Note: To start the calibration the life-cycle test-wise mode must be disabled! (LifeCycleCheck(False)  and then bSaveParameters=True!)
    ''' </summary>
    ''' <param name="iMotChanNumber">Motor-channel index [0-4] to which the new position should be set.</param>
    ''' <param name="iPosition">Position given in actuator-resolution scale, starting at -4096 to (lower endstop, counterclockwise) up to 4096 (upper endstop, clockwise)</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function SetActuatorPosition(ByVal iMotChanNumber As Integer, ByVal iPosition As Integer) As Integer 'not tested!
      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'be sure to only handle the actual available devices
      Dim iHrd As ControlBoxXCP.StructInternalProductInfo
      Dim iRet As Integer = DirectCast(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(iHrd)
      If (iRet < 0) Then
        iRet = -10 'failed to query internal product info, so we don't know the number of channels available..
      ElseIf (iMotChanNumber >= iHrd.NumMultiFunctionalHardwareChannels) Then
        iRet = -20 'invalid channel-index given!
      Else
        'be sure to stop any running calibration, by reading status-bit (which will cancel any active calibration process!)
        Dim CalibDataEE(10 - 1) As Byte
        If (Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, CalibDataEE, &H45, 10) < 0) Then
          iRet = -30 'Error reading the actuator positions
        Else
          'build data
          Dim uzData As Byte() = New Byte(5 - 1) {}

          ' The command is 5 bytes: &HA0, a 16-bit channel bitmask, and a 16-bit signed position,
          ' both in host byte order.
          uzData(0) = CByte(&HA0)    'targetposition with time
          ' One bit selects the channel. For example, channel 1 with position -4096 sends A0 02 00
          ' 00 F0.
          Array.Copy(BitConverter.GetBytes(CUShort(1 << iMotChanNumber)), 0, uzData, 1, 2)  'set channel which is to set
          ' A position outside -32768 to 32767 throws an OverflowException in CShort.
          Array.Copy(BitConverter.GetBytes(CShort(iPosition)), 0, uzData, 3, 2)  'set desired position       

          'send data
          iRet = Comm.ControlBox.UserCommand(uzData)

          ' Any non-negative library result is normalised to 0.
          If iRet < 0 Then iRet = -40 Else iRet = 0 'calibration failed somehow..
        End If
      End If

      'done.
      If (DisconnectInternal() < 0) Then Return -110  'disconnect failed  

      Return iRet
    End Function

    ''' <summary>
    ''' Uploads the current actuator parameter image and stores it into the given file (including header, not truncated)
    ''' </summary>
    ''' <param name="aImagePath">full-path to the file to create</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function UploadParameterImage(ByVal aImagePath As String) As Integer
      Dim iRet As Integer
      Dim uzData As Byte() = New Byte(3 - 1) {}   'temp. buffer for any reads

      If (ConnectInternal() < 0) Then Return -100 'connect failed

      'detect image size
      iRet = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzData, &H11, 2)
      If (iRet = 2) Then      'got image size
        ' The image size is a little-endian 16-bit value at RAM &H11. For example, 00 01 gives 256
        ' bytes.
        Dim ImageSize As Integer = (CInt(uzData(1)) << 8) + uzData(0)
        ' A size of 0 gives an empty buffer.
        ReDim uzData(ImageSize - 1)
        iRet = Comm.ControlBox.Read(uzData, 0, ImageSize)
        If iRet = ImageSize Then
          'Great! now save data into file
          Try
            Using IStream As New System.IO.FileStream(aImagePath, IO.FileMode.Create)
              IStream.Write(uzData, 0, uzData.Length)
              IStream.Close()
            End Using
          Catch ex As Exception
            Call DisconnectInternal()
            Throw
          End Try
          'Success so set iRet to 0 at the end
        Else
          iRet = -1
        End If
      Else      'no image found
        iRet = -1
      End If

      If (DisconnectInternal() < 0) Then
        Return -110  'disconnect failed  
      Else
        ' Every result other than -1, including the byte count, is reported as 0.
        If iRet <> -1 Then iRet = 0
        Return iRet
      End If
    End Function

    ''' <summary>
    ''' Downloads the new actuator parameter image from the given file (including header) and checks and stores it
    ''' </summary>
    ''' <param name="aImagePath">full-path to the file to read</param>
    ''' <returns>Returns 0 on success, or negative in error case.</returns>
    Function DownloadParameterImage(ByVal aImagePath As String) As Integer
      Dim uzImageHeader As Byte() = New Byte(&H800 - 1) {}
      Dim uzData As Byte() = New Byte(&H800 - 1) {}

      If (ConnectInternal() < 0) Then Return -100 'connect failed

      Dim iRet As Integer = Comm.ControlBox.Read(IControlBox.EnumDataLocation.RAM, uzData, &H11, 2)
      If (iRet = 2) Then
        ' The expected image length comes from the device, and the file must match it exactly.
        Dim iHdrLengthstr = (CInt(uzData(1)) << 8) + uzData(0)
        ReDim uzImageHeader(iHdrLengthstr - 1)
        ReDim uzImageHeader(iHdrLengthstr - 1)
        ' Image checks must be suspended before the write, or the partly written image would be
        ' checked.
        iRet = Comm.ControlBox.BeginParameterDownload() 'stop the image checks
        If (iRet = 0) Then
          Using AFile As New System.IO.FileStream(aImagePath, IO.FileMode.Open)
          ' A file whose length differs from the device's image size is rejected with -5 before
          ' anything is written.
          If AFile.Length = iHdrLengthstr Then        'check if the lengths of the header and the image are equal
            'Great, now read the image from file and then write it to the controlbox
            AFile.Read(uzImageHeader, 0, iHdrLengthstr)
            AFile.Close()

            'now write the image to the controlbox
            iRet = Comm.ControlBox.Write(uzImageHeader, 0, iHdrLengthstr)
            If iRet = iHdrLengthstr Then
              'Now read back the image from the controlbox
              iRet = Comm.ControlBox.Read(uzData, 0, iHdrLengthstr)
              If iRet = iHdrLengthstr Then
                'Compare the two header/images
                For i As Integer = 0 To iHdrLengthstr - 1
                  ' The image is compared byte by byte, and the first mismatch ends the loop with
                  ' -1.
                  If uzData(i) <> uzImageHeader(i) Then
                    iRet = -1                 'Comparison fail
                    Exit For
                  End If
                Next
                'Yeah, the comparison is fine, now tell the controlbox to save the temp image into the flash
                If iRet <> -1 Then
                  ' The image is committed to flash only after an exact readback match.
                  iRet = Comm.ControlBox.ParameterCommit(False)
                  If iRet <> 0 Then iRet = -2                 'Failure
                Else
                  'iRet=-1 already here
                End If
              Else                    'failure
                iRet = -3
              End If
            Else                      'failure
              iRet = -4
            End If
          Else                        'failure
            iRet = -5
          End If
          End Using
        Else                          'failure
          iRet = -6
        End If
      Else                            'failure
        iRet = -7
      End If


      If (DisconnectInternal() < 0) Then  'disconnect failed  
        Return -110
      Else
        ' The failure codes are -7 for the size read, -6 when the download is refused, -5 for a
        ' length mismatch, -4 for a short write, -3 for a short readback, -1 for a mismatch and -2
        ' for a failed commit. Any non-negative result becomes 0.
        If iRet >= 0 Then iRet = 0

        Return iRet
      End If
    End Function

#End Region


  End Class
End Namespace
