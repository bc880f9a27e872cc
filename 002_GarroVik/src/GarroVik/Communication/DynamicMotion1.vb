' Reads a Dynamic Motion control box's factory configuration image and parses it into a factory
' parameter object. The base class supplies the transport. The image length comes either from a
' fixed size in the device's hardware info or from a two-byte length read from the box. The image
' must yield a header config version before it is parsed. The constructors pass this class's
' device enum and identifier to the base class.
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
    ''' Class defines the communication of a dynamic motion control box with the configuration tool.
    '''For example methods for reading and writing parameters are defined.
    '''This class is used for the communication with the control box hard-wired and with the internal boxes.
    ''' </summary>
    ''' <remarks></remarks>
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Class DynamicMotion1
        Inherits UnknownXCPOnLINControlbox

        Friend Const C_CONTROLBOX_TYPE_GENERIC As String = "Generic"
        Friend Const C_CONTROLBOX_TYPE_DMD500 As String = "DMD500"
        Friend Const C_CONTROLBOX_TYPE_DMD660 As String = "DMD660"
        Friend Const C_CONTROLBOX_TYPE_DMG90 As String = "DMG90"

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Dynamic Motion"
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "Dynamic Motion"
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.Dynamic_Motion

        ''' <summary>
        ''' method initializes and builds control box instance
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAddress As Byte())
            ' Same as the first constructor, but also passes an explicit slave address to the base
            ' class.
            MyBase.New(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Protected Overrides Function ReadFactoryParameterImage(ByRef oFactoryParameter As IFactoryParameter) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.ok)
            Dim oErrorPacket As New SErrorPacket()
            Dim hwConfig As EpromImage.clsHardwareInfo = FactoryParameterLOGICdrive2_0.GetHardwareInfo(Communication.EnumDevice.Dynamic_Motion)
            Dim maxLength As Integer = 0

            If hwConfig.UseFixedEpromImageSize Then
                maxLength = hwConfig.MaxEpromImageSize
            Else
                Dim aLenght As Byte() = New Byte(1) {}
                ' If the length query fails, its error is returned at once and no image read is
                ' attempted.
                oError = Me.ReadID(aLenght, enCBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, 2, oErrorPacket)
                If oError.IsError Then
                    Return oError
                End If
                ' The length is little-endian, low byte first. For example, bytes 0x00 and 0x04
                ' give 1024.
                maxLength = aLenght(0) Or (CInt(aLenght(1)) << 8)
            End If
            ' A zero length gives an empty buffer, so the read below asks for zero bytes.
            Dim aFactoryData As Byte() = New Byte(maxLength - 1) {}
            oError = MyBase.Read(IControlBox.EnumDataLocation.FactoryConfiguration, aFactoryData, 0, maxLength, oErrorPacket)
            If Not oError.IsError Then
                ' This is assigned before parsing, so through ByRef the caller gets the object
                ' even when the header check or Parse fails.
                oFactoryParameter = New FactoryParameterLOGICdrive2_0()
                Dim oVersion = ControlboxVersionInfo.FactoryConfigVersion
                ' A failure in the header version check or in Parse is reported as
                ' Invalid_factory_parameter.
                If (oFactoryParameter.GetMFTHeaderConfigVersion(aFactoryData, oVersion)) Then
                    If oFactoryParameter.Parse(oVersion, aFactoryData, New List(Of String)(), Nothing, False) Then
                        ' On success, the returned status carries the image length that was read.
                        Return New SCommunicationError(ECommunicationError.ok, maxLength)
                    Else
                        Return New SCommunicationError(ECommunicationError.Invalid_factory_parameter)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.Invalid_factory_parameter)
                End If
            End If
            ' This is reached only when the image read failed. It returns that read error and
            ' leaves oFactoryParameter unassigned.
            Return oError
        End Function
    End Class
End Namespace
