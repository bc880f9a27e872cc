Namespace ObjectData
    ''' <summary>
    ''' specifies the format how the parameters in a parameterset store data when they are written in an XML save file
    ''' </summary>
    Public Interface IParameterSetDefinition

        ''' <summary>
        ''' holds a parameter list for parameterset storing
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property ParameterList() As IEnumerable(Of IAFParameter)

        ''' <summary>
        ''' A settable flag kept beside ParameterList; the interface does not tie its value to the
        ''' list's contents.
        ''' </summary>
        Property FullParameterSet() As Boolean

    End Interface
End Namespace
