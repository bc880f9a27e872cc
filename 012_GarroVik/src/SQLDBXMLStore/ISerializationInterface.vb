Namespace SQLDBXMLStore

    ''' <summary>
    ''' ISerializationInterface interface to provide the method toXML for all tabel classes
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ISerializationInterface

        ''' <summary>
        ''' Store the entire table as an xml string.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function toXML() As String

    End Interface

End Namespace
