Imports System.Threading
Imports GarroVik.Communication.IPortWrapper
Imports Lipowsky.LIN

Namespace GarroVik.Communication
''' <summary>
''' For devices with PIC controller and XCP bootloader connected to HSBus
''' </summary>
''' <threadsafety static="true" instance="false">
''' <para>This class is thread safe and can be called from any thread.</para>
''' <para xml:lang="de">Diese Klasse ist Thread-sicher und kann von jedem Thread aus aufgerufen werden.</para>
''' </threadsafety>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class PICBootloaderHSBUS
    Inherits PICBootloader

    ''' <summary>
    ''' <para>Thread name for logging</para>
    ''' <para xml:lang="de">Thread-Name für Logs</para>
    ''' </summary>
    Private Shared C_DEBUG_NAME As String = "PICBOOTLOADERHSBUS"

    Shared Private Sub ShowVerboseDebugMessage(s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
    End Sub
    Private Shared Sub ShowVerboseDebugMessage(s As String, b As Byte(), iDebugLevel As Integer, Optional bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
    End Sub
    Private Shared Sub ShowVerboseDebugMessage(e As System.Exception, s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
    End Sub
    Private Shared Sub ShowTraceMessage(s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s)
    End Sub
    Private Shared Sub ShowTraceMessage(s As String, b As Byte())
        Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
    End Sub
    Private Shared Sub ShowTraceMessage(e As System.Exception, s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
    End Sub

    ''' <summary>
    ''' <para>Constructor</para>
    ''' <para xml:lang="de">Konstruktor</para>
    ''' </summary>
    ''' <param name="oSerialInterfaceInstance">
    ''' <para>Serial interface instance</para>
    ''' <para xml:lang="de">Serielles Interface</para>
    ''' </param>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance)
    End Sub

    ''' <summary>
    ''' <para>Constructor</para>
    ''' <para xml:lang="de">Konstruktor</para>
    ''' </summary>
    ''' <param name="oSerialInterfaceInstance">
    ''' <para>Serial interface instance</para>
    ''' <para xml:lang="de">Serielles Interface</para>
    ''' </param>
    ''' <param name="dInfoUpdate">
    ''' <para>Used to set progress information like "Programming page n".</para>
    ''' <para xml:lang="de">Wird verwendet, um Fortschrittinformationen wie "Programmiere Page n" zu setzen.</para>
    ''' </param>
    ''' <param name="dPercentageUpdate">
    ''' <para>Used to set the percentage of the overall progress.</para>
    ''' <para xml:lang="de">Wird verwendet, um den Prozentsatz des Gesamtfortschritt zu setzen.</para>
    ''' </param>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
        ' Both callbacks go unchanged to PICBootloader.
        MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)

    End Sub

    ''' <summary>
    ''' <para>Gets the device type.</para>
    ''' <para xml:lang="de">Gibt den Gerätetyp des Controlboxen zurück.</para>
    ''' </summary>
    ''' <returns>
    ''' <para>Returns the device type.</para>
    ''' <para xml:lang="de">Gibt den Gerätetyp des Controlboxen zurück.</para>
    ''' </returns>
    Public Overrides Function GetDeviceType() As EnumBootloaderClass
        Return EnumBootloaderClass.PIC_HSBUS
    End Function

    ''' <summary>
    ''' Initialize the serial interface
    ''' </summary>
    Protected Overrides Function InitSerialInterface() As SCommunicationError
        ' Stays NO_ERROR unless SetFilter or SwitchMode returns an error, and both of those return
        ' at once on error.
        Dim l_oError As SCommunicationError = New SCommunicationError(ECommunicationError.NO_ERROR)
        Dim l_oPortWrapper As IPortWrapper

        ' Any exception from the adapter calls or port settings is logged and returned as
        ' ERROR_2ND_BOOT_INIT with the exception attached, never rethrown.
        Try
            'Check if USB2LD/HSBus XCP Bootloader mode already is activated - then nothing to do and may leave here again
            If Serial.ActivePortMode = EPortMode.USB2LD_HSBUS_BOOTLOADER Then
                ' Skips the whole setup. ActivePortMode is only set after SetFilter and SwitchMode
                ' both succeed, so a failed attempt leaves the old mode and the next call runs the
                ' full sequence again.
                Return New SCommunicationError(ECommunicationError.NO_ERROR)
            End If

            ' Same object as Serial, so every setting below changes Serial itself. Unlike
            ' LDBootloaderPS, no USB2LOGICdrive.InitSerialInterface call comes before Connect
            ' here.
            l_oPortWrapper = Me.Serial

            'Init USB2XXX Connection
            USB2LOGICdrive.Connect(Serial)
            'Send WAKE-UP
            USB2LOGICdrive.SendSystemWakeUp(Serial, 65000)
            'Clear Buffer (not really necessary with USB2XXX but could remain some dummy in the buffer when changing from ...
            l_oPortWrapper.DiscardOutBuffer()
            ' Runs after the wake-up and before the frame format changes, so bytes left over from
            ' the previous mode are not read as XCP replies.
            l_oPortWrapper.DiscardInBuffer()
            'Set DTR
            l_oPortWrapper.DtrEnable = False
            'Setup RS232 for MultiXCP / (at 115,2kbaud EVEN parity 8 data bits 1 stop bit)
            l_oPortWrapper.BaudRate = 115200
            ' Set before SetFilter and SwitchMode, so those two commands already go out as 115200
            ' baud, even parity, 8 data bits, 1 stop bit.
            l_oPortWrapper.Parity = SerialPortWrapper.EParity.Even
            l_oPortWrapper.DataBits = 8
            l_oPortWrapper.StopBits = SerialPortWrapper.EStopBits.One
            l_oPortWrapper.ReadTimeout = iTimeoutRead
            l_oPortWrapper.WriteTimeout = iTimeoutWrite
            'Set Filter for USB2LD/HSBus XCP mode
            l_oError = USB2LOGICdrive.SetFilter(Serial, USB2LOGICdrive.EnumUSB2LogicDriveFilter.XCP_RX)
            If l_oError.IsError Then Return l_oError
            ' This variant uses USB2HSBOOTLOADER with HANDSET, while LDBootloaderPS uses
            ' USB2PSBOOTLOADER with POWERSUPPLY.
            l_oError = USB2LOGICdrive.SwitchMode(Serial, USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSBOOTLOADER, USB2LOGICdrive.EnumUSB2LogicDriveHSBusMode.HANDSET)
            If l_oError.IsError Then Return l_oError

            ' Only reached when both adapter commands succeeded; repeat calls then return at the
            ' early check.
            l_oPortWrapper.ActivePortMode = EPortMode.USB2LD_HSBUS_BOOTLOADER
            ' Clears only the local reference; the port stays in use through Serial.
            l_oPortWrapper = Nothing
        Catch ex As Exception
            ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_2ND_BOOT_INIT, ex)
        End Try

        Return New SCommunicationError(ECommunicationError.NO_ERROR)
    End Function

End Class
End Namespace
