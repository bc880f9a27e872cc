Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' The ID-data readout of a box: CommHigh's item table (clsCBIDData) turns the raw bytes read for
''' each ID into the text the diagnosis view shows.
''' </summary>
Public Class IDDataTests

    Private Shared Function Parse(eID As ECBIDData, btData As Byte()) As String
        Dim oParser As New clsCBIDData(EDevice.WCB, New GarroVik.clsSessionData())
        Dim dic As New Dictionary(Of ECBIDData, Byte()) From {{eID, btData}}
        Dim lst = clsCBIDDataAbstract.parseCBIDData(dic, oParser, True, True)
        Return lst.Cast(Of clsCBIDDataElement)().Single().FormattedValue
    End Function

    <Fact>
    Public Sub BootloaderVersionIsShownAsTwoTwoByteFields()
        Assert.Equal("257 / 514", Parse(ECBIDData.ControlboxBootloaderVersion, New Byte() {1, 1, 2, 2}))
    End Sub

    <Fact>
    Public Sub FirmwareIdentitySplitsProductTypeVariantPlatformAndLine()
        ' byte 0: variant (low nibble) and low nibble of the product type (high nibble);
        ' byte 1: product type bits 4-11; byte 2: platform; byte 3: product line (low nibble).
        Dim lines = Parse(ECBIDData.ControlboxFirmwareIdentity, New Byte() {&H35, &H12, 3, &HF4}).Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        Dim fnValue = Function(strName As String) lines.First(Function(s) s.StartsWith(strName)).Substring(strName.Length + 1).Trim()
        Assert.Equal(CType(4, GarroVik.FlashTool.DataTypes.EProductLine).ToString(), fnValue("ProductLine"))
        Dim strType As String = fnValue("InternalProductType")
        Assert.True(strType = CType(291, EInternalProductType).ToString() OrElse strType = "NOT DEFINED: 291", strType)
        Dim strPlatform As String = fnValue("FirmwarePlatform")
        Assert.True(strPlatform = CType(3, GarroVik.FlashTool.DataTypes.EFWPlatformType).ToString() OrElse strPlatform = "NOT DEFINED: 3", strPlatform)
    End Sub

    <Fact>
    Public Sub ActuatorChannelWithoutSpeedIsShownAsDash()
        ' channel 1: raw 320 (5.00); channel 2: the all-ones marker of a channel without speed
        Dim lines = Parse(ECBIDData.Actuator1GroupCurrentSpeed, New Byte() {&H40, 1, &HFF, &HFF, 0, 0, 0, 0, 0, 0}).Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("Chan 2: -", lines(1))
    End Sub

End Class
