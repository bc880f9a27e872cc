Imports System.IO.Ports
Imports GarroVik.Communication.Base.CNA
Imports GarroVik.Communication
Imports GarroVik.Communication.USB
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.BL.DataTypes
Imports GarroVik.Communication.Base.CNA.CB.DataTypes
Imports GarroVik.Tools.Logging
Imports GarroVik.DataHandler
Imports GarroVik.ObjectData

Namespace CommHigh

	Partial Public Class CommBase
		Implements IDisposable

		'===>  Def of variables
#Region "Main communication object CBCommunicationObject"
		Protected Shared ReadOnly padlock0 As New Object
		Private oComm As GarroVik.Communication.Communication

		Private WithEvents oSerialNet As System.IO.Ports.SerialPort

		Friend Const C_DEFAULT_COMPORT As String = "COM1"

		'''<summary>the handler object for  the ConnectionCheckthread</summary>
		Private oConnectionCheckThread As clsCommConnCheckThread = Nothing

		'''<summary>list of the first controlbox with its bootloader (virtual com-port)</summary>
		Private lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)

		''' <summary>
		''' Guards the controlbox info list and is handed out through PadLock, so outside callers
		''' can lock the same object.
		''' </summary>
		Private padLockObject As New Object
		Private disposedValue As Boolean
		Private oSessionData As GarroVik.ObjectData.ISessionData = Nothing

		Private oCommData As CommData = Nothing

		Private Const C_DONGLEDATA_CURRENT_VERSION As Byte = 1
		Private Const C_DONGLEDATASIZE_REV0 As Integer = 145
		Private Const C_DONGLEDATASIZE_REV2 As Integer = 148
		Private Const C_DONGLEDATA_INTERNAL_PRODTYPEPRODVARIANT_SIZE As Integer = 2
		Private Const C_DONGLEDATA_INTERNAL_PRODTYPE_SIZE As Integer = 2
		Private Const C_DONGLEDATA_DEVICETYPE_SIZE As Integer = 2
		Private Const C_DONGLEDATA_INTERNAL_PRODUCTVARIANT_SIZE As Integer = 1
		Private Const C_DONGLEDATA_PADDINGBYTE_SIZE As Integer = 1
		Private Const C_DONGLEDATA_VERSIONNUM_SIZE As Integer = 1
		Private Const C_DONGLEDATA_CONFIGREV_SIZE As Integer = 4
		Private Const C_DONGLEDATA_DISPLAYEDCBNAME_SIZE As Integer = 30
		Private Const C_DONGLEDATA_BRANDING_SIZE As Integer = 2
		Private Const C_DONGLEDATA_CONFIGBUILD_SIZE As Integer = 1
		Private Const C_DONGLEDATA_FILENAME_SIZE As Integer = 50
		Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE As Integer = 36
		Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE As Integer = 16
		Private Const C_DONGLEDATA_DONGLEDATA_VALID_SIZE As Integer = 1
		Private Const C_DONGLEDATA_CRC_SIZE As Integer = 2

		<DllImport("winmm.dll", EntryPoint:="waveOutSetVolume")>
		Private Shared Function WaveOutSetVolume(ByVal hwo As IntPtr, ByVal dwVolume As UInteger) As Integer
		End Function

#End Region

#Region "Properties"

		''' <summary>
		''' Only the port name is set here. SessionData and CommData stay Nothing until SessionData
		''' is assigned.
		''' </summary>
		Public Sub New(ByVal portName As String)
			oComm = New GarroVik.Communication.Communication() With {
				.PortName = portName
			}
		End Sub

		Public Sub New(ByVal sessionData As GarroVik.ObjectData.ISessionData, portName As String)
			Me.New(portName)
			Me.SessionData = sessionData
		End Sub

		Public ReadOnly Property PadLock() As Object
			Get
				Return padLockObject
			End Get
		End Property

		Friend Property SessionData() As GarroVik.ObjectData.ISessionData
			Get
				Return oSessionData
			End Get
			Set(ByVal value As GarroVik.ObjectData.ISessionData)
				oSessionData = value

				' CommData is built only from the first session assigned. Later session changes
				' keep the existing CommData.
				If oCommData Is Nothing Then
					oCommData = New CommData(oSessionData)
				End If
			End Set
		End Property

		Public Property CommData() As CommData
			Get
				Return oCommData
			End Get
			Set(ByVal value As CommData)
				oCommData = value
			End Set
		End Property

		Public ReadOnly Property HasCCThread() As Boolean
			Get
				Return (oConnectionCheckThread IsNot Nothing)
			End Get
		End Property

		Public ReadOnly Property ConnectionCheckThread() As clsCommConnCheckThread
			Get
				Return oConnectionCheckThread
			End Get
		End Property

		Public Property CBCommunicationObject() As GarroVik.Communication.Communication
			Get
				Return oComm
			End Get
			Private Set(ByVal value As GarroVik.Communication.Communication)
				oComm = value
			End Set
		End Property

		''' <summary>Specifies the communicaiton port object.</summary>
		Public Shared Property PreferredCOMPort() As String = C_DEFAULT_COMPORT
		''' <summary>Specifies the Mode for next LinX connection</summary>
		Public Property LinModeSwitchSetting() As GarroVik.Communication.Wrapper.LIN.DataTypes.EModeSetting = 0

		''' <summary>Indicates that the client is currently switching the COMPort
		''' i.e. the COMPort-update in the GUI timertick is disabled</summary>
		Public Property SwitchingCOMPort() As Boolean

		'''<summary>Indicates that the Comm-Object was opened by the Client for actual use
		'''<para>the Commobject is also used for BaudrateScan, etc. in the background</para>
		'''</summary>
		Public Property IsActivelyUsedPort() As Boolean = True

		Public ReadOnly Property IsCOMPortOpen() As Boolean
			Get
				' False when there is no communication object, so callers need no null check.
				If CBCommunicationObject IsNot Nothing Then
					Return CBCommunicationObject.PortIsOpen
				Else
					Return False
				End If
			End Get
		End Property

		Public Property COMPort() As String
			Get
				Return CBCommunicationObject.PortName
			End Get
			Set(ByVal value As String)
				' The flag stays True for the whole close/reopen, so a GUI timer does not refresh
				' the port at the same time.
				SwitchingCOMPort = True
				' The port is always closed first, so below here IsCOMPortOpen is False and the
				' same-name branch reopens it.
				If IsCOMPortOpen Then
					CloseCOMPort()
				End If
				If CBCommunicationObject.PortName <> value Then
					CBCommunicationObject.PortName = value
					' With DontOpenCOMPort set, the new name is stored but the port stays closed
					' until OpenCOMPort(True) is called.
					If Not (DontOpenCOMPort) Then OpenCOMPort()
				ElseIf Not (IsCOMPortOpen) = True Then
					If Not (DontOpenCOMPort) Then OpenCOMPort()
				End If
				SwitchingCOMPort = False
			End Set
		End Property

		Private _DontOpenCOMPort As Boolean

		Public Property DontOpenCOMPort() As Boolean
			Get
				Return _DontOpenCOMPort
			End Get
			Set(ByVal value As Boolean)
				_DontOpenCOMPort = value
			End Set
		End Property

		Public Property CommInfoUpdateDelegate() As Action(Of GarroVik.Communication.Communication.ECommInfoUpdate, String, String)
			Get
				' This instance property is backed by a shared member, so setting it on one
				' CommBase changes it for every instance.
				Return GarroVik.Communication.Communication.CommInfoUpdateDelegate
			End Get
			Set(ByVal value1 As Action(Of GarroVik.Communication.Communication.ECommInfoUpdate, String, String))
				GarroVik.Communication.Communication.CommInfoUpdateDelegate = value1
			End Set
		End Property

		Public ReadOnly Property PortType() As GarroVik.Communication.Wrapper.Base.DataTypes.EPortType
			Get
				' Reports unknown both when there is no communication object and when it has no
				' port wrapper yet.
				If CBCommunicationObject?.SerialPort IsNot Nothing Then
					Return CBCommunicationObject.SerialPort.PortType
				Else
					Return GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.unknown
				End If
			End Get
		End Property

		Public Shared Property LegacyDeviceDetection() As Boolean
			Get
				' Shared setting: it applies to every Communication object in the process.
				Return GarroVik.Communication.Communication.LegacyDeviceDetection
			End Get
			Set(ByVal value As Boolean)
				GarroVik.Communication.Communication.LegacyDeviceDetection = value
			End Set
		End Property

		Public Shared Property IsRecognitionOfAllCBAllowed() As Boolean = False


		' add option to distinguish between commands S and S0 (when supplied)
		''' <summary>Enables the flag for only send S0 Command on search all controlboxes</summary>
		Public Shared Property SendS0() As Boolean = False

		Public Property LastCommitError() As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors = GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors.None

		''' <summary>Indicates that we are working on a additional 'G' Command,Formerly If this Option was enabled the Check CRC Value
		''' Comparing the CRC value calculated by the C# class with the Value from the LEXX Controlbox</summary>
		Public Shared Property UseCRCCheck() As Boolean = False


		'************************************************************************
		'20150717,Changes on the PC tool:Install a special version of the PC tool (IDICos V2.xy) in lane with detection of rivalry CB, 
		'CB AppFeatureBranding recognize feature is contained in general release of IDICos
		''' <summary>Check AppFeatureBranding now showes detected rivalry messages instead of only releasing the app; Action Orfit-82</summary>
		Public Shared Property RecognizeRivalryCB() As Boolean = False
		''' <summary>Recognize All Brandings which are defined in AppFeatureBranding xml;
		''' Hoechstleistung NG page Modulinfo</summary>
		Public Shared Property RecognizeAllBrandings() As Boolean = False
		'************************************************************************

		'20151123,Make one generic version of this application availiable instead of doing different sub versions
		''' <summary>If a CBInitialisationProblem or CBEepromAccessProblem or Incorrect Driverversion occured a Progress control will offer the option to show a debug messagebox</summary>
		Public Shared Property ShowDebugMessagebox() As Boolean = False

		Public Shared Property FlashImageDeviceAutoDetect() As Boolean = False

		'Added on 20160229
		''' <summary>To enable the play of TrackSystem if User want</summary>
		Public Shared Property SoundSelectionDownloadSuccess() As enSoundSelection = enSoundSelection.LOGICDRIVE
		''' <summary>To enable the play of TrackSystem if User want</summary>
		Public Shared Property SoundVariantDownloadSuccess() As enSoundVariant = enSoundVariant.Success1
		''' <summary>To enable the play of TrackSystem if User want</summary>
		Public Shared Property SoundSelectionDownloadFail() As enSoundSelection = enSoundSelection.DISABLED
		''' <summary> To enable the play of TrackSystem if User want</summary>
		Public Shared Property SoundVariantDownloadFail() As enSoundVariant = enSoundVariant.Error2
		''' <summary>True if the AppControllerFramework is initialized, ie AppController is used,
		'''  or an other application that calls the AppcontrollerFramework</summary>
		Public Shared Property IsCMDLineMode() As Boolean = True
		''' <summary>The StartMode of the AppFramework, e.g. if LML is to be called for manualTest UserControl or for machine testing etc.</summary>
		Public Shared Property AppControllerStartMode() As GarroVik.ObjectData.enStartMode = GarroVik.ObjectData.enStartMode.AppFramework_MainForm

		Protected ReadOnly Property CalcEngine() As GarroVik.ObjectData.clsFormulaEngine
			Get
				Return GarroVik.ObjectData.clsFormulaEngine.GetInstance
			End Get
		End Property

		Public ReadOnly Property EpromImageHandler() As GarroVik.EpromImage.clsEpromImageHandler
			Get
				Return GarroVik.EpromImage.clsEpromImageHandler.GetInstance
			End Get
		End Property

		Protected ReadOnly Property XmlZipFileHandler() As GarroVik.SQLDBXMLStore.clsXmlZipFileHandler
			Get
				Return SessionData?.XMLZipFileHandler
			End Get
		End Property

		''' <summary>
		''' Save image flag to doesnt write the actual software to CB but save the binary image file to specific folder for compare purpose
		''' </summary>
		Public Shared Property SaveImage4Compare() As Boolean = False

		''' <summary>
		''' specific folder path for save the image file
		''' </summary>
		Public Shared Property SaveImage4CompareSavePath() As String = "c:\work\"


		''' <summary>The list of connected controllers with all their communication infos</summary>
		Friend Property ConnectedControlboxInfoList() As List(Of clsConnectedControlboxInfo)
			Get
				SyncLock padLockObject
					' An empty or missing list is rebuilt on every read.
					' FirstConnectedControlboxInfo indexes element 0 and relies on this.
					If lstConnectedControlboxInfo Is Nothing OrElse lstConnectedControlboxInfo.Count = 0 Then
						CreateNewConnectedControlboxInfo()
					End If
					Return lstConnectedControlboxInfo
				End SyncLock
			End Get
			Set(ByVal value As List(Of clsConnectedControlboxInfo))
				SyncLock padLockObject
					' Nothing or an empty list is never stored. A Nothing value makes the test
					' Nothing, which counts as False, so the list is rebuilt instead.
					If value?.Count > 0 Then
						lstConnectedControlboxInfo = value
					Else
						CreateNewConnectedControlboxInfo()
					End If
				End SyncLock
			End Set
		End Property

		''' <summary>Convienence method to access the clsConnectedControlboxInfoList directly</summary>
		Public ReadOnly Property FirstConnectedControlboxInfo() As clsConnectedControlboxInfo
			Get
				Return ConnectedControlboxInfoList(0)
			End Get
		End Property

		Private Sub SetRaiseDoEvents(ByVal raise As Boolean)
			Dim lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Me.ConnectedControlboxInfoList
			For Each objConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
				objConnectedControlboxInfo.Controlbox.RaiseDoEvents = raise
			Next
		End Sub

		Public Sub Pause_CBCommunication()
			PauseCCThreadIfNecessary(enCCThreadHandling.PAUSE)
		End Sub

		Public Sub Resume_CBCommunication(Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
			ResumeCCThreadIfNecessary(enCCThreadHandling.RESUME, oConnectionState)
		End Sub

		''' <summary>Pauses the ConnectionCheckthread if it is already running</summary>
		''' <param name="oCCThreadHandling"></param>
		''' <remarks></remarks>
		Friend Sub PauseCCThreadIfNecessary(ByVal oCCThreadHandling As enCCThreadHandling)
			If HasCCThread Then
				' Only PAUSE and PAUSEANDRESUME pause the thread, but DoEvents raising is turned
				' on whenever a thread exists. SetLongTermCommunication uses NONE to get only that
				' effect.
				If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then ConnectionCheckThread.pause_CBCommunication()
				SetRaiseDoEvents(True)
			End If
		End Sub

		''' <summary>Pauses the ConnectionCheckthread if it is already running</summary>
		''' <param name="oCCThreadHandling"></param>
		''' <remarks></remarks>
		Friend Sub PauseCCThreadIfNecessary(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectionState As enConnectionState)
			If HasCCThread Then
				If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then ConnectionCheckThread.pause_CBCommunication(oConnectionState)
				SetRaiseDoEvents(True)
			End If
		End Sub

		''' <summary>Resumes the ConnectionCheckthread if it is already running</summary>
		''' <param name="oCCThreadHandling"></param>
		''' <remarks></remarks>
		Friend Sub ResumeCCThreadIfNecessary(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
			If HasCCThread Then
				' Only RESUME and PAUSEANDRESUME resume the thread, but DoEvents raising is
				' switched off whenever a thread exists.
				If oCCThreadHandling = enCCThreadHandling.RESUME Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then ConnectionCheckThread.resume_CBCommunication(oConnectionState)
				SetRaiseDoEvents(False)
			End If
		End Sub

		''' <summary>
		''' Request the deep-sleep state of the CB so that all requests are ignored from the CB. 
		''' The requests have to be generated by the application and also must trap the ignore answer from the DLL!
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property IsDeepSleep() As Boolean
			Get
				' There is no HasCCThread guard here, so a connection check thread must exist
				' before this is read.
				Return ConnectionCheckThread.IsCBCommunicationDeepSleep
			End Get
		End Property

		Public Sub SetLongTermCommunication()
			If HasCCThread Then
				' Deep sleep is flagged before DoEvents are raised. The thread is not paused here
				' because NONE is passed.
				ConnectionCheckThread.IsCBCommunicationDeepSleep = True
				PauseCCThreadIfNecessary(enCCThreadHandling.NONE)
				SetRaiseDoEvents(True)
			End If
		End Sub

		Public Sub ReleaseLongTermCommunication(Optional ByVal oConnectionCheckstate As enConnectionState = enConnectionState.Check4Alive)
			If HasCCThread Then
				ConnectionCheckThread.IsCBCommunicationDeepSleep = False
				' Resumes the thread directly, without the RESUME check, so a release always
				' restarts checking in the given state.
				ConnectionCheckThread.resume_CBCommunication(oConnectionCheckstate)
				SetRaiseDoEvents(False)
			End If
		End Sub

		Public Sub StartCBCheckThread()
			' The connection check thread of this port is created on the first start.
			If Not HasCCThread Then oConnectionCheckThread = New clsCommConnCheckThread(SessionData, COMPort)
			ConnectionCheckThread.startCBCheckThread()
		End Sub

		''' <summary>
		''' Search which one is used  this COMPort in bootloader or in communication
		''' </summary>
		''' <param name="sCOMPort"></param>
		Friend Function CheckIsCOMPortUsed(ByVal sCOMPort As String) As Boolean
			Dim bCOMPortUsed As Boolean = True
			Dim sTempCOMPort As String

			' The checks run in this order because "LIN-LL" also starts with "LIN" and must be
			' caught first. False is also returned for this object's own open port, a LIN-LL or
			' USB-LL name, an unparsable or out-of-range LIN name, or an unknown prefix, and the
			' callers treat any False result as a port they may take.
			If sCOMPort = CBCommunicationObject.PortName AndAlso CBCommunicationObject.PortIsOpen Then
				bCOMPortUsed = False
			ElseIf sCOMPort.ToUpper.StartsWith("LIN-LL") Then
				bCOMPortUsed = False
			ElseIf sCOMPort.ToUpper.StartsWith("LIN") Then
				Dim port As Integer = 0
				' A LIN name is mapped to the COM port under it, e.g. "LIN5" becomes "COM5", and
				' that name is compared with this object's port and then with the system check.
				If Integer.TryParse(sCOMPort.Remove(0, "LIN".Length), port) Then
					sTempCOMPort = "COM" & port.ToString
					If sTempCOMPort = CBCommunicationObject.PortName AndAlso CBCommunicationObject.PortIsOpen Then
						bCOMPortUsed = False
					ElseIf port > 256 Then
						'Check at the Loading of the Co,Mport List to avoid disposed LINX COMPort
						bCOMPortUsed = False
					Else
						bCOMPortUsed = Ports.CheckSerialCOMPortIsUsed(sTempCOMPort)
					End If
				Else
					bCOMPortUsed = False
				End If
			ElseIf sCOMPort.ToUpper.StartsWith("USB-LL") Then
				bCOMPortUsed = False
			ElseIf sCOMPort.ToUpper.StartsWith("COM") Then
				' Plain COM names return the system check's result directly, without the own-port
				' shortcut used for LIN names.
				Return Ports.CheckSerialCOMPortIsUsed(sCOMPort)
			ElseIf Not (sCOMPort.ToUpper.StartsWith("COM")) Then
				bCOMPortUsed = False
			End If

			Return bCOMPortUsed
		End Function

		''' <summary>
		''' Treat COMPort removal in Windows10 to prevent cyclic error
		''' (SerialNet is still active and causes error at some other places)
		''' </summary>
		Protected Sub oSerialNetDisposed(sender As Object, e As SerialErrorReceivedEventArgs) Handles oSerialNet.ErrorReceived
		End Sub

		''' <summary>
		''' This is a shared sub for all components that need to access the systems COMPort-List
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Sub SetCOMPortToFirstSystemCOMPort()
			' With no system ports, nothing changes and the current port name is kept.
			If Ports.COMPorts.Count > 0 Then COMPort = Ports.COMPorts(0).PortName
		End Sub


		''' <summary>
		''' Sets the COMPort to the preferred port.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function SetCOMPortToPreferredCOMPort() As Boolean
			Dim retVal As Boolean = False
			' The preferred port is taken only if the system lists it and CheckIsCOMPortUsed
			' returns False for it.
			If Ports.IsCOMPortAvailable(PreferredCOMPort) AndAlso Not CheckIsCOMPortUsed(PreferredCOMPort) Then
				COMPort = PreferredCOMPort
				retVal = True
			Else
				retVal = False
			End If
			Return retVal
		End Function

		''' <summary>
		''' Sets the COMPort to the first available port.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function SetCOMPortToFirstAvailable() As Boolean
			Dim retVal As Boolean = False
			If Ports.COMPorts.Count > 0 Then
				For Each sPort As String In Ports.COMPorts
					retVal = False
					' Takes the first listed port for which CheckIsCOMPortUsed returns False. If
					' none qualifies, the port is left unchanged and False is returned.
					If Not CheckIsCOMPortUsed(sPort) Then
						COMPort = sPort
						retVal = True
						Exit For
					End If
				Next
			Else
				retVal = False
			End If
			Return retVal
		End Function

		''' <summary>Checks whether the current selected COMPorts is used by another application
		''' Function is to make sure, that when working with multiple software-openings, no other application sends commands in parallel with the same comport</summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CheckIsCOMPortUsedByOtherApplication() As Boolean
			Return CheckIsCOMPortUsedByOtherApplication(COMPort)
		End Function

		''' <summary>
		''' Checks whether the given strCOMPort is already used by another application
		''' Function is to make sure, that when working with multiple software-openings, no other application sends commands in parallel with the same comport
		''' </summary>
		''' <param name="strCOMPortToCheck">checks the given COMPort</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CheckIsCOMPortUsedByOtherApplication(ByVal strCOMPortToCheck As String) As Boolean
			Dim bCOMPortUsed As Boolean = True

			'This a usual connection to Same COMPort, when already connted, then it is not used by other Software 
			If (COMPort = strCOMPortToCheck) And (IsCOMPortOpen = True) Then
				Return False
			End If

			' The result is passed on unchanged from CheckIsCOMPortUsed.
			bCOMPortUsed = CheckIsCOMPortUsed(strCOMPortToCheck)

			Return bCOMPortUsed
		End Function

#End Region

#Region " Open/ Close COMPort "

		''' <summary>
		''' Open a COMPort and set PortParameters
		''' </summary>
		''' <param name="bOpenPersistentClosedPort">if DontOpenCOMPort is true, the port must be explicitely opened (deliberately)</param>
		''' <remarks></remarks>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Overridable Function OpenCOMPort(Optional ByVal bOpenPersistentClosedPort As Boolean = False) As Integer
			' Synchronized on an instance method locks Me, so this SyncLock re-enters the same
			' monitor and calls from the Synchronized COMPort setters do not deadlock.
			SyncLock Me
				Dim oLibUSBError As New SCommunicationError
				Dim ret As Integer = -1
				'Test only do this only at the first call !!!
				If IsCOMPortOpen Then Return 0

				' Passing True clears DontOpenCOMPort for good, not just for this call.
				If bOpenPersistentClosedPort Then DontOpenCOMPort = False
				If DontOpenCOMPort Then Return -2
				Try
					CBCommunicationObject.PortName = COMPort
					' This early -1 skips the CloseCOMPort call below, so the controlbox list is
					' not reset on this path.
					If CBCommunicationObject?.SerialPort Is Nothing Then Return ret
					'add support for modeswitchsetting
					If TypeOf (CBCommunicationObject.SerialPort) Is GarroVik.Communication.Wrapper.LIN.ISharedPortWrapperLIN Then
						DirectCast(CBCommunicationObject.SerialPort, GarroVik.Communication.Wrapper.LIN.ISharedPortWrapperLIN).ModeSwitchSetting = LinModeSwitchSetting
					End If
					oLibUSBError = CBCommunicationObject.Open
					If oLibUSBError.IsError Then
						ret = -1
					Else
						ret = 0
					End If
				Catch ex As ObjectDisposedException
					clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-ObjectDisposedException: " & ex.Message, "STOP", "CT-CMD", enLogType.DEBUG, enLogStatus.ERROR)
					ret = -1
				Catch ex As UnauthorizedAccessException
					clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-UnauthorizedAccessException: " & ex.Message, "STOP", "CT-CMD", enLogType.DEBUG, enLogStatus.ERROR)
					ret = -1
				Catch ex As Exception
					clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-GeneralException: " & ex.Message, "STOP", "CT-CMD", enLogType.DEBUG, enLogStatus.ERROR)
					ret = -1
				End Try
				If Err.Number <> 0 Then
					ret = -1
					Err.Clear()
				End If
				' These steps run only after a successful open. A failed open closes the port,
				' which also resets the controlbox list.
				If ret > -1 Then
					'Automatic detection of USB2LOGICdriver
					If CBCommunicationObject.SerialPort.PortType = GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.LIBUSB1 Or CBCommunicationObject.SerialPort.PortType = GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.LIBUSB Then
						CheckUSB2LOGICdriveConverterConnected()
					End If
					'There was no Connect/Disconnect of a CB, take the connected CB or a first CB in the COMPort, or set the application start status to "disconnected"
					If FirstConnectedControlboxInfo.IsControlboxInitialized Then
						SendBurst(FirstConnectedControlboxInfo)
					End If
				Else
					CloseCOMPort()
				End If
				Return ret
			End SyncLock
		End Function

		''' <summary>
		''' Close the COMPort
		''' </summary>
		''' <remarks></remarks>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Overridable Sub CloseCOMPort()
			Try
				' All close errors are swallowed so the list reset below always runs, even when
				' the port has already gone away.
				CBCommunicationObject.Close()
			Catch ex As ObjectDisposedException
			Catch ex As UnauthorizedAccessException
			Catch ex As Exception
			End Try
			' Any close drops the controlbox info, so no stale CB data outlives the connection.
			CreateNewConnectedControlboxInfo()
		End Sub

#End Region


#Region " Bootloader part "

		''' <summary>
		''' Get the ComPort of the first connect controlbox bootloader.
		''' If a COMPort is specified, only the bootloaderversion of this port is returned.
		''' </summary>
		''' <param name="oBootloaderVersion">Version of Bootloader</param>
		''' <param name="sComPort">Optional to get only a specific COMPort Bootloader</param>
		''' <remarks>Synschronisd function,because Comm Object is thread specific when accesswithout lock via other thread</remarks>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function GetComPortOfConnectedControlboxBootloader(ByRef oBootloaderVersion As System.Version,
					Optional ByVal sComPort As String = "") As String
			Dim sBootloaderInfo As GarroVik.Communication.Base.BL.DataTypes.StructBootloaderInfo =
					  New GarroVik.Communication.Base.BL.DataTypes.StructBootloaderInfo
			Try
				Return CBCommunicationObject.GetComPortOfConnectedXCPBootloader(sBootloaderInfo, sComPort, EBootloaderClasses.ALL)

			Finally
				' Runs in Finally, so the ByRef version is written even when the lookup throws,
				' and then holds whatever the unfilled struct carries.
				oBootloaderVersion = sBootloaderInfo.SWVersion
			End Try
		End Function

		''' <summary>
		''' Get the ComPort of the connected controlbox bootloader.
		''' If a COMPort is specified, only the bootloaderversion of this port is returned.
		''' </summary>
		''' <param name="lstBootloaderVersion">Version of Bootloader</param>
		''' <param name="sComPort">Optional to get only a specific COMPort Bootloader</param>
		''' <returns>the COMPort of the found bootloader</returns>
		''' <remarks>Synschronisd function,because Comm Object is thread specific when accesswithout lock via other thread</remarks>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function GetComPortOfConnectedControlboxBootloader(ByRef lstBootloaderVersion As List(Of GarroVik.Communication.Base.BL.DataTypes.StructBootloaderInfo),
					Optional ByVal sComPort As String = "") As String
			' The list is passed ByRef so the lookup can fill in every bootloader it finds.
			Return CBCommunicationObject.GetComPortOfConnectedXCPBootloader(lstBootloaderVersion, sComPort, EBootloaderClasses.ALL)
		End Function

#End Region

	End Class

End Namespace
