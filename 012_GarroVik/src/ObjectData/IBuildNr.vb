' Observer pair for build numbers. IBuildNrSubject registers IBuildNr objects and notifies them.
' Each IBuildNr keeps a SortedList of builds keyed by Integer and chooses its active base object
' either by a given build number or by the last one.
Imports System.Collections.Generic

Namespace ObjectData
    Public Interface IBuildNr
        Property ID() As Integer
        Property BuildNr() As Integer

        Sub addBuildToSL(ByVal oObject As IBuildNr)
        Sub removeBuildFromSL(ByVal oObject As IBuildNr)
        Sub clearBuildsSL()
        Sub setBuildsList(ByVal oSL As SortedList(Of Integer, IBuildNr))
        Sub setActiveBaseObject(ByVal intBuildNr As Integer)
        Sub setActiveBaseObjectLastBuildNr()
        Sub update(intBuildNr As Integer)

    End Interface

    Public Interface IBuildNrSubject

        Sub registerObserver(ByVal o As IBuildNr)
        Sub deregisterObserver(ByVal o As IBuildNr)

        Sub notifyObserver()

        ReadOnly Property LastBuildNr() As Integer
        Property ActualBuildNr() As Integer

    End Interface

End Namespace
