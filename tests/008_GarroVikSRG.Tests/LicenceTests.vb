Imports GarroVik.SRG
Imports GarroVik.Tools2.Utilities

''' <summary>
''' The licence check of GarroVik.SRG: product and activation key rules, the licence file loader
''' and the fingerprint rules. No valid key is made here; every path ends refused.
''' </summary>
Public Class LicenceTests

    ''' <summary>
    ''' Each case is refused by a later check than the one before: the empty and 11-character keys
    ''' give -10, the non-hex G gives -20, and a well-formed 12-digit key gives -30. No request key
    ''' is stored, and checkProductKey clears both ByRef outputs, which start as x.
    ''' </summary>
    <Theory>
    <InlineData("", -10)>
    <InlineData("0123456789A", -10)>
    <InlineData("0123456789AG", -20)>
    <InlineData("000000000000", -30)>
    Public Sub RequestKeyIsOnlyMadeFromAValidProductKey(strProductKey As String, iExpected As Integer)
        Dim oSA As New clsSoftwareActivation With {.ProductKey = strProductKey}
        Assert.Equal(iExpected, oSA.calcSoftwareRequestKey())
        Assert.Equal("", oSA.RequestKey)

        Dim strCustomer As String = "x", strProduct As String = "x"
        Assert.False(oSA.checkProductKey(strProductKey, strCustomer, strProduct))
        Assert.Equal("", strCustomer)
        Assert.Equal("", strProduct)
    End Sub

    ''' <summary>
    ''' The cases are ordered by the check that refuses them: a missing request key gives -10, a
    ''' non-hex request key -20, a 7-character activation key -30, a non-hex activation key -40, and
    ''' a well-formed pair that is still refused -50.
    ''' </summary>
    <Theory>
    <InlineData("", "01234567", -10)>
    <InlineData("0123456789ABCDEX", "01234567", -20)>
    <InlineData("0123456789ABCDEF", "0123456", -30)>
    <InlineData("0123456789ABCDEF", "0123456X", -40)>
    <InlineData("0000000000000000", "01234567", -50)>
    Public Sub ActivationKeyCheckRefusesAndClearsTheActivatedState(strRequestKey As String, strActivationKey As String, iExpected As Integer)
        Dim oSA As New clsSoftwareActivation(True, "", strRequestKey) With {.ActivationKey = strActivationKey}
        Assert.Equal(iExpected, oSA.checkSoftwareActivationKey())
        Assert.False(oSA.IsActivated)
    End Sub

    ''' <summary>Writes a licence container the way LFHandling.saveLicense does, into a temp folder.</summary>
    Private Shared Function writeLicence(strXml As String, bEncrypted As Boolean) As String
        ' The extension tells the loader which form to expect: .ldc for the encrypted container
        ' and .ldl for the plain one. The XML is stored inside as license.xml.
        Dim strPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & If(bEncrypted, ".ldc", ".ldl"))
        Assert.Equal(clsZipFileHandler.enCommunicationErrors.OK, clsZipFileHandler.SaveZipFile(strXml, strPath, "license.xml", If(bEncrypted, "GarroVik.ldc", "")))
        Return strPath
    End Function

    ''' <summary>
    ''' getLicenseSaveInfo builds the licence XML from these keys, including the hardware ID and
    ''' fingerprint of this machine.
    ''' </summary>
    Private Shared Function localLicenceXml() As Xml.XmlDocument
        Dim oSA As New clsSoftwareActivation With {.ProductKey = "0123456789AB", .CustomerKey = "1234", .ActivationKey = "01234567", .RequestKey = "0123456789ABCDEF"}
        Dim oXml As New Xml.XmlDocument
        oXml.LoadXml(oSA.getLicenseSaveInfo())
        Return oXml
    End Function

    ''' <summary>
    ''' Loads into a fresh object and deletes the file in Finally, even when the loader throws.
    ''' File.Delete does not throw for a missing file, so the missing-file case works too.
    ''' </summary>
    Private Shared Function load(strPath As String, ByRef oSA As clsSoftwareActivation) As Boolean
        oSA = New clsSoftwareActivation
        Dim eMode As enLDProducts = enLDProducts.UNDEFINED
        Try
            Return LFHandling.loadLicenseFile(strPath, oSA, eMode)
        Finally
            File.Delete(strPath)
        End Try
    End Function

    <Fact>
    Public Sub LicenceOfThisMachineWithAnInvalidProductKeyIsReadButNotActivated()
        Dim oXml As Xml.XmlDocument = localLicenceXml()
        Assert.Equal("7", oXml.SelectSingleNode("//LicenseVersion").InnerText)
        Dim oSA As clsSoftwareActivation = Nothing
        For Each bEncrypted In {True, False}
            ' Both container forms load and report version 7, yet the invalid product key keeps
            ' the licence from activating.
            Assert.True(load(writeLicence(oXml.OuterXml, bEncrypted), oSA))
            Assert.Equal(clsSoftwareActivation.enLicenseFileVersionEnum.Version_7, oSA.FileLicenseVersion)
            Assert.False(oSA.IsActivated)
        Next
    End Sub

    <Fact>
    Public Sub LicenceWithAForeignHardwareIDAndFingerprintIsNotActivated()
        Dim oXml As Xml.XmlDocument = localLicenceXml()
        oXml.SelectSingleNode("//HardwareID").InnerText = "4711"
        oXml.SelectSingleNode("//Finger").InnerText = "BASE#!#BIOS#!#OS#!#GUID#!#UUID"
        Dim oSA As clsSoftwareActivation = Nothing
        Assert.True(load(writeLicence(oXml.OuterXml, True), oSA))
        Assert.False(oSA.IsActivated)
        ' A foreign hardware ID and fingerprint leave the licence loaded but inactive, and the
        ' customer key is reset to 0000 instead of the saved 1234.
        Assert.Equal("0000", oSA.CustomerKey)
    End Sub

    <Fact>
    Public Sub BrokenOrMissingLicenceFilesAreRefused()
        Dim oSA As clsSoftwareActivation = Nothing
        ' An encrypted container read as a plain one, a file that is no zip, a zip without the licence root.
        Dim strEncrypted As String = writeLicence(localLicenceXml().OuterXml, True)
        Dim strAsLdl As String = Path.ChangeExtension(strEncrypted, ".ldl")
        ' Once renamed to .ldl, the encrypted container is opened as a plain one and refused.
        File.Move(strEncrypted, strAsLdl)
        Assert.False(load(strAsLdl, oSA))
        Dim strNoZip As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ldl")
        File.WriteAllText(strNoZip, "<ApplicationLicenseFile/>")
        Assert.False(load(strNoZip, oSA))
        Assert.False(load(writeLicence("<OtherRoot><HardwareID>1</HardwareID></OtherRoot>", False), oSA))
        Assert.False(load(Path.Combine(Path.GetTempPath(), "missing-licence.ldc"), oSA))
        ' oSA here is the fresh object from the last load, the one of the missing file.
        Assert.False(oSA.IsActivated)
    End Sub

    <Fact>
    Public Sub Version7FingerprintNeedsThreeOfFiveIdentifiersOfThisMachine()
        Dim oSA As New clsSoftwareActivation
        Dim strOwn As String = localLicenceXml().SelectSingleNode("//Finger").InnerText
        Dim lstOwn As List(Of String) = strOwn.Split(New String() {"#!#"}, StringSplitOptions.None).ToList
        Assert.Equal(5, lstOwn.Count)
        ' The five identifiers are split on #!#, and iKnown counts the non-empty ones.
        Dim iKnown As Integer = lstOwn.Where(Function(s) s <> "").Count

        ' The whole fingerprint of this machine counts only where it holds three identifiers.
        Assert.Equal(iKnown >= 3, oSA.checkFinger(7, strOwn))
        ' Two identifiers of this machine in their places, three foreign ones: refused.
        Dim lstTwo As List(Of String) = lstOwn.Select(Function(s, i) "FOREIGN" & i).ToList
        ' Up to two known identifiers are copied into their own positions; the other positions
        ' keep FOREIGN followed by their index.
        For Each i In Enumerable.Range(0, 5).Where(Function(j) lstOwn(j) <> "").Take(2)
            lstTwo(i) = lstOwn(i)
        Next
        Assert.False(oSA.checkFinger(7, String.Join("#!#", lstTwo)))
        ' License versions without a fingerprint never match.
        Assert.False(oSA.checkFinger(2, strOwn))
    End Sub
End Class
