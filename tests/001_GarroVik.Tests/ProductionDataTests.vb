Imports ControlBoxSim
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' The production data of the simulated box on LIN1 through CommCMD: the IU characteristic, the
''' internal product info and the HW calibration data written, read back and merged, and the shunt
''' calibration that the formula engine evaluates from the currents the box measures.
''' </summary>
Public Class ProductionDataTests : Implements IDisposable

    Private ReadOnly oBox As New SimControlBox(0, &H11223344UI)
    Private ReadOnly oCmd As CommCMD

    Public Sub New()
        SimLinBus.Attach(oBox)
        oCmd = New CommCMD(New GarroVik.clsSessionData(), "LIN1", False)
        Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ConnectControlbox().OverallResult.Item1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        SimLinBus.Attach()
    End Sub

    Private Shared Function Hex(a As Byte()) As String
        Return String.Concat(a.Select(Function(b) b.ToString("X2")))
    End Function

    <Fact>
    Public Sub ProductionDataIsWrittenAndReadBack()
        Dim strIU = "0102030405060708090A0B0C0D0E0F10"
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().WriteIUCharacteristic(strIU).OverallResult.Item1)
        Assert.Equal(strIU, Hex(oBox.ProductionItem(&H1A)))
        Dim lstRead As List(Of (clsConnectedControlboxInfo, String)) = Nothing
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ReadIUCharacteristic(lstRead).OverallResult.Item1)
        Assert.Equal(strIU, lstRead.Single().Item2)

        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().WriteInternalProductInfo("0021000300000021").OverallResult.Item1)
        Dim lstInfo As List(Of (clsConnectedControlboxInfo, String)) = Nothing
        oCmd.SetFirst().ReadInternalProductInfo(lstInfo, False)
        Assert.Equal("0021000300000021", lstInfo.Single().Item2)

        Dim strHW = String.Concat(Enumerable.Range(0, 56).Select(Function(i) (200 - i).ToString("X2")))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().WriteHWCalibrationData(strHW).OverallResult.Item1)
        oCmd.SetFirst().ReadHWCalibrationData(lstRead)
        Assert.Equal(strHW, lstRead.Single().Item2)
    End Sub

    <Fact>
    Public Sub HWCalibrationIsMergedAndShuntCalibratedThroughTheFormulaEngine()
        Dim strBox = Hex(oBox.ProductionItem(&H72))
        ' the first 4 bytes from the tool, the other 52 as the box holds them
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().MergeWriteHWCalibrationData(New String("A"c, 112), "4*52#").OverallResult.Item1)
        Assert.Equal("AAAAAAAA" & strBox.Substring(8), Hex(oBox.ProductionItem(&H72)))
        ' a pattern that does not cover the 56 bytes is refused; nothing is written
        Assert.Equal(GarroVik.enCommunicationErrors.MergeHWCalibrationDataWithCurrentDataFailed, oCmd.SetFirst().MergeWriteHWCalibrationData(New String("B"c, 112), "4*50#").OverallResult.Item1)
        Assert.Equal("AAAAAAAA" & strBox.Substring(8), Hex(oBox.ProductionItem(&H72)))

        ' outputs 1 and 2 carry 1.25 A and 1.5 A (RAM 0x200, 0x202 in 2^-10 A): factors 1250 and 1500
        ' go into characters 1-4 and 5-8 of the calibration data, low byte first
        Dim aAddresses = {New CommData.SRelaisAndMosfetAddresses("1F0;1F2;1F4;200"), New CommData.SRelaisAndMosfetAddresses("1F0;1F2;1F4;202")}
        Dim oRes = oCmd.SetFirst().doShuntCalibration({"1", "2"}, aAddresses, "ROUND(?*1000;0)", New CommData.SShuntCalibrationData(-10, 0, 3, 0, False)).OverallResult
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oRes.Item1)
        Assert.Equal("E204DC05" & strBox.Substring(8), Hex(oBox.ProductionItem(&H72)))
    End Sub

    <Fact>
    Public Sub MalformedProductionDataIsRefusedBeforeTheBoxIsWritten()
        Dim aIU = oBox.ProductionItem(&H1A)
        Assert.Equal(GarroVik.enCommunicationErrors.IUCharactericLength, oCmd.SetFirst().WriteIUCharacteristic("0102").OverallResult.Item1)
        Assert.Equal(GarroVik.enCommunicationErrors.IUCharactericLength, oCmd.SetFirst().WriteIUCharacteristic(New String("G"c, 32)).OverallResult.Item1)
        Assert.Equal(GarroVik.enCommunicationErrors.HWCalibrationDataLength, oCmd.SetFirst().WriteHWCalibrationData(New String("0"c, 110)).OverallResult.Item1)
        Assert.Equal(GarroVik.enCommunicationErrors.ERR_ID_DATA_CHECKSUM_NOT_EQUAL, oCmd.SetFirst().WriteInternalProductInfo("00210003").OverallResult.Item1)
        Assert.Equal(aIU, oBox.ProductionItem(&H1A))
    End Sub

End Class
