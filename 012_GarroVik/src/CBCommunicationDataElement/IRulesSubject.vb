' Observer contracts for propagating rules. A subject registers rules resolvers or parameter-set
' details and notifies them, passing a direction that says whether the PC side or the firmware
' side changed the value. The notify calls return lists of the affected objects, and update
' returns a Boolean.
Imports System.Collections.Generic
Imports GarroVik.ObjectData

Namespace CBCommunicationDataElement

    Public Interface IRulesObserverInterface
        Function update(ByVal oDirection As GarroVik.GUICommunication.enNotifyDirection, ByVal o As clsParameterSetDetail) As Boolean

    End Interface

    Public Interface IRulesSubjectInterface
        Sub registerObserver(ByVal o As clsRulesResolver)
        Sub deregisterObserver(ByVal o As clsRulesResolver)

        Function notifyObserver(ByVal oDirection As GarroVik.GUICommunication.enNotifyDirection) As List(Of clsRulesResolver)

    End Interface

    ''' <summary>
    ''' Declared Friend, so this and ISubjectInterface are visible only inside this assembly.
    ''' </summary>
    Friend Interface IObserverInterface
        Function update(ByVal oDirection As GarroVik.GUICommunication.enNotifyDirection, ByVal o As clsParameterSetDetail) As Boolean

    End Interface

    'Interface um zu checken ob ein subjekt subjekt für parameterSetDetail observer ist
    Friend Interface ISubjectInterface
        Sub registerObserver(ByVal o As clsParameterSetDetail)
        Sub deregisterObserver(ByVal o As clsParameterSetDetail)

        Function notifyObserver(ByVal oDirection As GarroVik.GUICommunication.enNotifyDirection) As List(Of clsParameterSetDetail)

        ''' <summary>
        ''' Returns rules resolvers even though this subject's observers are parameter-set details.
        ''' </summary>
        Function notifyObserverTriggerCheckRules(ByVal oDirection As GarroVik.GUICommunication.enNotifyDirection) As List(Of clsRulesResolver)

    End Interface
End Namespace
