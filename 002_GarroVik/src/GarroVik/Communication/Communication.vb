' Finds out which controlbox, handset, power supply or bootloader answers on one port, using one
' port wrapper chosen from the port name prefix (plain serial port, BabyLIN direct mode,
' LOGIClink, or a dummy). The GetConnectedDevice and GetConnectedBootloader families probe
' candidate classes in a fixed order and stop at the first answer. They leave the matching objects
' in ControlBoxes or BootloaderList, whose first entry the legacy ControlBox and Bootloader
' properties return. The port must be opened first, because every probe returns None on a closed
' port. The GetComPortOf… methods close the current port, then open, probe and close each
' candidate port in turn, and return the first port name that yields a recognised device. Shared
' helpers list available ports through WMI and the adapter wrappers.
Option Strict On

Imports System.Runtime.InteropServices


Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class Communication

#Region "Attributes"

        ''' <summary>
        ''' The single port wrapper that this object uses for all traffic; every controlbox and
        ''' bootloader built here is handed this same wrapper through oSerial or SerialPort. It is
        ''' replaced only by SetPortWrapper, when PortName switches to a different port type.
        ''' Because it is declared WithEvents, assigning a new object moves any Handles-based event
        ''' bindings to that object.
        ''' </summary>
        Private WithEvents oSerial As IPortWrapper

        ''' <summary>
        '''  Deprecated!
        '''
        ''' </summary>
        ''' <remarks>This property is just for backward compatibility and will point to the 1st device in the list of devices (ControlBoxes). In case of more than one device on the bus, use ControlBoxes instead!</remarks>
        <ControlBoxBusSystemWarning()>
        Public Property ControlBox() As ControlBox
            Get
                ' Returns only entry 0. On a multi-slave CAN bus, that is the first slave
                ' InitControlbox appended, which follows the order in which Search4Slaves reported
                ' the addresses. Returns Nothing when the list is Nothing or empty.
                If lstControlBox IsNot Nothing AndAlso lstControlBox.Count > 0 Then
                    Return lstControlBox(0)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As ControlBox)
                ' Setting replaces the whole list with one element and discards every other
                ' detected device. Setting Nothing produces a one-item list that holds Nothing, so
                ' Count is 1 while the getter returns Nothing.
                lstControlBox = New List(Of ControlBox) From {
                    value
                }
            End Set
        End Property

        ''' <summary>
        '''  List of all detected devices on the same serial port bus system.
        '''
        ''' </summary>
        ''' <remarks>On single deviceport LOGICDRIVE this list contains just one or no device.
        '''          In case of a multiple deviceport LOGICDRIVE bus system all detected Controlboxes are stored inside this list.</remarks>
        Public Property ControlBoxes() As List(Of ControlBox)
            Get
                Return lstControlBox
            End Get
            Set(value As List(Of ControlBox))
                ' The caller's list object becomes the live list. InitControlbox later either
                ' appends to it (CAN slaves) or replaces it with a new one-element list.
                lstControlBox = value
            End Set
        End Property
        ''' <summary>
        ''' Backing store for ControlBoxes and ControlBox. The class-filtered GetConnectedDevice
        ''' resets it to a placeholder list on every call. The XCP on CAN probe empties it and
        ''' appends one entry per slave. The other probes replace it with a one-element list through
        ''' InitControlbox.
        ''' </summary>
        Private lstControlBox As List(Of ControlBox)

        ''' <summary>
        '''  List of all detected bootloaders on the same serial port bus system.
        '''
        ''' </summary>
        Public Property BootloaderList() As List(Of IBootloader)
            Get
                Return lstBootloader
            End Get
            Set(value As List(Of IBootloader))
                lstBootloader = value
            End Set
        End Property
        ''' <summary>
        ''' Backing store for BootloaderList and Bootloader. Each bootloader probe first resets it
        ''' through InitBootloader(None) to a single UnknownBootloader, so after a failed search it
        ''' holds that placeholder rather than being empty or keeping an older result.
        ''' </summary>
        Private lstBootloader As List(Of IBootloader)

        ''' <summary>
        '''  Deprecated!
        '''
        ''' </summary>
        ''' <remarks>This property is just for backward compatibility and will point to the 1st device in the list of devices (BootloaderList). In case of more than one device on the bus, use BootloaderList instead!</remarks>
        <BootloaderBusSystemWarning()>
        Public Property Bootloader() As IBootloader
            Get
                If lstBootloader IsNot Nothing AndAlso lstBootloader.Count > 0 Then
                    Return lstBootloader(0)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IBootloader)
                ' Every single-bootloader case of InitBootloader and every probe assign through
                ' this setter. An assignment here therefore drops any multi-entry list built by
                ' the CAN address scan.
                lstBootloader = New List(Of IBootloader) From {
                    value
                }
            End Set
        End Property


        ''' <summary>
        ''' Returns the wrapper object itself. A caller that keeps this reference still holds the
        ''' old object if a later PortName assignment swaps in a wrapper of another type.
        ''' </summary>
        Public ReadOnly Property SerialPort() As IPortWrapper
            Get
                Return oSerial
            End Get
        End Property

        Public Property PortName() As String
            Get
                Return oSerial.PortName
            End Get
            Set(value As String)
                ' Example: the current wrapper is a SerialPortWrapper and value is "USB-LL1".
                ' GetPortType gives LOGICLINK_WRAPPER, which differs, so the old port is closed
                ' and a LOGICLink_PortWrapper is installed before the name is stored. Setting
                ' "COM4" on a serial wrapper keeps the same object and only renames it. A name
                ' with no known prefix installs a DummyPortWrapper. A Nothing value fails inside
                ' GetPortType at ToUpper.
                If oSerial.PortType <> GetPortType(value) Then
                    SetPortWrapper(GetPortWrapper(GetPortType(value)))
                End If
                oSerial.PortName = value
            End Set
        End Property

        Public ReadOnly Property PortIsOpen() As Boolean
            Get
                Return oSerial.IsOpen()
            End Get
        End Property
#End Region

#Region "private functions"
        Private Function GetPortType(sPortName As String) As IPortWrapper.EPortType
            ' The name is uppercased before each prefix test, so "com3" and "COM3" both give
            ' SERIALPORT. The three prefixes cannot overlap, so the test order does not change the
            ' result. An empty string matches none of them and gives UNKNOWN.
            If sPortName.ToUpper().StartsWith("COM") Then
                Return IPortWrapper.EPortType.SERIALPORT
            ElseIf sPortName.ToUpper().StartsWith("LIN") Then
                Return IPortWrapper.EPortType.BABYLIN_II_DIRECTMODE_WRAPPER
            ElseIf sPortName.ToUpper().StartsWith("USB-LL") Then
                Return IPortWrapper.EPortType.LOGICLINK_WRAPPER
            Else
                Return IPortWrapper.EPortType.UNKNOWN
            End If
        End Function
        ''' <summary>
        ''' Factory for the type returned by GetPortType. UNKNOWN and any unlisted value both
        ''' produce a DummyPortWrapper, so oSerial is never set to Nothing through PortName.
        ''' </summary>
        Private Function GetPortWrapper(oPortType As IPortWrapper.EPortType) As IPortWrapper
            Select Case oPortType
                Case IPortWrapper.EPortType.SERIALPORT : Return New SerialPortWrapper()
                Case IPortWrapper.EPortType.BABYLIN_II_DIRECTMODE_WRAPPER : Return New BabyLINII_DirectMode_PortWrapper()
                Case IPortWrapper.EPortType.LOGICLINK_WRAPPER : Return New LOGICLink_PortWrapper()
                Case IPortWrapper.EPortType.UNKNOWN : Return New DummyPortWrapper()
                Case Else : Return New DummyPortWrapper()
            End Select
        End Function
        Private Sub SetPortWrapper(oPortWrapper As IPortWrapper)
            ' The old wrapper is closed before being dropped, so the device it held is released
            ' before the new wrapper tries to open it. The new wrapper is installed unopened, and
            ' opening it is left to Open.
            If oSerial.IsOpen Then
                oSerial.Close()
            End If
            oSerial = oPortWrapper
        End Sub
        ''' <summary>
        ''' Shared by all instances, hidden from IntelliSense and write-only from outside.
        ''' GetConnectedLOGIClinkDevice copies the stored bytes into ControlBox.ConnectEncr before
        ''' building a LogicLink object, but only when a value has been set.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Shared WriteOnly Property ConnectEncr As Byte()
            Set(value As Byte())
                oConnectEncr = value
            End Set
        End Property
        ''' <summary>
        ''' Stays Nothing until ConnectEncr is assigned. While it is Nothing, the LOGIClink probe
        ''' leaves ControlBox.ConnectEncr unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Protected Shared oConnectEncr As Byte() = Nothing
#End Region

#Region "Subs"


        Public Sub New()
            ' Starts with a closed serial wrapper and fills both lists with placeholder objects,
            ' so ControlBox and Bootloader return an object rather than Nothing before any
            ' detection has run.
            oSerial = New SerialPortWrapper()
            ControlBoxes = New List(Of ControlBox) From {
                New ControlBox()
            }
            BootloaderList = New List(Of IBootloader) From {
                New UnknownBootloader(oSerial)
            }
        End Sub

        ''' <summary>
        ''' Open the serial port for communication
        ''' Check the SerialPort COM setting before calling this sub
        ''' </summary>
        Public Function Open() As Integer
            ' Returns 0 on success and -1 when the wrapper throws, so callers test for >= 0 and
            ' the exception detail is lost. Port name and line settings must already be set on the
            ' wrapper.
            Try
                oSerial.Open()
            Catch ex As Exception
                Return -1
            End Try
            Return 0
        End Function

        Public Function Open(strPortName As String) As Integer
            ' Assigning PortName first may replace oSerial with a wrapper of another type, so the
            ' Open that follows acts on the wrapper that matches the new name.
            PortName = strPortName
            Return Open()
        End Function

#End Region

#Region "Functions"
        Public Function Close() As Integer
            ' Uses the same 0 / -1 convention as Open. Exceptions from the wrapper are swallowed,
            ' so a failed close is reported only through the return value.
            Try
                oSerial.Close()
            Catch ex As Exception
                Return -1
            End Try
            Return 0
        End Function

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        Public Enum EnumDevice
            ''' <summary>
            ''' Values are explicit and not contiguous (7, 11, 14 and 16 are among the unused
            ''' numbers), so code must not treat this enum as a dense range. UnknownXCP and
            ''' UnknownXCPOnCAN are what the XCP probes return when a device answered but
            ''' GetDeviceType reported Unknown.
            ''' </summary>
            None = CInt(0)
            Unknown = CInt(1)
            LogicS = CInt(2)
            LogicB = CInt(3)
            LogicK = CInt(4)
            BasicS = CInt(5)
            CBCRenlatix = CInt(6)
            CBCLAZBOY = CInt(8)
            FLEXBasic = CInt(9)
            FLEXComfort = CInt(10)
            COMPACT_2 = CInt(12)
            COMPACT_3 = CInt(13)
            CBCKB = CInt(15)
            SMART_2 = CInt(17)
            SMART_2_KB = CInt(18)
            LIBERTY = CInt(19)
            FLEX = CInt(20)
            CBX1 = CInt(21) 'Riemen Bürostuhl
            CBX2 = CInt(22) ' Auto & Bürostuhl
            CBXI = CInt(23) 'iAuto DualMotor Controlbox incl. iHandset
            LOGICdrive = CInt(24)
            LOGICdrive_KB = CInt(25)
            SIMPLICITYframe = CInt(26)
            SMARTneo = CInt(27)
            SMARTneoPro = CInt(28)
            SMARTneoKB = CInt(29)
            SMARTneoKBPro = CInt(30)
            SMARTneoV2 = CInt(31)
            SMARTneoProV2 = CInt(32)
            SMARTneoKBV2 = CInt(33)
            SMARTneoKBProV2 = CInt(34)
            LOGICdrive2_0 = CInt(35)
            SMARTneoSga = CInt(36)
            SMARTneoSgaV2 = CInt(37)
            LogicPower = CInt(70)
            HSTOUCH = CInt(80)
            HSCLAZ = CInt(81)
            LOGIClink = CInt(82)
            TE_BURNIN = CInt(91)
            UnknownXCP = CInt(101)
            UnknownLogicX = CInt(102)
            UnknownCBXX = CInt(103)
            UnknownTestDevice = CInt(104)
            UnknownHandsetDevice = CInt(105)
            UnknownXCPOnCAN = CInt(106)
            UnknownXCPOnLIN = CInt(107)
        End Enum

        ''' <summary>
        ''' Used to define a dedicated set of EnumDevice's to be searched in GetConnectedDevice(oDeviceClass as EnumDeviceClass)
        ''' </summary>
        ''' <remarks></remarks>
        <ComVisible(True), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        <Flags()>
        Public Enum EnumDeviceClass
            'WARNING!!!! This Enum values are used for compare whether a device is included or not. Implement never a dublicated integer value here! Remember to powers of 2!!!!
            None = CInt(0)
            ''' <summary>
            ''' Each single class is a distinct power of two, so GetConnectedDevice can test
            ''' membership with (mask And flag) = flag. Example: ALL_CAN_DEVICES is 32 Or 64 Or 8 =
            ''' 104. Since 104 And 16 = 0, the serial XCP probe is skipped, while 104 And 32 = 32
            ''' runs the XCP on CAN probe.
            ''' </summary>
            LogicXDevices = CInt(1)
            CBXxDevices = CInt(2)
            TestDevices = CInt(4)
            HandsetDevices = CInt(8)
            XCPDevices = CInt(16)
            XCPOnCANDevices = CInt(32)
            PowerSupply = CInt(64)
            XCPOnLINDevices = CInt(128)
            LOGIClink = CInt(256)
            ''' <summary>
            ''' Combined masks are ORs of the base bits: ALL_LEGACY_DEVICES = 1 Or 2 = 3, and
            ''' ALL_SERIALPORT_INCL_LEGACY_DEVICES = 16 Or 8 Or 3 = 27. ALL_CAN_HSBUS_DEVICES and
            ''' ALL_DORTERIO_DEVICES both equal 72, which the bit tests handle alike.
            ''' </summary>
            ALL_LEGACY_DEVICES = LogicXDevices Or CBXxDevices
            ALL_COMMON_SERIALPORT_DEVICES = XCPDevices Or HandsetDevices
            ALL_COMMON_SERIALPORT_DEVICES_INCL_TESTDEVICES = ALL_COMMON_SERIALPORT_DEVICES Or TestDevices
            ALL_SERIALPORT_INCL_LEGACY_DEVICES = ALL_COMMON_SERIALPORT_DEVICES Or ALL_LEGACY_DEVICES
            ALL_SERIALPORT_INCL_LEGACY_DEVICES_INCL_TESTDEVICES = ALL_SERIALPORT_INCL_LEGACY_DEVICES Or TestDevices
            ALL_CAN_DEVICES = XCPOnCANDevices Or PowerSupply Or HandsetDevices
            ALL_CAN_HSBUS_DEVICES = PowerSupply Or HandsetDevices
            ALL_LIN_DEVICES = XCPOnLINDevices Or PowerSupply Or HandsetDevices
            ALL_DORTERIO_DEVICES = PowerSupply Or HandsetDevices
            ALL_NOTSUPPORTING_DONGLE_DEVICES = LogicXDevices Or CBXxDevices Or HandsetDevices Or XCPOnCANDevices Or PowerSupply Or XCPOnLINDevices
        End Enum

        ''' <summary>
        ''' Scans the serial port bus system for devices by checking the common protocol lists of comm sub
        ''' </summary>
        ''' <returns>EnumDevice</returns>
        Public Function GetConnectedDevice() As EnumDevice
            ' Runs the full chain with IsAlive checks rather than the fast IsOnline check, and
            ' discards the bus collision result.
            Return GetConnectedDevice(False, False)
        End Function
        Public Function GetConnectedDevice(bFastMode As Boolean) As EnumDevice
            Return GetConnectedDevice(bFastMode, False)
        End Function
        ''' <summary>
        ''' Probes one class at a time in the order XCP, XCP on CAN, XCP on LIN, CBXx, LogicX,
        ''' handset, power supply, LOGIClink, and returns the first result that is not None.
        ''' TestDevices are never tried here. Each step calls the class-filtered overload, which
        ''' resets ControlBoxes, so after a miss ControlBoxes reflects only the last class probed.
        ''' </summary>
        Public Function GetConnectedDevice(bFastMode As Boolean, ByRef bBusCollisionDetected As Boolean) As EnumDevice
            Dim oRetVal As EnumDevice = EnumDevice.None
            bBusCollisionDetected = False

            ' A closed port returns None before any probe runs, and ControlBoxes is left exactly
            ' as it was.
            If Not oSerial.IsOpen Then Return EnumDevice.None
            ' The serial XCP step passes no collision flag, because only the CAN and LIN steps can
            ' report one.
            oRetVal = GetConnectedDevice(EnumDeviceClass.XCPDevices, bFastMode)

            If oRetVal <> EnumDevice.None Then Return oRetVal

            oRetVal = GetConnectedDevice(EnumDeviceClass.XCPOnCANDevices, bFastMode, bBusCollisionDetected)

            ' A CAN address collision ends the whole search with None instead of falling through
            ' to the legacy probes. bBusCollisionDetected stays True for the caller, so None plus
            ' True means a conflicting bus rather than an empty one.
            If bBusCollisionDetected Then
                Return EnumDevice.None
            End If

            If oRetVal <> EnumDevice.None Then
                Return oRetVal
            End If

            ' The class-filtered overload has no branch for the XCPOnLINDevices bit. With this
            ' value it resets ControlBoxes and returns None with no collision, and the chain
            ' continues to CBXx.
            oRetVal = GetConnectedDevice(EnumDeviceClass.XCPOnLINDevices, bFastMode, bBusCollisionDetected)

            If bBusCollisionDetected Then
                Return EnumDevice.None
            End If

            If oRetVal <> EnumDevice.None Then
                Return oRetVal
            End If

            ' The legacy CBXx and LogicX probes run only after every XCP variant has failed. The
            ' CBXx probe is tried first, so a port where both answer reports the CBXx result.
            oRetVal = GetConnectedDevice(EnumDeviceClass.CBXxDevices, bFastMode)

            If oRetVal <> EnumDevice.None Then Return oRetVal

            oRetVal = GetConnectedDevice(EnumDeviceClass.LogicXDevices, bFastMode)

            If oRetVal <> EnumDevice.None Then Return oRetVal

            oRetVal = GetConnectedDevice(EnumDeviceClass.HandsetDevices, bFastMode)

            If oRetVal <> EnumDevice.None Then Return oRetVal

            oRetVal = GetConnectedDevice(EnumDeviceClass.PowerSupply, bFastMode)

            If oRetVal <> EnumDevice.None Then Return oRetVal

            ' The LOGIClink probe returns None at once unless the current wrapper is a LOGIClink
            ' wrapper, so on COM ports this last step costs nothing.
            oRetVal = GetConnectedDevice(EnumDeviceClass.LOGIClink, bFastMode)

            If oRetVal <> EnumDevice.None Then Return oRetVal

            Return EnumDevice.None
        End Function

        ''' <summary>
        ''' Tests each bit of oDeviceClass in a fixed order and runs the matching probe only while
        ''' nothing has been found yet, so when a mask names several classes, the earliest one that
        ''' answers wins. Every call first resets ControlBoxes to a placeholder, even when the port
        ''' turns out to be closed.
        ''' </summary>
        Public Function GetConnectedDevice(oDeviceClass As EnumDeviceClass, Optional bFastMode As Boolean = False, Optional ByRef bBusCollisionDetected As Boolean = False) As EnumDevice
            Dim oRetVal As EnumDevice = EnumDevice.None
            bBusCollisionDetected = False
            ControlBoxes = New List(Of ControlBox) From {
                New ControlBox()
            }

            If Not oSerial.IsOpen Then Return EnumDevice.None

            ' XCP over the plain serial protocol is tried first whenever its bit is set. The fast
            ' flag is forwarded, so IsOnline replaces IsAlive.
            If (oDeviceClass And EnumDeviceClass.XCPDevices) = EnumDeviceClass.XCPDevices Then oRetVal = GetConnectedXCPDevice(bFastMode)

            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.XCPOnCANDevices) = EnumDeviceClass.XCPOnCANDevices Then
                Dim oEnumCANError As IMultiDeviceControlbox.EnumCANError = IMultiDeviceControlbox.EnumCANError.NONE
                oRetVal = GetConnectedXCPOnCANDevice(bFastMode, oEnumCANError)
                ' Duplicate receive or transmit addresses, or a slave count that differs between
                ' scans, count as a bus collision. The method then returns None at once and skips
                ' every later class, even when the mask includes them. Any other CAN error value
                ' lets detection continue with whatever the CAN probe returned.
                If oEnumCANError = IMultiDeviceControlbox.EnumCANError.DUPLICATE_RX_ADDRESS_ERROR _
                Or oEnumCANError = IMultiDeviceControlbox.EnumCANError.DUPLICATE_TX_ADDRESS_ERROR _
                Or oEnumCANError = IMultiDeviceControlbox.EnumCANError.DIFFERENT_NUMBER_OF_SLAVES_DETECTED Then
                    bBusCollisionDetected = True
                    Return EnumDevice.None
                End If
            End If

            ' The remaining probes are chained on oRetVal = None. Each probe returns None when
            ' nothing answers, so a failed probe hands control to the next bit in the mask.
            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.LogicXDevices) = EnumDeviceClass.LogicXDevices Then oRetVal = GetConnectedLogicXDevice()
            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.CBXxDevices) = EnumDeviceClass.CBXxDevices Then oRetVal = GetConnectedCBXXDevice()
            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.TestDevices) = EnumDeviceClass.TestDevices Then oRetVal = GetConnectedTestDevice()
            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.HandsetDevices) = EnumDeviceClass.HandsetDevices Then oRetVal = GetConnectedHandsetDevice()
            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.PowerSupply) = EnumDeviceClass.PowerSupply Then oRetVal = GetConnectedPowerSupplyDevice()
            If oRetVal = EnumDevice.None _
            AndAlso (oDeviceClass And EnumDeviceClass.LOGIClink) = EnumDeviceClass.LOGIClink Then oRetVal = GetConnectedLOGIClinkDevice()

            ' Returns the first match, or None. ControlBoxes holds whatever the last
            ' InitControlbox call left there.
            Return oRetVal
        End Function


        ''' <summary>
        ''' Returns true, if a device and response successfully on the bus system. The CBXi is returning EnumDevice.CBXI enum value then.
        ''' Please note: Multi devic bus systems like LOGICdrive or LOGICboostXXX with many CAN devices connected to one bus system always response successfully here.
        ''' But if there is a collision of  Rx addresses of many devices might not response to the Controlbox.GetDeviceType() functions and returns "unknown devices".
        ''' then ControlBox.ControlboxVersionInfo.DeviceName is false. Just returning EnumDevice.Unknown here then.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function GetConnectedXCPOnCANDevice(Optional bFastMode As Boolean = False, Optional ByRef oEnumCANError As IMultiDeviceControlbox.EnumCANError = IMultiDeviceControlbox.EnumCANError.NONE) As EnumDevice
            ' Runs only on a plain serial wrapper. Search4Slaves fills aSlaveAdress with one
            ' four-byte entry per slave and reports CAN errors through oEnumCANError, which the
            ' class-filtered overload then checks for collisions.
            Dim oVersionInfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim aSlaveAdress As List(Of Byte()) = New List(Of Byte())
            Dim oCB As ControlBox
            Dim bSuccess As Boolean = True, oDeviceType As EnumDevice
            Dim iSlaveCount As Integer = 0
            Dim oRetVal As EnumDevice = EnumDevice.None
            ' bIsAlive is reassigned on every pass, so one silent slave does not affect the check
            ' for the next.
            Dim bIsAlive As Boolean = True

            If Not oSerial.PortType = IPortWrapper.EPortType.SERIALPORT Then Return EnumDevice.None
            If Not oSerial.IsOpen Then Return EnumDevice.None

            iSlaveCount = UnknownXCPOnCANControlbox.Search4Slaves(aSlaveAdress, oSerial, oEnumCANError)

            ' With no slaves found, ControlBoxes keeps the placeholder set by the caller.
            If iSlaveCount < 1 Then Return EnumDevice.None

            ' Emptied here so that the three-argument InitControlbox can append one entry per
            ' responding slave, instead of each slave replacing the previous one.
            ControlBoxes = New List(Of ControlBox)

            ' For each slave, bytes 0 and 1 of its address entry become the send address and bytes
            ' 2 and 3 the receive address. They are written to the probe object here and again
            ' inside InitControlbox.
            For i = 0 To iSlaveCount - 1
                'Check which devices are connected on the port. Create the lst of enum for each version
                oVersionInfo.SendAddress = New Byte() {aSlaveAdress(i)(0), aSlaveAdress(i)(1)}
                oVersionInfo.ReceiveAddress = New Byte() {aSlaveAdress(i)(2), aSlaveAdress(i)(3)}
                oCB = New UnknownXCPOnCANControlbox(oSerial) With {
                    .ControlboxVersionInfo = oVersionInfo
                }

                ' The result of Connect is not checked here. Only the liveness test below decides
                ' whether the slave is read.
                oCB.Connect()

                ' Fast mode uses IsOnline instead of IsAlive. Whichever check is chosen is the
                ' only gate before the version is read.
                If bFastMode Then
                    bIsAlive = oCB.IsOnline()
                Else
                    bIsAlive = oCB.IsAlive()
                End If

                If bIsAlive Then
                    ' A slave whose version read returns a negative value gets no ControlBoxes
                    ' entry, but the loop still goes on to the next address.
                    If oCB.GetVersion(oVersionInfo) >= 0 Then
                        oDeviceType = oCB.GetDeviceType(oCB, oVersionInfo)
                        'Init the found controlbox
                        InitControlbox(oDeviceType, aSlaveAdress(i), oVersionInfo)

                        ' The first slave fixes the expected type, and every later slave must
                        ' match it. Example: two LOGICdrive slaves return LOGICdrive. LOGICdrive
                        ' followed by LOGICdrive_KB clears bSuccess and returns UnknownXCPOnCAN.
                        ' If slave 0 does not answer, oRetVal stays None, and any later slave that
                        ' answers differs from None, which also gives UnknownXCPOnCAN.
                        If i = 0 Then
                            'Setting homogeneous return Enumeration type for a homogeneouse serial port bus system only. All devices in the serial port bus system must be the same type!
                            'Otherwise EnumDeviceType.Unknown is returned.
                            If oDeviceType = EnumDevice.Unknown Then Return EnumDevice.UnknownXCPOnCAN

                            oRetVal = oDeviceType
                        ElseIf oDeviceType <> oRetVal Then
                            bSuccess = False
                        End If
                    End If
                End If
            Next

            ' A mixed bus is reported as UnknownXCPOnCAN, while ControlBoxes still holds each
            ' slave's own typed object.
            If bSuccess = False Then Return EnumDevice.UnknownXCPOnCAN
            Return oRetVal
        End Function

        ''' <summary>
        ''' Returns true, if a device and response successfully on the bus system. The CBXi is returning EnumDevice.CBXI enum value then.
        ''' Please note: Multi devic bus systems like LOGICdrive or LOGICboostXXX with many CAN devices connected to one bus system always response successfully here.
        ''' But if there is a collision of  Rx addresses of many devices might not response to the Controlbox.GetDeviceType() functions and returns "unknown devices".
        ''' then ControlBox.ControlboxVersionInfo.DeviceName is false. Just returning EnumDevice.Unknown here then.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function GetConnectedXCPDevice(Optional bFastMode As Boolean = False) As EnumDevice
            Dim oVersionInfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim oCB As ControlBox
            Dim oDeviceType As EnumDevice

            If Not oSerial.IsOpen Then Return EnumDevice.None

            ' A single probe object on the current wrapper. Unlike the CAN variant, no port type
            ' check is made, so any open wrapper is tried.
            oCB = New UnknownXCPControlbox(oSerial)
            ' The result of Connect is ignored here, unlike in the legacy probes, which require
            ' Connect >= 0. Only the liveness check below gates the version read.
            oCB.Connect()

            Dim bIsAlive As Boolean = False

            If bFastMode Then
                bIsAlive = oCB.IsOnline()
            Else
                bIsAlive = oCB.IsAlive()
            End If

            If bIsAlive Then
                ' A failed version read returns None without calling InitControlbox, so
                ' ControlBoxes keeps the caller's placeholder.
                If oCB.GetVersion(oVersionInfo) >= 0 Then
                    oDeviceType = oCB.GetDeviceType(oCB, oVersionInfo)
                    'Init the found controlbox
                    InitControlbox(oDeviceType, oVersionInfo)

                    ' A device that answers but whose type GetDeviceType cannot name is reported
                    ' as UnknownXCP, so callers can tell "answered but unrecognised" apart from
                    ' None. InitControlbox was still given Unknown, so its Case Else stores a base
                    ' ControlBox for it.
                    If oDeviceType = EnumDevice.Unknown Then
                        Return EnumDevice.UnknownXCP
                    Else
                        Return oDeviceType
                    End If
                Else
                    Return EnumDevice.None
                End If
            Else
                Return EnumDevice.None
            End If
        End Function

        Private Function GetConnectedLogicXDevice() As EnumDevice
            Dim versioninfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim cb As ControlBox = Nothing
            Dim oDeviceTyp As EnumDevice = EnumDevice.None

            If Not oSerial.IsOpen Then Return EnumDevice.None

            cb = New UnknownLogicXControlbox(oSerial)

            ' If Connect fails or the device stays silent, InitControlbox is never called and
            ' ControlBoxes keeps the placeholder set by the class-filtered overload.
            If cb.Connect >= 0 Then
                If cb.IsAlive() Then
                    If cb.GetVersion(versioninfo) >= 0 Then
                        ' The model is taken from the DeviceName string returned by GetVersion and
                        ' matched exactly. Any other name gives Unknown, and a failed GetVersion
                        ' gives None. InitControlbox runs for all three outcomes, so even a None
                        ' result replaces ControlBoxes with a placeholder that carries
                        ' versioninfo.
                        Select Case versioninfo.DeviceName
                            Case "LogicS" : oDeviceTyp = EnumDevice.LogicS
                            Case "LogicB" : oDeviceTyp = EnumDevice.LogicB
                            Case "LogicK" : oDeviceTyp = EnumDevice.LogicK
                            Case "CBX-i" : oDeviceTyp = EnumDevice.CBXI
                            Case Else : oDeviceTyp = EnumDevice.Unknown
                        End Select
                    Else
                        'If not available, then return None
                        oDeviceTyp = EnumDevice.None
                    End If
                    'Init the found controlbox
                    InitControlbox(oDeviceTyp, versioninfo)
                End If
            End If
            Return oDeviceTyp
        End Function

        Private Function GetConnectedCBXXDevice() As EnumDevice
            Dim versioninfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim cb As ControlBox = Nothing
            Dim oDeviceTyp As EnumDevice = EnumDevice.None

            If Not oSerial.IsOpen Then Return EnumDevice.None

            cb = New UnknownCBXXControlbox(oSerial)

            If cb.Connect >= 0 Then
                If cb.IsAlive() Then
                    If cb.GetVersion(versioninfo) >= 0 Then
                        ' Follows the same steps as the LogicX probe, with its own name table:
                        ' only "CBX-1" and "CBX-2" map to types.
                        Select Case versioninfo.DeviceName
                            Case "CBX-1" : oDeviceTyp = EnumDevice.CBX1
                            Case "CBX-2" : oDeviceTyp = EnumDevice.CBX2
                            Case Else : oDeviceTyp = EnumDevice.Unknown
                        End Select
                    Else
                        'If not available, then return None
                        oDeviceTyp = EnumDevice.None
                    End If
                    'Init the found controlbox
                    InitControlbox(oDeviceTyp, versioninfo)
                End If
            End If
            Return oDeviceTyp
        End Function

        ''' <summary>
        ''' if there is a TEBurnIn connected on serialport
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetConnectedTestDevice() As EnumDevice
            Dim versioninfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim oControlBox As ControlBox = Nothing
            Dim oDeviceTyp As EnumDevice = EnumDevice.None

            If Not oSerial.IsOpen Then Return EnumDevice.None

            oControlBox = New TEBurnIn(oSerial)

            If oControlBox.Connect >= 0 Then
                If oControlBox.IsAlive() Then
                    ' The return value of GetVersion is ignored, and whatever DeviceName
                    ' versioninfo holds afterwards selects either TEBurnIn.C_CONTROLBOX_ENUM or
                    ' Unknown. Both the literal name and TEBurnIn.C_CONTROLBOX_IDENTIFIER are
                    ' accepted.
                    oControlBox.GetVersion(versioninfo)

                    Select Case versioninfo.DeviceName
                        Case "TE-BurnIn-Device", TEBurnIn.C_CONTROLBOX_IDENTIFIER : oDeviceTyp = TEBurnIn.C_CONTROLBOX_ENUM
                        Case Else : oDeviceTyp = EnumDevice.Unknown
                    End Select
                    'Init the found controlbox
                    InitControlbox(oDeviceTyp, versioninfo)
                End If
            End If
            Return oDeviceTyp
        End Function

        Private Function GetConnectedHandsetDevice() As EnumDevice
            Dim versioninfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim oControlBox As ControlBox = Nothing
            Dim oDeviceTyp As EnumDevice = EnumDevice.None

            If Not oSerial.IsOpen Then Return EnumDevice.None

            'New CAN based TouchHandset
            Dim bDrive As Boolean = USB2LogicDrive.Connect(oSerial)
            ' The Boolean returned by USB2LogicDrive.Connect is passed to HSTOUCH's constructor
            ' and later stored nowhere else in this method. If the HSTOUCH object fails to connect
            ' or answer (AndAlso skips IsAlive after a failed Connect), the LIN-based HSCLAZ is
            ' tried on the same wrapper.
            oControlBox = New HSTOUCH(oSerial, bDrive)

            If oControlBox.Connect() >= 0 AndAlso oControlBox.IsAlive() Then
                oControlBox.GetVersion(versioninfo)

                Select Case versioninfo.DeviceName
                    ' The version result is not checked, so an unreadable version leaves
                    ' DeviceName unmatched and the handset is stored as Unknown.
                    Case "TOUCH-Handset-Device", HSTOUCH.C_CONTROLBOX_IDENTIFIER : oDeviceTyp = HSTOUCH.C_CONTROLBOX_ENUM
                    Case Else : oDeviceTyp = EnumDevice.Unknown
                End Select
                'Init the found controlbox
                InitControlbox(oDeviceTyp, versioninfo)
            Else
                'Legacy direct mode LIN based TouchHandset
                oControlBox = New HSCLAZ(oSerial)
                If oControlBox.Connect >= 0 Then
                    If oControlBox.IsAlive() Then
                        oControlBox.GetVersion(versioninfo)
                        ' Only HSCLAZ's identifier constant is accepted here, and no alternative
                        ' literal name is checked.
                        If versioninfo.DeviceName = HSCLAZ.C_CONTROLBOX_IDENTIFIER Then
                            oDeviceTyp = HSCLAZ.C_CONTROLBOX_ENUM
                        Else
                            oDeviceTyp = EnumDevice.Unknown
                        End If
                        'Init the found controlbox
                        InitControlbox(oDeviceTyp, versioninfo)
                    End If
                End If
            End If
            Return oDeviceTyp
        End Function

        Private Function GetConnectedPowerSupplyDevice() As EnumDevice
            Dim versioninfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim oControlBox As ControlBox = Nothing
            Dim oDeviceTyp As EnumDevice = EnumDevice.None

            If Not oSerial.IsOpen Then Return EnumDevice.None

            oControlBox = New LogicPower(oSerial)

            ' The power supply probe uses the same Connect, IsAlive, GetVersion sequence as the
            ' test device probe, and likewise ignores the return value of GetVersion.
            If oControlBox.Connect >= 0 Then
                If oControlBox.IsAlive() Then
                    oControlBox.GetVersion(versioninfo)

                    Select Case versioninfo.DeviceName
                        ' Either the literal "LogicPower" or LogicPower.C_CONTROLBOX_IDENTIFIER
                        ' selects LogicPower.C_CONTROLBOX_ENUM, and any other name gives Unknown.
                        Case "LogicPower", LogicPower.C_CONTROLBOX_IDENTIFIER : oDeviceTyp = LogicPower.C_CONTROLBOX_ENUM
                        Case Else : oDeviceTyp = EnumDevice.Unknown
                    End Select
                    'Init the found controlbox
                    InitControlbox(oDeviceTyp, versioninfo)
                End If
            End If
            Return oDeviceTyp
        End Function

        Private Function GetConnectedLOGIClinkDevice() As EnumDevice
            Dim versioninfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
            Dim oControlBox As ControlBox = Nothing
            Dim oDeviceTyp As EnumDevice = EnumDevice.None

            ' Only a LOGIClink wrapper is probed; on any other port type, the method ends before
            ' touching the device.
            If Not oSerial.PortType = IPortWrapper.EPortType.LOGICLINK_WRAPPER Then Return EnumDevice.None
            If Not oSerial.IsOpen Then Return EnumDevice.None

            ' The shared bytes are pushed into ControlBox.ConnectEncr before the LogicLink object
            ' is created and connected. When nothing was set, the value already held there is left
            ' as it is.
            If Not IsNothing(oConnectEncr) Then
                Garrovik.Communication.ControlBox.ConnectEncr = oConnectEncr
            End If

            oControlBox = New LogicLink(oSerial)

            If oControlBox.Connect >= 0 Then
                If oControlBox.IsAlive() Then
                    oControlBox.GetVersion(versioninfo)

                    Select Case versioninfo.DeviceName
                        ' Three spellings of the name are accepted, and any other name gives
                        ' Unknown.
                        Case "LOGIClink", "LogicLink", LogicLink.C_CONTROLBOX_IDENTIFIER : oDeviceTyp = LogicLink.C_CONTROLBOX_ENUM
                        Case Else : oDeviceTyp = EnumDevice.Unknown
                    End Select
                    'Init the found controlbox
                    InitControlbox(oDeviceTyp, versioninfo)
                End If
            End If
            Return oDeviceTyp
        End Function
        Public Shared Function Version() As System.Version
            ' Reads the file version resource of the assembly that contains this class, not its
            ' AssemblyVersion, and copies the four parts in order: major, minor, build, private.
            Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Return New System.Version(myFileVersionInfo.FileMajorPart, myFileVersionInfo.FileMinorPart, myFileVersionInfo.FileBuildPart, myFileVersionInfo.FilePrivatePart)
        End Function
        Private Function InitBootloader(oBootloaderType As EnumBootloaderClass, bFullRangeScan As Boolean) As List(Of IBootloader)
            Return InitBootloader(oBootloaderType, bFullRangeScan, Nothing)
        End Function
        ''' <summary>
        ''' Rebuilds BootloaderList for one bootloader class. Every class except LD_CAN__FM3
        ''' installs one freshly constructed instance through the Bootloader setter, which replaces
        ''' the list. LD_CAN__FM3 instead builds a list that starts with the given first bootloader
        ''' and then probes CAN address offsets 0 to 7.
        ''' </summary>
        Private Function InitBootloader(oBootloaderType As EnumBootloaderClass, bFullRangeScan As Boolean, oFirstFoundBootloader As IBootloader) As List(Of IBootloader)
            Dim oVesionInfo As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)

            Select Case oBootloaderType
                Case EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
                    ' Each single-device case creates a new object on SerialPort and installs it
                    ' as the sole list entry, so any object found earlier is dropped.
                    Dim bootloader As LDBootloader = New LDBootloader(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.LD_CAN__FM3

                    ' Reuses the already connected bootloader as entry 0 only when it reports the
                    ' CAN type. Otherwise a default-address LDCANBootloader is placed first.
                    If oFirstFoundBootloader IsNot Nothing AndAlso oFirstFoundBootloader.GetDeviceType() = EnumBootloaderClass.LD_CAN__FM3 Then
                        BootloaderList = New List(Of IBootloader) From {
                            oFirstFoundBootloader
                        }
                    Else
                        BootloaderList = New List(Of IBootloader) From {
                            New LDCANBootloader(SerialPort)
                        }
                    End If

                    For i As Byte = 0 To 7
                        Dim iAddress As Byte = 0
                        ' iAddress always equals i. The Byte loop counter keeps it within 0 to 7.
                        iAddress = CByte((iAddress) + i)

                        ' Skips the offset already covered by oFirstFoundBootloader, so that
                        ' device is not added twice. Example: first found at offset 0, no full
                        ' scan: offset 0 is skipped and offset 1 is probed. If offset 1 is silent,
                        ' the loop exits and the list holds one entry.
                        If oFirstFoundBootloader Is Nothing OrElse oFirstFoundBootloader.AddressOffset <> i Then

                            Dim bootloader As LDCANBootloader = New LDCANBootloader(SerialPort, iAddress)

                            If bootloader.Connect() >= 0 AndAlso bootloader.IsAlive() Then
                                Dim oBootloaderEnumType As EnumBootloaderClass = bootloader.GetDeviceType()

                                ' A bootloader whose version cannot be read is still added; only
                                ' the local type becomes Unknown. Both branches of the comparison
                                ' below add the object, so every responding address ends up in the
                                ' list, whatever type it reports.
                                If bootloader.GetVersion(oVesionInfo) Then
                                    bootloader.BootloaderVersionInfo = oVesionInfo
                                Else
                                    oBootloaderEnumType = EnumBootloaderClass.Unknown
                                End If

                                If oBootloaderEnumType = oBootloaderType Then
                                    BootloaderList.Add(bootloader)
                                Else
                                    BootloaderList.Add(bootloader)
                                End If
                            Else
                                ' Without a full range scan, the first silent offset ends the
                                ' scan, so devices beyond a gap in the offsets are not found.
                                If bFullRangeScan = False Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                Case EnumBootloaderClass.PIC_HSBUS
                    Dim bootloader As PICBootloaderHSBUS = New PICBootloaderHSBUS(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.LD_HSBUS__STM8
                    Dim bootloader As LDBootloaderPS = New LDBootloaderPS(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.PIC
                    Dim bootloader As PICBootloader = New PICBootloader(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.FASTLIN_BOOTROM
                    Dim bootloader As FastLINBootROMBootloader = New FastLINBootROMBootloader(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.LOGICLINK_API_FLASHER
                    Dim bootloader As LogicLink = New LogicLink(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.Unknown
                    Dim bootloader As UnknownBootloader = New UnknownBootloader(SerialPort)
                    Me.Bootloader = bootloader
                Case EnumBootloaderClass.None
                    Dim bootloader As UnknownBootloader = New UnknownBootloader(SerialPort)
                    Me.Bootloader = bootloader
                ' Any class not listed, including a combined mask, falls back to an
                ' UnknownBootloader.
                Case Else
                    'The server should be notified or perhaps an new server should be set
                    'so that an instantiation of the matching server is possible
                    Dim bootloader As UnknownBootloader = New UnknownBootloader(SerialPort)
                    Me.Bootloader = bootloader
            End Select
            ' Returns the live list, which is already stored in BootloaderList.
            Return BootloaderList
        End Function
        ''' <summary>
        ''' Informs after detection for which Bootloader a Server should be initiate
        ''' </summary>
        ''' <returns>
        '''  EnumBootloader
        ''' </returns>
        ''' <remarks>
        ''' Dont try to scan each serial port bus system for all bootloader including CAN network!
        ''' Not first a LDBootloader environment without having booted into the Bootloadersystem?
        ''' Then for check whether a Lipowsky CAN Bootloader system has been connected, all devices
        ''' in the CAN network must be booted into the Bootloader section! Because CAN is a master/slave based
        ''' network. If we access a single slave in the system, all other devices will transmit CAN error frames. And this could badly interfere the communication!
        ''' For a more secure way to detect a bootloader in Bootloadersystem over the network, just provide the default GetConnectedBootloader()
        ''' call with the oBootloader parameter!
        ''' </remarks>
        Public Function GetConnectedBootloader(Optional bFullRangeScan As Boolean = False) As EnumBootloaderClass
            ' Tries classes in the order LD, LD CAN, PIC HSBUS, LD HSBUS, PIC, FastLIN boot ROM,
            ' and stops at the first result that is not None. LOGICLINK_API_FLASHER and the LIN
            ' and tunnelling classes are never tried from here. Unknown also stops the chain,
            ' because only None lets it continue. Only the CAN step receives bFullRangeScan.
            Dim oRetVal As EnumBootloaderClass = EnumBootloaderClass.None

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None
            oRetVal = GetConnectedBootloader(EnumBootloaderClass.LD__R8C_STM32_FM4_STM8)

            If oRetVal <> EnumBootloaderClass.None Then Return oRetVal
            oRetVal = GetConnectedBootloader(EnumBootloaderClass.LD_CAN__FM3, bFullRangeScan)
            If oRetVal <> EnumBootloaderClass.None Then Return oRetVal
            oRetVal = GetConnectedBootloader(EnumBootloaderClass.PIC_HSBUS)
            If oRetVal <> EnumBootloaderClass.None Then Return oRetVal
            oRetVal = GetConnectedBootloader(EnumBootloaderClass.LD_HSBUS__STM8)
            If oRetVal <> EnumBootloaderClass.None Then Return oRetVal
            oRetVal = GetConnectedBootloader(EnumBootloaderClass.PIC)
            If oRetVal <> EnumBootloaderClass.None Then Return oRetVal
            oRetVal = GetConnectedBootloader(EnumBootloaderClass.FASTLIN_BOOTROM)
            If oRetVal <> EnumBootloaderClass.None Then Return oRetVal

            Return EnumBootloaderClass.None
        End Function
        Public Function GetConnectedBootloader(oBootloaderClass As EnumBootloaderClass, Optional bFullAddressRangeScan As Boolean = False) As EnumBootloaderClass
            Dim oRetVal As EnumBootloaderClass = EnumBootloaderClass.None
            Dim oBootVer As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            ' LOGICLINK_API_FLASHER is matched by equality, so only a call with exactly that value
            ' reaches the emulation probe. A mask that combines it with other bits takes the Else
            ' branch, where it is not probed.
            If oBootloaderClass = EnumBootloaderClass.LOGICLINK_API_FLASHER Then
                'Check if LOGICLINK_API_FLASHER Bootloader is emulated
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.LOGICLINK_API_FLASHER) = EnumBootloaderClass.LOGICLINK_API_FLASHER Then oRetVal = GetConnectedLogicLinkBootloaderEmulation()
            Else
                'Old R8C/L
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.LD__R8C_STM32_FM4_STM8) = EnumBootloaderClass.LD__R8C_STM32_FM4_STM8 Then oRetVal = GetConnectedLDBootloader()
                'CAN
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.LD_CAN__FM3) = EnumBootloaderClass.LD_CAN__FM3 Then oRetVal = GetConnectedLDCANBootloader(bFullAddressRangeScan)

                'New Highspeedline LOGICboost
                'New PIC
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.PIC_HSBUS) = EnumBootloaderClass.PIC_HSBUS Then oRetVal = GetConnectedPICHSBUSBootloader()
                ' Bits are tested in the order LD, LD CAN, PIC HSBUS, LD HSBUS, PIC, FastLIN. Each
                ' probe first resets BootloaderList to the UnknownBootloader placeholder and
                ' restores it on a miss, so after all misses the list holds only that placeholder.
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.LD_HSBUS__STM8) = EnumBootloaderClass.LD_HSBUS__STM8 Then oRetVal = GetConnectedLDPSBootloader()

                'old PIC bootloader
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.PIC) = EnumBootloaderClass.PIC Then oRetVal = GetConnectedPICBootloader()

                'FastLIN BootROM
                If oRetVal = EnumBootloaderClass.None _
                AndAlso (oBootloaderClass And EnumBootloaderClass.FASTLIN_BOOTROM) = EnumBootloaderClass.FASTLIN_BOOTROM Then oRetVal = GetConnectedFastLINBootloader()

            End If


            ' A found bootloader is connected again and its version re-read. On success,
            ' InitBootloader rebuilds BootloaderList for the reported type, with the found object
            ' offered as the first entry. For the CAN type, this runs the address scan. For other
            ' types, the list becomes one newly constructed instance, and the version just read is
            ' then stored on whatever Me.Bootloader now returns.
            If oRetVal = EnumBootloaderClass.LD_CAN__FM3 Then
                If Bootloader.Connect >= 0 AndAlso Bootloader.GetVersion(oBootVer) Then
                    Dim oEnumBootloader As EnumBootloaderClass
                    oEnumBootloader = Me.Bootloader.GetDeviceType()
                    'Init the multibootloader server
                    InitBootloader(oEnumBootloader, bFullAddressRangeScan, Bootloader)
                    Me.Bootloader.BootloaderVersionInfo = oBootVer
                    Return oEnumBootloader
                Else
                    ' If the reconnect or the version read fails, Unknown is returned and the list
                    ' stays as the probe left it.
                    Return EnumBootloaderClass.Unknown
                End If
            ElseIf oRetVal <> EnumBootloaderClass.None Then
                ' Same steps as the CAN branch above, applied to every other non-None result,
                ' including Unknown from a probe whose version read failed.
                If Bootloader.Connect >= 0 AndAlso Bootloader.GetVersion(oBootVer) Then
                    Dim oEnumBootloader As EnumBootloaderClass
                    oEnumBootloader = Me.Bootloader.GetDeviceType()
                    'Init the multibootloader server
                    InitBootloader(oEnumBootloader, bFullAddressRangeScan, Bootloader)
                    Me.Bootloader.BootloaderVersionInfo = oBootVer
                    Return oEnumBootloader
                Else
                    Return EnumBootloaderClass.Unknown
                End If
            Else
                ' Only None reaches this branch, and it is returned without touching the list.
                Return oRetVal
            End If
        End Function
        Private Function GetConnectedLDBootloader() As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)

            ' Resets BootloaderList to a single UnknownBootloader first, so a closed port or a
            ' failed probe leaves that placeholder rather than an earlier result.
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            Dim bootloader As New LDBootloader(oSerial)
            ' Installed before connecting, so Bootloader refers to the candidate during and after
            ' the attempt. When only the version read fails, the candidate stays installed and
            ' Unknown is returned.
            Me.Bootloader = bootloader
            If bootloader.Connect >= 0 Then
                If bootloader.IsAlive() Then
                    If bootloader.GetVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    ' A silent device or a failed Connect restores the placeholder, so
                    ' BootloaderList never keeps an object that did not answer.
                    InitBootloader(EnumBootloaderClass.None, False)
                    Return EnumBootloaderClass.None
                End If
            Else
                InitBootloader(EnumBootloaderClass.None, False)
                Return EnumBootloaderClass.None
            End If
        End Function
        ''' <summary>
        ''' Checks for the only possible single CAN connected Bootloader in the network.
        ''' Without full address range scan only the single 1st fixdefined slave address is checked.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetConnectedLDCANBootloader(Optional bFullAddressRangeScan As Boolean = False) As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            ' Without bFullAddressRangeScan, each pass builds the default-address bootloader and
            ' the first failure exits, so exactly one address is tried. With it, offsets 0 to 7
            ' are tried in turn and the first one that answers is returned. Example: a device only
            ' at offset 3: passes 0, 1 and 2 fail and continue, and pass 3 connects and returns
            ' its type.
            For i As Byte = 0 To 7
                Dim iAddress As Byte = 0
                iAddress = CByte((iAddress) + i)

                Dim bootloader As LDCANBootloader
                If bFullAddressRangeScan Then
                    bootloader = New LDCANBootloader(oSerial, iAddress)
                Else
                    bootloader = New LDCANBootloader(oSerial)
                End If

                ' Each candidate is installed as the sole list entry before it is tried, so a
                ' candidate that answers is already in Bootloader when its type is returned.
                Me.Bootloader = bootloader

                If bootloader.Connect >= 0 AndAlso bootloader.IsAlive() Then
                    If bootloader.GetVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    If bFullAddressRangeScan = False Then
                        Exit For
                    End If
                End If
            Next
            ' Reached only when no address answered. The placeholder replaces the last candidate
            ' the loop installed.
            InitBootloader(EnumBootloaderClass.None, False)
            Return EnumBootloaderClass.None
        End Function


        ''' <summary>
        ''' Same reset, install, Connect, IsAlive and version sequence as GetConnectedLDBootloader,
        ''' using a PICBootloaderHSBUS.
        ''' </summary>
        Private Function GetConnectedPICHSBUSBootloader() As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            Dim bootloader As New PICBootloaderHSBUS(oSerial)
            Me.Bootloader = bootloader
            If bootloader.Connect >= 0 Then
                If bootloader.IsAlive() Then
                    If bootloader.GetVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    InitBootloader(EnumBootloaderClass.None, False)
                    Return EnumBootloaderClass.None
                End If
            Else
                InitBootloader(EnumBootloaderClass.None, False)
                Return EnumBootloaderClass.None
            End If
        End Function

        ''' <summary>
        ''' Same sequence again, using an LDBootloaderPS on the current wrapper.
        ''' </summary>
        Private Function GetConnectedLDPSBootloader() As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            Dim bootloader As New LDBootloaderPS(oSerial)
            Me.Bootloader = bootloader
            If bootloader.Connect >= 0 Then
                If bootloader.IsAlive() Then
                    If bootloader.GetVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    InitBootloader(EnumBootloaderClass.None, False)
                    Return EnumBootloaderClass.None
                End If
            Else
                InitBootloader(EnumBootloaderClass.None, False)
                Return EnumBootloaderClass.None
            End If
        End Function

        ''' <summary>
        ''' Same sequence, using the PICBootloader class.
        ''' </summary>
        Private Function GetConnectedPICBootloader() As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            Dim bootloader As New PICBootloader(oSerial)
            Me.Bootloader = bootloader
            If bootloader.Connect >= 0 Then
                If bootloader.IsAlive() Then
                    If bootloader.GetVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    InitBootloader(EnumBootloaderClass.None, False)
                    Return EnumBootloaderClass.None
                End If
            Else
                InitBootloader(EnumBootloaderClass.None, False)
                Return EnumBootloaderClass.None
            End If
        End Function

        ''' <summary>
        ''' Same sequence, using the FastLIN boot ROM class.
        ''' </summary>
        Private Function GetConnectedFastLINBootloader() As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            Dim bootloader As New FastLINBootROMBootloader(oSerial)
            Me.Bootloader = bootloader
            If bootloader.Connect >= 0 Then
                If bootloader.IsAlive() Then
                    If bootloader.GetVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    InitBootloader(EnumBootloaderClass.None, False)
                    Return EnumBootloaderClass.None
                End If
            Else
                InitBootloader(EnumBootloaderClass.None, False)
                Return EnumBootloaderClass.None
            End If
        End Function

        Private Function GetConnectedLogicLinkBootloaderEmulation() As EnumBootloaderClass
            Dim bootloaderVER As IBootloader.StructBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            InitBootloader(EnumBootloaderClass.None, False)

            If Not oSerial.IsOpen Then Return EnumBootloaderClass.None

            Dim bootloader As LogicLink
            bootloader = New LogicLink(oSerial)
            Me.Bootloader = bootloader
            If bootloader.Connect >= 0 Then
                If bootloader.IsAlive() Then
                    ' The bootloader info here is read with GetBootloaderVersion, whereas the
                    ' controlbox probe reads the same LogicLink class through GetVersion with a
                    ' controlbox version structure.
                    If bootloader.GetBootloaderVersion(bootloaderVER) Then
                        bootloader.BootloaderVersionInfo = bootloaderVER
                        Return bootloader.GetDeviceType
                    Else
                        Return EnumBootloaderClass.Unknown
                    End If
                Else
                    InitBootloader(EnumBootloaderClass.None, False)
                    Return EnumBootloaderClass.None
                End If
            Else
                InitBootloader(EnumBootloaderClass.None, False)
                Return EnumBootloaderClass.None
            End If
        End Function

        ''' <summary>
        ''' Returns string value of portname that can be used for calling Open() on a Controlbox instance/servicemode of ControlboxVersionInfo
        ''' </summary>
        ''' <param name="oLimit2DeviceClass">If called with a Ref to the according destination Parameter (or just new object related of writing IControlBox.StructVersionInfo and List(of IControlBox.StructVersionInfo) or by setting class property oLimit2DeviceClass it can be restricted to search only for a dedicated devices.
        ''' Setting this to None/empty value delivers less speed, because all devices must be tested.</param>
        ''' <param name="oFirmwareVersion">oFirmwareVersion will return the Versionstructure the communication object got of the found controlbox. (Containing Product name and firmware version for instance)</param>
        ''' <remarks>GetComPortOfConnectedControlbox() will crawl all COM Ports for a connected Controlbox by calling GetConnectedDevice() on each available serial port.</remarks>
        Public Function GetComPortOfConnectedXCPControlbox(ByRef oFirmwareVersion As IControlBox.StructVersionInfo, Optional oLimit2DeviceClass As EnumDeviceClass = EnumDeviceClass.XCPDevices Or EnumDeviceClass.XCPOnCANDevices) As String
            ' lstVersionInfo is passed ByRef and replaced inside the callee, so the Finally reads
            ' the callee's list and copies out the first device's info. When nothing is found, the
            ' list is empty and oFirmwareVersion keeps the caller's value. The default mask
            ' XCPDevices Or XCPOnCANDevices = 16 Or 32 = 48 limits probing to the two XCP classes.
            Dim lstVersionInfo As New List(Of IControlBox.StructVersionInfo)
            Try
                Return GetComPortOfConnectedControlbox(oLimit2DeviceClass, lstVersionInfo)
            Finally
                If lstVersionInfo IsNot Nothing AndAlso lstVersionInfo.Count > 0 Then
                    oFirmwareVersion = lstVersionInfo(0)
                End If
            End Try
        End Function
        Public Function GetComPortOfConnectedXCPControlbox(ByRef lstFirmwareVersion As List(Of IControlBox.StructVersionInfo), Optional oLimit2DeviceClass As EnumDeviceClass = EnumDeviceClass.XCPDevices Or EnumDeviceClass.XCPOnCANDevices) As String
            ' Passes the caller's list through directly. The callee replaces it with a new list on
            ' every call, even when no port matches.
            Return GetComPortOfConnectedControlbox(oLimit2DeviceClass, lstFirmwareVersion)
        End Function
        Public Function GetComPortOfConnectedXCPControlbox(ByRef oFirmwareVersion As IControlBox.StructVersionInfo, sComPort As String, Optional oLimit2DeviceClass As EnumDeviceClass = EnumDeviceClass.XCPDevices Or EnumDeviceClass.XCPOnCANDevices) As String
            ' Same as the first overload, but only sComPort is checked; an empty or Nothing name
            ' scans all ports.
            Dim lstVersionInfo As New List(Of IControlBox.StructVersionInfo)
            Try
                Return GetComPortOfConnectedControlbox(oLimit2DeviceClass, lstVersionInfo, sComPort)
            Finally
                If lstVersionInfo IsNot Nothing AndAlso lstVersionInfo.Count > 0 Then
                    oFirmwareVersion = lstVersionInfo(0)
                End If
            End Try
        End Function
        Public Function GetComPortOfConnectedXCPControlbox(ByRef lstFirmwareVersion As List(Of IControlBox.StructVersionInfo), sComPort As String, Optional oLimit2DeviceClass As EnumDeviceClass = EnumDeviceClass.XCPDevices Or EnumDeviceClass.XCPOnCANDevices) As String
            Return GetComPortOfConnectedControlbox(oLimit2DeviceClass, lstFirmwareVersion, sComPort)
        End Function

        ''' <summary>
        ''' Returns string value of portname that can be used for calling Open() on a Controlbox instance/servicemode of ControlboxVersionInfo
        ''' </summary>
        ''' <param name="sComPort">If sComPort is nothing or empty string, then all available COM ports are scanned for the desired connected controlbox/devicetype.
        ''' If the desired controlbox/DeviceType is connected, then its COM port is returned.
        ''' If sComPort is set to "COM1" for instance, then only this COM port is checked for a connected device.</param>
        ''' <param name="lstFirmwareVersion">oFirmwareVersion will return the Versionstructure of all the devices that are bound to the COM port the communication object got of the found controlbox. (Containing Product name and firmware version for instance)</param>
        ''' <remarks>GetComPortOfConnectedControlbox() will crawl all COM Ports for a connected Controlbox by calling GetConnectedDevice() on each available serial port.</remarks>
        Public Function GetComPortOfConnectedControlbox(oDeviceClass As EnumDeviceClass, ByRef lstFirmwareVersion As List(Of IControlBox.StructVersionInfo), Optional sComPort As String = "") As String
            Dim sActualUsedPort As String = "", oDevice As EnumDevice
            Dim bDeviceDetected As Boolean
            Dim lstAvailablePorts() As String

            ' The current port is closed so that each candidate can be opened through this object.
            ' Its name is kept so it can be reopened if the search fails. Errors from the close
            ' are ignored.
            If SerialPort.IsOpen Then
                sActualUsedPort = SerialPort.PortName
                Try
                    SerialPort.Close()
                Catch ex As Exception

                End Try
            End If

            ' Replaced at the start, so the caller never sees a list left over from an earlier
            ' search, even when no port matches.
            lstFirmwareVersion = New List(Of IControlBox.StructVersionInfo)

            ' In VB, a Nothing string compares equal to "", so both values scan all ports. That
            ' list comes from the wrapper's GetPortNames.
            If sComPort = "" Then
                lstAvailablePorts = SerialPort.GetPortNames()
            Else
                lstAvailablePorts = New String() {sComPort}
            End If

            ' Ports are tried from the last name to the first. Example: with {"COM1", "COM3",
            ' "COM7"}, COM7 is probed first, and if COM7 and COM3 both host a device, COM7 is
            ' returned.
            For i = lstAvailablePorts.Length - 1 To 0 Step -1
                Try
                    ' Open goes through PortName, so a name with the LIN or USB-LL prefix swaps in
                    ' the matching wrapper before the port is opened.
                    If Open(lstAvailablePorts(i)) >= 0 Then
                        Dim bBusCollision As Boolean
                        Dim lstCBVersionInfo As List(Of IControlBox.StructVersionInfo)
                        ' The collision flag is read but not used in the decision. A collision
                        ' makes GetConnectedDevice return None, so the port counts as having no
                        ' device.
                        oDevice = GetConnectedDevice(oDeviceClass, False, bBusCollision)
                        ' None and Unknown count as not found, but UnknownXCP and UnknownXCPOnCAN
                        ' count as found, so an unrecognised XCP device still claims its port.
                        bDeviceDetected = oDevice <> EnumDevice.None And oDevice <> EnumDevice.Unknown

                        lstCBVersionInfo = New List(Of IControlBox.StructVersionInfo)
                        ' Captures the version info of every ControlBoxes entry, so on a
                        ' multi-slave bus the caller gets one entry per slave.
                        ControlBoxes.ForEach(Sub(oCB As ControlBox)
                                                 lstCBVersionInfo.Add(oCB.ControlboxVersionInfo)
                                             End Sub)

                        If bDeviceDetected = True Then
                            lstFirmwareVersion = lstCBVersionInfo
                        Else
                            bDeviceDetected = False
                            lstFirmwareVersion = New List(Of IControlBox.StructVersionInfo)
                        End If

                        ' The port is closed whether or not a device was found. To use the device,
                        ' the caller must call Open with the returned name.
                        Close()

                        If bDeviceDetected Then
                            Return lstAvailablePorts(i)
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception during probing closes the port quietly and moves on to the
                    ' next name, so one faulty port does not end the search.
                    Try
                        Close()
                    Catch e2 As Exception

                    End Try
                End Try
            Next

            ' Reached only when no port matched. The previously open port is reopened (errors
            ' ignored) and "" signals failure. On success, the earlier port is not reopened.
            If sActualUsedPort <> "" Then
                Try
                    Open(sActualUsedPort)
                Catch ex As Exception

                End Try
            End If
            Return ""
        End Function

        Friend Function InitControlbox(oDeviceType As EnumDevice, aSlaveAdress As Byte(), SVersionInfo As IControlBox.StructVersionInfo) As List(Of ControlBox)
            ' Used for CAN slaves. Address entry {a, b, c, d} becomes SendAddress {a, b} and
            ' ReceiveAddress {c, d} in the version info attached to the new object.
            SVersionInfo.SendAddress = New Byte() {aSlaveAdress(0), aSlaveAdress(1)}
            SVersionInfo.ReceiveAddress = New Byte() {aSlaveAdress(2), aSlaveAdress(3)}

            ' LOGICdrive, LOGICdrive_KB and UnknownXCPOnCAN are appended, so ControlBoxes grows by
            ' one per slave. Any other type goes to the two-argument overload, which replaces
            ' ControlBoxes with one item and resets the addresses to new two-byte arrays,
            ' discarding slaves appended earlier in the same scan.
            Select Case oDeviceType
                Case EnumDevice.LOGICdrive : ControlBoxes.Add(New LOGICDrive(SerialPort) With {.ControlboxVersionInfo = SVersionInfo})
                Case EnumDevice.LOGICdrive_KB : ControlBoxes.Add(New LOGICDriveKB(SerialPort) With {.ControlboxVersionInfo = SVersionInfo})
                Case EnumDevice.UnknownXCPOnCAN : ControlBoxes.Add(New UnknownXCPOnCANControlbox(SerialPort) With {.ControlboxVersionInfo = SVersionInfo})
                Case Else : ControlBoxes = InitControlbox(oDeviceType, SVersionInfo)
            End Select
            Return ControlBoxes
        End Function

        Friend Function InitControlbox(oDeviceType As EnumDevice, SVersionInfo As IControlBox.StructVersionInfo) As List(Of ControlBox)
            ' New Byte(1) has indices 0 and 1, so non-CAN devices get two-element address arrays,
            ' overwriting any address in the info passed in.
            SVersionInfo.SendAddress = New Byte(1) {}
            SVersionInfo.ReceiveAddress = New Byte(1) {}

            ' Maps each EnumDevice value to its class and makes it the sole entry of ControlBoxes,
            ' with the version info attached. None gets a base ControlBox with no port.
            ' UnknownTestDevice and UnknownHandsetDevice reuse the TEBurnIn and HSTOUCH classes.
            Select Case oDeviceType
                Case EnumDevice.None : ControlBoxes = New List(Of ControlBox) From {
                        New ControlBox() With {.ControlboxVersionInfo = SVersionInfo}
                    }
                Case EnumDevice.BasicS : ControlBoxes = New List(Of ControlBox) From {
                        New BasicS(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }
                Case EnumDevice.CBCRenlatix : ControlBoxes = New List(Of ControlBox) From {
                        New CBCRenlatix(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }
                Case EnumDevice.FLEXComfort : ControlBoxes = New List(Of ControlBox) From {
                            New FlexComfort(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.CBCLAZBOY : ControlBoxes = New List(Of ControlBox) From {
                            New CBCLAZBOY(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.FLEXBasic : ControlBoxes = New List(Of ControlBox) From {
                            New FlexBasic(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.COMPACT_3 : ControlBoxes = New List(Of ControlBox) From {
                            New CompactComfort(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.COMPACT_2 : ControlBoxes = New List(Of ControlBox) From {
                            New CompactBasic(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.CBCKB : ControlBoxes = New List(Of ControlBox) From {
                            New CBCKB(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.SMART_2 : ControlBoxes = New List(Of ControlBox) From {
                            New SMART2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.SMART_2_KB : ControlBoxes = New List(Of ControlBox) From {
                            New SMART2KB(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.SMARTneo : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneo(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.SMARTneoSga : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoSga(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.SMARTneoKB : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoKB(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.SMARTneoPro : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoPro(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.SMARTneoKBPro : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoKBPro(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.SMARTneoV2 : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoV2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.SMARTneoSgaV2 : ControlBoxes = New List(Of ControlBox) From {
                        New SMARTneoSgaV2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.SMARTneoKBV2 : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoKBV2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.SMARTneoProV2 : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoProV2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }
                Case EnumDevice.SMARTneoKBProV2 : ControlBoxes = New List(Of ControlBox) From {
                            New SMARTneoKBProV2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.LIBERTY : ControlBoxes = New List(Of ControlBox) From {
                        New LIBERTY(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.SIMPLICITYframe : ControlBoxes = New List(Of ControlBox) From {
                        New SimplicityFrame(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.UnknownXCP : ControlBoxes = New List(Of ControlBox) From {
                        New UnknownXCPControlbox(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.LogicS : ControlBoxes = New List(Of ControlBox) From {
                            New LogicS(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }

                Case EnumDevice.LogicB : ControlBoxes = New List(Of ControlBox) From {
                        New LogicB(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }
                Case EnumDevice.LogicK : ControlBoxes = New List(Of ControlBox) From {
                        New LogicK(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.CBX1 : ControlBoxes = New List(Of ControlBox) From {
                        New CBX1(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }
                Case EnumDevice.CBX2 : ControlBoxes = New List(Of ControlBox) From {
                    New CBX2(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                }
                Case EnumDevice.CBXI : ControlBoxes = New List(Of ControlBox) From {
                    New CBXi(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                }

                Case EnumDevice.TE_BURNIN : ControlBoxes = New List(Of ControlBox) From {
                        New TEBurnIn(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                ' HSTOUCH takes its second constructor argument from SVersionInfo.CANDevice,
                ' whereas the handset probe passed the result of USB2LogicDrive.Connect.
                Case EnumDevice.HSTOUCH : ControlBoxes = New List(Of ControlBox) From {
                    New HSTOUCH(SerialPort, SVersionInfo.CANDevice) With {.ControlboxVersionInfo = SVersionInfo}
                }

                Case EnumDevice.HSCLAZ : ControlBoxes = New List(Of ControlBox) From {
                    New HSCLAZ(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                }

                Case EnumDevice.LogicPower : ControlBoxes = New List(Of ControlBox) From {
                        New LogicPower(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.LOGIClink : ControlBoxes = New List(Of ControlBox) From {
                            New LogicLink(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                        }


                Case EnumDevice.UnknownXCPOnCAN : ControlBoxes = New List(Of ControlBox) From {
                        New UnknownXCPOnCANControlbox(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.UnknownLogicX : ControlBoxes = New List(Of ControlBox) From {
                        New UnknownLogicXControlbox(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.UnknownCBXX : ControlBoxes = New List(Of ControlBox) From {
                        New UnknownCBXXControlbox(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.UnknownTestDevice : ControlBoxes = New List(Of ControlBox) From {
                        New TEBurnIn(SerialPort) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                Case EnumDevice.UnknownHandsetDevice : ControlBoxes = New List(Of ControlBox) From {
                        New HSTOUCH(SerialPort, SVersionInfo.CANDevice) With {.ControlboxVersionInfo = SVersionInfo}
                    }

                ' Unknown and every other value not listed above fall here, getting a base
                ' ControlBox that holds the version info but no port wrapper.
                Case Else : ControlBoxes = New List(Of ControlBox) From {
                        New ControlBox() With {.ControlboxVersionInfo = SVersionInfo}
                    }
            End Select
            Return ControlBoxes
        End Function

        ''' <summary>
        ''' Returns string value of portname that can be used for calling Open() on a Controlbox instance/servicemode of ControlboxVersionInfo
        ''' </summary>
        ''' <param name="oLimit2DeviceClass">If called with a Ref to the according destination Parameter (or just new object related of writing IBootloader.StructBootloaderInfo and List(of IBootloader.StructBootloaderInfo) or by setting class property oLimit2DeviceClass it can be restricted to search only for a dedicated devices.
        ''' Setting this to None/empty value delivers less speed, because all devices must be tested.</param>
        ''' <param name="oBootloaderVersion">oFirmwareVersion will return the Versionstructure the communication object got of the found controlbox. (Containing Product name and firmware version for instance)</param>
        ''' <remarks>GetComPortOfConnectedBootloader() will crawl all COM Ports for a connected Controlbox by calling GetConnectedDevice() on each available serial port.</remarks>
        Public Function GetComPortOfConnectedXCPBootloader(ByRef oBootloaderVersion As IBootloader.StructBootloaderInfo, Optional oLimit2DeviceClass As EnumBootloaderClass = EnumBootloaderClass.LD__R8C_STM32_FM4_STM8 Or EnumBootloaderClass.LD_CAN__FM3) As String
            ' The default mask is LD__R8C_STM32_FM4_STM8 Or LD_CAN__FM3 = 2 Or 8 = 10. Because the
            ' class-filtered bootloader search tests bits, both the LD and LD CAN probes run. The
            ' Finally copies the first entry of the returned list when it is not empty.
            Dim lstBootloaderInfo As New List(Of IBootloader.StructBootloaderInfo)
            Try
                Return GetComPortOfConnectedBootloader(oLimit2DeviceClass, lstBootloaderInfo)
            Finally
                If lstBootloaderInfo IsNot Nothing AndAlso lstBootloaderInfo.Count > 0 Then
                    oBootloaderVersion = lstBootloaderInfo(0)
                End If
            End Try
        End Function
        Public Function GetComPortOfConnectedXCPBootloader(ByRef lstBootloaderVersion As List(Of IBootloader.StructBootloaderInfo), Optional oLimit2DeviceClass As EnumBootloaderClass = EnumBootloaderClass.LD__R8C_STM32_FM4_STM8 Or EnumBootloaderClass.LD_CAN__FM3) As String
            ' Forwards the caller's list, which the callee replaces with a new list on every call.
            Return GetComPortOfConnectedBootloader(oLimit2DeviceClass, lstBootloaderVersion)
        End Function
        Public Function GetComPortOfConnectedXCPBootloader(ByRef oBootloaderVersion As IBootloader.StructBootloaderInfo, sComPort As String, Optional oLimit2DeviceClass As EnumBootloaderClass = EnumBootloaderClass.LD__R8C_STM32_FM4_STM8 Or EnumBootloaderClass.LD_CAN__FM3) As String
            ' Single-port variant: the search is limited to sComPort, and the first bootloader's
            ' info is copied out as in the first overload.
            Dim lstBootVersionInfo As New List(Of IBootloader.StructBootloaderInfo)
            Try
                Return GetComPortOfConnectedBootloader(oLimit2DeviceClass, lstBootVersionInfo, sComPort)
            Finally
                If lstBootVersionInfo IsNot Nothing AndAlso lstBootVersionInfo.Count > 0 Then
                    oBootloaderVersion = lstBootVersionInfo(0)
                End If
            End Try
        End Function
        Public Function GetComPortOfConnectedXCPBootloader(ByRef lstBootloaderVersion As List(Of IBootloader.StructBootloaderInfo), sComPort As String, Optional oLimit2DeviceClass As EnumBootloaderClass = EnumBootloaderClass.LD__R8C_STM32_FM4_STM8 Or EnumBootloaderClass.LD_CAN__FM3) As String
            Return GetComPortOfConnectedBootloader(oLimit2DeviceClass, lstBootloaderVersion, sComPort)
        End Function

        ''' <summary>
        ''' Returns string value of portname that can be used for calling Open() on a Controlbox instance/servicemode of ControlboxVersionInfo
        ''' </summary>
        ''' <param name="sComPort">If sComPort is nothing or empty string, then all available COM ports are scanned for the desired connected controlbox/devicetype.
        ''' If the desired controlbox/DeviceType is connected, then its COM port is returned.
        ''' If sComPort is set to "COM1" for instance, then only this COM port is checked for a connected device.</param>
        ''' <param name="lstBootloaderVersion">oFirmwareVersion will return the Versionstructure of all the devices that are bound to the COM port the communication object got of the found controlbox. (Containing Product name and firmware version for instance)</param>
        ''' <remarks>GetComPortOfConnectedBootloader() will crawl all COM Ports for a connected Controlbox by calling GetConnectedDevice() on each available serial port.</remarks>
        Public Function GetComPortOfConnectedBootloader(oBootloaderType As EnumBootloaderClass, ByRef lstBootloaderVersion As List(Of IBootloader.StructBootloaderInfo), Optional sComPort As String = "", Optional bFullRangeScan As Boolean = False) As String
            Dim sVersion As String = "", sActualUsedPort As String = ""
            Dim lstAvailablePorts() As String
            Dim oVersionInfo As IBootloader.StructBootloaderInfo
            Dim CANAddress As Byte() = New Byte(1) {}
            Dim CANAddressRange As Byte() = New Byte(6) {}

            If SerialPort.IsOpen Then
                sActualUsedPort = SerialPort.PortName
                Try
                    SerialPort.Close()
                Catch ex As Exception

                End Try
            End If

            ' Replaced at the start, so the caller receives an empty list when no port matches.
            lstBootloaderVersion = New List(Of IBootloader.StructBootloaderInfo)

            If sComPort = "" Then
                lstAvailablePorts = SerialPort.GetPortNames()
            Else
                lstAvailablePorts = New String() {sComPort}
            End If

            ' &H1C200 is 115200. Before the loop, the current wrapper is set to 115200 baud, 8
            ' data bits, no parity, one stop bit, and 500 ms read and write timeouts.
            SerialPort.BaudRate = &H1C200
            SerialPort.Parity = SerialPortWrapper.EParity.None
            SerialPort.DataBits = 8
            SerialPort.StopBits = SerialPortWrapper.EStopBits.One

            SerialPort.ReadTimeout = 500
            SerialPort.WriteTimeout = 500


            ' Unlike the controlbox search, ports are tried from the first name to the last.
            For i = 0 To lstAvailablePorts.Length - 1
                Try
                    If Open(lstAvailablePorts(i)) >= 0 Then
                        ' The probe is given False for its full address range flag.
                        Dim oDeviceType = GetConnectedBootloader(oBootloaderType, False)
                        ' Unknown, meaning a bootloader answered but its version could not be
                        ' read, counts as not found.
                        Dim bDeviceDetected As Boolean = oDeviceType <> EnumBootloaderClass.None And oDeviceType <> EnumBootloaderClass.Unknown

                        If bDeviceDetected Then
                            ' Liveness is checked again on Bootloader (entry 0 of the rebuilt
                            ' list) before the port is closed. A device that passed detection but
                            ' fails this check is skipped, and the search goes on to the next
                            ' port.
                            Dim bIsAlive As Boolean = Bootloader.IsAlive()
                            Dim lstBootVersionInfo As New List(Of IBootloader.StructBootloaderInfo)
                            ' Collects one version info per list entry, so an LD CAN scan reports
                            ' every responding address.
                            BootloaderList.ForEach(Sub(o As IBootloader)
                                                       lstBootVersionInfo.Add(o.BootloaderVersionInfo)
                                                   End Sub)

                            Close()

                            If bIsAlive Then
                                lstBootloaderVersion = lstBootVersionInfo
                                Return lstAvailablePorts(i)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception during probing closes the port quietly and continues with the
                    ' next name.
                    Try
                        Close()
                    Catch e2 As Exception

                    End Try
                End Try
            Next

            ' As in the controlbox search, the old port is reopened only when nothing matched.
            If sActualUsedPort <> "" Then
                Try
                    Open(sActualUsedPort)
                Catch ex As Exception

                End Try
            End If
            Return ""
        End Function

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        Public Enum EnumDeviceType
            Unknown = 0
            Controlbox = 1
            PowerSupply = 2
            Handset = 2
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        Public Enum EnumBootloader
            None = CInt(0)
            Unknown = CInt(1)
            R8C = CInt(2)
            STM32 = CInt(3)
            PIC = CInt(4)
            FM4 = CInt(5)
            STM8 = CInt(6)
            FM3 = CInt(7)
            FASTLIN_BOOTROM = CInt(8)
            LOGIClinkAPI = CInt(9)
            NRF51 = CInt(10)
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        <Flags()>
        Public Enum EnumBootloaderClass
            'WARNING!!!! This Enum values are used for compare whether a device is included or not. Implement never a dublicated integer value here! Remember to powers of 2!!!!
            None = CInt(0)
            ''' <summary>
            ''' Single classes are distinct powers of two, tested with (mask And flag) = flag.
            ''' Example: ALL_LOGICDRIVE_BOOTLOADER = 8 Or 16 Or 32 = 56, so passing it runs the LD
            ''' CAN, PIC HSBUS and LD HSBUS probes in that order and skips LD, PIC and FastLIN.
            ''' </summary>
            Unknown = CInt(1)
            LD__R8C_STM32_FM4_STM8 = CInt(2)
            PIC = CInt(4)
            LD_CAN__FM3 = CInt(8)
            PIC_HSBUS = CInt(16)
            LD_HSBUS__STM8 = CInt(32)
            FASTLIN_BOOTROM = CInt(64)
            LD_LIN__R8C_STM32_FM4_STM8 = CInt(128)
            LOGICLINK_API_FLASHER = CInt(256)
            TUNNELING = CInt(512)
            ''' <summary>
            ''' LD_LIN__R8C_STM32_FM4_STM8 and TUNNELING have no probe here. ALL_LIN_BOOTLOADER =
            ''' 128 Or 64 = 192 therefore runs only the FastLIN probe.
            ''' </summary>
            ALL_SERIALPORT_BOOTLOADER = LD__R8C_STM32_FM4_STM8 Or PIC
            ALL_LOGICDRIVE_BOOTLOADER = LD_CAN__FM3 Or PIC_HSBUS Or LD_HSBUS__STM8 ' For easier filtering
            ALL_CAN_BOOTLOADER = LD_CAN__FM3
            ALL_HSBUS = PIC_HSBUS Or LD_HSBUS__STM8
            ALL_LIN_BOOTLOADER = LD_LIN__R8C_STM32_FM4_STM8 Or FASTLIN_BOOTROM
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        Public Enum EnumDeviceOperatingMode
            ''' <summary>
            ''' Members without an explicit value continue from the previous one, so Firmware is 1
            ''' and Bootloader is 2.
            ''' </summary>
            Unknown = CInt(0)
            Firmware
            Bootloader
        End Enum
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        Public Enum EnumFWPlatformType
            UNKNOWN = 0
            OFFICE = 1
            HOME_CARE = 65
            HANDSET = 129
        End Enum
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), ComVisible(True)>
        Public Enum EnumProductLine
            UNKNOWN = 0
            OFFICE = 1
            HOME_CARE = 2
            HANDSET = 3
        End Enum

        ''' <summary>
        ''' Combines ports from the WMI Win32_SerialPort class with the USB-to-serial ports found by
        ''' GetAvailableUSBToSerialCOMPorts, sorted by port number, then appends the BabyLIN and
        ''' LOGIClink displayable names unsorted. When slCOMPortHandler is given, it also receives
        ''' port name to PNP device ID pairs.
        ''' </summary>
        Public Shared Function GetAvailableCOMPorts(Optional ByRef slCOMPortHandler As SortedList(Of String, String) = Nothing, Optional bIncludeUSBToSerialConverter As Boolean = True) As String()
            Dim dtTimePerf As DateTime = DateTime.Now
            Dim lstValueNumber As SortedList(Of Integer, String) = New SortedList(Of Integer, String)
            Dim sCurrentPort As String = ""
            Dim mgrComPorts As Management.ManagementObjectSearcher
            Dim lstRetVal As List(Of String)

            Try
                mgrComPorts = New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")

                For Each oFountPort As Management.ManagementObject In mgrComPorts.Get()
                    sCurrentPort = oFountPort("DeviceID").ToString
                    ' Keyed by the number after the first three characters, so ordering is
                    ' numeric: COM2, COM10 and COM3 come out as COM2, COM3, COM10. A name whose
                    ' remainder is not numeric, or a repeated number, throws, and the Catch ends
                    ' the WMI loop with what was gathered so far.
                    lstValueNumber.Add(CInt(sCurrentPort.Remove(0, 3)), sCurrentPort)
                    If Not slCOMPortHandler Is Nothing Then
                        ' SortedList.Add throws on an existing key, so a handler that already
                        ' holds this port also ends the loop through the Catch.
                        slCOMPortHandler.Add(sCurrentPort, oFountPort("PNPDeviceID").ToString)
                    End If
                Next

            Catch ex As Management.ManagementException
            Catch ex As Exception
            End Try

            If bIncludeUSBToSerialConverter Then
                Dim slCOMPortHandlerICS As SortedList(Of String, String) = New SortedList(Of String, String)
                ' suche nach USBtoSerial
                For Each sNewPort As String In GetAvailableUSBToSerialCOMPorts(slCOMPortHandlerICS)
                    Dim iNewPort As Integer = CInt(sNewPort.Remove(0, 3))
                    ' USB ports already known from Win32_SerialPort are skipped, so each number
                    ' appears once. This loop has no Try, so a non-numeric name here reaches the
                    ' caller.
                    If Not lstValueNumber.ContainsKey(iNewPort) Then
                        lstValueNumber.Add(iNewPort, sNewPort)
                    End If
                Next
                If Not slCOMPortHandler Is Nothing Then
                    For Each sCOMPort As String In slCOMPortHandlerICS.Keys
                        ' Adds only the IDs for ports the caller's handler lacks, so the
                        ' Win32_SerialPort entry is kept when both sources report a port.
                        If Not slCOMPortHandler.ContainsKey(sCOMPort) Then
                            slCOMPortHandler.Add(sCOMPort, slCOMPortHandlerICS(sCOMPort))
                        End If
                    Next
                End If
            End If

            lstRetVal = New List(Of String)
            For Each sValue As String In lstValueNumber.Values
                lstRetVal.Add(sValue)
            Next

            ' Adapter names are appended after the sorted COM list and take no part in the numeric
            ' ordering.
            lstRetVal.AddRange(BabyLINII_DirectMode_PortWrapper.GetBabyLINPortsDisplayable())
            lstRetVal.AddRange(LOGICLink_PortWrapper.GetLOGIClinkPortsDisplayable())

            Return lstRetVal.ToArray()
        End Function

        ''' <summary>
        ''' Matches Win32_PnPEntity rows of the given ClassGuid whose uppercased Name contains "USB"
        ''' against the current port names, using the trailing "(COMn)" text. Example: a name "USB
        ''' Serial Port (COM4)" with COM4 among the ports is kept, and the first matching port ends
        ''' the inner loop.
        ''' </summary>
        Public Shared Function GetAvailableUSBToSerialCOMPorts(Optional ByRef slCOMPortHandler As SortedList(Of String, String) = Nothing) As String()
            ' Setting to hold the PorT numbers
            Dim lstValueNumber As SortedList(Of Integer, String) = New SortedList(Of Integer, String)
            Dim mgrComPorts As Management.ManagementObjectSearcher
            Dim lstRetVal As List(Of String)
            Dim lstPorts As String()

            Try
                ' collection of current USBtoSerial hardware based on classGUID
                lstPorts = IO.Ports.SerialPort.GetPortNames()

                mgrComPorts = New Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")

                For Each oFountPort As Management.ManagementObject In mgrComPorts.Get()
                    Dim sNameCap As String = CStr(oFountPort("Name")).ToUpper()
                    'DEVICES found by the update search procedure Serial USB "USB Serial Port"
                    If sNameCap.Contains("USB") Then
                        For Each sCOMPort As String In lstPorts
                            If sNameCap.EndsWith(String.Format("({0})", sCOMPort.ToUpper())) Then
                                ' A duplicate number or non-numeric name throws inside the Try,
                                ' which ends the scan with the ports found so far.
                                lstValueNumber.Add(CInt(sCOMPort.Remove(0, 3)), sCOMPort)
                                If Not slCOMPortHandler Is Nothing Then
                                    slCOMPortHandler.Add(sCOMPort, oFountPort("PNPDeviceID").ToString)
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Next

            Catch ex As Management.ManagementException
                'e.g. not supported by windowsversion
            Catch ex As Exception

            End Try

            ' Creat final list of ports
            lstRetVal = New List(Of String)
            ' Values come out in numeric port order, because lstValueNumber is keyed by the port
            ' number.
            For Each sValue As String In lstValueNumber.Values
                lstRetVal.Add(sValue)
            Next

            Return lstRetVal.ToArray()
        End Function
        ''' <summary>
        ''' Returns the framework's GetPortNames list in the order given, followed by the adapter
        ''' names. The WMI lookup runs only to fill slCOMPortHandler and adds no returned name.
        ''' There is no Try here, so a WMI failure or a port added twice to the handler reaches the
        ''' caller.
        ''' </summary>
        Public Shared Function GetAvailableCOMPortsSerialPortMethod(Optional ByRef slCOMPortHandler As SortedList(Of String, String) = Nothing) As String()
            Dim mgrComPorts As Management.ManagementObjectSearcher
            Dim lstPorts() As String
            Dim lstRetVal = New List(Of String)
            Dim dtTimePerf As DateTime = DateTime.Now

            If Not slCOMPortHandler Is Nothing Then
                lstPorts = IO.Ports.SerialPort.GetPortNames()

                mgrComPorts = New Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
                For Each oFountPort As Management.ManagementObject In mgrComPorts.Get()
                    Dim sNameExtended As String = CStr(oFountPort("Name"))
                    For Each sCOMPort As String In lstPorts
                        ' The suffix test is case-sensitive, unlike the uppercased match in
                        ' GetAvailableUSBToSerialCOMPorts, and every entity of the class is
                        ' considered, not only those with USB in the name.
                        If sNameExtended.EndsWith(String.Format("({0})", sCOMPort)) Then
                            slCOMPortHandler.Add(sCOMPort, oFountPort("PNPDeviceID").ToString)
                        End If
                    Next
                Next

                lstRetVal.AddRange(lstPorts)
                lstRetVal.AddRange(BabyLINII_DirectMode_PortWrapper.GetBabyLINPortsDisplayable())
                lstRetVal.AddRange(LOGICLink_PortWrapper.GetLOGIClinkPortsDisplayable())
                Return lstRetVal.ToArray
            Else
                lstPorts = IO.Ports.SerialPort.GetPortNames()
                lstRetVal.AddRange(lstPorts)
                lstRetVal.AddRange(BabyLINII_DirectMode_PortWrapper.GetBabyLINPortsDisplayable())
                lstRetVal.AddRange(LOGICLink_PortWrapper.GetLOGIClinkPortsDisplayable())
                Return lstRetVal.ToArray
            End If
        End Function


#End Region

        ''' <summary>
        ''' Maps each port name to the full Name of the PnP entity that ends with "(port)".
        ''' Dictionary.Add throws if two entities end with the same port, and any WMI exception
        ''' reaches the caller, since nothing here catches it.
        ''' </summary>
        Public Shared Function GetSerialFriendlyNamesForSerialPortMethod() As Dictionary(Of String, String)
            Dim mgrComPorts As Management.ManagementObjectSearcher
            Dim lstPorts() As String
            Dim lstRetVal = New Dictionary(Of String, String)

            lstPorts = IO.Ports.SerialPort.GetPortNames()

            mgrComPorts = New Management.ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
            For Each oFountPort As Management.ManagementObject In mgrComPorts.Get()
                Dim sNameExtended As String = CStr(oFountPort("Name"))
                For Each sCOMPort As String In lstPorts
                    If sNameExtended.EndsWith(String.Format("({0})", sCOMPort)) Then
                        lstRetVal.Add(sCOMPort, sNameExtended)
                    End If
                Next
            Next
            Return lstRetVal
        End Function
        ''' <summary>
        ''' Applied to the ControlBox property. Because this attribute class is marked Obsolete,
        ''' referencing it, including applying it as an attribute, counts as use of an obsolete type
        ''' and reports the multi-device message.
        ''' </summary>
        <Obsolete(vbCrLf & "Warning: On a multiple device bus system, e.g. LOGICDrive/XCPOnCAN use the property ControlBoxes to get access to the list of all connected devices instead of using this one." & vbCrLf & "                 For backward compatibility this property (ControlBox) gives you access to the only one (on single device bus systems), or the first random found device on multiple device bus systems")>
        Public Class ControlBoxBusSystemWarningAttribute
            Inherits Attribute

        End Class
        ''' <summary>
        ''' Same mechanism for the Bootloader property, pointing users to BootloaderList when more
        ''' than one bootloader can answer on the bus.
        ''' </summary>
        <Obsolete(vbCrLf & "Warning: On a multiple device bus system, e.g. LDBootloaderCAN/XCPOnCAN use the property BootloaderList to get access to the list of all connected devices instead of using this one." & vbCrLf & "                 For backward compatibility this property (ControlBox) gives you access to the only one (on single device bus systems), or the first random found device on multiple device bus systems")>
        Public Class BootloaderBusSystemWarningAttribute
            Inherits Attribute

        End Class
    End Class
End Namespace
