Imports System.Runtime.InteropServices

Namespace Utilities

''' <summary>
''' The COM IDispatch interface, as far as clsCOMHelper reads it (the type information). The
''' methods stand in vtable order.
''' </summary>
<ComImport(), Guid("00020400-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IDispatch
    <PreserveSig()> Function GetTypeInfoCount(ByRef Count As Integer) As Integer
    <PreserveSig()> Function GetTypeInfo(ByVal iTInfo As Integer, ByVal lcid As Integer, ByRef typeInfo As ComTypes.ITypeInfo) As Integer
End Interface

End Namespace
