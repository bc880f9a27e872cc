' Describes one allowed firmware version range for a device type or device class, and tests a
' control box, or a type, class and version, against it. A match needs the type or class to fit,
' or a wildcard entry. It also needs the firmware version, cut to LevelOfVersionCheck components,
' to lie between MinVersion and MaxVersion inclusive.
Imports Garrovik.Communication
Imports Garrovik.Communication.Communication

Namespace CommHigh
Public Structure SControlboxRestriction
    Public ControlboxTypeOrDeviceClassType As EnumDevice
    Public MinVersion As Version
    Public MaxVersion As Version
    ''' <summary>
    ''' 1 = major
    ''' 2 = major.minor
    ''' 3 = major.minor.majorRevision
    ''' </summary>
    ''' <remarks></remarks>
    Public LevelOfVersionCheck As Integer

    Public Sub New(ByVal oControlboxTypeOrDeviceClassType As EnumDevice,
                   ByVal oMinVersion As Version,
                   ByVal oMaxVersion As Version,
                   ByVal iLevelOfVersionCheck As Integer)
        Me.ControlboxTypeOrDeviceClassType = oControlboxTypeOrDeviceClassType
        Me.MinVersion = oMinVersion
        Me.MaxVersion = oMaxVersion
        Me.LevelOfVersionCheck = iLevelOfVersionCheck
    End Sub

    Public Sub New(ByVal oControlboxTypeOrDeviceClassType As EnumDevice,
                   ByVal oMinVersion As Version,
                   ByVal oMaxVersion As Version)
        ' Defaults to comparing major.minor.
        Me.New(oControlboxTypeOrDeviceClassType, oMinVersion, oMaxVersion, 2)
    End Sub

    Private Function getVersionRed(ByVal oVersion As Version) As Version
        ' Values of zero or below are raised to 1 and written back to the field.
        If LevelOfVersionCheck <= 0 Then LevelOfVersionCheck = 1
        ' Version needs at least a major and minor part, so level 1 builds major.0 directly
        ' instead of parsing a one-part string.
        If LevelOfVersionCheck = 1 Then Return New Version(oVersion.Major, 0)
        Return New Version(oVersion.ToString(LevelOfVersionCheck))
    End Function

    Public Function checkRestriction(ByVal oControlbox As ControlBox,
                                     ByVal oFirmwareVersion As Version) As Boolean
        Return checkRestriction(oControlbox.GetDeviceTypeEnum(), oControlbox.GetDeviceClassEnum(), oFirmwareVersion)
    End Function

    Public Function checkRestriction(ByVal oControlboxType As EnumDevice,
                                     ByVal oDeviceClassType As EnumDeviceClass,
                                     ByVal oFirmwareVersion As Version) As Boolean


        Dim bDeviceTypeOrClass As Boolean = True

        If ControlboxTypeOrDeviceClassType = EnumDevice.All_Devices_DesigneByFolder Or ControlboxTypeOrDeviceClassType = EnumDevice.All_Devices_NoDependence Then
            bDeviceTypeOrClass = True
        Else
            ' The one field is matched against both the type enum and the class enum by numeric
            ' value.
            bDeviceTypeOrClass = (ControlboxTypeOrDeviceClassType = oControlboxType) Or (ControlboxTypeOrDeviceClassType = oDeviceClassType)
        End If

        If bDeviceTypeOrClass Then
            ' A Nothing bound is open. Example at level 2: firmware 2.5.7 against min 2.4.9 and
            ' max 2.5.0 reduces to 2.5 against 2.4 and 2.5, so both checks pass.
            bDeviceTypeOrClass = If(Not MinVersion Is Nothing, getVersionRed(oFirmwareVersion).CompareTo(getVersionRed(MinVersion)) >= 0, True) And
                                 If(Not MaxVersion Is Nothing, getVersionRed(oFirmwareVersion).CompareTo(getVersionRed(MaxVersion)) <= 0, True)
        End If

        Return bDeviceTypeOrClass
    End Function

End Structure
End Namespace
