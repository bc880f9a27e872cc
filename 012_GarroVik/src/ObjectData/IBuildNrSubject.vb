Namespace ObjectData
    ''' <summary>
    ''' interface that declare a class to be a subject for BuildNrObervers
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IBuildNrSubject

        Sub registerObserver(o As IBuildNr)

        Sub deregisterObserver(o As IBuildNr)

        Sub notifyObserver()

        ''' <summary>
        ''' Read-only here; only ActualBuildNr can be set through this interface.
        ''' </summary>
        ReadOnly Property LastBuildNr() As Integer

        Property ActualBuildNr() As Integer

    End Interface

End Namespace
