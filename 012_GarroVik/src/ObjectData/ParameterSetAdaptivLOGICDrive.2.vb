' Builds the parameter table for one device type by filling the inherited lists liParameterSet and
' liVersion with sParameterSet entries. The constructor first adds four header entries stamped
' with version 0.0.0 and then the version 1.0.0 parameters, so header entries always come first in
' the list. The numbers in the 6000 range run consecutively from 6000 to 6016 across both groups.
' generateParameterSize reports a fixed size that does not depend on the version it is given.
Imports System.Windows.Forms
Imports Garrovik.UserControls.EnhancedTextbox
Imports Garrovik.Communication
Imports Garrovik.SRG
Namespace ObjectData
Public Class ParameterSetAdaptivLOGICDrive
    Inherits MotherParameterSet

    ''' <summary>
    ''' The device enum goes to the base constructor before any entry is added, so the lists
    ''' inherited from MotherParameterSet can be filled here.
    ''' </summary>
    Sub New(ByVal enDevice As Communication.Communication.EnumDevice)
        MyBase.New(enDevice)

        ' newHeader must run before new100 so that the numbers 6000 to 6003 sit ahead of 6004 to
        ' 6016 in liParameterSet.
        newHeader()
        new100()
    End Sub

#Region "generic"
    ''' <summary>
    ''' Header entries carry version 0.0.0 and negative trailing numbers (-1 to -4), unlike the
    ''' positive ones given to parameters. Two 16-bit and two 8-bit fields make 6 bytes.
    ''' </summary>
    Private Sub newHeader()
        ' This is the only header entry whose first numeric value is 1; the other three use 0.
        liParameterSet.Add(New sParameterSet("Version 1", "Version 1", "", enInputDataType.eNumeric, 1, 0, UShort.MaxValue, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6000, New Version("0.0.0"), -1))
        liParameterSet.Add(New sParameterSet("Version 2", "Version 2", "", enInputDataType.eNumeric, 0, 0, UShort.MaxValue, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6001, New Version("0.0.0"), -2))
        liParameterSet.Add(New sParameterSet("Size 1", "Size 1", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6002, New Version("0.0.0"), -3))
        liParameterSet.Add(New sParameterSet("Reserve 1", "Reserve 1", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 6003, New Version("0.0.0"), -4))
    End Sub
#End Region

#Region "Adaptiv Logic Drive"
    Private Sub new100()
        ' The version is added before the entries because each entry reads liVersion.Last, which
        ' must already be 1.0.0 at that point.
        liVersion.Add(New Version("1.0.0"))
        liParameterSet.Add(New sParameterSet("Ser Num Master LowByte", "Ser Num Master LowByte", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 6004, liVersion.Last, 183))
        liParameterSet.Add(New sParameterSet("Ser Num Master HighByte", "Ser Num Master HighByte", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 6005, liVersion.Last, 184))
        ' Allowed range is 1 to 8, with 1 as both the first value and the minimum.
        liParameterSet.Add(New sParameterSet("Number of Motor Group Engines", "Anzahl Motorgruppenmotoren", "", enInputDataType.eNumeric, 1, 1, 8, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6006, liVersion.Last, 185))
        ' Limited to 0 or 1, and it is the only entry here passed a display list
        ' (C_LIST_DISPLAYED_MASTERSLAVE) and an extra True argument.
        liParameterSet.Add(New sParameterSet("Operation Mode", "Betriebsart", "", enInputDataType.eNumeric, 0, 0, 1, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6007, liVersion.Last, 186, C_LIST_DISPLAYED_MASTERSLAVE, True))
        liParameterSet.Add(New sParameterSet("Slave Num", "Slave Num", "", enInputDataType.eNumeric, 0, 0, 6, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 6008, liVersion.Last, 187))
        liParameterSet.Add(New sParameterSet("MotGrp Num", "MotGrp Num", "", enInputDataType.eNumeric, 1, 1, 2, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6009, liVersion.Last, 188))
        liParameterSet.Add(New sParameterSet("Table Address", "Tisch-Adresse", "", enInputDataType.eNumeric, 0, 0, 32, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6010, liVersion.Last, 189))
        ' The six Dummy entries are invisible 8-bit slots numbered 6011 to 6016, with trailing
        ' numbers 9005 to 9010 instead of continuing after 189.
        liParameterSet.Add(New sParameterSet("Dummy 1", "Dummy 1", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6011, liVersion.Last, 9005))
        liParameterSet.Add(New sParameterSet("Dummy 2", "Dummy 2", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6012, liVersion.Last, 9006))
        liParameterSet.Add(New sParameterSet("Dummy 3", "Dummy 3", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6013, liVersion.Last, 9007))
        liParameterSet.Add(New sParameterSet("Dummy 4", "Dummy 4", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6014, liVersion.Last, 9008))
        liParameterSet.Add(New sParameterSet("Dummy 5", "Dummy 5", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6015, liVersion.Last, 9009))
        liParameterSet.Add(New sParameterSet("Dummy 6", "Dummy 6", "", enInputDataType.eNumeric, 0, 0, Byte.MaxValue, EnumUserRights.Invisible, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 6016, liVersion.Last, 9010))
    End Sub
    ''' <summary>
    ''' Returns 30 for every version and never reads vVersion. For comparison, the entries above add
    ''' up to 6 header bytes plus 13 one-byte parameters, which is 19 bytes.
    ''' </summary>
    Public Overrides Function generateParameterSize(vVersion As Version) As Integer
        Return 30
    End Function
#End Region
End Class
End Namespace
