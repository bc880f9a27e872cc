' Wraps a single value of T in a mutable reference object. Widening conversions in both directions
' let a Ref(Of T) and a T stand in for each other, and enumeration is passed on to the wrapped
' value when it is itself enumerable.
Imports System.Collections
Imports System.Collections.Generic

Namespace Utilities
Public Class Ref(Of T)
    Implements IEnumerable, IEnumerable(Of T)

    Public Sub New()
    End Sub
    Public Sub New(value As T)
        Me.Value = value
    End Sub
    Public Overrides Function ToString() As String
        Dim currentValue As T = Me.Value
        Return If(currentValue IsNot Nothing, currentValue.ToString, "")
    End Function
    ''' <summary>
    ''' Both enumerators throw NotImplementedException when Value is Nothing or not enumerable. The
    ''' generic one needs Value to enumerate T itself, not merely be a collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        If Me.Value IsNot Nothing AndAlso TypeOf Me.Value Is IEnumerable Then
            Return CType(CObj(Me.Value), IEnumerable).GetEnumerator
        Else
            Throw New NotImplementedException
        End If
    End Function

    Private Function GetTEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        If Me.Value IsNot Nothing AndAlso TypeOf Me.Value Is IEnumerable(Of T) Then
            Return CType(CObj(Me.Value), IEnumerable(Of T)).GetEnumerator
        Else
            Throw New NotImplementedException
        End If
    End Function

    Public Shared Widening Operator CType(r As Ref(Of T)) As T
        Return r.Value
    End Operator

    Public Shared Widening Operator CType(value As T) As Ref(Of T)
        Return New Ref(Of T)(value)
    End Operator

    Public Property Value As T
End Class
End Namespace
