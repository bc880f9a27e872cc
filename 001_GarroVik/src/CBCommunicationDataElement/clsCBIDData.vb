Imports GarroVik.Communication.Base

Namespace CBCommunicationDataElement
    Partial Public Class clsCBIDData
        Inherits clsCBIDDataAbstract

        Private ReadOnly oConnDeviceClassType As GarroVik.Communication.Base.DataTypes.EDeviceClasses
        Private ReadOnly oConnDeviceType As GarroVik.Communication.Base.DataTypes.EDevice

        ''' <summary>
        ''' The chained call must come first; the ReadOnly fields may still be assigned afterwards
        ''' inside a constructor.
        ''' </summary>
        Public Sub New(ByVal oConnectedControlboxInfo As GarroVik.CommHigh.clsConnectedControlboxInfo)
            Me.New(oConnectedControlboxInfo.SessionData)

            oConnDeviceClassType = oConnectedControlboxInfo.Controlbox.DeviceClassType
            oConnDeviceType = oConnectedControlboxInfo.Controlbox.DeviceType

        End Sub

        ''' <summary>
        ''' The device class is looked up from the device type rather than passed in.
        ''' </summary>
        Public Sub New(ByVal oConnDeviceType As GarroVik.Communication.Base.DataTypes.EDevice, ByVal oSessionData As GarroVik.ObjectData.ISessionData)
            Me.New(oSessionData)

            ' Me. is required because the parameter shadows the field; without it the parameter is
            ' assigned to itself and the field keeps its default.
            Me.oConnDeviceType = oConnDeviceType
            oConnDeviceClassType = CB.ControlBox.GetDeviceTypeClassEnum(oConnDeviceType)

        End Sub

        ''' <summary>
        ''' Class and type are stored as given, with no check that they match.
        ''' </summary>
        Public Sub New(ByVal oConnDeviceClassType As GarroVik.Communication.Base.DataTypes.EDeviceClasses, ByVal oConnDeviceType As GarroVik.Communication.Base.DataTypes.EDevice, ByVal oSessionData As GarroVik.ObjectData.ISessionData)
            Me.New(oSessionData)

            Me.oConnDeviceClassType = oConnDeviceClassType
            Me.oConnDeviceType = oConnDeviceType

        End Sub

        ''' <summary>
        ''' Enthält die Session-Daten.
        ''' </summary>
        ''' <value>Enthält die Session-Daten.</value>
        ''' <returns>Enthält die Session-Daten.</returns>
        ''' <remarks>Enthält die Session-Daten.</remarks>
        Private Property SessionData() As GarroVik.ObjectData.ISessionData

        ''' <summary>
        ''' The name of the member of enum T whose value is iValue, or the number itself when T names
        ''' no such member (value-replace delegates of the ID elements).
        ''' </summary>
        Private Shared Function TranslateEnum(Of T As Structure)(ByVal iValue As UInteger) As String
            Return [Enum].ToObject(GetType(T), iValue).ToString()
        End Function


    End Class
End Namespace
