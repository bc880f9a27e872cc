Option Strict On
Option Explicit On

Imports System.Configuration
Imports System.Windows.Forms
Imports LOGIClinkAPINet
Imports GarroVik.Communication.ModbusRTU
Imports GarroVik.Communication.ControlBox
Imports Lipowsky.LIN.Devices
Imports System.ComponentModel

Namespace GarroVik.Communication
    ''' <summary>
    ''' Class defines the communication of a internal bus control box with the configuration tool.
    '''For example methods for reading and writing parameters are defined.
    '''This class is used for the communication with the control box hard-wired and with the internal boxes.
    ''' </summary>
    ''' <remarks></remarks>
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Class DynamicMotion2
        Inherits UnknownXCPOnLINControlbox


        Friend Const C_CONTROLBOX_TYPE_DMDinline_GENERIC As String = "DMDinline-Generic"
        Friend Const C_CONTROLBOX_TYPE_DMDinline_SingleStage As String = "DMDinline-S"
        Friend Const C_CONTROLBOX_TYPE_DMDinline_DualStage As String = "DMDinline-D"
        Friend Const C_CONTROLBOX_TYPE_DMDinline_DMG90 As String = "DMDinline-DMG90"

        'Variants
        Friend Const C_CONTROLBOX_VARIANT_DMDinline_Regular As String = "-R"
        Friend Const C_CONTROLBOX_VARIANT_DMDinline_HighSpeed As String = "-H"
        Friend Const C_CONTROLBOX_VARIANT_DMDinline_LowCost As String = "-C"
        Friend Const C_CONTROLBOX_VARIANT_DMDinline_NewBrake As String = "-L"
        Friend Const C_CONTROLBOX_VARIANT_DMDinline_HighLoad As String = "-W"
        Friend Const C_CONTROLBOX_VARIANT_DMDinline_ShortStroke As String = "-K"

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "DMDinline"
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "DMDinline"
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.DMDinline


        ''' <summary>
        ''' method initializes and builds control box instance
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAddress As Byte())
            MyBase.New(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        ''' <summary>
        ''' Follows the same read sequence as DynamicMotion1, but uses the DMDinline hardware info
        ''' and parses the image as FactoryParameterDMDinline.
        ''' </summary>
        Protected Overrides Function ReadFactoryParameterImage(ByRef oFactoryParameter As IFactoryParameter) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.ok)
            Dim oErrorPacket As New SErrorPacket()
            Dim hwConfig As EpromImage.clsHardwareInfo = FactoryParameterLOGICdrive2_0.GetHardwareInfo(Communication.EnumDevice.DMDinline)
            Dim maxLength As Integer = 0

            If hwConfig.UseFixedEpromImageSize Then
                maxLength = hwConfig.MaxEpromImageSize
            Else
                Dim aLenght As Byte() = New Byte(1) {}
                oError = Me.ReadID(aLenght, enCBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, 2, oErrorPacket)
                If oError.IsError Then
                    Return oError
                End If
                maxLength = aLenght(0) Or (CInt(aLenght(1)) << 8)
            End If
            Dim aFactoryData As Byte() = New Byte(maxLength - 1) {}
            oError = MyBase.Read(IControlBox.EnumDataLocation.FactoryConfiguration, aFactoryData, 0, maxLength, oErrorPacket)
            If Not oError.IsError Then
                oFactoryParameter = New FactoryParameterDMDinline()
                Dim oVersion = ControlboxVersionInfo.FactoryConfigVersion
                ' The header config version must be found before Parse is tried. Both failures
                ' return Invalid_factory_parameter, and oFactoryParameter then already holds the
                ' new, unparsed object.
                If (oFactoryParameter.GetMFTHeaderConfigVersion(aFactoryData, oVersion)) Then
                    If oFactoryParameter.Parse(oVersion, aFactoryData, New List(Of String)(), Nothing, False) Then
                        ' On success, the returned value carries maxLength, the number of bytes
                        ' requested.
                        Return New SCommunicationError(ECommunicationError.ok, maxLength)
                    Else
                        Return New SCommunicationError(ECommunicationError.Invalid_factory_parameter)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.Invalid_factory_parameter)
                End If
            End If
            Return oError
        End Function

        ''' <summary>
        ''' Identify function to find out and arrange the drive that should be replaced with the new controlbox
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' In this special case of InternalBus identify function is only available and
        ''' necessary for firmware update
        ''' </remarks>
        Public Overrides Function IdentifyDrive() As SCommunicationError
            ' Only the first service address is used. With a null or empty address list the drive
            ' cannot be picked out, so the multiple-drives error is returned and nothing is sent.
            If ControlboxVersionInfo.ServiceAddress IsNot Nothing AndAlso ControlboxVersionInfo.ServiceAddress.Length > 0 Then
                Return IdentifyDrive(SerialPort, ControlboxVersionInfo.ServiceAddress(0))
            End If
            Return New SCommunicationError(ECommunicationError.Identify_drive_error_cause_of_multiple_drives)
        End Function

        ''' <summary>
        ''' Identify the controlbox that should be replaced with the new controlbox
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' In this special case of InternalBus identify function is only available and
        ''' necessary for firmware update
        ''' </remarks>
        Public Shared Function IdentifyDrive(ByVal oSerial As IPortWrapper, ByVal bNodeAddress As Byte) As SCommunicationError
            ' One 8-byte frame goes out on the service send PID, and a 6-byte reply is read on the
            ' service request PID.
            Dim aSendBuffer(7) As Byte
            Dim aReceiveBuffer(5) As Byte
            Dim iWriteResult As Integer
            Dim iReadResult As Integer

            ' Node addresses above 8 are rejected before anything is written to the bus.
            If bNodeAddress < 0 OrElse 8 < bNodeAddress Then
                Return New SCommunicationError(ECommunicationError.Invalid_ServiceAddress)
            End If

            'Write identify
            aSendBuffer(0) = bNodeAddress
            ' Byte 0 carries the node address and byte 1 holds 11. The other six bytes keep their
            ' default of 0.
            aSendBuffer(1) = 11
            iWriteResult = oSerial.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, aSendBuffer, 0, 8)
            ' Control box receives command and will response now
            If (iWriteResult < 0) Then
                Return New SCommunicationError(ECommunicationError.Unable_to_send_identify_broadcast)
            End If
            iReadResult = oSerial.Read(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_REQUEST, aReceiveBuffer, 0, 6)
            ' Only the first reply byte decides the outcome. 255 returns ok with the read count,
            ' 253 returns ok without a count, and any other value is an invalid response. A buffer
            ' left unfilled still holds 0 and ends up there.
            If aReceiveBuffer(0) = 255 Then
                Return New SCommunicationError(ECommunicationError.ok, iReadResult)
            ElseIf (aReceiveBuffer(0) = 253) Then
                Return New SCommunicationError(ECommunicationError.ok)
            Else
                Return New SCommunicationError(ECommunicationError.Invalid_response_to_identify_broadcast)
            End If
        End Function
    End Class
End Namespace
