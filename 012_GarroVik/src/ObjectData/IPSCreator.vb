Imports GarroVik.Communication
Imports GarroVik.GUICommunication

Namespace ObjectData

    ''' <summary>
    ''' Contract for building parameter set collections and parameter sets for a firmware, and for
    ''' computing and limit-checking their values.
    ''' </summary>
    Public Interface IPSCreator

        ''' <summary>
        ''' Löscht Instanz von clsMultiPS der Firmware und legt alle Parameter_Sets an:
        ''' zuerst muss für die Firmware eine clsMultiPS-Instanz angelegt werden, dann müssen wiederholt die bereits angelegten
        ''' Multi-Parameter_Sets durchgegangen werden, um jeweils Einzel-Parameter_Sets erzeugen zu können
        ''' </summary>
        ''' <param name="oFW">Aktuelle Firmware der Steuerung</param>
        Function createNewCleanPSC(ByVal oFW As clsFirmware, Optional ByVal bCalculateParameters As Boolean = True) As Boolean

        ''' <summary>
        ''' intHandset defaults to 0 and oChangeLog to NewEntry, so a caller that passes neither
        ''' gets a set for handset 0 that is logged as a new change-log entry.
        ''' </summary>
        Function createParameterSet(oPSC As clsParameterSetCollection, Optional ByVal intHandset As Integer = 0, Optional ByVal oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSet

        ''' <summary>
        ''' bRegisterRulesObserver has no default, so every caller must decide whether rule
        ''' observers are registered for the details built for oPS.
        ''' </summary>
        Sub buildPSDetailsOfPCFWMapping(oFW As clsFirmware, oPS As clsParameterSet, bRegisterRulesObserver As Boolean)

        ''' <summary>
        ''' Overload without a customer. Both overloads default bFWInterlockLimit2CurrentFWLayer to
        ''' False, so limiting to the current firmware layer has to be requested explicitly.
        ''' </summary>
        Function createParameterSetCollection(oFW As clsFirmware, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False) As clsParameterSetCollection

        ''' <summary>
        ''' Customer-aware overload. It also takes the change-log mode, which defaults to NewEntry
        ''' as in createParameterSet.
        ''' </summary>
        Function createParameterSetCollection(oFW As clsFirmware, oCustomer As clsCustomer, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSetCollection

        ''' <summary>
        ''' Berechnung der Parameter (Speichersätze, Profile, Restricts_Listen usw.) über die ParameterSets (Lesen bzw. Schreiben
        ''' der definierten Parameter.
        ''' lstXML2Soll-Parameter sind gefüllt (Funktion aufge-
        ''' rufen) nur die zum Schreiben vorbereitet wurden (aufgerufen durch Antriebsdaten übergeben, Aktion "Schreiben").
        ''' Soll-Parameter die nicht im ausgewählten Parameter_Set sind, werden auf 0x00 bzw. 0xFF (je nach Einstellung) gesetzt.
        ''' Die ermittelten Ist-Daten werden in der Liste der Ist-Parameter abgelegt.
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oDirection"></param>
        ''' <param name="oPSC"></param>
        ''' <param name="bSetValue2ZeroOnError">true -> setzt Parameter auf 0, ansonsten kein Setzen des Wertes (Default = false)</param>
        ''' <param name="bIgnoreExecuteUpdateRules">true -> ignorieren der calcParameter (GetValue) von rules mit Set="A" und dependentType UPDATE, ansonsten kein Setzen des Wertes (Default = false)</param>
        ''' <returns>List of clsParameterSetDetail from containing the RaisedError property with unit specific IGAM errors,
        ''' also list contains clsParameterSetDetails of invisible parameters, no further parameterSetDetail with erors are created!</returns>
        Function calculateAllParameters(ByVal oFW As clsFirmware, ByVal oDirection As GarroVik.GUICommunication.enNotifyDirection,
                                           Optional ByVal oPSC As clsParameterSetCollection = Nothing,
                                           Optional ByVal bSetValue2ZeroOnError As Boolean = False, Optional ByVal bIgnoreExecuteUpdateRules As Boolean = False) As List(Of clsParameterSetDetail)

        ''' <summary>
        ''' Prüft zu kalkulierende Parameter auf Grenzwerte, setzt und trägt IGAM-Fehler aus dem Parametersetdetail raisederror in das Psd SErrorlist ein.
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oPSC">(optional) ParameterSet-Collection</param>
        ''' <returns>List of clsParameterSetDetail from containing the RaisedError property with unit specific IGAM errors.</returns>
        Function checkAllLimits(oFW As clsFirmware, Optional oPSC As clsParameterSetCollection = Nothing, Optional bCheckLCLParameter As Boolean = False, Optional bSetCorrectedValue As Boolean = False, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsParameterSetDetail)

        ''' <summary>
        ''' Takes the same firmware and parameter set pair as buildPSDetailsOfPCFWMapping.
        ''' </summary>
        Sub registerRuleObserverParseRulesLimitation(oFW As clsFirmware, oPS As clsParameterSet)

        ''' <summary>
        ''' Bestimmt alle Parameter welche die ausgesuchte Controlbox definieren
        ''' </summary>
        ''' <param name="oCB">Controlbox</param>
        Sub readCBDependencies(ByVal oCB As clsControlbox)

        ''' <summary>
        ''' Bestimmt alle Parameter welche die ausgesuchte Firmware definieren
        ''' </summary>
        ''' <param name="oFirmware">Firmware</param>
        Sub readFWDependencies(oFirmware As clsFirmware)

        ''' <summary>
        ''' check and set Max/Min values in the Parameterset for the clsFirmwareParameterComplexLCLDynamic parameters
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <param name="oPS"></param>
        ''' <returns>List of the clsFirmwareParameterGeneric parameters that have been modified with new limits</returns>
        Function checkAndSetDynamicLimits(oFW As clsFirmware, oPS As clsParameterSet, Optional bSetCorrectedValue As Boolean = True, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsFirmwareParameterGeneric)

    End Interface

End Namespace
