Imports Garrovik.Communication
Imports System.Windows.Forms
Namespace Garrovik.Communication
''' <summary>
''' Class which holds a class member, which is of type "ComProductionInterface".
''' The member-functions allows the exchange of Customer Type data with production-relevant controlboxes
''' In difference to others in this project, the particular type is a VB6.
''' This class allows VB6-compatible programs to communitcate with the controlboxes via com-port.
''' </summary>
<ComClass(ComProductionInterfaceVB6.ClassId, ComProductionInterfaceVB6.InterfaceId, ComProductionInterfaceVB6.EventsId)> _
<System.Runtime.InteropServices.ComVisible(True)> <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class ComProductionInterfaceVB6

    ''' <summary>
    ''' These three GUIDs are the COM identity of the class, its interface and its events, so
    ''' changing any of them turns it into a different COM type. Programs compiled against the
    ''' current values will then no longer find it.
    ''' </summary>
    Public Const ClassId As String = "24A6D074-79E5-4d67-9A5D-3669B54D6D20"
    Public Const InterfaceId As String = "7E7157B8-413D-423e-9CFA-91B2EA7F5862"
    Public Const EventsId As String = "2EF3433E-DCF7-4928-A769-78CDFF791AD2"

    Private oComm As Communication

    ''' <summary>
    ''' The constructor always leaves exactly one box in ControlBoxes, so the box calls below have
    ''' an object to use before any device is detected.
    ''' </summary>
    Sub New()
        oComm = New Communication
        If oComm.SerialPort.PortType = IPortWrapper.EPortType.SERIALPORT Then
            ' The CType to SerialPortWrapper is only reached after the PortType check above, so
            ' other port types never get this cast.
            oComm.ControlBoxes = New System.Collections.Generic.List(Of ControlBox) From {New UnknownXCPControlbox(CType(oComm.SerialPort, SerialPortWrapper))}
        Else
            ' Any port type other than SERIALPORT falls back to the plain ControlBox.
            oComm.ControlBoxes = New System.Collections.Generic.List(Of ControlBox) From {New ControlBox}
        End If

    End Sub

#Region "Implementation of the communication functions from local COM-Interface"
    ''' <summary>
    ''' Opens the serial port with the specified port number
    ''' </summary>
    ''' <param name="iPortNumber"></param>
    ''' <returns>0 on success, negative in error case; see IControlBox for error types</returns>
    ''' <remarks>called e.g. by  Production Dialog</remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function SerialPortOpen(ByVal iPortNumber As Integer) As Integer
        ' Only the number is passed in, e.g. 3 becomes "COM3". The number is not checked, so 0 or
        ' a negative value is sent on as "COM0" or "COM-1".
        Return oComm.Open("COM" & iPortNumber)
    End Function

    ''' <summary>
    ''' Closes the serial port that is currently open
    ''' </summary>
    ''' <returns>0 on success, negative in error case; see IControlBox for error types</returns>
    ''' <remarks>called e.g. by  Production Dialog</remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function SerialPortClose() As Integer
        Dim iResult As Integer
        iResult = oComm.Close()
        Return iResult
    End Function

    ''' <summary>
    ''' Tells if the serial port is opened
    ''' </summary>
    ''' <returns>true if the serial port is opened, false if not</returns>
    ''' <remarks>called e.g. by  Production Dialog</remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function SerialPortIsOpen() As Boolean
        Return oComm.PortIsOpen
    End Function


    ''' <summary>
    ''' Derived from Internet. Lists all available ComPorts in the form of a comma-separated string.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetAvailableCOMPorts() As String
        Dim strPortsListArray As New ArrayList
        Dim dtmStartTime As DateTime
        Dim strPortNumber As String
        Dim strPorts As String
        Dim sl As New SortedList
        Dim tmpString As String = ""

        dtmStartTime = Date.Now
        'Get a list of serial port names.
        Try
            ' Asks WMI for the serial ports. If the query fails, it is caught below, nothing is
            ' listed and the result is an empty string.
            With New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
                For Each queryObj As Management.ManagementObject In .Get
                    strPortsListArray.Add(queryObj("DeviceID").ToString)
                    tmpString = queryObj("DeviceID").ToString
                    ' DeviceID is expected as "COM" plus digits. Dropping the first three
                    ' characters gives the number as the sort key, e.g. "COM10" gives 10, so COM10
                    ' sorts after COM9 rather than after COM1. A non-numeric rest or a repeated
                    ' number throws, which ends the loop and keeps only the ports already added.
                    sl.Add(CInt(tmpString.Remove(0, 3)), tmpString)
                Next
            End With
        Catch oEx As Management.ManagementException
            Debug.Print(oEx.ToString)
        Catch oEx As Exception
            Debug.Print(oEx.ToString)
        End Try

        'Sort port names.
        strPortsListArray = New ArrayList
        ' Starts empty so that no ports found, or a failed query, returns "".
        strPorts = ""
        For Each strPortNumber In sl.Values
            strPortsListArray.Add(strPortNumber)
            ' A comma is only put between names, so the result looks like "COM1,COM3,COM10" with
            ' no leading or trailing comma.
            If strPorts <> "" Then
                strPorts = strPorts & ","
            End If
            strPorts = strPorts & strPortNumber
        Next

        Return strPorts
    End Function

    ''' <summary>
    ''' Derived from Internet. Lists all available ComPorts as an array of strings.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetAvailableCOMPortsArray() As String()
        Dim strPortsListArray As New ArrayList
        Dim dtmStartTime As DateTime
        Dim strPortNumber As String
        Dim sl As New SortedList
        Dim tmpString As String = ""

        dtmStartTime = Date.Now
        'Get a list of serial port names.
        Try
            ' This is the same WMI query and numeric key as in GetAvailableCOMPorts. The two must
            ' stay alike so that both give the same order.
            With New Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
                For Each queryObj As Management.ManagementObject In .Get
                    strPortsListArray.Add(queryObj("DeviceID").ToString)
                    tmpString = queryObj("DeviceID").ToString
                    ' A non-numeric or repeated port number throws here and keeps only the ports
                    ' found so far.
                    sl.Add(CInt(tmpString.Remove(0, 3)), tmpString)
                Next
            End With
        Catch oEx As Management.ManagementException
            Debug.Print(oEx.ToString)
        Catch oEx As Exception
            Debug.Print(oEx.ToString)
        End Try

        'Sort port names.
        strPortsListArray = New ArrayList
        For Each strPortNumber In sl.Values
            strPortsListArray.Add(strPortNumber)
        Next
        ' The typed ToArray gives a real String array for the String() return. When nothing is
        ' found, the array is empty.
        Return strPortsListArray.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' tells if port is available for opening
    ''' </summary>
    ''' <param name="strCOMPort">Format like "COM1"</param>
    ''' <returns>true if the serial port is available for use, false if the port is not available
    ''' Returns also false in error case or in case of using the port by other applications.
    ''' In this case, success may be possible after closing the application that uses the port.</returns>
    ''' <remarks>called e.g. by  Production Dialog</remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function IsCOMPortAvailable(ByVal strCOMPort As String) As Boolean
        Dim bIsOpen As Boolean = False
        Try
            ' The probe reuses oComm, so it overwrites PortName. The Close in Finally also ends
            ' any port this instance had opened, so only probe while no port is in use here.
            oComm.PortName = strCOMPort
            oComm.Open()
            ' This is true only if Open left the port open. Every exception below turns into
            ' false.
            bIsOpen = oComm.PortIsOpen
        Catch oEx As ObjectDisposedException
            bIsOpen = False

        Catch oEx As UnauthorizedAccessException
            'probably already was open
            bIsOpen = False
        Catch oEx As Exception
            ' something unknown happened
            bIsOpen = False
        Finally
            Try
                ' Close runs on every path, so a successful probe never leaves the port held.
                ' Errors while closing are ignored so they cannot hide the result.
                oComm.Close()
            Catch oEx As ObjectDisposedException

            Catch oEx As UnauthorizedAccessException

            Catch oEx As Exception
                ' something unknown happened

            End Try
        End Try
        Return bIsOpen
    End Function
#End Region

#Region "Implementation of the communication functions from oComm to local COMM-Box"

#Region "Controlbox-Acustatics"

    ''' <summary>
    ''' Searches and returns the connected controlbox or, if unknown, the general "xyzUnknown" devicetype.
    ''' Hint: If you open a serial port and no box is connected, you should get an enum type unknown instead of None!
    ''' Identification on Windows.Forms.Form.Shown event is where it should end up!
    ''' </summary>
    ''' <returns>The enum of the connected controlbox.</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetConnectedDevice(Optional ByVal bFastMode As Boolean = False) As Communication.EnumDevice
        Return oComm.GetConnectedDevice(bFastMode)
    End Function

    ''' <summary>
    ''' Searches and returns the connected controlbox or, if unknown, the general "xyzUnknown" devicetype.
    ''' Hint: If you open a serial port and no box is connected, you should get an enum type unknown instead of None!
    ''' Identification on Windows.Forms.Form.Shown event is where it should end up!
    ''' Use oComm.Init then.
    ''' </summary>
    ''' <returns>The enum of the connected controlbox.</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetConnectedDeviceFromClass(ByVal oDeviceClass As Communication.EnumDeviceClass, Optional ByVal bFastMode As Boolean = False) As Communication.EnumDevice
        ' Same as GetConnectedDevice, but the search is limited to the given device class.
        Return oComm.GetConnectedDevice(oDeviceClass, bFastMode, False)
    End Function

    ''' <summary>
    ''' Inits the controlbox type by passing the specified enum device 
    ''' </summary>
    ''' <param name="oDeviceType"></param>
    ''' <returns>returns false if the subroutine doesnt fit to the class running or if it is an unknown device</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function InitControlbox(ByVal oDeviceType As Communication.EnumDevice) As Boolean
        ' With no version info given, a default StructVersionInfo(True) is passed on.
        Return InitControlbox(oDeviceType, New IControlBox.StructVersionInfo(True))
    End Function
    ''' <summary>
    ''' Inits the controlbox type by passing the specified enum device and specifing a StructVerionInfo if wanted.
    ''' </summary>
    ''' <returns>returns false if the subroutine doesnt fit to the class running or if it is an unknown device</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function InitControlbox(ByVal oDeviceType As Communication.EnumDevice, ByVal SVersionInfo As IControlBox.StructVersionInfo) As Boolean
        ' Starts as True, so every device type not listed below counts as success.
        Dim bSuccess As Boolean = True ' disables exclamation mark

        ' The init is always done, even for None and the Unknown types; its own result is not
        ' used. The return value only reports whether the type names a concrete box.
        oComm.InitControlbox(oDeviceType, SVersionInfo)
        Select Case oDeviceType
            Case Communication.EnumDevice.None, Communication.EnumDevice.Unknown
                bSuccess = False
            Case Communication.EnumDevice.UnknownXCP
                bSuccess = False
            Case Communication.EnumDevice.UnknownXCPOnCAN
                bSuccess = False
            Case Communication.EnumDevice.UnknownLogicX
                bSuccess = False
            Case Communication.EnumDevice.UnknownCBXX
                bSuccess = False
            Case Communication.EnumDevice.UnknownTestDevice
                bSuccess = False
            Case Communication.EnumDevice.UnknownHandsetDevice
                bSuccess = False
            Case Else
                ' disable warning and just confirm.
        End Select

        Return bSuccess
    End Function
#End Region

#Region "oControlBox-Object dependent communication"
    ''' <summary>
    ''' Query regularily if the serial port is connected and the controlbox is alive.
    ''' </summary>
    ''' <returns>true if the communication is ok, false if the communication isnt ok or no port is open</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function IsAlive() As Boolean
        ' Asks whichever box oComm currently holds, which is the placeholder from the constructor
        ' until a box is set up.
        Return oComm.ControlBox.IsAlive
    End Function

    ''' <summary>
    ''' Send a baudrate-change burst of 5s pulse duration to wakeup special devices out of powerdown
    ''' </summary>    
    ''' <returns>true if successful</returns>
    ''' <remarks>
    ''' this functions uses the private implementation of the ICBC-Class
    ''' </remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function SendWakeUpBurst() As Boolean
        Dim bReturn As Boolean = False
        Try
            ' The burst is only sent on a real serial port. Other port types return false without
            ' sending anything.
            If oComm.SerialPort.PortType = IPortWrapper.EPortType.SERIALPORT Then
                Dim oPort As IPortWrapper = CType(oComm.SerialPort, SerialPortWrapper)
                ' A new CBCRenlatix is built on the same port for each call. Any exception during
                ' the burst gives false.
                bReturn = New CBCRenlatix(oPort).SendBurst
            Else
                bReturn = False
            End If
        Catch ex As Exception
            bReturn = False
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Starts the communication to the controlbox
    ''' </summary>
    ''' <returns>returns 0 on success, negative in error case; see IControlBox for error types</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function Connect() As Integer
        Return oComm.ControlBox.Connect
    End Function

    ''' <summary>
    ''' Shuts the communication to the controlbox down
    ''' </summary>
    ''' <returns>returns 0 on success, negative in error case; see IControlBox for error types</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function Disconnect() As Integer
        Return oComm.ControlBox.Disconnect
    End Function

    ''' <summary>
    ''' Get Firmware Version from Controlbox
    ''' </summary>
    ''' <returns>returns controlbox firmware version, returns 0.0.0. in error case</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetFirmwareVersion() As String
        Dim sVersion As String
        Dim iReturn As Integer
        Dim sVersionInfo As New IControlBox.StructVersionInfo(True)
        iReturn = oComm.ControlBox.GetVersion(sVersionInfo)
        ' A return of 0 counts as success. Any negative code gives the fixed text "0.0.0".
        If iReturn >= 0 Then
            sVersion = sVersionInfo.FirmwareVersion.ToString
        Else
            sVersion = "0.0.0"
        End If
        Return sVersion
    End Function

    ''' <summary>
    ''' Get the Stationkey from Controlbox
    ''' </summary>
    ''' <returns>returns controlbox stationkey</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetStationID() As String
        Dim sStationkey As String
        Dim iReturn As Integer
        Dim sVersionInfo As New IControlBox.StructVersionInfo(True)
        iReturn = oComm.ControlBox.GetVersion(sVersionInfo)
        If iReturn >= 0 Then
            sStationkey = sVersionInfo.DeviceName.ToString
        Else
            ' On a negative return the caller gets the text "Unknown" instead of a code.
            sStationkey = "Unknown"
        End If
        Return sStationkey
    End Function
    ''' <summary>
    ''' Get all informations from controlbox
    ''' </summary>
    ''' <returns>returns the controlbox version info</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function GetControlboxInfo() As IControlBox.StructVersionInfo
        Dim iReturn As Integer
        Dim sVersionInfo As New IControlBox.StructVersionInfo(True)
        iReturn = oComm.ControlBox.GetVersion(sVersionInfo)
        If iReturn >= 0 Then
            Return sVersionInfo
        Else
            ' On failure a fresh default struct is returned, so the return value alone cannot tell
            ' a failed read from a box that reports default values.
            Return New IControlBox.StructVersionInfo(True)
        End If
    End Function

    ''' <summary>
    ''' read bytes from controlbox and returns a hex string
    ''' </summary>
    ''' <param name="iEepromaddress">controlbox address of data</param>
    ''' <param name="iLength">data length in bytes</param>
    ''' <returns>returns the hex data as string</returns>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function Read(ByVal iEepromaddress As Integer, ByVal iLength As Integer) As String
        ' The buffer holds exactly iLength bytes, which is what Read is asked to fill.
        Dim btData(0 To iLength - 1) As Byte
        Dim strResult As String = String.Empty
        Dim iResult As Integer
        iResult = oComm.ControlBox.Read(btData, iEepromaddress, iLength)
        If iResult >= 0 Then
            For Each byTemp As Byte In btData
                ' Each byte goes in front of the text so far and is padded to two digits. For
                ' example, bytes &H12 then &H5 give "0512", so the last byte read appears first.
                strResult = Hex(byTemp).PadLeft(2, "0"c) & strResult
            Next
        Else
            ' On a negative result the caller gets an empty string, not the error code.
            strResult = String.Empty
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' write single byte
    ''' </summary>
    ''' <param name="iEepromaddress">controlbox address of data</param>
    ''' <param name="btData">Byte data to write</param>
    ''' <returns>controlbox status, returns negative status code on error</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function WriteSingleByte(ByVal iEepromaddress As Integer, ByVal btData As Byte) As Integer
        Dim btReturn As Byte() = New Byte() {}
        ' A one-element array is needed because Write takes an array and a length.
        ReDim btReturn(0)
        btReturn(0) = btData

        Return oComm.ControlBox.Write(btReturn, iEepromaddress, 1)

    End Function

    ''' <summary>
    ''' write bytes
    ''' </summary>
    ''' <param name="iEepromaddress">controlbox address of data</param>
    ''' <param name="btData">Byte data to write</param>
    ''' <returns>controlbox status, returns negative status code on error</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function Write(ByVal iEepromaddress As Integer, ByVal btData() As Byte) As Integer
        ' The length comes from the array itself, so a Nothing array throws here before anything
        ' is written.
        Return oComm.ControlBox.Write(btData, iEepromaddress, btData.Length)
    End Function
#End Region

#Region "QS"
    ''' <summary>
    ''' Reads the data from the box in production relevant relevant format as String. The string contains the bytes in hex format, e.g. a string similar to "11EC34ABABA...can be long". It contains an error code e.g. if the station serial is unprogrammed or the support swversion isnt fitting.
    ''' </summary>
    ''' <returns>String containing the bytes in hex format as ASCII</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function ReadProductionData() As String
        Return oComm.ControlBox.ReadProductionDataHexString
    End Function

    ''' <summary>
    ''' Writes the customer data to the box in production relevant relevant format as String. The string contains the bytes in hex format, e.g. a string similar to "11EC34ABABA...can be long".The string can also contain an error code e.g. if the station serial is unprogrammed or the support swversion isnt fitting.
    ''' The function disassembles the string, restores the original bytes and writes them to the box.
    ''' </summary>
    ''' <param name="sProductionDataString">String containing the bytes</param>
    ''' <returns>0 on success, negative in error case</returns>    
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function WriteProductionData(ByVal sProductionDataString As String) As Integer
        Return oComm.ControlBox.WriteProductionData(sProductionDataString)
    End Function
#End Region

#End Region

End Class
End Namespace
