' Actions of the example: EEPROM images per firmware family (clsEpromImageHandler).
Imports GarroVik.CommHigh
Imports GarroVik.EpromImage
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' Holds the image action and the minimal firmware, collection and parameter-set creator that the
''' EEPROM image handler needs to build and parse an image.
''' </summary>
Public Module ImageActions

    ''' <summary>image [family] [parse-as family]: builds the EEPROM image of a parameter-set collection
    ''' (branding 3, build 7) for the family (default LOGICdriveFamily) and parses it back, as that
    ''' family or as the one named second.</summary>
    Public Sub ImageAction()
        ' The first argument must be an exact EFirmwareFamily member name, since Enum.Parse is
        ' case-sensitive here and throws on an unknown name; without arguments LOGICdriveFamily is
        ' used.
        Dim enFamily As EFirmwareFamily = If(ActionArgs.Length > 0, CType([Enum].Parse(GetType(EFirmwareFamily), ActionArgs(0)), EFirmwareFamily), EFirmwareFamily.LOGICdriveFamily)
        ' The parse family equals the build family unless a second argument is given, so a
        ' mismatch between the two only happens when it is named explicitly.
        Dim enParseAs As EFirmwareFamily = If(ActionArgs.Length > 1, CType([Enum].Parse(GetType(EFirmwareFamily), ActionArgs(1)), EFirmwareFamily), enFamily)
        Dim oHandler As clsEpromImageHandler = Cmd.CommHandler.EpromImageHandler
        Dim btImage As Byte() = Nothing
        ' On a failed build the action returns here, so btImage is only read below after the
        ' handler has filled it.
        If Not Show("build " & enFamily.ToString(), oHandler.buildEEPROMImage(New PSCreator(), enFamily, NewCollection(), btImage)) Then Return
        ' The first two bytes are combined low byte first, so bytes 0x34, 0x12 print as 0x1234.
        Console.WriteLine("  " & btImage.Length & " bytes, magic number 0x" & (btImage(0) Or CInt(btImage(1)) << 8).ToString("X4"))
        ' The parse target is a fresh collection, so nothing from the built collection carries
        ' over through the object.
        Dim oParsed As clsParameterSetCollection = NewCollection()
        ' Branding and build start at 0 instead of NewCollection's 3 and 7, so the values printed
        ' after parsing can only come from the image.
        oParsed.Branding = 0
        oParsed.BuildNr = 0
        ' The same handler and a new creator are used, with the family chosen by the second
        ' argument.
        If Show("parse as " & enParseAs.ToString(), oHandler.parseEpromImage(New PSCreator(), enParseAs, btImage, oParsed)) Then
            Console.WriteLine("  branding " & oParsed.Branding & ", build " & oParsed.BuildNr & ", parameter sets " & oParsed.ParameterSetList.Count)
        End If
    End Sub

    ''' <summary>A firmware (config revision 1.2.3, one parameter group) with a collection of one set.</summary>
    Private Function NewCollection() As clsParameterSetCollection
        ' EpromImageSize 512 and Magicnumber 0x1234 are the firmware values the handler builds
        ' from; the control box is an empty new instance.
        Dim oFW As New clsFirmware With {.EpromImageSize = 512, .ConfigRevision = "1.2.3", .Magicnumber = &H1234, .Controlbox = New clsControlbox()}
        ' There is a single group with ID 1 and order 1, and its parameter list is empty.
        oFW.FWParameterGroupList = New List(Of clsFWParametergroup) From {New clsFWParametergroup With {.ID = 1, .Order = 1, .FWParameterList = New List(Of clsFWParamCommon)}}
        ' The set values 3 and 7 are the branding and build the summary describes.
        Dim oPSC As New clsParameterSetCollection() With {.Branding = 3, .BuildNr = 7}
        oFW.addParameterSetCollection(oPSC)
        ' The collection holds exactly one parameter set.
        oPSC.addParameterSet(New clsParameterSet())
        Return oPSC
    End Function

    ''' <summary>The parameter sets the image classes ask for (the ConfigTool's controller hands this in).</summary>
    Private Class PSCreator
        Implements IPSCreator
        ''' <summary>
        ''' Each call returns a bare set tied to the given collection, with Nothing as its first
        ''' argument; the handset and change-log arguments are ignored.
        ''' </summary>
        Public Function createParameterSet(oPSC As clsParameterSetCollection, Optional intHandset As Integer = 0, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSet Implements IPSCreator.createParameterSet
            Return New clsParameterSet(Nothing, oPSC)
        End Function
        ''' <summary>
        ''' This does nothing, so built or parsed sets get no details from a firmware mapping.
        ''' </summary>
        Public Sub buildPSDetailsOfPCFWMapping(oFW As clsFirmware, oPS As clsParameterSet, bRegisterRulesObserver As Boolean) Implements IPSCreator.buildPSDetailsOfPCFWMapping
        End Sub
        ''' <summary>
        ''' This and the other creators and calculators below throw NotSupportedException, so any
        ''' path of the handler that calls them fails with that exception.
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
        Public Function calculateAllParameters(oFW As clsFirmware, oDirection As GarroVik.GUICommunication.enNotifyDirection, Optional oPSC As clsParameterSetCollection = Nothing, Optional bSetValue2ZeroOnError As Boolean = False, Optional bIgnoreExecuteUpdateRules As Boolean = False) As List(Of clsParameterSetDetail) Implements IPSCreator.calculateAllParameters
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
        ''' An empty list is returned, so no parameter is reported as corrected by a dynamic limit.
        ''' </summary>
        Public Function checkAndSetDynamicLimits(oFW As clsFirmware, oPS As clsParameterSet, Optional bSetCorrectedValue As Boolean = True, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsFirmwareParameterGeneric) Implements IPSCreator.checkAndSetDynamicLimits
            Return New List(Of clsFirmwareParameterGeneric)
        End Function
    End Class

End Module
