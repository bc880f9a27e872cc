' Empty subclass of clsTestObject, constructible only without arguments since constructors aren't
' inherited.
Namespace Utilities
Public Class clsTestObjectSub
    Inherits clsTestObject

End Class
End Namespace
