' Keeps a shared snapshot of detected serial ports and rebuilds it on request, while LockManager
' hands out one CommBase per upper-cased port name. AcquireAvailableCOMPorts fills COMPorts
' through Communication.DetectCommunicationPorts, using a filter built from BTPortDetection,
' VSCOMPortDetection and an optional flag. ReinitCOMportList walks every CommBase registered in
' LockManager and closes its port, remembering which ones were open or in use. It can then stop
' and restart devices through clsTools, re-detects the ports and reopens the remembered ones.
' Sessions attached to the visited ports get an interface display update after the lock is
' released.
Imports System.IO.Ports
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Communication.Wrapper.DataTypes
Imports GarroVik.GUICommunication
Imports GarroVik.Tools.Utilities
Imports OBS = GarroVik.ObjectData

Namespace CommHigh
Public Class Ports

#Region "Private Methods and Variables"

    ''' <summary>
    ''' Created on the first check and reused afterwards; every check overwrites its PortName and
    ''' closes it again in Finally.
    ''' </summary>
    Private Shared WithEvents oSerialNet As SerialPort
    ''' <summary>
    ''' Serializes ReinitCOMportList, so only one close, rescan and reopen cycle runs at a time.
    ''' </summary>
    Private Shared padLock0 As New Object()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Used only by AcquireAvailableCOMPorts; AcquireAvailableCOMPortsWMI always detects with
    ''' WMI_PnPEntity.
    ''' </summary>
    Public Shared Property PortDetectionMethod As EPortDetectionMethod = EPortDetectionMethod.SerialPort_PortNames
    Public Shared Property BTPortDetection As Boolean = False
    Public Shared Property VSCOMPortDetection As Boolean = False

    ''' <summary>
    ''' Each Acquire call assigns a new list instead of editing this one, so a caller holding the
    ''' old reference keeps the previous snapshot.
    ''' </summary>
    Public Shared Property COMPorts As New PortList

#End Region

#Region "Functions"

    ''' <summary>
    ''' Case-insensitive linear search over the last snapshot, so "com3" matches "COM3"; a Nothing
    ''' argument throws on ToUpper and ends in the catch as False.
    ''' </summary>
    Public Shared Function IsCOMPortAvailable(ByVal strCOMPort As String) As Boolean

        Dim boolRes As Boolean = False

        Try

            Dim strActCOMPort As String

            For Each strActCOMPort In COMPorts
                If strCOMPort.ToUpper = strActCOMPort.ToUpper Then
                    ' avail
                    boolRes = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            boolRes = False
        End Try

        Return boolRes

    End Function

    ''' <summary>
    ''' Check whether a serial port can be used. If the port can not be opened, it will be considered as USED!
    ''' </summary>
    ''' <param name="sCOMPort"></param>
    ''' <returns>TRUE = port is used FALSE = port is not used</returns>
    ''' <remarks></remarks>
    Public Shared Function CheckSerialCOMPortIsUsed(sCOMPort As String) As Boolean
        ' Starts as "used", so every exception path and the finally cleanup report the port as
        ' unusable.
        CheckSerialCOMPortIsUsed = True

        If oSerialNet Is Nothing Then
            oSerialNet = New SerialPort()
        End If

        Dim ioStream As IO.Stream = Nothing

        Try
            ' Setting PortName while the shared instance is still open throws, and the general
            ' catch turns that into "used".
            oSerialNet.PortName = sCOMPort

            'check wether port is open
            CheckSerialCOMPortIsUsed = oSerialNet.IsOpen
            If CheckSerialCOMPortIsUsed = False Then
                ' Open fails if another handle already holds the port; in that case a catch sets
                ' True, and a successful open leaves the result False.
                oSerialNet.Open()
            End If

            'gett the stream
            If oSerialNet.IsOpen Then
                ioStream = oSerialNet.BaseStream
            End If

        Catch ex As ObjectDisposedException
            CheckSerialCOMPortIsUsed = True
        Catch ex As UnauthorizedAccessException
            CheckSerialCOMPortIsUsed = True
        Catch ex As Exception
            CheckSerialCOMPortIsUsed = True
        Finally
            Try
                If ioStream IsNot Nothing Then
                    ioStream.Close()
                End If
            Catch ex As Exception
            End Try

            Try
                oSerialNet.Close()
            Catch ex As ObjectDisposedException
            Catch ex2 As UnauthorizedAccessException
            Catch ex As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Returns the value that clsSysInfo.getAvailableCOMPorts stores for the port key, or "" if the
    ''' key is absent; by default only the second backslash-separated part is kept, e.g. "A\B\C"
    ''' gives "B".
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function GetCOMPortHandler(strCOMToSearch As String, Optional bWholePNPDeviceIDPath As Boolean = False) As String

        Dim strRes As String = ""

        ' create PNP-device-ID array
        Dim ha() As String
        ' create com-port array
        Dim oComArr As New SortedList(Of String, String)

        clsSysInfo.getAvailableCOMPorts(oComArr, True)

        ' search in port array
        If oComArr?.Count > 0 Then

            If oComArr.ContainsKey(strCOMToSearch) Then

                strRes = oComArr.Item(strCOMToSearch).ToString

                If Not bWholePNPDeviceIDPath Then
                    ha = strRes.Split("\"c)
                    If ha.Length >= 2 Then
                        ' take only PNP-Device ID out
                        strRes = ha(1)
                    End If
                End If

            End If

        End If

        Return strRes

    End Function

    ''' <summary>
    ''' Reads the COMM port list from the device manager.
    ''' </summary>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub AcquireAvailableCOMPortsWMI()

        Dim tmpComArr As New SortedList(Of String, String)

        ' No port filter is passed here, unlike AcquireAvailableCOMPorts.
        COMPorts = New Communication.Communication().DetectCommunicationPorts(EPortDetectionMethod.WMI_PnPEntity)

        Dim ilen As Integer = COMPorts.Count

    End Sub

    ''' <summary>
    ''' This method reads the COMM port list from the device manager
    ''' </summary>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Sub AcquireAvailableCOMPorts(Optional ld As Boolean = False)

        Dim oComArr As New SortedList(Of String, String)
        Dim oComArrSort As String()

        ' The ld flag only switches the LOGIClink entry of the filter; the rescan in
        ' ReinitCOMportList passes the default False.
        COMPorts = New Communication.Communication().DetectCommunicationPorts(PortDetectionMethod, GetPortFilter(ld))

        'sort the array by KEYS (VALUES are in most cases only numbers)
        oComArrSort = oComArr.Keys.ToArray

        Dim ilen As Integer = COMPorts.Count

    End Sub

    Private Shared Function GetPortFilter(ld As Boolean) As SPortFilter
        ' Starts from SPortFilter(True), then sets each field explicitly; COM, USB-to-serial,
        ' BabyLIN and LOGIClinkLIN ports are always included.
        Return New SPortFilter(True) With {.COMPorts = True, .BluetoothVirtualCOMPorts = BTPortDetection, .NetComVirtualCOMPorts = VSCOMPortDetection, .USBToSerialConverter = True, .LOGIClink = ld, .BabyLIN = True, .LOGIClinkLIN = True}
    End Function

    ''' <summary>
    ''' ReInitializes the COM port list with changed values read from the system 
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub ReinitCOMportList(Optional bDevconHandling As Boolean = True, Optional bDevconForKnownPortsOnly As Boolean = False)

        'ReInitialize COMport list on devices

        Dim hashClosedPorts As New Dictionary(Of String, Boolean)

        Dim listofSessions As New List(Of OBS.ISessionData)

        SyncLock padLock0

            ' LockNames maps the hashed keys back to stored names, so each handle is an
            ' upper-cased port name already registered.
            For Each handle In LockNames

                Dim cb = GetLock(handle, Nothing)

                If cb Is Nothing Then Continue For
                ' The deep-sleep state is read before the port is closed and saved in
                ' hashClosedPorts; it decides later whether long-term communication is released.
                Dim DeepSleepState = cb.ConnectionCheckThread.IsCBCommunicationDeepSleep
                If Not DeepSleepState Then
                    cb.SetLongTermCommunication()
                End If

                ' Only ports that were open or actively used are remembered for reopening.
                If cb.IsCOMPortOpen OrElse cb.IsActivelyUsedPort Then

                    hashClosedPorts.Add(handle.ToUpper, DeepSleepState)

                End If

                ' Every registered port is flagged and closed, but the flag is cleared later only
                ' for remembered ports that are still detected.
                cb.DontOpenCOMPort = True
                cb.CloseCOMPort()

                If cb.SessionData IsNot Nothing Then
                    If Not listofSessions.Contains(cb.SessionData) Then
                        listofSessions.Add(cb.SessionData)
                    End If
                End If

            Next

            ' With both flags set, each known port is restarted on its own with 500 ms between
            ' ports; with only bDevconHandling, all ports restart together; with neither, no
            ' restart happens.
            If _
           bDevconHandling And bDevconForKnownPortsOnly Then
                For Each oPort As String In COMPorts
                    PerformDevConCOMPortHandling(oPort)
                    Thread.Sleep(500)
                Next
            ElseIf _
           bDevconHandling Then
                PerformDevConAllCOMPortHandling()
                ' wait for all devices to finish  setup phase
                Thread.Sleep(500)

            End If

            AcquireAvailableCOMPorts()

            ' A remembered port that is missing from the new snapshot is not reopened and keeps
            ' DontOpenCOMPort set.
            For Each handle In COMPorts


                If hashClosedPorts.ContainsKey(handle.ToUpper) Then
                    Dim oDev = GetLock(handle, Nothing)
                    oDev.DontOpenCOMPort = False
                    oDev.OpenCOMPort(False)

                    ' Ports that were in deep sleep keep long-term communication; the others
                    ' release it and move to Check4Alive.
                    If hashClosedPorts(handle.ToUpper) Then
                    Else
                        oDev.ReleaseLongTermCommunication(enConnectionState.Check4Alive)

                    End If

                End If

            Next



        End SyncLock

        ' Runs after SyncLock ends, so the GUI updates do not hold padLock0.
        listofSessions.ForEach(Sub(o) o.updateGUIDisplayUpdate(New clsDisplayUpdateInfo(clsDisplayUpdateInfo.enDisplayUpdateScope.COMINTERFACES_UPDATE)))

    End Sub

    ''' <summary>
    ''' Up to 6 stop attempts (iCnt 0 to 5) 250 ms apart, then up to 7 start attempts, each after a
    ''' 250 ms wait; a failed stop does not abort the start phase, and only a successful start
    ''' returns True.
    ''' </summary>
    Friend Shared Function PerformDevConAllCOMPortHandling() As Boolean

        Dim bRes As Boolean = False

        Dim iCnt As Integer
        iCnt = 0

        Do
            'retry devcon stop action up to 6 times every 250ms - just in case of another system/devcon action
            If clsTools.startDevConAllPorts(True) Then Exit Do
            Thread.Sleep(250)
            iCnt += 1
        Loop While iCnt <= 5

        iCnt = 0

        ' re-start devices
        Do
            'wait some time till start
            Thread.Sleep(250)

            'retry devcon start action up to 7 times every 250ms - just in case of another system/devcon action
            If clsTools.startDevConAllPorts(False) Then
                bRes = True
                Exit Do
            End If

            iCnt += 1

        Loop While iCnt <= 6

        Return bRes

    End Function

    ''' <summary>
    ''' Same retry pattern for one device; GetCOMPortHandler queries the device list again on every
    ''' attempt and yields "" for an unknown port.
    ''' </summary>
    Friend Shared Function PerformDevConCOMPortHandling(strCOMPort As String) As Boolean

        Dim bRes As Boolean = False

        Dim iCnt As Integer
        iCnt = 0
        Do
            'retry devcon stop action up to 6 times every 250ms - just in case of another system/devcon action
            If clsTools.startDevConSingleDevice(True, GetCOMPortHandler(strCOMPort)) Then Exit Do
            Thread.Sleep(250)
            iCnt += 1
        Loop While iCnt <= 5

        iCnt = 0
        ' re-start devices
        Do
            'wait some time till start
            Thread.Sleep(250)

            'retry devcon start action up to 7 times every 250ms - just in case of another system/devcon action
            If clsTools.startDevConSingleDevice(False, GetCOMPortHandler(strCOMPort)) Then
                bRes = True
                Exit Do
            End If

            iCnt += 1
        Loop While iCnt <= 6

        Return bRes

    End Function

    Protected Shared Sub oSerialNetDisposed(sender As Object, e As SerialErrorReceivedEventArgs) Handles oSerialNet.ErrorReceived

    End Sub


#End Region

End Class

''' <summary>
''' Keeps one CommBase per port name, keyed by the SHA-256 hex of the upper-cased name; Names maps
''' each hash back to that name.
''' </summary>
Public Module LockManager
    Private ReadOnly Locks As New System.Collections.Concurrent.ConcurrentDictionary(Of String, CommBase)
    Private ReadOnly Names As New System.Collections.Concurrent.ConcurrentDictionary(Of String, String)

    Public ReadOnly Property LockNames As List(Of String)
        Get
            ' Enumerates Locks rather than Names, so a name removed through RemoveLock disappears
            ' here even though its Names entry remains.
            Return Locks.Keys.Select(Function(h) Names(h)).ToList
        End Get
    End Property

    ''' <summary>
    ''' Upper-casing makes "com3" and "COM3" share one instance; sessionData is used only when a new
    ''' CommBase is created, and an existing one keeps its original session.
    ''' </summary>
    Public Function GetLock(key As String, sessionData As OBS.ISessionData) As CommBase
        key = key.ToUpper
        Dim hashValue = GetHash(key)
        Names.TryAdd(hashValue, key)
        Return Locks.GetOrAdd(hashValue, Function(k) New CommBase(sessionData, key))
    End Function

    ''' <summary>
    ''' Removes only the Locks entry and returns the removed instance through commBase; the result
    ''' is False if the name was never registered.
    ''' </summary>
    Public Function RemoveLock(key As String, ByRef commBase As CommBase) As Boolean
        key = key.ToUpper
        Dim hashValue = GetHash(key)
        Return Locks.TryRemove(hashValue, commBase)
    End Function

    ''' <summary>
    ''' Produces a 64-character lowercase hex string from the UTF-8 bytes of the input.
    ''' </summary>
    Private Function GetHash(input As String) As String
        Using sha256 = Security.Cryptography.SHA256.Create()
            Dim bytes = sha256.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input))
            Dim sb As New System.Text.StringBuilder()
            For Each b As Byte In bytes
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function
End Module

End Namespace
