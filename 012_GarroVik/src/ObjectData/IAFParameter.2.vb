Namespace ObjectData


    ''' <summary>
    ''' specifies the format how the parameters in a parameterset store data when they are written into an XML save file
    ''' </summary>
    Public Interface IAFParameter
        ''' <summary>
        ''' the name of the parameter AF_BaseData
        ''' </summary>
        ''' <returns>return the name of the parameter AF_BaseData</returns>
        ''' <remarks></remarks>
        Property Name() As String
        ''' <summary>
        ''' specifies if the parameter AF_BaseData has to be verified
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Verify() As EnumVerify
        ''' <summary>
        ''' specifies how the parameter AF_BaseData is write protected
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property WriteProtectionEnum() As EnumWriteProtection

    End Interface

End Namespace
