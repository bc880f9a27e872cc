' Caches one value per key so that each key's factory runs at most once, even when several threads
' ask for a new key together. ConcurrentDictionary may build more than one Lazy wrapper in a race,
' but only the stored wrapper is ever evaluated.
Imports System.Collections.Concurrent
Imports System.Threading

Namespace GarroVik.Communication.Utilities
Public Class LazyConcurrentDictionary(Of TKey, TValue)
    Private concurrentDictionary As ConcurrentDictionary(Of TKey, Lazy(Of TValue))

    Public Sub New()
        concurrentDictionary = New ConcurrentDictionary(Of TKey, Lazy(Of TValue))()
    End Sub

    Public Overloads Function GetOrAdd(ByVal key As TKey, ByVal valueFactory As Func(Of TKey, TValue)) As TValue
        ' Lazy caches an exception thrown by the factory, so later calls for that key rethrow it
        ' instead of retrying.
        Return concurrentDictionary.GetOrAdd(key, Function(k) New Lazy(Of TValue)(Function()
                                                                                      Return valueFactory(k)
                                                                                  End Function, LazyThreadSafetyMode.ExecutionAndPublication)).Value
    End Function
End Class
End Namespace
