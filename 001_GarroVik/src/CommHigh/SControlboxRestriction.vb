' Describes one firmware restriction: a controlbox type or device class, plus optional minimum and
' maximum versions. checkRestriction first matches the target, then tests the firmware version
' against each bound that is set. Before comparing, getVersionRed cuts both sides down to
' LevelOfVersionCheck components, so finer version parts are ignored.
Option Strict On
Option Infer On

Namespace CommHigh
Public Structure SControlboxRestriction
    Public ControlboxTypeOrDeviceClassType As Communication.Base.DataTypes.EDevice
    Public MinVersion As Version
    Public MaxVersion As Version
    ''' <summary>
    ''' Number of version components compared; the three-argument constructor sets 2.
    ''' </summary>
    Public LevelOfVersionCheck As Integer

    Public Sub New(oControlboxTypeOrDeviceClassType As Communication.Base.DataTypes.EDevice, oMinVersion As Version, oMaxVersion As Version, iLevelOfVersionCheck As Integer)
        Me.ControlboxTypeOrDeviceClassType = oControlboxTypeOrDeviceClassType
        Me.MinVersion = oMinVersion
        Me.MaxVersion = oMaxVersion
        Me.LevelOfVersionCheck = iLevelOfVersionCheck
    End Sub

    Public Sub New(oControlboxTypeOrDeviceClassType As Communication.Base.DataTypes.EDevice, oMinVersion As Version, oMaxVersion As Version)
        ' use level 2 default
        Me.New(oControlboxTypeOrDeviceClassType, oMinVersion, oMaxVersion, 2)
    End Sub

    ''' <summary>
    ''' Level 2 turns 1.4.7 into 1.4, and level 1 turns it into 1.0. Version.ToString throws if the
    ''' level exceeds the components the version defines, for example level 3 on 1.4.
    ''' </summary>
    Private Function getVersionRed(oVersion As Version) As Version
        '  in case of wrong setting
        If Me.LevelOfVersionCheck <= 0 Then Me.LevelOfVersionCheck = 1
        If Me.LevelOfVersionCheck = 1 Then Return New Version(oVersion.Major, 0)
        Return New Version(oVersion.ToString(Me.LevelOfVersionCheck))
    End Function

    Public Function checkRestriction(oControlbox As Communication.Base.CB.ControlBox, oFirmwareVersion As Version) As Boolean
        Return Me.checkRestriction(oControlbox.GetDeviceTypeEnum, oControlbox.GetDeviceClassEnum, oFirmwareVersion)
    End Function

    Public Function checkRestriction(oControlboxType As Communication.Base.DataTypes.EDevice, oDeviceClassType As Communication.Base.DataTypes.EDeviceClasses, oFirmwareVersion As Version) As Boolean
        Dim bReturn As Boolean = True
        If (Me.ControlboxTypeOrDeviceClassType = Communication.Base.DataTypes.EDevice.devUndef Or Me.ControlboxTypeOrDeviceClassType = Communication.Base.DataTypes.EDevice.devB40_All) Then
            ' universal for all
            bReturn = True
        Else
            ' The field is compared both as a device type and, numerically, as a device class, so
            ' either kind of value matches.
            bReturn = (Me.ControlboxTypeOrDeviceClassType = oControlboxType) OrElse (CInt(Me.ControlboxTypeOrDeviceClassType) = CInt(oDeviceClassType))
        End If

        If (bReturn) Then
            ' With level 2, firmware 1.4.7 against a minimum of 1.4.9 compares 1.4 with 1.4 and
            ' passes.
            bReturn = bReturn And CBool(If(Me.MinVersion IsNot Nothing, getVersionRed(oFirmwareVersion).CompareTo(getVersionRed(Me.MinVersion)) >= 0, True))
            ' A Nothing bound leaves that side unrestricted.
            bReturn = bReturn And CBool(If(Me.MaxVersion IsNot Nothing, getVersionRed(oFirmwareVersion).CompareTo(getVersionRed(Me.MaxVersion)) <= 0, True))
        End If

        Return bReturn
    End Function

End Structure
End Namespace
