Namespace CBCommunicationDataElement

    Public Interface IDataElement

        ReadOnly Property NonParsedValue() As String

        'EBE#2621:Begin
        ReadOnly Property FormatPattern() As String
        ReadOnly Property IsVisibleByCustomer() As Boolean
        ReadOnly Property IsReadOnly() As Boolean
        'EBE#2621:End

        Delegate Function delegateFullReplace(btar() As Byte) As String

        ''' <summary>
        ''' Receives the value as Long, so an unsigned 32-bit field fits without overflow.
        ''' delegateFullReplace gets the raw bytes instead.
        ''' </summary>
        Delegate Function delegateValueReplace(iValue As Long) As String

        ReadOnly Property FullReplaceDelegate() As delegateFullReplace

        ReadOnly Property ValueReplaceDelegate() As delegateValueReplace
        ReadOnly Property RawDataString() As String
        Property PrintRawData() As Boolean
        Property RawDataDelimiter() As String
        Property RawDataPrefix() As String
        Property HexOutput() As Boolean
        Property Length() As Integer
        Property Signed() As Boolean

        '' Ziel the Grid should display the elements in an sorted way
        '' therefore this field is used to represent the "sorting parameter"
        '' not used now in GUI Grid
        Property SortingField() As Object

    End Interface

End Namespace
