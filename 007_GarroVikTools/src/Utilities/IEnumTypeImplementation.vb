Namespace Utilities

''' <summary>
''' Implemented by the extensible "enum" classes (clsByteEnumImplementationExample*): sets up the
''' shared clsEnumBaseTypeHelper that holds the members.
''' </summary>
Public Interface IEnumTypeImplementation
    Sub InitEnumBaseTypeHelper()
End Interface

End Namespace
