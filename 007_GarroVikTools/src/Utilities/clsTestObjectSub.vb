Namespace Utilities

    ''' <summary>
    ''' Dies ist ein Beispiel-TestObject
    ''' </summary>
    Public Class clsTestObjectSub
        Inherits clsTestObject

#Region "Declarations"

#End Region

#Region "Konstruktor / Destruktor"
#End Region


#Region "Public Methods"
#End Region

    End Class
End Namespace
