Imports GarroVik.ObjectData
Imports GarroVik.EpromImage
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' EEPROM image of the BasicS family: clsEpromImageHandler builds the image of a parameter-set
''' collection and parses it back (header fields, MFT and overall CRC, one parameter set per MFT row).
''' </summary>
Public Class EpromImageTests

    ''' <summary>Creates the parameter sets the parser asks for (the ConfigTool's controller does this).</summary>
    Private Class PSCreator
        Implements IPSCreator
        ''' <summary>
        ''' Each call returns a new set bound to the collection under construction; how many sets
        ''' the parsed collection ends with (2 in the test below) follows from how often the parser
        ''' calls this.
        ''' </summary>
        Public Function createParameterSet(oPSC As clsParameterSetCollection, Optional intHandset As Integer = 0, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSet Implements IPSCreator.createParameterSet
            Return New clsParameterSet(Nothing, oPSC)
        End Function
        ''' <summary>
        ''' Left empty: the test firmware's one group has no parameters, so there is no
        ''' firmware-to-set mapping to build and no rule observer to register.
        ''' </summary>
        Public Sub buildPSDetailsOfPCFWMapping(oFW As clsFirmware, oPS As clsParameterSet, bRegisterRulesObserver As Boolean) Implements IPSCreator.buildPSDetailsOfPCFWMapping
        End Sub
        ''' <summary>
        ''' Members that throw are outside the build and parse paths these tests drive; if one is
        ''' reached, the test fails with NotSupportedException instead of passing silently.
        ''' </summary>
        Public Function createNewCleanPSC(oFW As clsFirmware, Optional bCalculateParameters As Boolean = True) As Boolean Implements IPSCreator.createNewCleanPSC
            Throw New NotSupportedException()
        End Function
        Public Function createParameterSetCollection(oFW As clsFirmware, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False) As clsParameterSetCollection Implements IPSCreator.createParameterSetCollection
            Throw New NotSupportedException()
        End Function
        Public Function createParameterSetCollection(oFW As clsFirmware, oCustomer As clsCustomer, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSetCollection Implements IPSCreator.createParameterSetCollection
            Throw New NotSupportedException()
        End Function
        Public Function calculateAllParameters(oFW As clsFirmware, oDirection As GUICommunication.enNotifyDirection, Optional oPSC As clsParameterSetCollection = Nothing, Optional bSetValue2ZeroOnError As Boolean = False, Optional bIgnoreExecuteUpdateRules As Boolean = False) As List(Of clsParameterSetDetail) Implements IPSCreator.calculateAllParameters
            Throw New NotSupportedException()
        End Function
        Public Function checkAllLimits(oFW As clsFirmware, Optional oPSC As clsParameterSetCollection = Nothing, Optional bCheckLCLParameter As Boolean = False, Optional bSetCorrectedValue As Boolean = False, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsParameterSetDetail) Implements IPSCreator.checkAllLimits
            Throw New NotSupportedException()
        End Function
        Public Sub registerRuleObserverParseRulesLimitation(oFW As clsFirmware, oPS As clsParameterSet) Implements IPSCreator.registerRuleObserverParseRulesLimitation
        End Sub
        Public Sub readCBDependencies(oCB As clsControlbox) Implements IPSCreator.readCBDependencies
        End Sub
        Public Sub readFWDependencies(oFirmware As clsFirmware) Implements IPSCreator.readFWDependencies
        End Sub
        ''' <summary>
        ''' An empty list means no parameter needed its dynamic limits corrected.
        ''' </summary>
        Public Function checkAndSetDynamicLimits(oFW As clsFirmware, oPS As clsParameterSet, Optional bSetCorrectedValue As Boolean = True, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsFirmwareParameterGeneric) Implements IPSCreator.checkAndSetDynamicLimits
            Return New List(Of clsFirmwareParameterGeneric)
        End Function
    End Class

    ''' <summary>
    ''' The firmware sets EpromImageSize to 512 bytes and a fixed magic number, with one group that
    ''' holds no parameters, so the image carries set and header data but no parameter values.
    ''' </summary>
    Private Shared Function NewFirmware() As clsFirmware
        Dim oFW As New clsFirmware With {.EpromImageSize = 512, .Magicnumber = &H1234}
        oFW.FWParameterGroupList = New List(Of clsFWParametergroup) From {New clsFWParametergroup With {.ID = 1, .Order = 1, .FWParameterList = New List(Of clsFWParamCommon)}}
        Return oFW
    End Function

    ''' <summary>
    ''' First a round trip: build, check the image length, parse into a fresh collection; then one
    ''' flipped bit in the same image must fail the overall CRC and leave the target collection with
    ''' no sets.
    ''' </summary>
    <Fact>
    Public Sub BuiltImageParsesBackAndAFlippedBitFailsTheOverallCrc()
        Dim oFW = NewFirmware()
        Dim oPSC As New clsParameterSetCollection() With {.Firmware = oFW, .Branding = 3, .BuildNr = 7}
        oPSC.addParameterSet(New clsParameterSet())
        oPSC.addParameterSet(New clsParameterSet())
        Dim btImage As Byte() = Nothing
        Dim oHandler = clsEpromImageHandler.getInstance()
        ' The image comes back through the ByRef btImage argument, which is Nothing before the
        ' call; the Boolean result only reports success.
        Assert.True(oHandler.buildEEPROMImage(New PSCreator(), EFirmwareFamily.BasicSFamily, oPSC, btImage))
        ' The built image fills exactly the firmware's EpromImageSize.
        Assert.Equal(512, btImage.Length)

        ' A fresh collection on the same firmware starts without branding, build number or sets,
        ' so the 3, 7 and two sets checked below can only come from the image.
        Dim oParsed As New clsParameterSetCollection() With {.Firmware = oFW}
        ' The zero value of the error enum is the result expected from a clean parse.
        Assert.Equal(CType(0, enCommunicationErrors), oHandler.parseEpromImage(New PSCreator(), EFirmwareFamily.BasicSFamily, btImage, oParsed))
        Assert.Equal(2, oParsed.ParameterSetList.Count)
        Assert.Equal(3, oParsed.Branding)
        Assert.Equal(7, oParsed.BuildNr)

        ' Xor 1 flips only the lowest bit, e.g. 0x41 becomes 0x40; byte 100 lies inside the 512
        ' bytes and within the range the overall CRC covers.
        btImage(100) = CByte(btImage(100) Xor 1)
        Dim oBroken As New clsParameterSetCollection() With {.Firmware = oFW}
        Assert.Equal(enCommunicationErrors.eImageParseInvalidOverallCrc, oHandler.parseEpromImage(New PSCreator(), EFirmwareFamily.BasicSFamily, btImage, oBroken))
        ' The test expects the CRC failure to be reported without any parameter set being added to
        ' the target collection.
        Assert.Empty(oBroken.ParameterSetList)
    End Sub

End Class
