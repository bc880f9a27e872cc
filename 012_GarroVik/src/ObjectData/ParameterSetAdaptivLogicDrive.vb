' Builds the parameter table for one device type. The constructor hands the device to the base
' class, then appends four header entries and a block of version 1.0.0 parameters to the inherited
' list, in that order. Each entry gets an English and a German label, a hexadecimal input type,
' three numeric fields, user rights, a data size, its kind, verify and write-protection flags, a
' number from 6000 upward, the version it belongs to, and a further number. generateParameterSize
' returns a fixed value for any version.
Imports GarroVik.Communication.Communication
Imports GarroVik.ObjectData.ParameterSetFactoryUnkownOffice
Imports GarroVik.UserControls.EnhancedTextbox
Namespace ObjectData
    Public Class ParameterSetAdaptivLOGICDrive
        Inherits MotherParameterSet

        ''' <summary>
        ''' newHeader must run before new100 so that header entries sit at the front of
        ''' liParameterSet and keep numbers 6000 to 6003 ahead of the parameters' 6004 onward.
        ''' </summary>
        Public Sub New(enDevice As Global.GarroVik.Communication.Base.DataTypes.EDevice)
            MyBase.New(enDevice)
            newHeader()
            new100()
        End Sub

        ''' <summary>
        ''' Header entries use a fresh Version 0.0.0 instead of a liVersion entry, and negative last
        ''' arguments -1 to -4, while every later entry has a positive one.
        ''' </summary>
        Private Sub newHeader()
            liParameterSet.Add(New sParameterSet("Version 1", "Version 1", "", enInputDataType.Hexadecimal, 1, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6000, New Version("0.0.0"), -1))
            liParameterSet.Add(New sParameterSet("Version 2", "Version 2", "", enInputDataType.Hexadecimal, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6001, New Version("0.0.0"), -2))
            liParameterSet.Add(New sParameterSet("Size 1", "Size 1", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6002, New Version("0.0.0"), -3))
            liParameterSet.Add(New sParameterSet("Reserve 1", "Reserve 1", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6003, New Version("0.0.0"), -4))
        End Sub

        ''' <summary>
        ''' The version is added first so that each liVersion.Last below resolves to 1.0.0. A later
        ''' version block would need its own method that adds its version before its entries and is
        ''' called after this one.
        ''' </summary>
        Private Sub new100()
            liVersion.Add(New Version("1.0.0"))
            liParameterSet.Add(New sParameterSet("Ser Num Master LowByte", "Ser Num Master LowByte", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 6004, liVersion.Last, 183))
            liParameterSet.Add(New sParameterSet("Ser Num Master HighByte", "Ser Num Master HighByte", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 6005, liVersion.Last, 184))
            ' Being Invisible with Verify set, this entry and the Dummy entries differ from the
            ' Read and ReadAndWrite entries around them only in rights and checking, not in data
            ' size.
            liParameterSet.Add(New sParameterSet("Number of Motor Group Engines", "Anzahl Motorgruppenmotoren", "", enInputDataType.Hexadecimal, 1, 1, 8, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6006, liVersion.Last, 185))
            ' Only this entry passes the two extra arguments, a display list constant and True.
            liParameterSet.Add(New sParameterSet("Operation Mode", "Betriebsart", "", enInputDataType.Hexadecimal, 0, 0, 1, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6007, liVersion.Last, 186, C_LIST_DISPLAYED_MASTERSLAVE, True))
            liParameterSet.Add(New sParameterSet("Slave Num", "Slave Num", "", enInputDataType.Hexadecimal, 0, 0, 6, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 6008, liVersion.Last, 187))
            liParameterSet.Add(New sParameterSet("MotGrp Num", "MotGrp Num", "", enInputDataType.Hexadecimal, 1, 1, 2, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6009, liVersion.Last, 188))
            liParameterSet.Add(New sParameterSet("Table Address", "Tisch-Adresse", "", enInputDataType.Hexadecimal, 0, 0, 32, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6010, liVersion.Last, 189))
            ' The Dummy entries continue the 6000 numbering at 6011 to 6016, but their last
            ' arguments jump to 9005 to 9010 instead of following 189.
            liParameterSet.Add(New sParameterSet("Dummy 1", "Dummy 1", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6011, liVersion.Last, 9005))
            liParameterSet.Add(New sParameterSet("Dummy 2", "Dummy 2", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6012, liVersion.Last, 9006))
            liParameterSet.Add(New sParameterSet("Dummy 3", "Dummy 3", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6013, liVersion.Last, 9007))
            liParameterSet.Add(New sParameterSet("Dummy 4", "Dummy 4", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6014, liVersion.Last, 9008))
            liParameterSet.Add(New sParameterSet("Dummy 5", "Dummy 5", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6015, liVersion.Last, 9009))
            liParameterSet.Add(New sParameterSet("Dummy 6", "Dummy 6", "", enInputDataType.Hexadecimal, 0, 0, 255, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6016, liVersion.Last, 9010))
        End Sub

        ''' <summary>
        ''' The result is a constant and is not derived from liParameterSet or from vVersion, so
        ''' adding or removing entries leaves it at 30.
        ''' </summary>
        Public Overrides Function generateParameterSize(vVersion As Version) As Integer
            Return 30
        End Function

    End Class

End Namespace
