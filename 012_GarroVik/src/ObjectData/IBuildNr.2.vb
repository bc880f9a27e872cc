Namespace ObjectData
    ''' <summary>
    ''' Interface which declare a class to be a BuildNr observer
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IBuildNr
        Property ID() As Integer
        Property BuildNr() As Integer

        ''' <summary>
        ''' Add and remove take the observer itself, not its key.
        ''' </summary>
        Sub addBuildToSL(ByVal oObject As IBuildNr)

        Sub removeBuildFromSL(ByVal oObject As IBuildNr)

        Sub clearBuildsSL()

        ''' <summary>
        ''' Takes a SortedList keyed by Integer: keys are unique and enumerate in ascending order,
        ''' and adding a duplicate key throws.
        ''' </summary>
        Sub setBuildsList(ByVal oSL As SortedList(Of Integer, IBuildNr))

        ' hier muss im datagrid ausgewählten build angepasst werden
        Sub setActiveBaseObject(ByVal intBuildNr As Integer)

        ''' <summary>
        ''' sets the base object to the last build
        ''' </summary>
        ''' <remarks></remarks>
        Sub setActiveBaseObjectLastBuildNr()

        ''' <summary>
        ''' update all objects from the list where the actual buildnr is lower than the new one
        ''' </summary>
        ''' <param name="intBuildNr">the new buildnr</param>
        ''' <remarks>currently not implemented (2012-02-06)</remarks>
        Sub update(ByVal intBuildNr As Integer)

    End Interface

End Namespace
