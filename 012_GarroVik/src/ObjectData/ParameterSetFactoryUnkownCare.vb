Namespace ObjectData

Public Class ParameterSetFactoryUnkownCare
    Inherits MotherParameterSet

    Public Sub New()
        ' Passes the UnkownCare platform type to the base set and adds nothing else.
        MyBase.New(Communication.Communication.EnumFWPlatformType.UnkownCare)
    End Sub
End Class
End Namespace
