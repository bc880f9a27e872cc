' Prepares a shared port wrapper for a power-supply-mode STM8 bootloader session that runs through
' a USB2LogicDrive adapter. InitSerialInterface initialises, connects and wakes the adapter, then
' sets the 115200 8E1 line settings and this instance's timeouts, and finally sets a receive
' filter and switches the adapter mode. The result is an integer code: 0 on success, -4 if the
' filter call fails, -5 if the mode switch fails, and -10 on any exception. Bootloader-info reads
' are passed unchanged to the base class.
Imports System.ComponentModel
Namespace Garrovik.Communication
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class LDBootloaderPS
        Inherits LDBootloader


        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance)
        End Sub


        ''' <summary>
        ''' Reports the fixed device class, so callers can tell this bootloader variant from other
        ''' LDBootloader subclasses.
        ''' </summary>
        Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
            Return EnumBootloaderClass.LD_HSBUS__STM8
        End Function


        Protected Overrides Function InitSerialInterface() As Integer
            Dim tmpPort As IPortWrapper
            Try

                ' tmpPort refers to the same object as oSerial, so the settings below change the
                ' port that the USB2LogicDrive calls use.
                tmpPort = Me.oSerial

                ' Return values of these three calls are not checked, so only an exception stops
                ' the sequence here, and it yields -10.
                Call USB2LogicDrive.InitSerialInterface(oSerial, 100, 100)
                Call USB2LogicDrive.Connect(oSerial)
                Call USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)

                tmpPort.DiscardOutBuffer()
                tmpPort.DiscardInBuffer()
                tmpPort.DtrEnable = False
                tmpPort.BaudRate = 115200
                tmpPort.Parity = SerialPortWrapper.EParity.Even
                tmpPort.DataBits = 8
                tmpPort.StopBits = SerialPortWrapper.EStopBits.One
                ' The timeouts come from the inherited fields, so each instance keeps its own
                ' values while the line settings stay fixed.
                tmpPort.ReadTimeout = iTimeoutRead
                tmpPort.WriteTimeout = iTimeoutWrite

                If USB2LogicDrive.SetUSB2LogicDriveFilter(oSerial, USB2LogicDrive.EnumUSB2LogicDriveFilter.XCP_RX) <> 0 Then
                    Return -4
                End If

                If USB2LogicDrive.SwitchUSB2LogicDriveMode(oSerial, USB2LogicDrive.EnumUSB2LogicDriveMode.USB2PSBOOTLOADER, USB2LogicDrive.EnumUSB2LogicDriveHSBusMode.POWERSUPPLY) <> 0 Then
                    Return -5
                End If

            Catch ex As Exception
                Return -10
            End Try

            Return 0
        End Function


        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Integer
            Return MyBase.GetBootloaderInfo(oBootloaderInfo)
        End Function

    End Class
End Namespace
