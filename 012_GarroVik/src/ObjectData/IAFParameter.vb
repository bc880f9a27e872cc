' Exposes a parameter's ID, name, verification mode and write-protection setting, all read-write.
Namespace ObjectData
    Public Interface IAFParameter

        Property ID() As Integer
        Property Name() As String
        Property Verify() As EnumVerify
        Property WriteProtectionEnum() As GarroVik.ObjectData.EnumWriteProtection

    End Interface
End Namespace
