' Holds a string and an integer, which the four constructors set in different combinations and two
' read-write properties expose.
Namespace Utilities

    ''' <summary>
    ''' Dies ist ein Beispiel-TestObject
    ''' </summary>
    Public Class clsTestObject

#Region "Declarations"

        Private strTest As String
        Private intTest As Integer

#End Region

#Region "Konstruktor / Destruktor"

        Sub New()
            Me.strTest = ""
        End Sub

        Sub New(ByVal str As String)
            Me.strTest = str
        End Sub

        Sub New(ByVal str As String, ByVal inte As Integer)
            Me.strTest = str
            Me.intTest = inte
        End Sub

        ''' <summary>
        ''' Leaves strTest as Nothing, while the parameterless constructor sets it to an empty
        ''' string. intTest stays 0 in every constructor that does not receive it.
        ''' </summary>
        Sub New(ByVal inte As Integer)
            Me.intTest = inte
        End Sub

#End Region


#Region "Properties"

        Public Property testString() As String
            Get
                Return Me.strTest
            End Get
            Set(ByVal value As String)
                Me.strTest = value
            End Set
        End Property

        Public Property testInteger() As Integer
            Get
                Return Me.intTest
            End Get
            Set(ByVal value As Integer)
                Me.intTest = value
            End Set
        End Property

#End Region

    End Class
End Namespace
