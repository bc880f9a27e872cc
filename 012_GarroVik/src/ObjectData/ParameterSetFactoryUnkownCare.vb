Namespace ObjectData

Public Class ParameterSetFactoryUnkownCare
    Inherits MotherParameterSet

    Public Sub New()
        ' Passes the care platform type (HOME_CARE_PLATFORM) to the base set and adds nothing else.
        MyBase.New(Global.GarroVik.FlashTool.DataTypes.EFWPlatformType.HOME_CARE_PLATFORM)
    End Sub
End Class
End Namespace
