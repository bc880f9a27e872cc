Imports GarroVik

''' <summary>The LOGIClink JSON parameter description becomes parameters and groups.</summary>
Public Class LOGIClinkTests

    ''' <summary>
    ''' Two groups are described. In Motor, field MaxSpeed (UUID 11) has the range 5 to 900 mm. In
    ''' ACL, the parameter names ACLfieldUUID 50 and holds a 6-bit field with UUID 51.
    ''' </summary>
    Private Const C_JSON As String = "{""Product"": ""LL"", ""JSONStructureVersion"": ""0.0.1"", ""ParameterVersion"": ""1.0"", ""Groups"": [" &
        "{""GroupName"": ""Motor"", ""Parameters"": [{""ParameterDescription"": ""Speed"", ""SizeInBytes"": 2, ""RuntimeParameterID"": 1, ""SystemParameterID"": 2, ""prodParameterID"": 3, ""ACLfieldUUID"": 0, " &
        """Subgroups"": [{""SubgroupDescription"": ""Speed"", ""Fields"": [{""Name"": ""MaxSpeed"", ""UUID"": 11, ""SizeInStructureInBytes"": 2, ""OffsetInStructureInBytes"": 0, " &
        """FieldDescription"": {""Type"": ""Numeric range"", ""ActualSizeInBits"": 16, ""BitOffset"": 0, ""Units"": ""mm"", ""AllowedRanges"": [{""Min"": 5, ""Max"": 900}]}}]}]}]}, " &
        "{""GroupName"": ""ACL"", ""Parameters"": [{""ParameterDescription"": ""ACL"", ""SizeInBytes"": 1, ""RuntimeParameterID"": 4, ""SystemParameterID"": 5, ""prodParameterID"": 6, ""ACLfieldUUID"": 50, " &
        """Subgroups"": [{""SubgroupDescription"": ""Rights"", ""Fields"": [{""Name"": ""ACL_Motor"", ""UUID"": 51, ""SizeInStructureInBytes"": 1, ""OffsetInStructureInBytes"": 0, " &
        """FieldDescription"": {""Type"": ""Numeric range"", ""ActualSizeInBits"": 6, ""BitOffset"": 0}}]}]}]}]}"

    <Fact>
    Public Sub JsonDescriptionBecomesParametersAndWrongVersionsAreRefused()
        ' The first argument returns its second parameter unchanged. The Version passed in is the
        ' one the collection reports as its config version.
        Dim oCollection As New LogicLinkParameterCollection(Function(s, d) d, New Version(1, 0))
        Dim enLayer = Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER
        ' CreateParameters returns 0 on success.
        Assert.Equal(0, oCollection.CreateParameters(C_JSON, enLayer))
        ' Parameters are keyed by the field UUID, so 11 finds MaxSpeed.
        Dim oParameter = oCollection.ParameterDictionary(11)
        Assert.Equal("MaxSpeed", oParameter.ParameterName)
        Assert.Equal(5.0, CDbl(oParameter.MinValue))
        Assert.Equal(900.0, CDbl(oParameter.MaxValue))
        Assert.Equal("mm", oParameter.Unit)

        Dim oOther As New LogicLinkParameterCollection(Function(s, d) d, New Version(1, 0))
        ' "0.0.1" occurs only as JSONStructureVersion, so this replace changes only that version.
        ' A structure version of 9.0.0 is refused with -1.
        Assert.Equal(-1, oOther.CreateParameters(C_JSON.Replace("0.0.1", "9.0.0"), enLayer))
        ' Turning the Groups array into an object makes the description unreadable, which gives -2
        ' rather than the version error.
        Assert.Equal(-2, oOther.CreateParameters(C_JSON.Replace("""Groups"": [", """Groups"": {"), enLayer))
    End Sub

    <Fact>
    Public Sub JsonDescriptionWithoutACLGroupBecomesParameters()
        Dim oCollection As New LogicLinkParameterCollection(Function(s, d) d, New Version(1, 0))
        ' The text is cut just before the ACL group, and "]}" closes the Groups array and the
        ' root. That leaves valid JSON with the Motor group only.
        Dim sJSON As String = C_JSON.Substring(0, C_JSON.IndexOf(", {""GroupName"": ""ACL""")) & "]}"
        Assert.Equal(0, oCollection.CreateParameters(sJSON, Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER))
        Assert.Equal("MaxSpeed", oCollection.ParameterDictionary(11).ParameterName)
    End Sub

    <Fact>
    Public Sub EnumFieldKeepsItsAllowedValuesBesideEmptyAllowedFlags()
        Dim oCollection As New LogicLinkParameterCollection(Function(s, d) d, New Version(1, 0))
        ' MaxSpeed becomes a flags type with two allowed values, and AllowedFlags is null.
        Dim sJSON As String = C_JSON.Replace("""Type"": ""Numeric range"", ""ActualSizeInBits"": 16", "" &
            """Type"": ""Numeric flags"", ""AllowedValues"": [{""Value"": 1, ""Name"": ""SPEED_SLOW""}, {""Value"": 2, ""Name"": ""SPEED_FAST""}], ""AllowedFlags"": null, ""ActualSizeInBits"": 16")
        Assert.Equal(0, oCollection.CreateParameters(sJSON, Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER))
        Dim oParameter = oCollection.ParameterDictionary(11)
        ' The allowed values turn on UseEnum, while the null flags list leaves UseEnumFlags off.
        Assert.True(oParameter.UseEnum)
        Assert.False(oParameter.UseEnumFlags)
        Assert.NotNull(oParameter.LLEnum)
    End Sub

    <Fact>
    Public Sub EnumValueWithoutEnumerationTextIsCheckedAsNumber()
        Dim oEnum As New ObjectData.LogicLinkParameter With {.UseEnum = True}
        ' No LLEnum is set, yet "0" is accepted as a number and read back unchanged, for both the
        ' enum and the flags variant.
        oEnum.Value = "0"
        Assert.Equal("0", oEnum.Value)
        Dim oFlags As New ObjectData.LogicLinkParameter With {.UseEnumFlags = True}
        oFlags.Value = "0"
        Assert.Equal("0", oFlags.Value)
    End Sub

    <Fact>
    Public Sub ParameterSetSavedAsLLPFileLoadsBack()
        Dim oCollection As New LogicLinkParameterCollection(Function(s, d) d, New Version(1, 2))
        Dim enLayer = Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER
        Assert.Equal(0, oCollection.CreateParameters(C_JSON, enLayer))
        Dim oHandler As New SQLDBXMLStore.clsXmlZipFileHandler(New clsSessionData())
        Dim strPath = Path.Combine(Path.GetTempPath(), "garrovik012_" & Guid.NewGuid().ToString("N") & ".llp")
        ' GetSaveSet gathers the parameters of the given layer for saving as an LLP file.
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveLLPLOGIClinkParameterFile(strPath, oCollection.GetSaveSet(enLayer)))

        Dim oBack As ObjectData.LOGIClinkLLParameterDefinition = Nothing
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadLLPLOGIClinkParameterFile(strPath, oBack))
        ' The collection's Version 1.2 and the parameter layer are both stored in the file and
        ' read back.
        Assert.Equal(New Version(1, 2), oBack.Version)
        Assert.Equal(enLayer, oBack.Parameter_Layer)
        Assert.Contains(oBack.Parameters, Function(p) p.UUID = 11 AndAlso p.ParameterName = "MaxSpeed")
        ' The collection starts at version 0.0. SetLoadSet returns True and takes over the file's
        ' version, so ConfigVersion reads 1.2 afterwards.
        Dim oLoaded As New LogicLinkParameterCollection(Function(s, d) d, New Version(0, 0))
        Assert.True(oLoaded.SetLoadSet(oBack))
        Assert.Equal(New Version(1, 2), oLoaded.ConfigVersion)
    End Sub

End Class
