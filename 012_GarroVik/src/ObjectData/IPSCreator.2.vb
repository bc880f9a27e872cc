Namespace ObjectData
    ''' <summary>
    ''' Builds parameter sets and collections for a firmware and registers their rule observers and
    ''' limits. Both change-log parameters default to NewEntry, and bFWInterlockLimit2CurrentFWLayer
    ''' defaults to False. bSetCorrectedValue defaults to False in checkAllLimits but to True in
    ''' checkAndSetDynamicLimits, so omitting it gives opposite settings in the two methods.
    ''' buildPSDetailsOfPCFWMapping has no default for bRegisterRulesObserver, so every caller must
    ''' choose. createNewCleanPSC returns only a success flag, not the collection.
    ''' calculateAllParameters returns parameter set details, while checkAndSetDynamicLimits returns
    ''' firmware parameters.
    ''' </summary>
    Public Interface IPSCreator
        ''' <summary>
        ''' creates a parameterset from a given parametersetlib
        ''' </summary>
        ''' <param name="oPSC">is a parametersetcollection for the parameterset to know which parameterids the parameterset shall contains. If nothing is given, the presenceheader of the parameterset.parametersetlib is used</param>
        ''' <param name="intHandset"></param>
        ''' <param name="oChangeLog"></param>
        ''' <returns></returns>
        Function createParameterSet(oPSC As clsParameterSetCollection, Optional intHandset As Integer = 0, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSet

        ''' <summary>
        ''' builds all mappings to PC from the current firmware container in parametersetdetails oPS.allParameters
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oPS"></param>
        ''' <param name="bRegisterRulesObserver">should the mapping between ruleresolver and parametersetdetail be built? (=true)</param>
        ''' <remarks></remarks>
        Sub buildPSDetailsOfPCFWMapping(oFW As clsFirmware, oPS As clsParameterSet, bRegisterRulesObserver As Boolean)

        ''' <summary>
        ''' create a new clean parameter set collection with all default values and no allowed range
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="bCalculateParameters"></param>
        ''' <returns></returns>
        Function createNewCleanPSC(oFW As clsFirmware, Optional bCalculateParameters As Boolean = True) As Boolean

        ''' <summary>
        ''' create a parameterset collection for the current firmware
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="bFWInterlockLimit2CurrentFWLayer"></param>
        ''' <returns></returns>
        Function createParameterSetCollection(oFW As clsFirmware, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False) As clsParameterSetCollection

        ''' <summary>
        ''' create a parameterset collection based on exactly the parameterset lib the customer needs
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oCustomer"></param>
        ''' <returns></returns>
        Function createParameterSetCollection(oFW As clsFirmware, oCustomer As clsCustomer, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSetCollection

        ''' <summary>
        ''' calculates all parameters of the according parameter set of the appropriate firmware
        ''' start executing all update rules of the parameter set which are not handset based
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oDirection"></param>
        ''' <param name="oPSC"></param>
        ''' <param name="bSetValue2ZeroOnError"></param>
        ''' <param name="bIgnoreExecuteUpdateRules"></param>
        ''' <returns></returns>
        Function calculateAllParameters(oFW As clsFirmware, oDirection As GUICommunication.enNotifyDirection, Optional oPSC As clsParameterSetCollection = Nothing, Optional bSetValue2ZeroOnError As Boolean = False, Optional bIgnoreExecuteUpdateRules As Boolean = False) As List(Of clsParameterSetDetail)

        ''' <summary>
        ''' check limits of given parameterset collection
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oPSC">if the function is called to check all limits of parameter inside a parametersetcollection</param>
        ''' <param name="bCheckLCLParameter"></param>
        ''' <param name="bSetCorrectedValue"></param>
        ''' <returns></returns>
        Function checkAllLimits(oFW As clsFirmware, Optional oPSC As clsParameterSetCollection = Nothing, Optional bCheckLCLParameter As Boolean = False, Optional bSetCorrectedValue As Boolean = False, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsParameterSetDetail)

        ''' <summary>
        ''' resolve parameter ranges (parameter min is based of the value of parameterid xyz)
        ''' register the ParameterSet as an observer so that the rules can be executed correctly
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oPS"></param>
        ''' <remarks></remarks>
        Sub registerRuleObserverParseRulesLimitation(oFW As clsFirmware, oPS As clsParameterSet)

        ''' <summary>
        ''' Takes a control box; readFWDependencies below takes a firmware. Neither has a return
        ''' value.
        ''' </summary>
        Sub readCBDependencies(oCB As clsControlbox)

        Sub readFWDependencies(oFirmware As clsFirmware)

        ''' <summary>
        ''' check the paramerterset if all ruleids are parsed of the given firmware
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oPS"></param>
        ''' <param name="bSetCorrectedValue"></param>
        ''' <param name="lstAutoCorrectedPSD"></param>
        ''' <remarks></remarks>
        Function checkAndSetDynamicLimits(oFW As clsFirmware, oPS As clsParameterSet, Optional bSetCorrectedValue As Boolean = True, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsFirmwareParameterGeneric)

    End Interface
End Namespace
