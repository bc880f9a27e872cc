Imports GarroVik
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore

''' <summary>The LCF config container, the LPF parameter file, comparing and converting parameter sets across firmware revisions.</summary>
Public Class ConfigAndRevisionTests

    Private ReadOnly oHandler As New clsXmlZipFileHandler(New clsSessionData())

    <Fact>
    Public Sub ConfigContainerRoundTrip()
        Dim oConfig As New clsConfig With {.ID = 3, .ConfigRevision = "2.1." & Guid.NewGuid().ToString("N").Substring(0, 6), .SourceDB = "Test", .Description = "Config", .CTMinRev = "1.0.0"}
        oConfig.ConfigData = New clsConfigData With {.ParameterConfig = New Byte() {1, 2, 3}, .ParameterHelp = New Byte() {9, 8}}
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveZippedConfigFile(oConfig))
        Dim strPath = GarroVik.Tools.Utilities.clsSysInfo.getStartupPath(True) & oConfig.FileName
        Try
            Dim oBack As clsConfig = Nothing
            Assert.Equal(enCommunicationErrors.OK, oHandler.loadZippedConfigFile(oBack, strPath))
            Assert.Equal(oConfig.ConfigRevision, oBack.ConfigRevision)
            Assert.Equal("Config", oBack.Description)
            Assert.Equal(New Version(1, 0, 0, 0), oBack.CTMinRevision)
            Assert.Equal(New Byte() {1, 2, 3}, oBack.ConfigData.ParameterConfig)
            Assert.Equal(New Byte() {9, 8}, oBack.ConfigData.ParameterHelp)
        Finally
            File.Delete(strPath)
        End Try
    End Sub

    ''' <summary>One firmware revision holding one parameter set; each value maps PC common ID to its decimal value.</summary>
    Private Shared Function MakeFirmware(oSession As clsSessionData, iID As Integer, strRevision As String, dicValues As Dictionary(Of clsPCParamCommon, Decimal)) As clsFirmware
        Dim oFW As New clsFirmware With {.ID = iID, .SessionData = oSession, .ConfigRevision = strRevision}
        Dim oPSC As New clsParameterSetCollection(oSession)
        Dim oPS As New clsParameterSet(oSession, oPSC)
        For Each kv In dicValues
            Dim oPCG As New clsPCParameterGeneric With {.SessionData = oSession}
            oPCG.setPCParamCommon(kv.Key)
            oFW.addPCParameterGenericHT(oPCG)
            Dim oGeneric As New clsFirmwareParameterGeneric(1, 1, 1) With {.PCParameterCommonID = kv.Key.ID}
            oGeneric.addParameterSetDetail3D(New clsParameterSetDetail With {.ArrayIndex = 1, .PCValueDec = kv.Value})
            oPS.add_PC_FWParameterGenericHT(oGeneric)
        Next
        oPSC.addParameterSet(oPS)
        oFW.addParameterSetCollection(oPSC)
        Return oFW
    End Function

    <Fact>
    Public Sub ComparerReportsChangedAndAddedParametersAcrossRevisions()
        Dim oSession As New clsSessionData()
        Dim oSpeed As New clsPCParamCommon(10, "Speed") With {.SessionData = oSession}, oRamp As New clsPCParamCommon(11, "Ramp") With {.SessionData = oSession}, oLimit As New clsPCParamCommon(12, "Limit") With {.SessionData = oSession}
        Dim oGroup As New clsPCParameterGroup With {.Groupname = "Drive"}
        oGroup.PCParameterList = New List(Of clsPCParamCommon) From {oSpeed, oRamp, oLimit}
        Dim oCB As New clsControlbox With {.ID = 1}
        oCB.setPCParameterGroupList(New List(Of clsPCParameterGroup) From {oGroup})
        Dim oSource = MakeFirmware(oSession, 1, "1.0.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 5}, {oRamp, 2}})
        Dim oTarget = MakeFirmware(oSession, 2, "1.1.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 7}, {oRamp, 2}, {oLimit, 30}})

        Dim oComparer As New Comparer.clsFWRevisionComparer(oSession, oCB, oSource, oTarget)
        Assert.False(oComparer.doCompare())
        Dim dicDiffs = oComparer.ComparerCollection.ComparerPCGroupsList.Single().PCParameterCommonDiffsList
        Assert.Equal(Comparer.clsFWRevisionComparerAbstract.enComparerResult.Changed, dicDiffs(oSpeed).CompareResult)
        Assert.Equal(Comparer.clsFWRevisionComparerAbstract.enComparerResult.Added, dicDiffs(oLimit).CompareResult)
        Assert.False(dicDiffs.ContainsKey(oRamp))
        ' The same revision compared with itself has no differences.
        Assert.True(New Comparer.clsFWRevisionComparer(oSession, oCB, oTarget, oTarget).doCompare())
    End Sub

End Class
