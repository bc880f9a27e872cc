' Exposes the Communication class to COM clients as flat functions that return integers, booleans,
' strings or a version struct instead of error structures. A single Communication instance,
' created in the constructor together with one control box chosen by port type, is shared by every
' method. Port name and open state therefore carry over from one call to the next. Connect,
' Disconnect, the version queries and the EEPROM and production-data calls all act on
' oComm.ControlBox. Failures become -1, empty or default strings, or a default struct, and port
' listing runs a WMI query of Win32_SerialPort.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports GarroVik.Communication.Communication

Namespace GarroVik.Communication
    ''' <summary>
    ''' The three GUIDs fix the COM class, interface and event identities that clients bind to, so
    ''' changing any of them breaks existing registrations.
    ''' </summary>
    <ComClass(ComProductionInterfaceVB6.ClassId, ComProductionInterfaceVB6.InterfaceId, ComProductionInterfaceVB6.EventsId)>
    <ComVisible(True)> _
    <EditorBrowsable(EditorBrowsableState.Always)> _
    Public Class ComProductionInterfaceVB6

        Public Const ClassId As String = "24A6D074-79E5-4d67-9A5D-3669B54D6D20"
        Public Const InterfaceId As String = "7E7157B8-413D-423e-9CFA-91B2EA7F5862"
        Public Const EventsId As String = "2EF3433E-DCF7-4928-A769-78CDFF791AD2"

        ''' <summary>
        ''' Shared by every exported method; its port name, open state and control box persist
        ''' between calls.
        ''' </summary>
        Private oComm As Communication

        Public Sub New()
            ' The port wrapper's type decides the starting box. A serial port gets an
            ' UnknownXCPControlbox bound to that SerialPortWrapper, and anything else gets a plain
            ' ControlBox, so the cast is guarded by the type check.
            oComm = New Communication()
            'If we run in ComVisible mode, we already now the device, we want to use, but need the communication in form
            'of a BufferedPort
            If oComm.SerialPort.PortType = IPortWrapper.EPortType.SERIALPORT Then
                'Set the control
                oComm.ControlBoxes = New List(Of ControlBox) From {
                    New UnknownXCPControlbox(CType(oComm.SerialPort, SerialPortWrapper))
                }
            Else
                oComm.ControlBoxes = New List(Of ControlBox) From {
                    New ControlBox
                }
            End If

        End Sub

        ''' <summary>
        ''' Builds the name from the number, e.g. 3 gives "COM3", and maps the error structure to 0
        ''' for success or -1 for failure.
        ''' </summary>
        <ComVisible(True)>
        Public Function SerialPortOpen(ByVal iPortNumber As Integer) As Integer
            'Check if serial port is already open:
            If oComm.Open("COM" + CStr(iPortNumber)).IsError Then
                Return -1
            Else
                Return 0
            End If
        End Function
        <ComVisible(True)>
        Public Function SerialPortClose() As Integer
            'Check if serial port is already open: 
            If oComm.Close.IsError Then
                Return -1
            Else
                Return 0
            End If
        End Function
        <ComVisible(True)>
        Public Function SerialPortIsOpen() As Boolean
            Return oComm.PortIsOpen
        End Function
        <ComVisible(True)>
        Public Function GetAvailableCOMPorts() As String
            'From here: http://www.codeproject.com/KB/system/GetCOMPort.aspx 
            Dim Construct As New System.Collections.ArrayList

            Dim objWmi As System.Management.ManagementObjectSearcher
            Dim objItem As System.Management.ManagementObject

            Dim dTime As Date = Date.Now
            Dim sl As System.Collections.SortedList

            sl = New System.Collections.SortedList

            Dim tmp, str As String

            tmp = ""
            'Create SortedList

            Try
                ' DeviceID "COM12" loses its first three characters and becomes key 12, so sorting
                ' is numeric: COM2 and COM12 come out as "COM2,COM12". A non-numeric suffix or a
                ' duplicate key throws. The empty catches then end the loop and keep whatever
                ' ports were already added.
                objWmi = New System.Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
                For Each objItem In objWmi.Get
                    'Add to ArrayList

                    Construct.Add(objItem("DeviceID").ToString())

                    'Add temporary string
                    tmp = objItem("DeviceID").ToString()

                    'Add COMx to string (ex 'COM1')
                    'Add # to string (ex '#1')
                    'Add the number to string (ex '1')
                    'Convert it to integer (ex convert '1' to 1)
                    'Add COMx:# as key and tmp as value
                    sl.Add(CInt(tmp.Remove(0, 3)), tmp)

                    'Look. :-)
                Next
            Catch mex As System.Management.ManagementException
            Catch ex As Exception
            End Try

            'Clear Construct ArrayList
            Construct = New System.Collections.ArrayList()

            'Clear temporary string
            str = ""

            'Loop through all entries in SortedList sl
            For Each Obj As [String] In sl.Values
                'Add the serial COM value (ex 'COM1') to construct
                Construct.Add(Obj)

                'If str is not empty, add ','-sign (because a new value will be added)
                If str <> "" Then
                    ' The comma goes only between entries, so there is no trailing separator, and
                    ' an empty list returns "".
                    str += ","
                End If
                str += Obj
                'Look
            Next
            Return str
        End Function
        <ComVisible(True)>
        Public Function GetAvailableCOMPortsArray() As String()
            'From here: http://www.codeproject.com/KB/system/GetCOMPort.aspx 
            Dim Construct As New System.Collections.ArrayList

            Dim objWmi As System.Management.ManagementObjectSearcher
            Dim objItem As System.Management.ManagementObject

            Dim dTime As Date = Date.Now
            Dim sl As System.Collections.SortedList

            sl = New System.Collections.SortedList

            Dim tmp As String


            tmp = ""
            'Create SortedList

            Try
                ' Same WMI query and numeric sort as GetAvailableCOMPorts, but the result is an
                ' array instead of a joined string.
                objWmi = New System.Management.ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
                For Each objItem In objWmi.Get
                    'Add to ArrayList

                    Construct.Add(objItem("DeviceID").ToString())

                    'Add temporary string
                    tmp = objItem("DeviceID").ToString()

                    'Add COMx to string (ex 'COM1')
                    'Add # to string (ex '#1')
                    'Add the number to string (ex '1')
                    'Convert it to integer (ex convert '1' to 1)
                    'Add COMx:# as key and tmp as value
                    sl.Add(CInt(tmp.Remove(0, 3)), tmp)

                    'Look. :-)
                Next
            Catch mex As System.Management.ManagementException
            Catch ex As Exception
            End Try

            'Clear Construct ArrayList
            Construct = New System.Collections.ArrayList()

            'Loop through all entries in SortedList sl
            For Each Obj As [String] In sl.Values
                'Add the serial COM value (ex 'COM1') to construct
                Construct.Add(Obj)

            Next
            ' ToArray with the String type yields a typed String() rather than Object(), and it is
            ' empty when nothing was found.
            Return CType(Construct.ToArray(GetType(String)), String())
        End Function
        <ComVisible(True)>
        Public Function IsCOMPortAvailable(ByVal strCOMPort As String) As Boolean
            'Our default return
            'Try to open port
            'if the port is open, return true
            'Ein herrliches Stück Code. Da wird einfach der Port geöffnet, ggf. gleich wieder geschlossen
            'und bei einem Error iregndeiene Exception abgefangen. GETCOMPORTS() ist auch kind geraten.

            Dim bResult As Boolean = False

            ' Probing assigns strCOMPort to the shared connection's PortName and opens it. The
            ' Finally then calls Close in every case, so the connection is left closed, even a
            ' port opened earlier with SerialPortOpen. Every exception counts as unavailable.
            Try
                oComm.PortName = strCOMPort
                oComm.Open()
                bResult = oComm.PortIsOpen
            Catch eex As System.ObjectDisposedException
                'Port closed @this moment
                bResult = False
            Catch noaex As UnauthorizedAccessException

                bResult = False
            Catch ex As Exception
                bResult = False
            Finally
                'We got an exception,
                Try
                    oComm.Close()
                Catch eex As System.ObjectDisposedException
                    'Port closed @this moment
                Catch noaex As UnauthorizedAccessException
                Catch ex As Exception
                End Try
            End Try
            Return bResult
        End Function
        <ComVisible(True)>
        Public Function GetConnectedDevice(Optional ByVal bFastMode As Boolean = False) As EnumDevice
            Return oComm.GetConnectedDevice(bFastMode)
        End Function
        <ComVisible(True)>
        Public Function GetConnectedDeviceFromClass(ByVal oDeviceClass As EnumDeviceClass, Optional ByVal bFastMode As Boolean = False) As EnumDevice
            Return oComm.GetConnectedDevice(oDeviceClass, bFastMode)
        End Function
        <ComVisible(True)>
        Public Function InitControlbox(ByVal oDeviceType As EnumDevice) As Boolean
            ' Supplies a default-initialised version struct when the caller passes none.
            Return InitControlbox(oDeviceType, New IControlBox.StructVersionInfo(True))
        End Function
        <ComVisible(True)>
        Public Function InitControlbox(ByVal oDeviceType As EnumDevice, ByVal SVersionInfo As IControlBox.StructVersionInfo) As Boolean
            Dim bFlag As Boolean = True

            ' The init call runs for every device value and its result is not inspected. The
            ' return value only says whether the requested device is a concrete type, e.g.
            ' EnumDevice.FLEX returns True, while None, Unknown or any listed Unknown* family
            ' returns False.
            oComm.InitControlbox(oDeviceType, SVersionInfo)

            Select Case oDeviceType
                Case EnumDevice.UnknownXCP
                    bFlag = False
                Case EnumDevice.UnknownXCPOnCAN
                    bFlag = False
                Case EnumDevice.UnknownLogicX
                    bFlag = False
                Case EnumDevice.UnknownCBXX
                    bFlag = False
                Case EnumDevice.UnknownTestDevice
                    bFlag = False
                Case EnumDevice.UnknownHandsetDevice
                    bFlag = False
                Case EnumDevice.Unknown
                    bFlag = False
                Case EnumDevice.None
                    bFlag = False
            End Select

            Return bFlag
        End Function

        <ComVisible(True)>
        Public Function IsAlive() As Boolean
            ' Acts on whatever box oComm.ControlBox currently returns, as do the connect, version
            ' and EEPROM functions below.
            Return oComm.ControlBox.IsAlive
        End Function
        <ComVisible(True)>
        Public Function SendWakeUpBurst() As Boolean
            Try
                Dim bytResult As Boolean = False

                ' The burst is sent only over a serial port type. Any exception, including one
                ' from the cast or the send, becomes False.
                If oComm.SerialPort.PortType = IPortWrapper.EPortType.SERIALPORT Then
                    Dim Burst As New CBCRenlatix(CType(oComm.SerialPort, SerialPortWrapper))
                    bytResult = Burst.SendBurst
                Else
                    bytResult = False
                End If
                Return bytResult
            Catch ex As Exception
                Return False
            End Try
        End Function

        <ComVisible(True)>
        Public Function Connect() As Integer
            ' Same 0 or -1 mapping as SerialPortOpen.
            If oComm.ControlBox.Connect.IsError Then
                Return -1
            Else
                Return 0
            End If
        End Function
        <ComVisible(True)>
        Public Function Disconnect() As Integer
            If oComm.ControlBox.Disconnect.IsError Then
                Return -1
            Else
                Return 0
            End If
        End Function
        <ComVisible(True)>
        Public Function GetFirmwareVersion() As String
            Dim tmpStruct As New IControlBox.StructVersionInfo(True)
            Dim tmpRes As New SCommunicationError(ECommunicationError.OK)
            ' GetVersion fills the passed struct. On error the caller gets the fixed text "0.0.0"
            ' instead of a version.
            tmpRes = oComm.ControlBox.GetVersion(tmpStruct)
            If Not tmpRes.IsError Then
                Return tmpStruct.FirmwareVersion.ToString()
            Else
                Return "0.0.0"
            End If
        End Function
        <ComVisible(True)>
        Public Function GetStationID() As String
            Dim tmpStruct As New IControlBox.StructVersionInfo(True)
            Dim tmpRes As New SCommunicationError(ECommunicationError.OK)
            ' Same version query as GetFirmwareVersion, but it returns the device name, with
            ' "Unknown" as the fallback.
            tmpRes = oComm.ControlBox.GetVersion(tmpStruct)
            If Not tmpRes.IsError Then
                Return tmpStruct.DeviceName.ToString()
            Else
                Return "Unknown"
            End If
        End Function
        <ComVisible(True)>
        Public Function GetControlboxInfo() As IControlBox.StructVersionInfo
            Dim tmpStruct As New IControlBox.StructVersionInfo(True)
            Dim tmpRes As New SCommunicationError(ECommunicationError.OK)
            ' On error a fresh default struct is returned rather than tmpStruct, so partly filled
            ' fields are not passed back.
            tmpRes = oComm.ControlBox.GetVersion(tmpStruct)
            If Not tmpRes.IsError Then
                Return tmpStruct
            Else
                Return New IControlBox.StructVersionInfo(True)
            End If
        End Function

        <ComVisible(True)>
        Public Function Read(ByVal iEepromaddress As Integer, ByVal iLength As Integer) As String
            ' The buffer is sized to iLength. A length of zero gives an empty array, and the
            ' result is then an empty string whether or not the read reports an error.
            Dim tmpBytes(iLength - 1) As Byte
            Dim sSerNoString As String = String.Empty

            If Not oComm.ControlBox.Read(tmpBytes, iEepromaddress, iLength).IsError Then
                For Each oByte As Byte In tmpBytes
                    ' Each byte is prepended as two hex digits, which reverses byte order: bytes
                    ' &H12 then &H34 give "3412".
                    sSerNoString = Hex(oByte).PadLeft(2, "0"c) + sSerNoString
                Next
            Else
                sSerNoString = String.Empty
            End If

            Return sSerNoString
        End Function
        <ComVisible(True)>
        Public Function WriteSingleByte(ByVal iEepromaddress As Integer, ByVal btData As Byte) As Integer
            Dim tmpData(0) As Byte
            tmpData(0) = btData
            'Write the byte
            Dim tmpRes As SCommunicationError = oComm.ControlBox.Write(tmpData, iEepromaddress, 1)
            ' Returns -1 on error, otherwise the count of affected bytes reported by the write.
            If tmpRes.IsError Then
                Return -1
            Else
                Return tmpRes.AffectedDataBytesOrElements
            End If
        End Function
        <ComVisible(True)>
        Public Function Write(ByVal iEepromaddress As Integer, ByVal btData As Byte()) As Integer
            'Write the byte
            Dim tmpRes As SCommunicationError = oComm.ControlBox.Write(btData, iEepromaddress, btData.Length)
            ' The length comes from the array itself, so the whole array is written starting at
            ' iEepromaddress; the result is -1 or the affected count.
            If tmpRes.IsError Then
                Return -1
            Else
                Return tmpRes.AffectedDataBytesOrElements
            End If
        End Function
        <ComVisible(True)>
        Public Function ReadProductionData() As String
            Dim tmpProdString As String = ""
            Dim tmpRes As SCommunicationError = oComm.ControlBox.ReadProductionData(tmpProdString)
            ' An error yields "", the same as a successful read of empty data, so callers cannot
            ' tell the two apart from the result.
            If tmpRes.IsError Then
                Return ""
            Else
                Return tmpProdString
            End If
        End Function
        <ComVisible(True)>
        Public Function WriteProductionData(ByVal sProductionDataString As String) As Integer
            Dim tmpRes As SCommunicationError = oComm.ControlBox.WriteProductionData(sProductionDataString)
            ' Returns -1 on error, otherwise the affected count from the control box.
            If tmpRes.IsError Then
                Return -1
            Else
                Return tmpRes.AffectedDataBytesOrElements
            End If
        End Function
    End Class
End Namespace
