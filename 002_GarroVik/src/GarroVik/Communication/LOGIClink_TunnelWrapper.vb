' Drives a LOGIClink adapter as a LIN master, and optionally as a slave, behind the shared LIN
' port-wrapper interfaces. A shared concurrent dictionary maps port names (prefix plus a number)
' to interface/address pairs. The scan callback, AddDevice and Open fill it, and Connect and
' LOGIClinkLINDevice read it. Open resolves and connects the device, then StartLINCommunication
' switches mode, may send a wake-up pulse, and enters service mode through Write. Write and Read
' pace each frame against dtLastSend, register an adapter callback, poll the flag it sets until a
' deadline, and then deregister. The callbacks move dtLastSend back by the estimated frame time,
' so the next frame waits out the remaining gap.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.ComponentModel
Imports LOGIClinkAPINet
Imports System.Collections.Concurrent

Namespace GarroVik.Communication
	''' <summary>IPortWrapper implementation for using the LOGIClink hardware with ELMOS LIN protocoll</summary>
	<EditorBrowsable(EditorBrowsableState.Always)> _
	Partial Public Class LOGIClink_TunnelWrapper
		Inherits LOGIClink_PortWrapper
		Implements ISharedPortWrapperLIN

#Region "Private"

		''' <summary>
		''' Default for AutoDisconnectBusSystem in seconds; PulseNeeded compares the time since
		''' ResetWakeUpTime against it, so after more than 5 idle seconds StartLINCommunication
		''' sends a new wake-up pulse.
		''' </summary>
		Private Const C_AUTODISCONNECT As Integer = 5

		''' <summary>
		''' Port names are this prefix plus a number (e.g. "LIN-LL0") or plus hex address bytes;
		''' GetDeviceName, the scan callback and the PortName setter all rely on its 6-character
		''' length.
		''' </summary>
		Public Const C_PORTNAME_PREFIX As String = "LIN-LL"

		''' <summary>Relativ kann ich nicht prüfen, ob wirklich die 140K gehen!</summary>
		Private Const MAX_BAUDRATE As Integer = 140000

		Private Shared ReadOnly C_DEBUG_NAME As String = "LOGICLINKTUNNELLIN"

		''' <summary>
		''' Written by ReceiveLINCallBack and cleared by Read before each request and by
		''' ReceiveLINCollision; Read reads it only when bReceived is set.
		''' </summary>
		Private oReceivedPackage As LINResponse
		''' <summary>
		''' Time of the last ResetWakeUpTime; PulseNeeded measures idle time from here, and
		''' bFirstPulse covers the first call after Open.
		''' </summary>
		Private dtMasterPulseAvoid As Date = Date.MinValue
		''' <summary>
		''' Reference point for frame pacing; starting 5 seconds in the past makes the first Write
		''' or Read see far more than its timeout elapsed, so it waits only the fixed 2 ms margin.
		''' </summary>
		Private dtLastSend As Date = DateTime.Now.AddSeconds(-5)

		''' <summary>
		''' Address bytes parsed from the PortName suffix; empty when the name carries no address.
		''' </summary>
		Private aOptionalPortAddress() As Byte = New Byte(-1) {}
		Private sPortName As String = "N/A"
		''' <summary>
		''' Set only by ReceiveLINCollision and reset at the start of each Read, so it reflects the
		''' latest Read.
		''' </summary>
		Private bBusCollisionDetected As Boolean = False
		Private bReceived As Boolean = False
		''' <summary>
		''' Set by either send callback and polled by Write; reset before each send so an earlier
		''' completion cannot end the wait.
		''' </summary>
		Private bSendDone As Boolean = False
		Private bPulsDone As Boolean = False
		Private bIsOpen As Boolean = False
		''' <summary>
		''' Set by Open so the first StartLINCommunication pulses regardless of idle time;
		''' PulseNeeded clears it on every call.
		''' </summary>
		Private bFirstPulse As Boolean = False
		''' <summary>
		''' After a jumbo Write, Read allows 5 × WriteTimeout for the answer instead of 1.25 ×.
		''' </summary>
		Private bLastPackageWasJumbo As Boolean = False

		''' <summary>
		''' Lock shared by Read's polling loop and ReceiveLINCallBack so the loop tests bReceived
		''' only when the callback is not midway through storing the response.
		''' </summary>
		Private oReceiveObject As New Object()
		''' <summary>
		''' Frame length of the last Write, used by the send callbacks because their arguments are
		''' not used for the length.
		''' </summary>
		Private iLastSendSize As Integer = 0
		''' <summary>
		''' Shared by every instance; GetLOGIClinkLINPortsDisplayable replaces it with a new empty
		''' dictionary before each scan.
		''' </summary>
		Private Shared dicAvailableLOGIClinkLIN As ConcurrentDictionary(Of String, SInterface) = New ConcurrentDictionary(Of String, SInterface)
#Region "Debug"
		''' <summary>
		''' The debug and trace helpers below forward to Communication with C_DEBUG_NAME as the tag.
		''' </summary>
		Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
			Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
		End Sub
		Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
			Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
		End Sub
		Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
			Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
		End Sub

		Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
			Communication.ShowTraceMessage(C_DEBUG_NAME, s)
		End Sub
		Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
			Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
		End Sub


		Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
			Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
		End Sub

#End Region

#End Region

#Region "Public"

#Region "Constructoren"

		''' <summary>
		''' Defaults: 20000 baud LIN, and 15 ms read/write timeouts that Write and Read use as the
		''' minimum gap between frames; the callback is used for device scanning.
		''' </summary>
		Public Sub New()
			AutoDisconnectBusSystem = C_AUTODISCONNECT
			ModeSwitchSetting = ISharedPortWrapperLIN.enumModeSetting.Standard
			BaudRate = 20000
			DataBits = 8
			Parity = SerialPortWrapper.EParity.None
			StopBits = SerialPortWrapper.EStopBits.None
			DtrEnable = False
			ParityReplace = 0
			Encoding = System.Text.Encoding.ASCII
			ReadBufferSize = 0
			WriteBufferSize = 0
			ReadTimeout = 15
			WriteTimeout = 15
			CallbackAdress = New EventHandler(Of ll_scan_result)(AddressOf LL_LINScanCallBack)
		End Sub

		Public Overrides ReadOnly Property PortType() As IPortWrapper.EPortType
			Get
				Return IPortWrapper.EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER
			End Get
		End Property

		''' <summary>
		''' Optional Device Identification:
		''' EXAMPLE:
		''' Box: 00000000017AD944
		''' " ": Auto Detection (default)
		''' "00000000017AD944": Identify by gevin serialNumber (Manufacturer Serial Number 4 byte as HEX-String (8bytes))
		''' 
		''' </summary>
		''' <param name="sDeviceIdentifier">SerialNumber (LL Serial Number, Connected LIN-Device Serial Number)</param>
		''' <remarks>Provide SerialNumber in order to connect to a specific LOGIClink.</remarks>
		Public Shared Function AddDevice(ByVal sDeviceIdentifier As String, ByVal aPortNameAddress() As Byte) As String
			' GetDeviceName turns an address-style identifier into a port name; an identifier
			' without ':' or '-' comes back unchanged and is used as the key as it is.
			Dim strAvailibleName As String = GetDeviceName(sDeviceIdentifier, aPortNameAddress)


			If Not strAvailibleName.Equals(String.Empty) Then

				' Only a new name is added; if another thread adds the same key first, TryAdd
				' returns False and the result is ignored.
				If Not dicAvailableLOGIClinkLIN Is Nothing AndAlso Not dicAvailableLOGIClinkLIN.ContainsKey(strAvailibleName) Then
					dicAvailableLOGIClinkLIN.TryAdd(strAvailibleName, New LOGIClink_PortWrapper.SInterface(CType(1, ll_intf), aPortNameAddress))
				End If
			End If

			Return strAvailibleName
		End Function

		''' <summary>
		''' Removes every entry whose address matches aPortNameAddress; sDeviceIdentifier is not
		''' used. Returns True when any entry matched. ConcurrentDictionary permits removal while it
		''' is being enumerated.
		''' </summary>
		Public Shared Function RemoveDevice(ByVal sDeviceIdentifier As String, ByVal aPortNameAddress() As Byte) As Boolean
			Dim bFound As Boolean = False

			If dicAvailableLOGIClinkLIN.Keys.Count <> 0 Then
				For Each kvp As KeyValuePair(Of String, SInterface) In dicAvailableLOGIClinkLIN
					' Addresses are compared as "01-AB"-style strings, so both length and every
					' byte must match.
					If BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)) Then
						bFound = True
						dicAvailableLOGIClinkLIN.TryRemove(kvp.Key, New SInterface)
					End If
				Next
			End If
			Return bFound

		End Function

		''' <summary>
		''' For identifiers containing ':' or '-', matching is by aPortNameAddress, not by the split
		''' text. The function returns the key of an entry with that address, the last one
		''' enumerated if several match. Otherwise it builds a name one above the highest numeric
		''' suffix: keys LIN-LL0 and LIN-LL3 give "LIN-LL4", and an empty dictionary gives
		''' "LIN-LL0".
		''' </summary>
		Public Shared Function GetDeviceName(ByVal sDeviceIdentifier As String, ByVal aPortNameAddress() As Byte) As String

			If sDeviceIdentifier.Contains(":") OrElse sDeviceIdentifier.Contains("-") Then
				Dim sDeviceIDs As String() = sDeviceIdentifier.Split(New Char() {":"c, "-"c})
				sDeviceIdentifier = ""
				Dim bFound As Boolean = False
				Dim iLastKeyID = -1
				If dicAvailableLOGIClinkLIN.Keys.Count <> 0 Then
					For Each kvp As KeyValuePair(Of String, SInterface) In dicAvailableLOGIClinkLIN
						If BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)) Then
							bFound = True
							sDeviceIdentifier = kvp.Key
						End If

						Dim iKeyID As Integer = 0
						' Keys whose suffix is not an integer, such as address-style names, do not
						' take part in numbering.
						If Integer.TryParse(kvp.Key.Replace(C_PORTNAME_PREFIX, ""), iKeyID) AndAlso iKeyID > iLastKeyID Then
							iLastKeyID = iKeyID
						End If

					Next
				End If
				If Not bFound Then
					' Wenn nicht gefunden, müssen wir eine neue ID kreieren!
					sDeviceIdentifier = C_PORTNAME_PREFIX + (iLastKeyID + 1).ToString
				End If
			End If
			Return sDeviceIdentifier
		End Function
		''' <summary>
		''' Returns an empty array for an unknown port name instead of failing.
		''' </summary>
		Public Shared Function GetDeviceAddress(ByVal sPort As String) As Byte()
			If Not dicAvailableLOGIClinkLIN Is Nothing AndAlso dicAvailableLOGIClinkLIN.ContainsKey(sPort) Then
				Return dicAvailableLOGIClinkLIN(sPort).LL_Address
			Else
				Return New Byte() {}
			End If
		End Function

		''' <summary>
		''' For example, bytes {&amp;H01, &amp;HAB} give "01AB".
		''' </summary>
		Public Shared Function GetDeviceAddressAsHex(ByVal sPort As String) As String
			Return BitConverter.ToString(GetDeviceAddress(sPort)).Replace("-", "").ToUpper()
		End Function

		Friend Overrides ReadOnly Property InterfaceFound() As Boolean
			Get
				Return Not dicAvailableLOGIClinkLIN Is Nothing AndAlso dicAvailableLOGIClinkLIN.Count <> 0
			End Get
		End Property

		''' <summary>
		''' Entry for the current PortName; for an unknown name a placeholder with an empty address
		''' is returned, and Connect then tries to connect with that.
		''' </summary>
		Private ReadOnly Property LOGIClinkLINDevice() As SInterface
			Get

				If Not dicAvailableLOGIClinkLIN Is Nothing AndAlso dicAvailableLOGIClinkLIN.ContainsKey(Me.PortName) Then
					Return dicAvailableLOGIClinkLIN(Me.PortName)
				Else
					Return New SInterface(CType(1, ll_intf), New Byte() {})
				End If
			End Get
		End Property


#End Region

#Region "Properties"


#Region "Properties, die das Interface erfordert"


		Public Overrides Property ActivePortMode() As IPortWrapper.EPortMode
			Get
				Return _ActivePortMode
			End Get
			Set(ByVal value As IPortWrapper.EPortMode)
				_ActivePortMode = value
			End Set
		End Property
		Private _ActivePortMode As IPortWrapper.EPortMode

		''' <summary>
		''' Idle time in seconds after which PulseNeeded reports that a new wake-up pulse is due.
		''' </summary>
		Public Property AutoDisconnectBusSystem() As Integer Implements ISharedPortWrapperLIN.AutoDisconnectBusSystem
			Get
				Return _AutoDisconnectBusSystem
			End Get
			Set(ByVal value As Integer)
				_AutoDisconnectBusSystem = value
			End Set
		End Property
		Private _AutoDisconnectBusSystem As Integer


		Private Property ActiveLayerType() As ISharedPortWrapperLIN.enumLINType Implements ISharedPortWrapperLIN.ActiveLayerType
			Get
				Return _enLINMode
			End Get
			Set(ByVal value As ISharedPortWrapperLIN.enumLINType)
				_enLINMode = value
			End Set
		End Property
		Private _enLINMode As ISharedPortWrapperLIN.enumLINType


		Public ReadOnly Property BusCollisionDetected() As Boolean Implements ISharedPortWrapperLIN.BusCollisionDetected
			Get
				Return bBusCollisionDetected
			End Get
		End Property


		Public ReadOnly Property MaxAvailableBaudRate() As Integer Implements ISharedPortWrapperLIN.MaxAvailableBaudRate
			Get
				Return MAX_BAUDRATE
			End Get
		End Property


		''' <summary>
		''' ProductionMode suppresses the wake-up pulse block in StartLINCommunication.
		''' </summary>
		Public Property ModeSwitchSetting() As ISharedPortWrapperLIN.enumModeSetting Implements ISharedPortWrapperLIN.ModeSwitchSetting
			Get
				Return _ModeSwitchSetting
			End Get
			Set(ByVal value As ISharedPortWrapperLIN.enumModeSetting)
				_ModeSwitchSetting = value
			End Set
		End Property
		Private _ModeSwitchSetting As ISharedPortWrapperLIN.enumModeSetting

		''' <summary>
		''' Parses an address from the suffix. "LIN-LL01:AB" (11 chars &gt; 8) yields {&amp;H01,
		''' &amp;HAB}. A longer suffix without separators, like "LIN-LL123", resets the name to
		''' "LIN-LL0" and keeps the previous address. Names of 8 chars or fewer, like "LIN-LL3",
		''' clear it. Non-hex or over-FF parts make Convert.ToByte throw.
		''' </summary>
		Public Overrides Property PortName() As String
			Get
				Return sPortName
			End Get
			Set(ByVal value As String)
				sPortName = value

				If sPortName.Length > C_PORTNAME_PREFIX.Length + 2 Then
					Dim sOptional As String = sPortName.Remove(0, C_PORTNAME_PREFIX.Length)

					If sOptional.Contains(":") OrElse sOptional.Contains("-") Then
						Dim sElement() As String = sOptional.Split(New Char() {":"c, "-"c})

						ReDim aOptionalPortAddress(sElement.Length - 1)
						For i As Integer = 0 To sElement.Length - 1
							aOptionalPortAddress(i) = Convert.ToByte(sElement(i), 16)
						Next
					Else
						sPortName = "LIN-LL0"
						Return
					End If
				Else
					aOptionalPortAddress = New Byte(-1) {}
				End If
			End Set
		End Property
		Private ReadOnly Property PortNameAddress() As Byte()
			Get
				Return aOptionalPortAddress
			End Get
		End Property
		''' <summary>
		''' At least two address bytes are required; with fewer, Open and Connect look the device up
		''' by PortName instead.
		''' </summary>
		Private ReadOnly Property UseOptionalAddress() As Boolean
			Get
				Return Me.PortNameAddress IsNot Nothing AndAlso Me.PortNameAddress.Length > 1
			End Get
		End Property

		Public Overrides ReadOnly Property IsOpen() As Boolean

			Get
				Return bIsOpen
			End Get

		End Property

		Public Overrides Property BaudRate() As Integer

			Get
				Return _BaudRate
			End Get
			Set(ByVal Value As Integer)
				_BaudRate = Value
			End Set
		End Property
		Private _BaudRate As Integer

		Public Overrides Property DataBits() As Integer

			Get
				Return _DataBits
			End Get
			Set(ByVal Value As Integer)
				_DataBits = Value
			End Set
		End Property
		Private _DataBits As Integer

		Public Overrides Property Parity() As SerialPortWrapper.EParity
			Get
				Return _Parity
			End Get
			Set(ByVal Value As SerialPortWrapper.EParity)
				_Parity = Value
			End Set
		End Property
		Private _Parity As SerialPortWrapper.EParity

		Public Overrides Property StopBits() As SerialPortWrapper.EStopBits

			Get
				Return _StopBits
			End Get
			Set(ByVal Value As SerialPortWrapper.EStopBits)
				_StopBits = Value
			End Set
		End Property
		Private _StopBits As SerialPortWrapper.EStopBits

		Public Overrides Property DtrEnable() As Boolean
			Get
				Return _DtrEnable
			End Get
			Set(ByVal Value As Boolean)
				_DtrEnable = Value
			End Set
		End Property
		Private _DtrEnable As Boolean

		Public Overrides Property ParityReplace() As Byte

			Get
				Return _ParityReplace
			End Get
			Set(ByVal Value As Byte)
				_ParityReplace = Value
			End Set
		End Property
		Private _ParityReplace As Byte

		Public Overrides Property Encoding() As System.Text.Encoding

			Get
				Return _Encoding
			End Get
			Set(ByVal Value As System.Text.Encoding)
				_Encoding = Value
			End Set
		End Property
		Private _Encoding As System.Text.Encoding

		Public Overrides Property ReadBufferSize() As Integer
			Get
				Return _ReadBufferSize
			End Get
			Set(ByVal Value As Integer)
				_ReadBufferSize = Value
			End Set
		End Property
		Private _ReadBufferSize As Integer

		Public Overrides Property WriteBufferSize() As Integer

			Get
				Return _WriteBufferSize
			End Get
			Set(ByVal Value As Integer)
				_WriteBufferSize = Value
			End Set
		End Property
		Private _WriteBufferSize As Integer

		Public Overrides Property ReadTimeout() As Integer

			Get
				Return _ReadTimeout
			End Get
			Set(ByVal Value As Integer)
				_ReadTimeout = Value
			End Set
		End Property
		Private _ReadTimeout As Integer

		Public Overrides Property WriteTimeout() As Integer

			Get
				Return _WriteTimeout
			End Get
			Set(ByVal Value As Integer)
				_WriteTimeout = Value
			End Set
		End Property
		Private _WriteTimeout As Integer

		''' <summary>
		''' Reports nothing pending, because the direct-mode Read waits on the adapter itself.
		''' </summary>
		Public Overrides ReadOnly Property BytesToRead() As Integer
			Get
				Return 0

			End Get
		End Property

#End Region

#Region "Properties, die dieser WRAPPER definiert"

		Public Property SendPackageDuration() As Integer Implements ISharedPortWrapperLIN.SendPackageDuration
			Get
				Return _SendPackageDuration
			End Get
			Set(ByVal value As Integer)
				_SendPackageDuration = value
			End Set
		End Property
		Private _SendPackageDuration As Integer

#End Region

#End Region

#End Region

#Region "Funktionen"


#Region "Suche"

		''' <summary>
		''' Each call rescans, rebuilding the shared dictionary, so the numbering is assigned anew
		''' and entries added only by AddDevice disappear.
		''' </summary>
		Public Overrides Function GetPortNames() As String()
			Return GetLOGIClinkLINPortsDisplayable().ToArray()
		End Function


		Public Overrides Function GetAvailablePorts() As String()
			Return GetLOGIClinkLINPortsDisplayable().ToArray()
		End Function

		Public Shared Function GetLOGIClinkLINPortsDisplayable() As List(Of String)

			' A fresh dictionary is installed before scanning so that devices no longer present
			' are dropped; the scan callback fills the new instance.
			dicAvailableLOGIClinkLIN = New ConcurrentDictionary(Of String, SInterface)
			Return GetLOGIClinkPortsDisplayable(AddressOf LL_LINScanCallBack, dicAvailableLOGIClinkLIN)

		End Function

#End Region
		''' <summary>
		''' With an address in PortName, the device is only registered in the dictionary, and no
		''' scan is done. Otherwise a hardware scan runs with the scan callback registered. In both
		''' cases Connect decides the final state: on failure the base port is closed, and on
		''' success events are registered and the wake-up timing is armed.
		''' </summary>
		Public Overrides Sub Open()

			If UseOptionalAddress Then
				'Wenn das aktuelle Device noch nicht a. Liste der vorhandnen Acess Nodes gelistet ist dann hinzufügen
				Dim bFound As Boolean = False
				If dicAvailableLOGIClinkLIN.Keys.Count <> 0 Then
					For Each kvp As KeyValuePair(Of String, SInterface) In dicAvailableLOGIClinkLIN
						If BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(PortNameAddress)) Then
							bFound = True
						End If
					Next
				End If

				' PortNameAddress has at least two bytes here, so its BitConverter string contains
				' '-' and GetDeviceName takes the address branch, producing the next free numbered
				' name.
				If Not bFound Then
					' The suffix follows the highest listed number.
					dicAvailableLOGIClinkLIN.TryAdd(GetDeviceName(BitConverter.ToString(PortNameAddress), PortNameAddress), New SInterface(CType(1, ll_intf), PortNameAddress))
				End If

			Else
				Try
					'Interface öffnen
					LOGIClink.RegisterScanCallback(AddressOf LL_LINScanCallBack)
					' The callback is registered before Scan so that found devices get added; the
					' short sleep covers callbacks that arrive just after Scan returns.
					Dim intStatus As ll_status_t = LOGIClink.Scan()

					'Scan abwarten bzw. Callback kommt vor Funktionsrückgabe
					Thread.Sleep(10)


					' This result is provisional; Connect below sets bIsOpen again.
					If intStatus = ll_status_t.LL_STATUS_OK AndAlso LOGIClinkDevices.Count <> 0 Then

						bIsOpen = True
					Else
						bIsOpen = False
					End If

				Catch ex As Exception
					'Timeout Error
					bIsOpen = False
				Finally
					' Deregistration runs in Finally, so the shared static callback is removed
					' even when the scan throws.
					LOGIClink.DeregisterScanCallback(AddressOf LL_LINScanCallBack)
				End Try

			End If


			' Connect returns 0 on success and a negative value on any failure.
			If Connect(True) <> 0 Then
				bIsOpen = False
				MyBase.Close()

				Return
			End If


			LogicLink.RegisterEvent(CType(35, ll_event_t), 1)
			LogicLink.RegisterEvent(CType(37, ll_event_t), 1)
			LogicLink.RegisterEvent(CType(38, ll_event_t), 1)
			LogicLink.RegisterEvent(CType(41, ll_event_t), 1)


			' Together with bFirstPulse, this makes the first StartLINCommunication pulse and
			' later ones wait for AutoDisconnectBusSystem idle seconds.
			ResetWakeUpTime()

			bIsOpen = True
			bFirstPulse = True

		End Sub

#Region "Open() Access Node"

		''' <summary>
		''' Returns 0 on success, -2 when an explicit address is not in the dictionary or connecting
		''' fails, and -1 when the restart path fails. Status -207 counts as success just like OK.
		''' With status 14 and restarts allowed, it resets the device and calls itself once with
		''' restarts disabled, so the recursion stops after one level.
		''' </summary>
		Private Function Connect(Optional ByVal bReStartDeviceEnabled As Boolean = True) As Integer
			Dim intStatus As ll_status_t
			Dim oInterface As New SInterface(CType(1, ll_intf), New Byte() {})

			If UseOptionalAddress Then
				' Dann muss das spezielle Device nach dem Typ und der Adresse gesucht werden
				Dim bFound As Boolean = False
				For Each kvp As KeyValuePair(Of String, SInterface) In dicAvailableLOGIClinkLIN
					If BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(PortNameAddress)) Then
						oInterface = kvp.Value
						bFound = True
						Exit For
					End If
				Next

				If Not bFound Then
					Return -2
				End If
			Else

				'Verbindung aufbauen
				oInterface = LOGIClinkLINDevice
			End If

			Dim iCounter As Integer = 0
			' iCounter runs 0 to 3, giving up to four connect attempts.
			While iCounter <= 3
				intStatus = LOGIClink.Connect(oInterface.LL_Inferface, oInterface.LL_Address)
				If intStatus = ll_status_t.LL_STATUS_OK OrElse intStatus = CType(-207, ll_status_t) Then
					Exit While
				End If
				' Each failed attempt waits a random 0–99 ms before the next one.
				Thread.Sleep(New Random().Next(100))
				iCounter += 1
			End While


			' Passing False to the nested call keeps it from resetting the device again.
			If bReStartDeviceEnabled AndAlso intStatus = CType(14, ll_status_t) Then

				'Ist in einem anderen Process bereits geöffnet, -> reconnect
				intStatus = LOGIClink.ResetDevice(CType(128, ll_intf))
				If Connect(False) < 0 Then
					bIsOpen = False

					Return -1
				Else
					bIsOpen = True

					Return 0
				End If
			End If

			If intStatus = ll_status_t.LL_STATUS_OK Then
				bIsOpen = True

				Return 0
			ElseIf intStatus = CType(-207, ll_status_t) Then
				bIsOpen = True

				Return 0
			Else


				bIsOpen = False
				Return -2
			End If

		End Function
#End Region

		''' <summary>
		''' No-ops: nothing is buffered locally, and received frames go straight to
		''' oReceivedPackage.
		''' </summary>
		Public Overrides Sub DiscardInBuffer()

		End Sub
		Public Overrides Sub DiscardOutBuffer()

		End Sub
		Public Sub ClearBuffers() Implements ISharedPortWrapperLIN.ClearBuffers

		End Sub

#Region "Callbacks"

		'
		' Summary:
		'     Scan callback function
		Protected Shared Sub LL_LINScanCallBack(sender As Object, e As LOGIClinkAPINet.ll_scan_result)

			' Only results whose interface flags overlap the mask and that come from the LOGIClink
			' API object are considered. Each device is briefly connected to read its firmware
			' version, and devices that pass are listed under the next count-based name. The
			' device is disconnected again afterwards.
			If (e.intf And CType(13, ll_intf)) <> 0 AndAlso sender.GetType() = GetType(LOGIClinkAPINet.LOGIClink) Then
				Dim bEntryExist As Boolean = False
				Dim major, minor, hidden, changes As UInteger
				Dim iStatus As Byte
				If LogicLink.Connect(e.intf, e.ID) = ll_status_t.LL_STATUS_OK Then
					' Firmware below 1.2 is not listed; a higher major passes with any minor.
					If LOGIClink.GetFwVersion(CType(0, ll_device_t), major, minor, hidden, changes, iStatus) = ll_status_t.LL_STATUS_OK AndAlso (major > 1 OrElse (major = 1 AndAlso minor >= 2)) Then

						' Recreated here because the callback may run before any dictionary was
						' assigned.
						If dicAvailableLOGIClinkLIN Is Nothing Then
							dicAvailableLOGIClinkLIN = New ConcurrentDictionary(Of String, SInterface)
						End If



						For Each kvp As KeyValuePair(Of String, SInterface) In dicAvailableLOGIClinkLIN
							If BitConverter.ToString(kvp.Value.LL_Address).Equals(BitConverter.ToString(e.ID)) Then
								bEntryExist = True
								Exit For
							End If
						Next

						If Not bEntryExist Then
							' The name comes from the current count: with LIN-LL0 and LIN-LL1
							' listed, the new device becomes "LIN-LL2"; if that key is already
							' taken, TryAdd leaves the dictionary unchanged.
							dicAvailableLOGIClinkLIN.TryAdd(C_PORTNAME_PREFIX + CStr(dicAvailableLOGIClinkLIN.Keys.Count), New SInterface(e.intf, e.ID))
						End If
					End If

					' Disconnecting leaves the adapter free for the Connect done by Open.
					LogicLink.Disconnect()
				End If
			End If

		End Sub



#End Region
		''' <summary>
		''' Switches back to mode 0 at the current BaudRate and maps the adapter status to NO or
		''' LOGICLINK_ERROR carrying the status.
		''' </summary>
		Public Function ResetBaudRate() As SCommunicationError Implements ISharedPortWrapperLIN.ResetBaudRate
			Dim intStatus As ll_status_t

			intStatus = LogicLink.LINSwitchMode(CType(0, ll_lin_mode), CType(BaudRate, UInteger))
			ShowVerboseDebugMessage("StartMonitorMaster -> " & CStr(intStatus) & " with BaudRate: " & BaudRate.ToString, 0)

			'Pause um den Break zu detektieren
			Thread.Sleep(50)
			If intStatus = ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.NO)
			Else
				Return New SCommunicationError(ECommunicationError.LOGICLINK_ERROR, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(intStatus))
			End If
		End Function


		Public Sub ForceInstantSend() Implements ISharedPortWrapperLIN.ForceInstantSend

		End Sub

		''' <summary>
		''' Reports whether a wake-up pulse is due and consumes bFirstPulse. Example:
		''' AutoDisconnectBusSystem 5 with the last reset 6 s ago gives 6 &gt; 5, so True. Or
		''' evaluates both operands, and bFirstPulse is cleared on every call.
		''' </summary>
		Private Function PulseNeeded() As Boolean
			Dim bRet As Boolean = False
			bRet = (DateTime.Now - dtMasterPulseAvoid).TotalSeconds > AutoDisconnectBusSystem Or bFirstPulse
			bFirstPulse = False
			Return bRet
		End Function

		''' <summary>
		''' Sends one master frame to a 6-bit PID (above 63 or a multi-byte address gives -255). It
		''' first waits until WriteTimeout ms plus 2 ms have passed since dtLastSend, then waits for
		''' the send callback. The return value is aBuffer.Length when the adapter accepted the send
		''' call and -1 otherwise; offset and count are not used.
		''' </summary>
		Public Overloads Function Write(ByVal aAddress() As Byte, ByVal aBuffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements ISharedPortWrapperLIN.Write
			Dim sRet As String = aAddress(0).ToString("X2") + " :"
			Dim intStatus As ll_status_t
			' Payloads of up to 8 bytes are zero-padded to 8, so {FF,02} goes out as FF 02 00 00
			' 00 00 00 00; longer payloads are sent as a jumbo frame of exact length.
			Dim aDataBuffer(7) As Byte
			Dim bUseJumboFrame As Boolean = False

			If (aAddress.Length <> 1) Or (aAddress(0) > 63) Then
				ShowVerboseDebugMessage("PID isn't possible!", 1)
				Return -255
			End If

			If aBuffer.Length > 8 Then
				ReDim aDataBuffer(aBuffer.Length - 1)
				bUseJumboFrame = True
			End If

			Array.Copy(aBuffer, 0, aDataBuffer, 0, aBuffer.Length)

			' For normal frames this is 8 regardless of the payload; CalcLastSend uses it to
			' estimate bus time.
			iLastSendSize = aDataBuffer.Length


			'******* Nach der Zeitformel berechnen, schlafen oder senden
			Dim ts As System.TimeSpan = DateTime.Now - dtLastSend
			Dim dTotalMS As Double = Math.Ceiling(ts.TotalMilliseconds)
			Dim iSleep As Integer = 0


			' Example: last frame 6 ms ago with WriteTimeout 15 gives iSleep 9, so the loop below
			' waits about 11 ms.
			If (CInt(dTotalMS) < WriteTimeout) Then
				iSleep = WriteTimeout - CInt(dTotalMS)
			End If


			Dim dtTimeout As DateTime = DateTime.Now.AddMilliseconds(iSleep + 2)
			ShowVerboseDebugMessage("TimeOut-> " + dTotalMS.ToString + " iSleep -> " + iSleep.ToString + " WriteTimeout -> " & WriteTimeout, -1)
			' The deadline is polled in 2 ms sleeps, so the actual wait can run a little past it.
			While dtTimeout > DateTime.Now

				Thread.Sleep(2)
			End While

			bSendDone = False
			If bUseJumboFrame Then
				bLastPackageWasJumbo = True
				LogicLink.RegisterLINJumboFrameCallback(AddressOf SendJumboLINCallBack)
				intStatus = LogicLink.LINSendJumboPacket(aAddress(0), aDataBuffer)
				' Jumbo frames get twice the confirmation window, 30 ms at the default
				' ReadTimeout.
				dtTimeout = DateTime.Now.AddMilliseconds(ReadTimeout * 2)
			Else
				bLastPackageWasJumbo = False
				LogicLink.RegisterLINResponseCBEvent(AddressOf SendLINCallBack)
				intStatus = LogicLink.LINSendPacket(aAddress(0), aDataBuffer, False)
				dtTimeout = DateTime.Now.AddMilliseconds(ReadTimeout * 1)
			End If


			While Not bSendDone AndAlso dtTimeout > DateTime.Now
				Thread.Sleep(1)
			End While
			' Both callbacks are deregistered whichever one was registered.
			LogicLink.DeregisterLINResponseCBEvent(AddressOf SendLINCallBack)
			LogicLink.DeregisterLINJumboFrameCallback(AddressOf SendJumboLINCallBack)

			' On a missing confirmation the pacing restarts from now, so the next frame waits the
			' full timeout, and for a normal frame the pending response is removed from the
			' adapter.
			If Not bSendDone Then
				dtLastSend = DateTime.Now


				If Not bUseJumboFrame Then
					LogicLink.LINRemoveResponseToPacket(aAddress(0))


				Else
					ShowVerboseDebugMessage("Jumpo FAILED", 0)
				End If
			End If

			For Each b As Byte In aBuffer
				sRet = sRet + b.ToString("X2") + " "
			Next
			ShowVerboseDebugMessage("Send: " + sRet + "  Status: " + intStatus.ToString, -1)

			' Success depends only on the send call's status, not on bSendDone.
			If intStatus = ll_status_t.LL_STATUS_OK Then
				Return aBuffer.Length
			Else
				Return -1
			End If
		End Function


		''' <summary>
		''' Requests a slave response for a PID, accepting 0–8 bytes (otherwise -10). It paces
		''' against ReadTimeout, registers response and CRC-mismatch callbacks, and sends the
		''' header. It then polls under the receive lock until a response arrives, a collision is
		''' reported, or the deadline passes.
		''' </summary>
		Public Overloads Function Read(ByVal aAddress() As Byte, ByRef aBuffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements ISharedPortWrapperLIN.Read
			Dim sPID As String = aAddress(0).ToString("X2") + " :"
			Dim intStatus As ll_status_t
			Dim dtMaxTimeToReceive As DateTime
			Dim bTimeout As Boolean = False
			Dim bRequestFails As Boolean = False


			If (aAddress.Length <> 1) Or (aAddress(0) > 63) Then
				ShowVerboseDebugMessage("PID isn't feasible", -1)
				Return -10
			End If

			If count < 0 OrElse count > 8 Then

				Return -10
			End If

			' Reset per Read so a collision from an earlier request does not end this one.
			bBusCollisionDetected = False

			'******* Nach der Zeitformel berechnen, schlafen oder senden
			Dim ts As System.TimeSpan = DateTime.Now - dtLastSend
			Dim dTotalMS As Double = Math.Ceiling(ts.TotalMilliseconds)
			Dim iSleep As Integer = 0


			If (CInt(dTotalMS) < ReadTimeout) Then
				iSleep = ReadTimeout - CInt(dTotalMS)
			End If

			' Nach der Timeout Sleep läuft die Kommunikation, diesen Teil der Kommunikation nehmen wir jetzt optimistischer an, die Kollision in einem eventl später erkennen aber dann Sendefehler provozieren
			Dim dtTimeout As DateTime = DateTime.Now.AddMilliseconds(iSleep + 2)
			ShowVerboseDebugMessage("TimeOut-> " + dTotalMS.ToString + " iSleep -> " + iSleep.ToString + " ReadTimeout -> " & ReadTimeout, -1)
			While dtTimeout > DateTime.Now

				Thread.Sleep(2)
			End While

			' Cleared before the callbacks are registered so nothing stale is read as this frame's
			' answer.
			bReceived = False
			oReceivedPackage = Nothing
			LogicLink.RegisterLINResponseCBEvent(AddressOf ReceiveLINCallBack)
			LogicLink.RegisterLINCrcMissmatchCBEvent(AddressOf ReceiveLINCollision)

			intStatus = LogicLink.LINReceivePacket(aAddress(0), False)

			' The answer window uses WriteTimeout: 18.75 ms at the default of 15, or 75 ms right
			' after a jumbo Write.
			dtMaxTimeToReceive = DateTime.Now.AddMilliseconds(If(bLastPackageWasJumbo, WriteTimeout * 5, WriteTimeout * 1.25))

			While Not bTimeout
				Thread.Sleep(1)
				' If the lock is busy for 1 ms, this pass skips the check and the loop tries
				' again.
				If Monitor.TryEnter(oReceiveObject, 1) Then
					Try
						bTimeout = bReceived OrElse bBusCollisionDetected OrElse dtMaxTimeToReceive <= DateTime.Now
					Finally
						Monitor.Exit(oReceiveObject)
					End Try
				End If
			End While


			' The callbacks may already have deregistered themselves; deregistering again here
			' covers the timeout path.
			LogicLink.DeregisterLINResponseCBEvent(AddressOf ReceiveLINCallBack)
			LogicLink.DeregisterLINCrcMissmatchCBEvent(AddressOf ReceiveLINCollision)

			' Wenn nicht empfangen, gibt es eine Kollision am Bus oder es wurde nicht empfangen -> Kollision
			If Not bReceived AndAlso Not bBusCollisionDetected Then
				' Restarting pacing from now and removing the pending response keeps the next
				' request from colliding with a late answer.
				dtLastSend = DateTime.Now
				ShowVerboseDebugMessage("Request FAILED", 1)
				LogicLink.LINRemoveResponseToPacket(aAddress(0))
				bRequestFails = True
			End If

			' Return codes: -2 for a collision, -30 when nothing arrived, -1 when the receive call
			' itself failed, and otherwise the aBuffer length. A response with a different PID
			' counts as nothing arrived.
			If bBusCollisionDetected Then
				Return -2
			Else

				' The response data must hold at least count bytes, otherwise Array.Copy throws.
				If bReceived AndAlso aAddress(0) = oReceivedPackage.pid Then

					ReDim aBuffer(count - 1)
					Array.Copy(oReceivedPackage.data, 0, aBuffer, 0, aBuffer.Length)

					'Timeout setzen bis nicht gesendet wird
					ResetWakeUpTime()
				Else
					' On failure the caller gets 8 zero bytes.
					ReDim aBuffer(7)
					If bReceived Then bRequestFails = True
				End If
				bReceived = False

				If intStatus = ll_status_t.LL_STATUS_OK Then
					If bRequestFails Then
						Return -30
					Else
						Return aBuffer.Length
					End If
				Else
					Return -1

				End If

			End If

		End Function


		''' <summary>
		''' Switches to mode 0 at BaudRate; the status of that switch is only logged. When a pulse
		''' is due and ProductionMode is off, it sends a wake-up pulse, waits up to 200 ms for
		''' WakeUpdComplete, and issues eight service-mode requests. A final EnterServiceMode
		''' decides the result, with errors wrapped as ENTER_SERVICE_MODE.
		''' </summary>
		Public Function StartLINCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StartLINCommunication
			Dim intStatus As ll_status_t
			Dim Dc As SCommunicationError
			Dc = New SCommunicationError(ECommunicationError.NO)

			intStatus = LogicLink.LINSwitchMode(CType(0, ll_lin_mode), CType(BaudRate, UInteger))

			' *** Start senden des Breaks, wenn nur innerhalb der Pause gesendet wird.
			If PulseNeeded() AndAlso _
				ModeSwitchSetting <> ISharedPortWrapperLIN.enumModeSetting.ProductionMode Then


				Dim dtLocEndTime As DateTime = DateTime.Now.AddMilliseconds(200)
				bPulsDone = False
				LogicLink.RegisterLINWakeUpCompleteCBEvent(AddressOf WakeUpdComplete)

				ShowVerboseDebugMessage("StartLINCommunication() -> B4 LINSendWakeUpPulse", 0)
				ShowVerboseDebugMessage("Start LINSendWakeUpPulse: " + Now.ToString("ddMMyyy-HHmmss:fff"), 1)
				ShowVerboseDebugMessage("Start Send Puls", -1)
				LogicLink.LINSendWakeUpPulse(100)

				' Warten auf das Ende des Break Impulses;
				While Not bPulsDone AndAlso dtLocEndTime > DateTime.Now
					Thread.Sleep(1)
				End While
				ShowVerboseDebugMessage("Stop LINSendWakeUpPulse: " + Now.ToString("ddMMyyy-HHmmss:fff"), 0)
				If Not bPulsDone Then
					ShowVerboseDebugMessage("Send Puls failed!", -1)
				End If


				' Cleared so a late completion does not count for the next pulse.
				bPulsDone = False


				' Eight repeats 5 ms apart; each result is overwritten, and only the final call
				' after this block is checked.
				For i As Integer = 0 To 7
					Dc = EnterServiceMode()
					Thread.Sleep(5)
				Next


				ShowVerboseDebugMessage("StartMonitorMaster -> " + CStr(intStatus) + " with BaudRate: " + BaudRate.ToString, -1)

				'Aufheben der Registrierung des Callbacks
				LogicLink.DeregisterLINWakeUpCompleteCBEvent(AddressOf WakeUpdComplete)

			End If
			' *** Ende Break senden


			Dc = EnterServiceMode()
			Thread.Sleep(5)
			If Dc.IsError Then
				Dc = New SCommunicationError(ECommunicationError.ENTER_SERVICE_MODE, Dc)
			End If

			Return Dc
		End Function

#Region "Start / Stop CommMode "

		''' <summary>
		''' Sends {FF,01} three times to the service PID, waits 50 ms, and switches to mode 1. The
		''' write results are ignored, and NO is returned in every case.
		''' </summary>
		Private Function StopLINMaster() As SCommunicationError
			Dim Dc As SCommunicationError
			Dc = New SCommunicationError(ECommunicationError.NO)

			Dim aData(1) As Byte

			' SendetenTeilnehmer auf InitMode setzen
			For i As Integer = 0 To 2
				Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {255, &H1}, 0, 2)
			Next

			Thread.Sleep(50)
			LogicLink.LINSwitchMode(CType(1, ll_lin_mode), CType(BaudRate, UInteger))


			Return New SCommunicationError(ECommunicationError.NO)
		End Function

#End Region

		''' <summary>
		''' Marks now as the last bus activity for PulseNeeded.
		''' </summary>
		Public Sub ResetWakeUpTime() Implements ISharedPortWrapperLIN.ResetWakeUpTime
			dtMasterPulseAvoid = DateTime.Now
		End Sub

		''' <summary>
		''' Sends {FF,06,seconds} three times with both timeouts raised to 35 ms. iSeconds must be
		''' 0–255: above that gives USER_RANGE_EXCEED, and a negative value makes the Byte
		''' conversion throw. Finally restores the timeouts on every return path. iReadTimeoutBak
		''' holds WriteTimeout and goes back to WriteTimeout, so each property regains its own
		''' value.
		''' </summary>
		Public Function SetCommunicationTimeout(ByVal iSeconds As Integer) As SCommunicationError Implements ISharedPortWrapperLIN.SetCommunicationTimeout
			' 255 heißt, daß der Control die Verbindung "nie" trennt. Dieser wiedereinzuschalten, wann wieder die ControlBox ausgeschaltet wird.
			Dim Dc As SCommunicationError
			Dim iReadTimeoutBak As Integer = WriteTimeout
			Dim iWriteTimeoutBak As Integer = ReadTimeout


			Dc = New SCommunicationError(ECommunicationError.NO)
			Try
				'Erhöhter TimeOut F ür das Setzen
				WriteTimeout = 35
				ReadTimeout = 35

				If iSeconds > 255 Then Return New SCommunicationError(ECommunicationError.USER_RANGE_EXCEED)

				For i As Integer = 0 To 2
					' Any negative Write result aborts immediately with TIMEOUT_NOT_SET.
					If Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {&HFF, 6, CType(iSeconds, Byte)}, 0, 3) < 0 Then Return New SCommunicationError(ECommunicationError.TIMEOUT_NOT_SET)
					' Keine Error-Message für die GUI - darum auch hier hart abgehandelt 
				Next


			Finally
				WriteTimeout = iReadTimeoutBak
				ReadTimeout = iWriteTimeoutBak

			End Try

			Return Dc

		End Function

		''' <summary>
		''' Person geht in Service, Security Level 0x02 wird gewählt
		'''</summary>
		Public Function EnterServiceMode() As SCommunicationError Implements ISharedPortWrapperLIN.EnterServiceMode
			' The array has three elements ({FF,02,00}) and Write ignores count, so three bytes
			' are passed and then padded to 8. Success carries Write's return value, 3; failure
			' carries the negative code as TIMEOUT_NOT_SET.
			Dim iRetVal As Integer
			Dim data(2) As Byte
			Dim Dc As SCommunicationError
			data(0) = &HFF
			data(1) = 2

			iRetVal = Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, data, 0, 2)


			If iRetVal < 0 Then
				Dc = New SCommunicationError(ECommunicationError.TIMEOUT_NOT_SET, iRetVal)

				Return Dc
			End If

			Dc = New SCommunicationError(ECommunicationError.NO, iRetVal)
			Return Dc
		End Function

#Region "Start / End DirectMode"
		''' <summary>
		''' Only None and Even parity map to adapter values; any other parity returns
		''' NOT_IMPLEMENTED before the adapter is touched. The 500 ms wait follows every attempt,
		''' successful or not.
		''' </summary>
		Private Function StartDirectMode() As SCommunicationError
			Dim intParity As uart_parity
			Dim intStatus As ll_status_t
			Select Case Parity
				Case Is = SerialPortWrapper.EParity.None
					intParity = CType(0, uart_parity)
				Case Is = SerialPortWrapper.EParity.Even
					intParity = CType(1, uart_parity)
				Case Else
					Return New SCommunicationError(ECommunicationError.NOT_IMPLEMENTED)
			End Select

			intStatus = LogicLink.LINEnterDirectMode(CType(BaudRate, UInteger), intParity)

			'Warten bis fertig gesetzt
			Thread.Sleep(500)


			If intStatus = ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.NO)
			Else
				Return New SCommunicationError(ECommunicationError.LOGICLINK_ERROR, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(intStatus))
			End If
		End Function
		Private Function StopDirectMode() As SCommunicationError
			LogicLink.LINExitDirectMode()
			Return New SCommunicationError(ECommunicationError.NO)
		End Function
#End Region
		''' <summary>
		''' The whole buffer is sent; offset and count are not used.
		''' </summary>
		Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
			LogicLink.LINWriteDirect(buffer)
		End Sub
		''' <summary>
		''' buffer must already hold count bytes. The adapter timeout is 2.5 × ReadTimeout, which
		''' rounds to 38 ms at 15 (CUShort rounds 37.5 to even). aData is exactly count long, so the
		''' copy always runs and a success returns count.
		''' </summary>
		Public Overrides Function Read(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
			Dim aData(count - 1) As Byte
			Dim intStatus As ll_status_t
			intStatus = LogicLink.LINReadDirect(aData, CByte(count), CUShort(ReadTimeout * 2.5))
			If aData.Length >= count Then Array.Copy(aData, 0, buffer, 0, count)

			Return IIf(intStatus = ll_status_t.LL_STATUS_OK, aData.Length, -1)
		End Function

		''' <summary>
		''' Write offsets and counts are not used. The timeout is 1.5 × ReadTimeout, which rounds to
		''' 22 ms at 15, and a success returns ReadBuffer.Length.
		''' </summary>
		Public Overrides Function TransferData(ByVal WriteBuffer() As Byte, ByVal WriteOffset As Integer, ByVal WriteCount As Integer, ByRef ReadBuffer() As Byte, ByVal ReadOffset As Integer, ByVal ReadCount As Integer) As Integer
			Dim intStatus As ll_status_t

			intStatus = LogicLink.TransferData(WriteBuffer, ReadBuffer, CByte(ReadCount), CUShort(ReadTimeout * 1.5))
			Return If(intStatus = ll_status_t.LL_STATUS_OK, ReadBuffer.Length, -1)
		End Function

#Region "Slave Functions"

		''' <summary>
		''' Callback to get pakets send and react on
		''' </summary>
		Public Event SlaveReceivePackage As EventHandler(Of Communication.LINEventArgs) Implements ISharedPortWrapperLIN.SlaveReceivePackage

		''' <summary>
		''' Switches to mode 1 and waits 250 ms before registering the slave handler, then sends a
		''' short wake-up pulse. Failure of either step returns ENTER_SERVICE_MODE.
		''' </summary>
		Private Function StartLINSlaveCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StartLINSlaveCommunication
			Dim intStatus As ll_status_t

			'Register function on receive
			intStatus = LogicLink.LINSwitchMode(CType(1, ll_lin_mode), CType(BaudRate, UInteger))
			If intStatus = ll_status_t.LL_STATUS_OK Then
				Thread.Sleep(250)
				LogicLink.RegisterLINResponseCBEvent(AddressOf ReceiveSlavePackage)
				'Warten bis alles ausgeführt wurde und sich der Nodeaddress nachricht empfanegn wurde
				intStatus = LogicLink.LINSendWakeUpPulse(1)
			End If
			If intStatus = ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.NO)
			Else
				Return New SCommunicationError(ECommunicationError.ENTER_SERVICE_MODE)
			End If
		End Function

		''' <summary>
		''' Deregisters the slave handler even when the mode switch fails.
		''' </summary>
		Private Function StopLINSlaveCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StopLINSlaveCommunication
			Dim intStatus As ll_status_t

			intStatus = LogicLink.LINSwitchMode(CType(1, ll_lin_mode), CType(BaudRate, UInteger))
			LogicLink.DeregisterLINResponseCBEvent(AddressOf ReceiveSlavePackage)
			If intStatus = ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.NO)
			Else
				Return New SCommunicationError(ECommunicationError.ENTER_SERVICE_MODE)
			End If
		End Function

		''' <summary>
		''' Each adapter response becomes a SlaveReceivePackage event, stamped with the local time
		''' of the callback.
		''' </summary>
		Private Sub ReceiveSlavePackage(ByVal sender As Object, ByVal response As LINResponse)

			RaiseEvent SlaveReceivePackage(Me, New Communication.LINEventArgs(response.pid, DateTime.Now, response.data))

		End Sub

		''' <summary>
		''' Unlike Write, this passes True as the third argument. On status -204 or -201 the status
		''' from Reconnect is overwritten by the retry, so only the second send decides the result;
		''' every send is followed by 250 ms.
		''' </summary>
		Public Function AddSendPackageToDevice(ByVal aPID As Byte, ByVal aData() As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.AddSendPackageToDevice
			Dim intStatus As ll_status_t

			intStatus = LogicLink.LINSendPacket(aPID, aData, True)
			Thread.Sleep(250)
			' On status -204 or -201 the adapter is reconnected and the package sent once more.
			If intStatus = CType(-204, ll_status_t) OrElse intStatus = CType(-201, ll_status_t) Then
				intStatus = Reconnect()
				intStatus = LogicLink.LINSendPacket(aPID, aData, True)
				Thread.Sleep(250)
			End If
			If intStatus <> ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.LOGICLINK_SEND_PACKAGE)
			Else
				Return New SCommunicationError(ECommunicationError.NO)
			End If
		End Function

		''' <summary>
		''' Same retry pattern as AddSendPackageToDevice, removing the PID's response instead.
		''' </summary>
		Public Function RemoveSendPackageToDevice(ByVal aPID As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.RemoveSendPackageToDevice
			Dim intStatus As ll_status_t

			intStatus = LogicLink.LINRemoveResponseToPacket(aPID)
			Thread.Sleep(250)
			If intStatus = CType(-204, ll_status_t) OrElse intStatus = CType(-201, ll_status_t) Then
				intStatus = Reconnect()
				intStatus = LogicLink.LINRemoveResponseToPacket(aPID)
				Thread.Sleep(250)
			End If
			If intStatus <> ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.LOGICLINK_SEND_PACKAGE)
			Else
				Return New SCommunicationError(ECommunicationError.NO)
			End If
		End Function

		''' <summary>
		''' Same retry pattern; a failure returns LOGICLINK_ERROR with the final status.
		''' </summary>
		Public Function WakeUpMaster() As SCommunicationError Implements ISharedPortWrapperLIN.WakeUpMaster
			Dim intStatus As ll_status_t

			intStatus = LogicLink.LINSendWakeUpPulse(1)
			If intStatus = CType(-204, ll_status_t) OrElse intStatus = CType(-201, ll_status_t) Then
				intStatus = Reconnect()
				intStatus = LogicLink.LINSendWakeUpPulse(1)
			End If
			If intStatus = ll_status_t.LL_STATUS_OK Then
				Return New SCommunicationError(ECommunicationError.NO)
			Else
				Return New SCommunicationError(ECommunicationError.LOGICLINK_ERROR, New SCommunicationError.SErrorSpecifier(Of ll_status_t)(intStatus))
			End If
		End Function

		''' <summary>
		''' Disconnects, waits, and reconnects through Connect(True), whose result is discarded. It
		''' returns the Disconnect status, which every caller overwrites.
		''' </summary>
		Private Function Reconnect() As ll_status_t
			Dim intStatus As ll_status_t = LogicLink.Disconnect()
			Thread.Sleep(250)
			Connect(True)
			Thread.Sleep(250)
			Return intStatus
		End Function

#End Region

#End Region

#Region "CallBack"

		''' <summary>
		''' Sets the flag that StartLINCommunication polls while waiting for the pulse to end.
		''' </summary>
		Private Sub WakeUpdComplete(ByVal sender As Object, ByVal response As LINWakeUp)
			ShowVerboseDebugMessage("Received LINSendWakeUpPulse WakeUpdComplete: " + Now.ToString("ddMMyyy-HHmmss:fff"), 0)
			bPulsDone = True
		End Sub
#Region "Recieve Callbacks"
		''' <summary>
		''' Only the first response per Read is stored, and the callbacks are deregistered at once.
		''' If the lock is not obtained within 1 ms, nothing is stored. CalcLastSend uses the
		''' response length to move the pacing reference.
		''' </summary>
		Private Sub ReceiveLINCallBack(ByVal sender As Object, ByVal response As LINResponse)


			If Monitor.TryEnter(oReceiveObject, 1) Then
				Try


					'Falls mehr als 1 Empfangen wurde, was eigentlich nicht sein sollte
					If Not bReceived Then
						'Entfernen des Antwortpakets
						LogicLink.DeregisterLINResponseCBEvent(AddressOf ReceiveLINCallBack)
						LogicLink.DeregisterLINCrcMissmatchCBEvent(AddressOf ReceiveLINCollision)

						oReceivedPackage = response

						bReceived = True
						CalcLastSend(response.length)
					End If

				Finally
					Monitor.Exit(oReceiveObject)
				End Try
			End If
		End Sub

		''' <summary>
		''' Handles only the first mismatch per Read. Setting dtLastSend to now makes the next frame
		''' wait the full timeout. This runs without the receive lock, and Read's loop picks up the
		''' flag on its next pass.
		''' </summary>
		Private Sub ReceiveLINCollision(ByVal sender As Object, ByVal e As Byte)
			If Not bBusCollisionDetected Then

				ShowVerboseDebugMessage("Collision detected!", -1)
				dtLastSend = DateTime.Now


				'Entfernen des Antwortpakets
				LogicLink.DeregisterLINResponseCBEvent(AddressOf ReceiveLINCallBack)
				LogicLink.DeregisterLINCrcMissmatchCBEvent(AddressOf ReceiveLINCollision)

				oReceivedPackage = Nothing

				bBusCollisionDetected = True

			End If
		End Sub

#End Region

#Region "Send Callbacks"
		''' <summary>
		''' Both send callbacks set the flag Write polls and move dtLastSend back by the estimated
		''' time of the frame just sent.
		''' </summary>
		Private Sub SendLINCallBack(ByVal sender As Object, ByVal response As LINResponse)
			bSendDone = True

			CalcLastSend(iLastSendSize)
		End Sub

		Private Sub SendJumboLINCallBack(ByVal sender As Object, ByVal e As LINJumboComplete)
			bSendDone = True
			CalcLastSend(iLastSendSize)
		End Sub

		''' <summary>
		''' Estimates the frame's bus time and sets dtLastSend that far in the past, so pacing
		''' counts from the estimated frame start. dBitsPerMS holds milliseconds per bit. At 20000
		''' baud with 8 bytes: 0.05 × 10 × 8 + 1 = 5, 13 × 0.05 rounds to 1, and 0.05 rounds to 0,
		''' giving 6 ms. A following Write with WriteTimeout 15 then waits about 9 + 2 ms.
		''' </summary>
		Private Sub CalcLastSend(ByVal iPayloadCount As Integer)


			' Letztes senden berechnen
			'** Berechnen wie lange letztes senden gedauert hat
			Dim dBitsPerMS As Double = 1000 / CDbl(BaudRate)


			Dim dTheoreticalSendTime As Double
			' 10 bit times per payload byte plus 1 ms, rounded to whole milliseconds by CUInt.
			Dim dTimeBreak As Double = CUInt(dBitsPerMS * 10 * iPayloadCount + 1)
			Dim dTimeSync As Double = CUInt(13 * dBitsPerMS)
			Dim dTimeStop As Double = CUInt(1 * dBitsPerMS)

			dTheoreticalSendTime = CInt(dTimeBreak + dTimeSync + dTimeStop)


			dtLastSend = DateTime.Now.AddMilliseconds(-dTheoreticalSendTime)

		End Sub

#End Region
#End Region
	End Class


End Namespace
