' Holds a string and an integer behind two read-write properties, with a constructor for each
' combination of them. Constructors not given an integer leave it 0, and the integer-only one
' leaves the string Nothing rather than empty.
Namespace Utilities
Public Class clsTestObject

    Private strTest As String
    Private intTest As Integer

    Public Sub New()
        strTest = ""
    End Sub

    Public Sub New(ByVal str As String)
        strTest = str
    End Sub
    Public Sub New(ByVal str As String, ByVal inte As Integer)
        strTest = str
        intTest = inte
    End Sub
    Public Sub New(ByVal inte As Integer)
        intTest = inte
    End Sub

    Public Property testString() As String
        Get
            Return strTest
        End Get
        Set(value As String)
            strTest = value
        End Set
    End Property

    Public Property testInteger() As Integer
        Get
            Return intTest
        End Get
        Set(value As Integer)
            intTest = value
        End Set
    End Property

End Class
End Namespace
