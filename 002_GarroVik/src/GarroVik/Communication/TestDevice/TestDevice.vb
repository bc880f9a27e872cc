' Wraps a Communication object bound to one serial port name in one call per control-box
' operation: reading and clearing fault memory, triggering faults and resets, reading I/O-register
' values, and moving parameter images between a file and the device. Nearly every public operation
' calls ConnectInternal first, does its work through Comm.ControlBox, then calls
' DisconnectInternal and returns an SCommunicationError. Whether those calls really open and close
' the port depends on the shared bManuallyConnectedToDevice flag. Connect sets it, so later
' operations reuse one session until Disconnect, ForceDisconnect or Dispose clears it. Otherwise
' each operation opens and closes its own session, retrying the open ConnectRetries + 1 times.
Option Explicit On
Option Strict On
Imports GarroVik.Communication
Imports System.Threading
Imports System.Text

Namespace GarroVik.Communication.TestDevice

    ''' <summary>
    ''' Helpler class for accessing the communication-interface in a more comfortable way. Reduced set of functionalities and may be extended in the future depending on the requirements.
    ''' </summary>
    ''' <remarks>This class is similar to the TestDevice-class on the C-side, but may contain much fewer functionalities.</remarks>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class TestDevice
        Implements IDisposable

        ''' <summary>
        ''' Test communiaction-interface
        ''' </summary>
        ''' <remarks>This may be made 'Private' in the future</remarks>
        Public Comm As Communication


        ''' <summary>
        ''' Port name given to Comm.Open on every connection attempt; it is set once in the
        ''' constructor and never changed.
        ''' </summary>
        Private sComPort As String
        ''' <summary>
        ''' True only between a successful Connect and the next Disconnect or ForceDisconnect; while
        ''' it is set, the automatic connect and disconnect around each operation are skipped.
        ''' </summary>
        Private bManuallyConnectedToDevice As Boolean = False
        ''' <summary>
        ''' Upper bound of the retry loop, which counts down to zero inclusive, so the default of 10
        ''' gives 11 open attempts.
        ''' </summary>
        Private iConnectRetries As Integer = 10

#Region "Connect/Disconnect"
        ''' <summary>
        ''' Guards Dispose so the forced disconnect runs at most once.
        ''' </summary>
        Private disposedValue As Boolean = False        ' Zur Erkennung überflüssiger Aufrufe

        ''' <summary>
        ''' Only stores the port name and creates the Communication object; no port is opened until
        ''' an operation or Connect runs.
        ''' </summary>
        Public Sub New(ByVal sComPortName As String)
            sComPort = sComPortName
            Comm = New Communication
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' A second Dispose call finds the flag already set and does nothing, so the port is
            ' not closed twice.
            If Not Me.disposedValue Then
                If disposing Then
                    ForceDisconnect()
                End If
            End If
            ' Set even when disposing is False, so a later explicit Dispose will not disconnect.
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in die obige Dispose(disposing As Boolean)-Prozedur ein.
            Dispose(True)
            ' No finalizer is declared here; the call keeps one from running later if a derived
            ' class adds it.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Connection-Settings"
        ''' <summary>
        ''' Chosen on this side and translated in ConnectImpl into the control box's own connect
        ''' mode, normal or userDefined.
        ''' </summary>
        Public Enum EnumConnectMode As Byte
            Persistent = 0             'stay connected & poll via USB
            AutoDisconnectOnTimeout = 1     'Ctrl ==> SLEEP  ==> check every x seconds WAKE-UP
        End Enum

        ''' <summary>
        ''' Read only in ConnectImpl, so a change takes effect at the next physical connection, not
        ''' on a session that is already open.
        ''' </summary>
        Private EConnectMode As EnumConnectMode = EnumConnectMode.Persistent

        ''' <summary>
        ''' Setting this while a manual connection is open has no effect until the next Connect.
        ''' </summary>
        Public Property ConnectMode As EnumConnectMode
            Get
                Return EConnectMode
            End Get
            Set(value As EnumConnectMode)
                EConnectMode = value
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any value; a negative count is rejected only when ConnectInternal
        ''' runs and returns InvalidParameter.
        ''' </summary>
        Public Property ConnectRetries As Integer
            Get
                Dim CR As Integer = iConnectRetries
                Return CR
            End Get
            Set(value As Integer)
                iConnectRetries = value
            End Set
        End Property
#End Region

#Region "Generic Interfaces"
        ''' <summary>
        ''' Starts a manual session that stays open across later operations. Any exception,
        ''' including the unknown-mode exception thrown in ConnectImpl, becomes an UnknownFailure
        ''' result instead of propagating. Calling it while already connected runs the whole open
        ''' sequence again.
        ''' </summary>
        Public Function Connect() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            Try
                SError = ConnectInternal(False)
            Catch ex As Exception
                SError = New SCommunicationError(ECommunicationError.UnknownFailure, ex)
            End Try

            Return SError
        End Function

        ''' <summary>
        ''' Shared entry point for every operation. With bDoAutoConnect True (the default used by
        ''' operations) it returns NoError at once if a manual session exists. Otherwise it calls
        ''' ConnectImpl up to ConnectRetries + 1 times and reports ControlBox_NotRunning if every
        ''' attempt fails. The individual attempt errors are not passed on.
        ''' </summary>
        Private Function ConnectInternal(Optional bDoAutoConnect As Boolean = True) As SCommunicationError
            '-----------------------------
            'check if manually connected
            If bDoAutoConnect And bManuallyConnectedToDevice Then Return New SCommunicationError(ECommunicationError.NoError)

            '-----------------------------
            'Try connecting
            If ConnectRetries < 0 Then Return New SCommunicationError(ECommunicationError.TestDevice_Exception_InvalidParameter)
            ' Counting from ConnectRetries down to 0 makes the attempt count one more than the
            ' setting: 0 gives a single attempt, 3 gives four.
            For i As Integer = ConnectRetries To 0 Step -1
                If ConnectImpl().IsError = False Then GoTo Success
            Next i
            '-----------------------------
            'if unsuccessful
            Return New SCommunicationError(ECommunicationError.ControlBox_NotRunning)

' Reached only by the GoTo after a successful attempt; the Return above handles the case where all
' attempts failed.
Success:
            '-----------------------------
            'if successful
            If bDoAutoConnect = False Then bManuallyConnectedToDevice = True
            Return New SCommunicationError(ECommunicationError.NoError)
        End Function

        ''' <summary>
        ''' One connection attempt: open the port, make sure a control box is present, set its
        ''' connect mode, then connect physically. Each failure after the open closes the port again
        ''' so the next retry starts clean.
        ''' </summary>
        Private Function ConnectImpl() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            '---------------------------
            'try to open the communication port...
            Try
                ' Exceptions from Open become UnknownFailure so the retry loop in ConnectInternal
                ' sees an ordinary error and tries again.
                SError = Comm.Open(sComPort)
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.UnknownFailure, ex)
            End Try
            If SError.IsError Then
                Return SError
            End If

            '---------------------------
            'check if a control box is connected....
            If Comm.GetConnectedDevice(Communication.EnumDeviceClass.ControlBox, False, False) = 0 Then
                ' The port was opened above but no control box is reported, so it is closed before
                ' this attempt is reported as failed.
                Comm.Close()
                Return New SCommunicationError(ECommunicationError.TestDevice_NoControlBoxConnected)
            End If

            '---------------------------
            'connection-settings (must be set BEFORE physical connection, or else it won't function properly)
            If Me.EConnectMode = EnumConnectMode.Persistent Then
                ' Comm.ControlBox is cast to UnknownXCPControlbox here, so this path expects that
                ' concrete type; a different control-box object makes the cast throw.
                CType(Comm.ControlBox, UnknownXCPControlbox).ConnectMode = ControlBoxXCP.enumConnectMode.normal
            ElseIf Me.EConnectMode = EnumConnectMode.AutoDisconnectOnTimeout Then
                CType(Comm.ControlBox, UnknownXCPControlbox).ConnectMode = ControlBoxXCP.enumConnectMode.userDefined
            Else
                Throw New Exception("Fatal Error: unknown Connection-Mode supplied!")
            End If
            '---------------------------
            'physical connection
            SError = Comm.ControlBox.Connect()
            ' A failed physical connect closes the port so no half-open session is left behind.
            If SError.IsError Then
                Comm.Close()
                Return SError
            End If

            '---------------------------
            'ALL OK
            Return New SCommunicationError(ECommunicationError.NoError)

        End Function

        ''' <summary>
        ''' Ends a manual session; the flag is cleared whether or not the close succeeds.
        ''' </summary>
        Public Function Disconnect() As SCommunicationError
            Return DisconnectInternal(False)
        End Function

        ''' <summary>
        ''' Counterpart of ConnectInternal. With the default True it does nothing while a manual
        ''' session is open, so operations leave that session up. Otherwise it disconnects the
        ''' control box and closes the port in separate Try blocks, so a failure in the first still
        ''' lets the second run. If both fail, the second error is the one returned.
        ''' </summary>
        Private Function DisconnectInternal(Optional bDoAutoDisconnect As Boolean = True) As SCommunicationError
            '-----------------------------
            'check if manually connected
            If bDoAutoDisconnect And bManuallyConnectedToDevice Then Return New SCommunicationError(ECommunicationError.NoError)

            '-----------------------------
            'Disconnect using the communication-object
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            ' Wrapped separately from Close so the port is still closed even when disconnecting
            ' the control box throws.
            Try
                Comm.ControlBox.Disconnect()
            Catch ex As Exception
                SError = New SCommunicationError(ECommunicationError.UnknownFailure, ex)
            End Try
            Try
                Comm.Close()
            Catch ex As Exception
                SError = New SCommunicationError(ECommunicationError.UnknownFailure, ex)
            End Try

            '-----------------------------
            'if unsuccessful or successful
            If bDoAutoDisconnect = False Then bManuallyConnectedToDevice = False
            ' NoError unless one of the two steps threw.
            Return SError
        End Function

        ''' <summary>
        ''' Disconnects and closes regardless of the manual flag and then clears it, so the next
        ''' operation starts with a fresh automatic connect. Dispose uses this path.
        ''' </summary>
        Public Function ForceDisconnect() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            Try
                Comm.ControlBox.Disconnect()
            Catch ex As Exception
                SError = New SCommunicationError(ECommunicationError.UnknownFailure, ex)
            End Try
            Try
                Comm.Close()
            Catch ex As Exception
                SError = New SCommunicationError(ECommunicationError.UnknownFailure, ex)
            End Try
            ' Cleared even when a step failed, so the object never stays marked as manually
            ' connected after a forced disconnect.
            bManuallyConnectedToDevice = False
            Return SError
        End Function
#End Region

#Region "Faults"
        ''' <summary>
        ''' Same connect, act, disconnect pattern used by all operations below: the count comes from
        ''' ReadNumberOfLoggedFaults on the control box.
        ''' </summary>
        Public Function GetNumberOfLoggedFaults(ByRef iLoggedFaults As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            ' Preset so a caller can tell that no count was read when the connect fails.
            iLoggedFaults = -1

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' May partly or fully set iLoggedFaults before an error is returned; callers should
            ' check the result first.
            SError = Comm.ControlBox.ReadNumberOfLoggedFaults(iLoggedFaults)
            ' On failure the disconnect still runs so the session is not left open, and the read
            ' error is what the caller gets. On success the disconnect result replaces NoError, so
            ' a failed close is still reported.
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

        ''' <summary>
        ''' Fills the caller's list through ReadFaultEntries between an automatic connect and
        ''' disconnect; the list is passed ByRef, so ReadFaultEntries may replace it.
        ''' </summary>
        Public Function GetLoggedFaults(ByRef SFaultEntries As List(Of IControlBox.StructFaultEntry)) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.ReadFaultEntries(SFaultEntries)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

        ''' <summary>
        ''' Clears the device's fault memory through ClearFaultMemory in its own session unless a
        ''' manual one is open.
        ''' </summary>
        Public Function ClearLoggedFaults() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.ClearFaultMemory()
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

        ''' <summary>
        ''' Enumerates the supported faults, FLT_HWINIT is a good example how it should be implemented 
        ''' </summary>
        ''' <example>
        ''' When you add a new fault just continue enumeration: 
        ''' <code>
        ''' Public Enum EnumFaultNumber As Integer
        '''    FLT_FW_ASSERT = 20738
        '''    FLT_HWINIT = 20739
        '''    FLT_xx = 20740
        ''' End Enum
        ''' </code>
        '''</example>
        ''' <remarks></remarks>
        Public Enum EnumFaultNumber As Integer
            ''' <summary>
            ''' The only value TriggerFault accepts; any other value is rejected before a connection
            ''' is made.
            ''' </summary>
            FLT_HWINIT = &H5103              'FLT_HWINIT(0x5103): Error in the initialization
        End Enum

        ''' <summary>
        ''' Validates the fault number first, so an unsupported value costs no connection attempt
        ''' and returns TestDevice_Exception_InvalidValue. It then sends a one-byte user command
        ''' chosen for that fault.
        ''' </summary>
        Public Function TriggerFault(ByVal EFaultNumber As EnumFaultNumber) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            ' Case Is = FLT_HWINIT has an empty body, so that value falls through to the code
            ' below while every other value leaves here.
            Select Case EFaultNumber
                Case Is = EnumFaultNumber.FLT_HWINIT
                Case Else
                    Return New SCommunicationError(ECommunicationError.TestDevice_Exception_InvalidValue)
            End Select

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            If EFaultNumber = EnumFaultNumber.FLT_HWINIT Then
                'uAnwendung
                Dim sData = New Byte() {&HA}
                ' The single byte &HA is the same command TriggerInternalFault sends.
                SError = CType(Comm.ControlBox, IControlBox).UserCommand(sData)
            Else
                Throw New Exception("Error: unknown fault-number to trigger! Check source-code!")
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

        ''' <summary>
        ''' Sends the one-byte user command 5 inside an automatic session; the result is only the
        ''' command's status, with no data read back.
        ''' </summary>
        Public Function TriggerWatchdogReset() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' Unlike TriggerFault this has no parameter to validate, so it goes straight to the
            ' command.
            Dim sData = New Byte() {5}
            SError = CType(Comm.ControlBox, IControlBox).UserCommand(sData)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

        ''' <summary>
        ''' Same shape as TriggerWatchdogReset, but with the one-byte command 6.
        ''' </summary>
        Public Function TriggerLifeCycleCheck() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData = New Byte() {6}
            SError = CType(Comm.ControlBox, IControlBox).UserCommand(sData)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

        ''' <summary>
        ''' Sends the same single byte &amp;HA as TriggerFault with FLT_HWINIT, without the enum
        ''' check.
        ''' </summary>
        Public Function TriggerInternalFault() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData = New Byte() {&HA}
            SError = CType(Comm.ControlBox, IControlBox).UserCommand(sData)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

#End Region

#Region "Error-Handling"
        ''' <summary>
        ''' Reads one byte at offset 63 of the IOregRead area. The value is written to
        ''' iLastResetCause only when both the read and the disconnect succeed; on any error it
        ''' stays 0.
        ''' </summary>
        Public Function GetLastResetCause(ByRef iLastResetCause As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            ' Only the first byte is used; the 2048-byte buffer is larger than the one-byte read
            ' needs.
            Dim sData = New Byte(2047) {}
            iLastResetCause = 0

            SError = ConnectInternal()
            If SError.IsError Then Return SError


            ' The trailing Nothing argument is passed the same way by every Read and Write call on
            ' a data location in this class.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 63, 1, Nothing)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            ' Returning here also covers a failed disconnect, so a value read successfully is
            ' discarded when the close fails.
            If SError.IsError Then Return SError
            iLastResetCause = sData(0)
            Return SError
        End Function
#End Region

#Region "Relay-Click-Info"
        ''' <summary>
        ''' Reads two bytes at offset 112: byte 0 is the click count (0 to 255) and byte 1 becomes
        ''' RelayClickSpeed. Both outputs are set right after a successful read, before the
        ''' disconnect, so they hold data even if the disconnect result is an error.
        ''' </summary>
        Public Function GetRelayClicks(ByRef iNumberofRelayClicks As Integer, Optional ByRef RelayClickSpeed As RelayClickSpeed = RelayClickSpeed.Normal) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            iNumberofRelayClicks = 0

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData(1) As Byte
            ' No check on AffectedDataBytesOrElements here, unlike GetLastRelayClickInfo, which
            ' reads the same two bytes.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 112, 2, Nothing)
            If SError.IsError = False Then
                iNumberofRelayClicks = sData(0)
                ' CType does not validate enum values, so a byte other than 0 (Normal) or 1 (Slow)
                ' comes out as an unnamed RelayClickSpeed value.
                RelayClickSpeed = CType(sData(1), RelayClickSpeed)
            End If
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

        ''' <summary>
        ''' Writes two zero bytes over the same offset 112 that GetRelayClicks reads, resetting both
        ''' the count and the speed byte.
        ''' </summary>
        Public Function ClearRelayClicks() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' A new Byte array is zero-filled, so this buffer holds exactly the two zero bytes
            ' written below.
            Dim sData(1) As Byte
            SError = Comm.ControlBox.Write(IControlBox.enumDataLocation.IOregRead, sData, 112, 2, Nothing)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#End Region

#Region "Logging"
        ''' <summary>
        ''' Runs ClearCurrents on the control box inside an automatic session; no data is returned.
        ''' </summary>
        Public Function ClearLoggedCurrents() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.ClearCurrents()
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

        ''' <summary>
        ''' Runs ClearDriveStatistics on the control box inside an automatic session.
        ''' </summary>
        Public Function ClearLoggedDriveStatistics() As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.ClearDriveStatistics()
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError

        End Function

#End Region

#Region "getVersion"
        ''' <summary>
        ''' Fills the caller's version structure through GetVersion; the structure may be partly set
        ''' even when an error is returned.
        ''' </summary>
        Public Function GetVersionInfo(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.GetVersion(SVersionInfo)

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function


#End Region

#Region "Internal-Product Info"
        ''' <summary>
        ''' Reads the product info record through the UnknownXCPControlbox cast. Other methods here
        ''' use the same call to get the channel count.
        ''' </summary>
        Public Function GetInternalProductInfo(ByRef SInternalProductInfo As ControlBoxXCP.StructInternalProductInfo) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = CType(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(SInternalProductInfo)

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

        ''' <summary>
        ''' Takes exactly 16 hexadecimal characters in either case and packs them into 8 bytes, two
        ''' characters per byte in string order. Validation runs before any connection, so bad input
        ''' never opens the port.
        ''' </summary>
        Public Function WriteInternalProductInfo(ByVal aProductInfo As String) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            Dim aRawData() As Byte = New Byte(29) {}

            ' Nothing, empty or any length other than 16 returns
            ' TestDevice_Exception_InvalidValue.
            If String.IsNullOrEmpty(aProductInfo) OrElse aProductInfo.Length <> 16 Then
                Return New SCommunicationError(ECommunicationError.TestDevice_Exception_InvalidValue)
            Else
                For i As Integer = 0 To aProductInfo.Length - 1
                    ' Both sides are upper-cased, so "a" to "f" pass as well as "A" to "F"; any
                    ' other character rejects the whole string.
                    If "0123456789ABCDEF".ToUpper.Contains(CStr(aProductInfo.Chars(i)).ToUpper) = False Then
                        Return New SCommunicationError(ECommunicationError.TestDevice_Exception_InvalidValue)
                    End If
                Next
            End If

            '-------------------------
            'Convert from input-string into a byte-array of raw data
            'Enable write-access
            SError = ConnectInternal()
            ' Connecting is what lets the control box accept this write.
            If SError.IsError Then Return SError
            '==> releases the write-lock by the ctrlbox

            'Converting...
            Dim aBuffer = New Byte(7) {}
            ' Character pair i maps to byte i: for "1F00000000000000" byte 0 is "1F", which
            ' becomes 31, and the rest are 0.
            For i As Integer = 0 To 7
                ' Val reads the "&H" prefix as hexadecimal; validation above has made sure each
                ' pair contains only hex digits.
                aBuffer(i) = CByte(Val("&H" & aProductInfo.Substring(i * 2, 2)))
            Next

            ' Written through the IControlBox interface rather than the UnknownXCPControlbox cast
            ' used for reading the same record.
            SError = CType(Comm.ControlBox, IControlBox).WriteInternalProductInfo(aBuffer)

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

#Region "Commissioning string / ProductName"
        ''' <summary>
        ''' Writes a name of up to 30 characters into the 30-byte field at offset 24 of IOregRead,
        ''' one byte per character and zero-padded to the full field. A longer name returns
        ''' InvalidParameter before connecting.
        ''' </summary>
        Public Function WriteProductName(ByVal aProductName As String) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            Dim aRawData() As Byte = New Byte(29) {}

            ' Length 30 fills the field with no zero terminator; ReadProductName trims zeros, so
            ' both lengths read back the same.
            If aProductName.Length > 30 Then Return New SCommunicationError(ECommunicationError.TestDevice_Exception_InvalidParameter)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' The field is always written in full, so clearing it first zero-fills the bytes past
            ' the end of a shorter name.
            System.Array.Clear(aRawData, 0, aRawData.Length)

            For i As Integer = 0 To aProductName.Length - 1
                ' Asc gives the character code, and CByte throws when that code does not fit in a
                ' byte.
                aRawData(i) = CByte(Asc(aProductName.Chars(i)))
            Next

            ' All 30 bytes are written even for a short name, so any earlier, longer name is
            ' overwritten completely.
            SError = Comm.ControlBox.Write(IControlBox.enumDataLocation.IOregRead, aRawData, 24, 30, Nothing)
            If SError.IsError = False Then
                ' A write that reports success but touched fewer or more than 30 bytes is turned
                ' into DataMismatch.
                If SError.AffectedDataBytesOrElements <> 30 Then
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

        ''' <summary>
        ''' Reads the 30-byte name field at offset 24 and decodes it as ASCII. aProductName is
        ''' assigned regardless of the read result, so check the returned error before using it.
        ''' </summary>
        Public Function ReadProductName(ByRef aProductName As String) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            Dim aRawData() As Byte = New Byte(29) {}

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' The device must report exactly 30 bytes, or the result becomes DataMismatch.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aRawData, 24, 30, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements <> 30 Then
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                End If
            End If

            ' Trim removes zero characters from both ends, so a name padded by WriteProductName
            ' comes back without its padding.
            aProductName = System.Text.Encoding.ASCII.GetString(aRawData, 0, 30).Trim(ChrW(0))

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

#Region "ActuatorPositions"
        ''' <summary>
        ''' Gets the channel count N from the product info, then reads 10 bytes at offset 69 and
        ''' decodes one signed 16-bit position per channel. The array is resized to N even if the
        ''' position read later fails.
        ''' </summary>
        Public Function GetActuatorPositions(ByRef aPositions() As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' Starting from Nothing gives the product-info structure its default values before it
            ' is filled.
            Dim SInternalProductInfo As ControlBoxXCP.StructInternalProductInfo = Nothing
            SError = CType(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(SInternalProductInfo)
            If SError.IsError = False Then
                ' N = 0 gives an empty array and the loop below does nothing.
                ReDim aPositions(SInternalProductInfo.NumMultiFunctionalHardwareChannels - 1)
                Dim aRawData(9) As Byte

                ' The 10 bytes hold five 16-bit values, for channels 0 to 4.
                SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aRawData, 69, 10, Nothing)
                If SError.IsError = False Then
                    For i As Integer = 0 To aPositions.Length - 1
                        ' BitConverter uses the machine's byte order; on little-endian hardware
                        ' the bytes E8 03 for a channel give 1000, and 18 FC give -1000.
                        aPositions(i) = BitConverter.ToInt16(aRawData, i * 2)
                    Next
                    SError = New SCommunicationError(ECommunicationError.NoError)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

        ''' <summary>
        ''' Reads 192 bytes from offset 0 of the AppRAM area into the caller's array. Despite the
        ''' parameter name, the bytes are returned raw.
        ''' </summary>
        Public Function GetLocalSettings(ByRef aPositions() As Byte) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.AppRAM, aPositions, 0, 192, Nothing)

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#Region "MFHWInfo"
        ''' <summary>
        ''' Returns the channel count from the product info record, the same value that sizes the
        ''' arrays in GetActuatorPositions and GetMotorGroupAssigment.
        ''' </summary>
        Public Function GetNumMultiFunctionalHardwareChannels(ByRef iChannels As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            ' Stays -1 whenever the connect or product-info read fails.
            iChannels = -1

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim SInternalProductInfo As ControlBoxXCP.StructInternalProductInfo = Nothing
            SError = CType(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(SInternalProductInfo)
            If SError.IsError = False Then
                iChannels = SInternalProductInfo.NumMultiFunctionalHardwareChannels
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#End Region

#Region "Speed"
        ''' <summary>
        ''' Value space for the second byte at offset 112 read by GetRelayClicks.
        ''' </summary>
        Public Enum RelayClickSpeed As Integer
            Normal = 0
            Slow = 1
        End Enum

        ''' <summary>
        ''' Returns 2 * pNum_of_channels integers: positions first, then speeds rounded to whole
        ''' numbers. The caller supplies the channel count instead of reading it from the product
        ''' info. For pNum_of_channels = 3 the array has 6 entries: 0 to 2 are positions, and 3 to 5
        ''' are the first three decoded speeds.
        ''' </summary>
        Public Function GetActuatorSpeedAndPositions(ByRef aPositions() As Integer, pNum_of_channels As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            '-----------------
            ' Positions
            ReDim aPositions(pNum_of_channels * 2 - 1)
            ' Same 10-byte position block at offset 69 that GetActuatorPositions reads.
            Dim aRawData(9) As Byte

            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aRawData, 69, 10, Nothing)
            If SError.IsError = False Then
                For i As Integer = 0 To pNum_of_channels - 1
                    aPositions(i) = BitConverter.ToInt16(aRawData, i * 2)
                Next
                SError = New SCommunicationError(ECommunicationError.NoError)
            End If

            ' Speeds are read only after the positions were read without error; an error from the
            ' speed read is still returned.
            If SError.IsError = False Then
                '-----------------
                ' Speed
                Dim aSpeeds(4) As Double         'known bug !? 5 entries in RAM instead of 3

                ' Only the first 10 bytes of this buffer are filled and decoded.
                Dim aSpeedRawData(2 * 1024 - 1) As Byte
                Dim index As Integer = 0

                ' Reads from offset 70, one above the position block, into its own buffer.
                SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aSpeedRawData, 70, 10, Nothing)
                For i As Integer = 0 To 4
                    index = 2 * i
                    ' A pair of 0xFF bytes is reported as speed 0.0 instead of being decoded;
                    ' otherwise it would decode to -1 and give -0.015625.
                    If aSpeedRawData(index + 0) = 255 And aSpeedRawData(index + 1) = 255 Then
                        aSpeeds(i) = 0.0
                    Else
                        ' The high byte is aSpeedRawData(index + 1), so the bytes 80 00 give wert
                        ' = 0x0080 = 128.
                        Dim wert As Integer = (CInt(aSpeedRawData(index + 1)) << 8) + aSpeedRawData(index + 0)
                        ' Two's-complement sign handling for a 16-bit value: 0xFF00 has the sign
                        ' bit set, Xor 0xFFFF gives 0x00FF, adding 1 gives 256, so vzWert = -256.
                        Dim vzWert As Integer = CInt(IIf((wert And &H8000) = &H8000, 0 - (((wert Xor &HFFFF) + 1)), wert))
                        ' Scaling by 0.015625 (1/64) turns 128 into 2.0 and -256 into -4.0.
                        aSpeeds(i) = CDbl(vzWert * (0.015625))
                    End If
                Next i


                Dim cnt As Integer = 0
                ' Fills the second half of aPositions from aSpeeds in order, one speed per
                ' channel.
                For i As Integer = pNum_of_channels To pNum_of_channels * 2 - 1
                    ' CInt rounds to the nearest integer with ties to even, so 2.5 becomes 2 and
                    ' 3.5 becomes 4.
                    aPositions(i) = CInt(aSpeeds(cnt))
                    cnt += 1
                Next

            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#End Region

        ''' <summary>
        ''' Reads pBytesToRead bytes at pAddress from the Param data location into the caller's
        ''' array inside an automatic session.
        ''' </summary>
        Public Function ReadAddress(ByRef pArray() As Byte, pAddress As Long, pBytesToRead As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.Param, pArray, pAddress, pBytesToRead, Nothing)
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#Region "Motor Group Info"
        ''' <summary>
        ''' Reads one byte per channel from the 10 bytes at offset 109 and returns each value plus
        ''' one; the channel count comes from the product info.
        ''' </summary>
        Public Function GetMotorGroupAssigment(ByRef aInfo() As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim SInternalProductInfo As ControlBoxXCP.StructInternalProductInfo = Nothing
            SError = CType(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(SInternalProductInfo)
            If SError.IsError = False Then
                ' The array is sized before the read, so after a failed read it holds zeros of the
                ' right length.
                ReDim aInfo(SInternalProductInfo.NumMultiFunctionalHardwareChannels - 1)
                Dim aRawData(9) As Byte

                SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aRawData, 109, 10, Nothing)
                If SError.IsError = False Then
                    For i As Integer = 0 To aInfo.Length - 1
                        ' The +1 makes the values one-based: a raw 0 is returned as 1 and a raw 2
                        ' as 3.
                        aInfo(i) = CInt(aRawData(i)) + 1
                    Next
                    SError = New SCommunicationError(ECommunicationError.NoError)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

#Region "MODBUS"
        ''' <summary>
        ''' Returns the 18 bytes at offset 26 as 36 uppercase hex characters with no separators, or
        ''' String.Empty when connecting, reading or disconnecting fails. For the bytes 0A FF the
        ''' text starts "0AFF".
        ''' </summary>
        Public Function GetUICharacteristicsString() As String
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return String.Empty

            Dim sData = New Byte(2047) {}
            Dim sResult As String = String.Empty
            ' Only 18 of the 2048 buffer bytes are requested.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 26, 18, Nothing)

            If SError.IsError = False Then
                ' If the read succeeds but reports a different byte count, the "Err: Length" text
                ' is returned as the result string and not as an error.
                If SError.AffectedDataBytesOrElements = 18 Then
                    ' The first 16 bytes and the last 2 are formatted the same way, so the two
                    ' loops together give one continuous 36-character string.
                    For i As Integer = 0 To 16 - 1
                        sResult &= Format(sData(i), "X2")
                    Next

                    For i As Integer = 16 To 18 - 1
                        sResult &= Format(sData(i), "X2")
                    Next
                Else
                    sResult = "Err: Length = " & SError.ToString
                End If
            Else
                ' This text is replaced by String.Empty below, because SError is still an error
                ' when the method returns.
                sResult = "Err: " & SError.ToString
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            ' Any communication error, including a failed disconnect, gives String.Empty, so
            ' callers cannot tell an error from an empty result.
            If SError.IsError Then Return String.Empty
            Return sResult

        End Function

        ''' <summary>
        ''' Formats the 58 bytes at offset 114 as an indented hex dump: 56 data bytes in rows of 16
        ''' bytes (32 hex characters), then a "Checksum=" line with the last two bytes. Error
        ''' handling matches GetUICharacteristicsString.
        ''' </summary>
        Public Function GetHWSettingsString() As String
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return String.Empty

            Dim sData = New Byte(2047) {}
            Dim sResult As String = String.Empty
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 114, 58, Nothing)

            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements = 58 Then
                    ' Two tabs indent the first row; every new line added below is indented the
                    ' same way.
                    sResult &= vbTab & vbTab
                    For i As Integer = 0 To 56 - 1
                        sResult &= Format(sData(i), "X2")
                        ' A line break follows bytes 15, 31 and 47, giving rows of 16, 16, 16 and
                        ' 8 bytes.
                        If ((i + 1) Mod 16 = 0) Then
                            sResult &= vbCrLf & vbTab & vbTab
                        End If
                    Next
                    ' Bytes 56 and 57 make up the checksum, printed as four hex characters.
                    sResult &= vbCrLf & vbTab & vbTab & "Checksum="
                    For i As Integer = 56 To 58 - 1
                        sResult &= Format(sData(i), "X2")
                    Next
                Else
                    ' As in GetUICharacteristicsString, this text reaches the caller only when the
                    ' read succeeds with a different byte count.
                    sResult = "Err: Length " & SError.ToString
                End If
            Else
                sResult = "Err: " & SError.ToString
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            ' Every communication error, including a failed disconnect, becomes String.Empty.
            If SError.IsError Then Return String.Empty
            Return sResult

        End Function
#End Region

#Region "Powerfail Errors"
        ''' <summary>
        ''' Reads one byte at offset 50 as a count from 0 to 255; a read that returns any other byte
        ''' count becomes DataMismatch and the output stays -1.
        ''' </summary>
        Public Function GetNumberOfPowerFailErrors(ByRef iNumOfPowerFailErrors As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            iNumOfPowerFailErrors = -1

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData = New Byte(2047) {}
            ' Offset 50 is also the second byte that GetNumberOfPowerOffs reads.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 50, 1, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements = 1 Then
                    iNumOfPowerFailErrors = sData(0)
                Else
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

        ''' <summary>
        ''' Reads two bytes at offset 49 but returns only the first, so the count ranges from 0 to
        ''' 255; the output stays -1 on any read error or byte-count mismatch.
        ''' </summary>
        Public Function GetNumberOfPowerOffs(ByRef iNumberOfPowerOffs As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            iNumberOfPowerOffs = -1

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData = New Byte(2047) {}
            ' The byte-count check below requires both bytes to be reported even though only
            ' sData(0) is used.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 49, 2, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements = 2 Then
                    iNumberOfPowerOffs = sData(0)
                Else
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#Region "SystemState"
        ''' <summary>
        ''' Reads one byte at offset 48 as the system state; -1 means it was not read, either from
        ''' an error or a byte-count mismatch.
        ''' </summary>
        Public Function GetSystemState(ByRef iSystemState As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            iSystemState = -1

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData = New Byte(2047) {}
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 48, 1, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements = 1 Then
                    iSystemState = sData(0)
                Else
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#End Region

#Region "Last-RelayClickInfo"
        ''' <summary>
        ''' Reads the same two bytes at offset 112 as GetRelayClicks, but returns only byte 0 and
        ''' checks that both bytes were reported.
        ''' </summary>
        Public Function GetLastRelayClickInfo(ByRef iLastRelayClickInfo As Integer) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            iLastRelayClickInfo = -1

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim sData = New Byte(2047) {}
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, sData, 112, 2, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements = 2 Then
                    iLastRelayClickInfo = sData(0)
                Else
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

        ''' <summary>
        ''' Decodes five speeds from the 10 bytes at offset 70 in the same way as
        ''' GetActuatorSpeedAndPositions, but keeps them as Double. The caller's array is replaced
        ''' by a new five-element array; the parameter name says positions but the values are
        ''' speeds.
        ''' </summary>
        Public Function GetActuatorSpeed(ByRef aPositions() As Double) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim aSpeeds(4) As Double
            Dim aRAWData(2 * 1024 - 1) As Byte
            Dim index As Integer = 0

            ' A bad result here is returned to the caller after the disconnect below, so check it
            ' before using the array.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aRAWData, 70, 10, Nothing)

            For i As Integer = 0 To 4
                index = 2 * i
                ' Both bytes 0xFF mean speed 0.0 instead of the decoded -1/64.
                If aRAWData(index + 0) = 255 And aRAWData(index + 1) = 255 Then
                    aSpeeds(i) = 0.0
                Else
                    ' Little-endian pair: bytes 00 01 give 256, which scales to 4.0.
                    Dim wert As Integer = (CInt(aRAWData(index + 1)) << 8) + aRAWData(index + 0)
                    Dim vzWert As Integer = CInt(IIf((wert And &H8000) = &H8000, 0 - (((wert Xor &HFFFF) + 1)), wert))
                    aSpeeds(i) = CDbl(vzWert * (0.015625))
                End If
            Next i

            ' The local array itself is handed to the caller, so any earlier contents of the
            ' caller's array are not used.
            aPositions = aSpeeds

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#Region "SetActuatorPositions"
        ''' <summary>
        ''' Sets the Actuator positions via the MANUALxVELOCITY_COMMANDS
        ''' </summary>
        ''' <param name="iMotChanNumber">not the MFA-Number! the position in the Contol-Box-Info Message , read with getInternalProductInfo command</param>
        ''' <param name="iPosition"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SetActuatorPosition(ByVal iMotChanNumber As Integer, ByVal iPosition As Integer) As SCommunicationError
            ' Builds a five-byte user command: 0xA0, a 16-bit channel mask with only the chosen
            ' bit set, then the position as a signed 16-bit value, both in machine byte order. For
            ' channel 2 and position 300 on a little-endian machine the bytes are A0 04 00 2C 01.
            ' A channel number at or above the product-info channel count returns
            ' TestDevice_InvalidMotorChannel without sending anything.
            Dim SError = New SCommunicationError(ECommunicationError.NoError)

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            Dim SInternalProductInfo As ControlBoxXCP.StructInternalProductInfo = Nothing
            SError = CType(Comm.ControlBox, UnknownXCPControlbox).GetInternalProductInfo(SInternalProductInfo)
            If SError.IsError = False Then

                ' The channel is a zero-based index into the product-info channel list, so with 4
                ' channels the valid values are 0 to 3.
                If iMotChanNumber >= SInternalProductInfo.NumMultiFunctionalHardwareChannels Then
                    SError = New SCommunicationError(ECommunicationError.TestDevice_InvalidMotorChannel)
                Else
                    Dim aRawData(9) As Byte

                    SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aRawData, 69, 10, Nothing)
                    If SError.IsError = False Then
                        Dim aControlSequence(4) As Byte
                        aControlSequence(0) = &HA0
                        ' 1 << iMotChanNumber sets one bit per channel: channel 0 gives mask 1 and
                        ' channel 3 gives mask 8.
                        Array.Copy(BitConverter.GetBytes(CType(1 << iMotChanNumber, UInt16)), 0, aControlSequence, 1, 2)
                        ' CType to Int16 throws OverflowException for positions outside -32768 to
                        ' 32767.
                        Array.Copy(BitConverter.GetBytes(CType(iPosition, Int16)), 0, aControlSequence, 3, 2)

                        SError = CType(Comm.ControlBox, IControlBox).UserCommand(aControlSequence)
                    End If

                End If
            End If
            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function
#End Region

#Region "UploadParamFW-Image"
        ''' <summary>
        ''' Copies the device's parameter image into a file. It reads a 16-bit little-endian length
        ''' from offset 17 of IOregRead, reads that many bytes through the plain Read overload, and
        ''' writes them to aImagePath. The file is created only after a full-length read.
        ''' </summary>
        Public Function UploadParameterImage(ByVal aImagePath As String) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            Dim aLen As Integer
            Dim aData(2) As Byte

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' Only the first two bytes of the three-element buffer are requested and used.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aData, 17, 2, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements <> 2 Then
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                Else
                    ' Byte 1 is the high byte: the bytes 00 04 give a length of 1024.
                    aLen = (CInt(aData(1)) << 8) + aData(0)
                    ' The buffer is resized to exactly the announced length, so the file gets no
                    ' extra bytes.
                    ReDim aData(aLen - 1)
                    SError = Comm.ControlBox.Read(aData, 0, aLen)
                    If SError.IsError = False Then
                        If SError.AffectedDataBytesOrElements <> aLen Then
                            SError = New SCommunicationError(ECommunicationError.DataMismatch)
                        Else
                            ' FileMode.Create replaces an existing file at this path.
                            Dim aStream As New IO.FileStream(aImagePath, IO.FileMode.Create)
                            aStream.Write(aData, 0, aData.Length)
                            aStream.Close()
                        End If
                    End If
                End If
            End If

            If SError.IsError Then
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

        ''' <summary>
        ''' Writes a file to the device's parameter area and verifies it. The announced length is
        ''' read first, the download is started, and the file must be exactly that many bytes. It is
        ''' then written, read back and compared byte for byte. ParameterCommit(False) runs only if
        ''' every length check and the comparison pass.
        ''' </summary>
        Public Function DownloadParameterImage(ByVal aImagePath As String) As SCommunicationError
            Dim SError = New SCommunicationError(ECommunicationError.NoError)
            Dim aData(2047) As Byte
            Dim aLen As Integer
            Dim aCompare(2047) As Byte

            SError = ConnectInternal()
            If SError.IsError Then Return SError

            ' The length is read into aCompare, which is later used again as the read-back buffer.
            SError = Comm.ControlBox.Read(IControlBox.enumDataLocation.IOregRead, aCompare, 17, 2, Nothing)
            If SError.IsError = False Then
                If SError.AffectedDataBytesOrElements <> 2 Then
                    SError = New SCommunicationError(ECommunicationError.DataMismatch)
                Else
                    ' Same little-endian length decoding as UploadParameterImage: the bytes 00 02
                    ' give 512.
                    aLen = (CInt(aCompare(1)) << 8) + aCompare(0)
                    ReDim aData(aLen - 1)
                    ReDim aData(aLen - 1)

                    'download
                    SError = Comm.ControlBox.BeginParameterDownload
                    ' The file is opened only after BeginParameterDownload succeeds; FileMode.Open
                    ' throws if the file is missing.
                    If SError.IsError = False Then
                        Using aStream As New IO.FileStream(aImagePath, IO.FileMode.Open)

                        ' A file of any other size is rejected before anything is written, so the
                        ' device never receives a partial image.
                        If aStream.Length <> aLen Then
                            SError = New SCommunicationError(ECommunicationError.TestDevice_Exception_InvalidParameter)
                        Else
                            aStream.Read(aData, 0, aLen)
                            aStream.Close()

                            ' Writes exactly aLen bytes; a different reported count becomes
                            ' TestDevice_ParameterDownloadLengthMismatch.
                            SError = Comm.ControlBox.Write(aData, 0, aLen)
                            If SError.IsError = False Then
                                If SError.AffectedDataBytesOrElements <> aLen Then
                                    SError = New SCommunicationError(ECommunicationError.TestDevice_ParameterDownloadLengthMismatch)
                                Else
                                    'compare
                                    SError = Comm.ControlBox.Read(aCompare, 0, aLen)
                                    ' A read-back that returns a different byte count fails before
                                    ' any comparison.
                                    If SError.IsError = False Then
                                        If SError.AffectedDataBytesOrElements <> aLen Then
                                            SError = New SCommunicationError(ECommunicationError.TestDevice_ParameterCompareLengthMismatch)
                                        Else
                                            ' Stops at the first differing byte; the error does
                                            ' not say which offset differed.
                                            For i As Integer = 0 To aLen - 1
                                                If aCompare(i) <> aData(i) Then
                                                    SError = New SCommunicationError(ECommunicationError.TestDevice_ParameterDownloadMissmatch)
                                                    Exit For
                                                End If
                                            Next i

                                            If SError.IsError = False Then
                                                ' Commit is the last step and runs only when the
                                                ' read-back matched the file exactly.
                                                SError = Comm.ControlBox.ParameterCommit(False)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        End Using

                    End If

                End If

            End If

            ' On failure the disconnect result is discarded so the caller sees the original
            ' error.
            If SError.IsError Then
                ' The close still runs here so a failed download does not leave an automatic
                ' session open.
                DisconnectInternal()
            Else
                SError = DisconnectInternal()
            End If

            Return SError
        End Function

#End Region

    End Class

End Namespace
