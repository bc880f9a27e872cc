' Holds the communication state for one control-box session. This state is a lazily created
' Communication object, port flags and names, image byte buffers, a flasher list, and a
' lock-guarded list of connected control-box info. checkIsCOMPortUsed sorts a port name by its
' prefix. For COM names, and for LIN names mapped to COM numbers, it tests whether the port is
' busy by briefly opening a shared SerialPort. The control-box list is guarded by a Shared lock,
' so every instance serializes on it. An empty list is always replaced by one default entry built
' from CommHigh.SessionData, so CommHigh must be set before the list is touched.
Option Strict On
Option Explicit On
Imports GarroVik.FlashTool

Namespace CommHigh
  Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable

#Region "   Access to other instances - dangerous!!!! "

#End Region


  End Class

  Public NotInheritable Class clsCommunicationBaseHelper

    ''' <summary>Communication-Object for CommunicationOberfläche</summary>
    Dim oComm As Communication.Communication
    Dim lstConnectedControlboxInfo As New List(Of clsConnectedControlboxInfo)
    Private WithEvents oSerialNet As System.IO.Ports.SerialPort
    Friend Const C_DEFAULT_COMPORT As String = "COM1"
    ''' <summary>
    ''' Shared across all helper instances, so list access in one instance blocks the others.
    ''' </summary>
    Private Shared ReadOnly oConnCBInfoPadLock As Object = New Object

    Public Sub New(ByVal oCommHigh As clsCommHigh)
      MyBase.New
      CommHigh = oCommHigh
    End Sub

    Friend Property CommHigh As clsCommHigh = Nothing

    ''' <summary>Communication-Object for CommunicationOberfläche</summary>
    Property CBCommunicationObject() As GarroVik.Communication.Communication
      Get
        ' Creates the object on first read, so the getter does not hand back Nothing unless the
        ' setter stored it and no read happened since.
        If oComm Is Nothing Then
          oComm = New GarroVik.Communication.Communication
        End If
        Return oComm
      End Get
      Set(ByVal value As GarroVik.Communication.Communication)
        oComm = value
      End Set
    End Property

    Property SwitchingCOMPort As Boolean
    Property COMPorts As New Communication.Wrapper.Base.PortList

    Public ReadOnly Property IsCOMPortOpen As Boolean
      Get
        ' Reading CBCommunicationObject creates the object if needed, so the result is that
        ' object's PortIsOpen state.
        Return If(CBCommunicationObject IsNot Nothing, CBCommunicationObject.PortIsOpen, False)
      End Get
    End Property

    Property COMPort As String = C_DEFAULT_COMPORT

    Property DontOpenCOMPort As Boolean

    ''' <summary>
    ''' Liefert den aktuell configurierten PortType zurück
    ''' </summary>
    ''' <value>ePortType</value>
    ''' <returns>ePortType</returns>
    ReadOnly Property PortType As Communication.Wrapper.Base.DataTypes.EPortType
      Get
        ' With no serial port, Nothing converts to the enum's zero value.
        Return If(CBCommunicationObject?.SerialPort IsNot Nothing, Me.CBCommunicationObject.SerialPort.PortType, Nothing)
      End Get
    End Property

    Friend Property ConnectedControlboxInfoList As List(Of clsConnectedControlboxInfo)
      Get
        SyncLock oConnCBInfoPadLock
          ' A missing or empty list is never returned; it is rebuilt with one default entry.
          If lstConnectedControlboxInfo Is Nothing OrElse lstConnectedControlboxInfo.Count = 0 Then
            createNewConnectedControlboxInfo()
          End If
          Return lstConnectedControlboxInfo
        End SyncLock
      End Get
      Set(value As List(Of clsConnectedControlboxInfo))
        SyncLock oConnCBInfoPadLock
          ' Nothing or an empty list is not stored; a fresh one-entry default list is created
          ' instead.
          If value IsNot Nothing AndAlso value.Count > 0 Then
            lstConnectedControlboxInfo = value
          Else
            createNewConnectedControlboxInfo()
          End If
        End SyncLock
      End Set
    End Property

    Sub createNewConnectedControlboxInfo()
      ' The getter and setter call this while already holding the lock; Monitor locks are
      ' reentrant, so the same thread re-enters without deadlock.
      SyncLock oConnCBInfoPadLock
        lstConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo) From {
            New clsConnectedControlboxInfo(New Communication.Base.CB.ControlBox, CommHigh.SessionData)
          }
      End SyncLock
    End Sub

    Property EpromImage As Byte()

    Property AdaptiveImage As Byte()

    Property FactoryImage As Byte()

    Property LCLImage As Byte()

    Property DongleDataImage As Byte()

    Property LL_Productionparameter As List(Of ObjectData.LogicLinkProductionParameter)

    Property LL_SelectedLayer As Communication.Accessory.LOGIClink.EParameterLayers

    Property Flasher As New List(Of IFlasher)

    ''' <summary>
    ''' True means the port is taken. A port that this object already has open counts as free. The
    ''' prefix tests run in order, so "LIN-LL" and "USB-LL" are caught before the plain "LIN" and
    ''' "COM" branches.
    ''' </summary>
    Friend Function checkIsCOMPortUsed(ByVal sCOMPort As String) As Boolean

      Dim bRet As Boolean = True

      If CBCommunicationObject.PortName = sCOMPort AndAlso CBCommunicationObject.PortIsOpen = True Then
        ' do nothing
        bRet = False

      ElseIf sCOMPort.ToUpper.StartsWith("LIN-LL") Then
        bRet = False

      ElseIf sCOMPort.ToUpper.StartsWith("LIN") Then
        Dim iLIN As Integer = 0

        ' The prefix is removed by length, so "lin5" also works. It gives 5, which becomes "COM5"
        ' and is then checked like a COM port.
        If Integer.TryParse(sCOMPort.Remove(0, "LIN".Length), iLIN) Then
          Dim sCOM As String = "COM" & iLIN.ToString

          If CBCommunicationObject.PortName = sCOM AndAlso CBCommunicationObject.PortIsOpen = True Then
            ' do nothing
            bRet = False

          ElseIf iLIN > 256 Then
            bRet = False

          Else
            bRet = checkSerialCOMPortIsUsed(sCOM)
          End If

        Else
          ' A LIN name whose remainder is not an integer is treated as free.
          bRet = False
        End If

      ElseIf sCOMPort.ToUpper.StartsWith("USB-LL") Then
        bRet = False

      ElseIf sCOMPort.ToUpper.StartsWith("COM") Then
        Return checkSerialCOMPortIsUsed(sCOMPort)
      Else
        ' Any other name is reported free.
        If Not sCOMPort.ToUpper.StartsWith("COM") Then
          bRet = False
        End If
      End If
      Return bRet

    End Function

    ''' <summary>
    ''' Probes by opening the port. A port it opens counts as free. A port already open on
    ''' oSerialNet, or any exception while opening, counts as used.
    ''' </summary>
    Private Function checkSerialCOMPortIsUsed(sCOMPort As String) As Boolean
      'check serial com port
      Dim bRet As Boolean = True

      If oSerialNet Is Nothing Then
        oSerialNet = New System.IO.Ports.SerialPort
      End If

      Dim oStream As System.IO.Stream = Nothing
      Try
        oSerialNet.PortName = sCOMPort
        bRet = oSerialNet.IsOpen
        If Not bRet Then
          oSerialNet.Open()
        End If

        If oSerialNet.IsOpen Then
          oStream = oSerialNet.BaseStream
        End If

      Catch ex As ObjectDisposedException
        bRet = True
      Catch ex As UnauthorizedAccessException
        bRet = True
      Catch ex As Exception
        bRet = True
      Finally
        ' The finally block always closes the stream and the port, so a probe never leaves a port
        ' open, whatever the outcome.
        Try
          If oStream IsNot Nothing Then oStream.Close()
        Catch ex As Exception
        End Try

        Try
          oSerialNet.Close()
        Catch ex As ObjectDisposedException
          ' serial port is disposed
        Catch ex As UnauthorizedAccessException
          'port is closing
        Catch ex As Exception
        End Try

      End Try
      Return bRet
    End Function

#Region "   oSerialNet Disposed "

    ''' <summary>
    ''' Receives ErrorReceived events from the probe port; the body is empty, so errors are ignored.
    ''' </summary>
    Protected Sub oSerialNetDisposed(sender As Object, e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles oSerialNet.ErrorReceived
    End Sub

#End Region

  End Class

End Namespace
