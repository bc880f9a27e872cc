Imports GarroVik.ObjectData

Namespace ObjectData

    ''' <summary>
    ''' ConfigVersion is read-only while the other members are settable, so the version comes from
    ''' the implementation and not from callers.
    ''' </summary>
    Public Interface IParameterSetDefinition

        Property FullParameterSet() As Boolean

        ''' <summary>
        ''' Path to the Parameter Set Definition file
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property FilePath() As String

        ''' <summary>
        ''' List of Device parameters definition
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property ParameterList() As IEnumerable(Of IAFParameter)

        ''' <summary>
        ''' Parameter Set Definition configuration version
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property ConfigVersion() As String


    End Interface

End Namespace
