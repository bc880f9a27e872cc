Imports System.IO

Imports System.Threading
Imports GarroVik.Tools2

''' <summary>
''' Shared helpers that fill a clsSoftwareActivation either with fixed values or from a zipped
''' license.xml in the startup folder, and that write, rename or migrate those files. Two file forms
''' exist side by side: license.ldc, read and written through the encrypted zip calls, and
''' license.ldl, through the plain ones. When both are present, the .ldc file is the one that gets
''' loaded.
''' </summary>
Public Class LFHandling

    ''' <summary>
    ''' Public entry point. bInternal skips all file reading. oAppMode is ByRef: in internal light
    ''' mode it is overwritten. In file mode it changes only when the file verifies and contains a
    ''' ProductID node. The result is whatever the chosen loader returns.
    ''' </summary>
    Public Shared Function loadLicense(ByVal oSoftwareActivation As clsSoftwareActivation, ByRef oAppMode As enLDProducts, Optional ByVal bInternal As Boolean = False, Optional ByVal bTrust As Boolean = False, Optional ByVal bUseTPKCheck As Boolean = False, Optional ByVal strTPKH As String = "", Optional ByVal strTPK As String = "", Optional ByVal bUseCTLightMode As Boolean = False) As Boolean
        Dim bReturn As Boolean
        If bInternal Then


            If bUseCTLightMode Then
                ' The mode is the sum of these two enum members, and the same sum is passed to the
                ' loader so the caller and the activation object agree.
                oAppMode = enLDProducts.FirmwareCommonTask + enLDProducts.ProductID_Legacy_FirmwareCommonTask
                bReturn = loadInternalLicense(oSoftwareActivation, enLDProducts.FirmwareCommonTask + enLDProducts.ProductID_Legacy_FirmwareCommonTask)
            Else
                bReturn = loadInternalLicense(oSoftwareActivation, oAppMode)
            End If
        Else
            ' Resolves to the private overload without a path, which picks license.ldc or
            ' license.ldl by itself and forwards the trust and TPK options.
            bReturn = loadLicenseFile(oSoftwareActivation, oAppMode, bTrust, bUseTPKCheck, strTPKH, strTPK)
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Marks the activation as valid without reading any file, taking only the customer key from
    ''' oCustomer and fixing the product and keys.
    ''' </summary>
    Private Shared Function loadAutoFlasherLicense(ByVal oCustomer As ObjectData.clsCustomer, ByVal oSoftwareActivation As clsSoftwareActivation) As Boolean
        oSoftwareActivation.IsActivated = True
        oSoftwareActivation.ProductIDEn = enLDProducts.SWFlashing_UPDCON_2_0
        oSoftwareActivation.CustomerKey = oCustomer.CustomerKey
        oSoftwareActivation.ProductKey = "NONE"
        oSoftwareActivation.ActivationKey = ""



        Return True


    End Function


    ''' <summary>
    ''' Always succeeds and reads no file. When no mode is passed, the product defaults to
    ''' AllSystems.
    ''' </summary>
    Private Shared Function loadInternalLicense(ByVal oSoftwareActivation As clsSoftwareActivation, Optional ByVal oAppProdMode As enLDProducts = enLDProducts.AllSystems) As Boolean
        oSoftwareActivation.IsActivated = True
        oSoftwareActivation.ProductIDEn = oAppProdMode
        oSoftwareActivation.CustomerKey = "FFFF"
        oSoftwareActivation.ProductKey = "ONLY FOR INTERNAL USE"
        oSoftwareActivation.ActivationKey = ""
        Return True
    End Function

    ''' <summary>
    ''' Public overload for an explicit path. The format follows the extension, ignoring case:
    ''' "LICENSE.LDL" is read as the plain zip, while any other ending, including ".ldc", is read as
    ''' encrypted. The TPK checks cannot be enabled through this overload.
    ''' </summary>
    Public Shared Function loadLicenseFile(ByVal sLicenseFilePath As String, ByVal oSoftwareActivation As clsSoftwareActivation, ByRef oAppMode As enLDProducts, Optional ByVal bTrust As Boolean = False) As Boolean
        Dim bNewFF As Boolean = True
        If sLicenseFilePath.ToLower.EndsWith("ldl".ToLower) Then
            bNewFF = False
        End If
        Return loadLicenseFile(oSoftwareActivation, sLicenseFilePath, oAppMode, bNewFF, bTrust)
    End Function

    ''' <summary>
    ''' Prefers the encrypted license.ldc whenever it exists, so a stale license.ldl next to it is
    ''' ignored.
    ''' </summary>
    Private Shared Function loadLicenseFile(ByVal oSoftwareActivation As clsSoftwareActivation, ByRef oAppMode As enLDProducts, Optional ByVal bTrust As Boolean = False, Optional ByVal bUseTPKCheck As Boolean = False, Optional ByVal strTPKH As String = "", Optional ByVal strTPK As String = "") As Boolean
        If checkNewLicenseFileAvailable() Then
            Return loadLicenseFile(oSoftwareActivation, Utilities.clsSysInfo.GetStartupPath(True) & "license.ldc", oAppMode, True, bTrust, bUseTPKCheck, strTPKH, strTPK)
        Else
            Return loadLicenseFile(oSoftwareActivation, Utilities.clsSysInfo.GetStartupPath(True) & "license.ldl", oAppMode, False, bTrust, bUseTPKCheck, strTPKH, strTPK)
        End If

    End Function

    ''' <summary>
    ''' Reads the plain license.ldl even when license.ldc exists; renewLicense relies on this to
    ''' migrate the old form.
    ''' </summary>
    Private Shared Function loadOldLicenseFile(ByVal oSoftwareActivation As clsSoftwareActivation, ByRef oAppMode As enLDProducts, Optional ByVal bTrust As Boolean = False) As Boolean
        Return loadLicenseFile(oSoftwareActivation, Utilities.clsSysInfo.GetStartupPath(True) & "license.ldl", oAppMode, False, bTrust)
    End Function

    ''' <summary>
    ''' Core reader. It returns False when the zip read fails, the root node is missing or
    ''' HardwareID is missing. Once the XML has been read it returns True even if verification
    ''' failed, so callers must look at IsActivated. Checks run in this order: trust flag, hardware
    ''' ID, fingerprint, TPKH hash, then TPK prefix. Each later stage runs only if the earlier ones
    ''' left bSuccess False.
    ''' </summary>
    Private Shared Function loadLicenseFile(ByVal oSoftwareActivation As clsSoftwareActivation, ByVal sLicenseFilePath As String, ByRef oAppMode As enLDProducts, Optional ByVal bNewFF As Boolean = True, Optional ByVal bTrust As Boolean = False, Optional ByVal bUseTPKCheck As Boolean = False, Optional ByVal strTPKH As String = "", Optional ByVal strTPK As String = "") As Boolean
        Dim bReturn As Boolean



        Dim sLicenseContent As String = ""
        Dim oCommError As enCommunicationErrors = -255
        If bNewFF Then
            ' Both branches read the zip entry named license.xml into sLicenseContent; only the
            ' encryption mode differs.
            oCommError = ObjectData.clsFileTypes.loadZipFileToString(ObjectData.clsFileTypes.EnumEncr.Encr, sLicenseContent, sLicenseFilePath, "license.xml")
        Else
            oCommError = ObjectData.clsFileTypes.loadZipFileToString(sLicenseContent, sLicenseFilePath, "license.xml")
        End If

        If oCommError <> enCommunicationErrors.NoError Then
            Return False
        Else

            Dim oXML As New Xml.XmlDocument
            ' LoadXml throws on malformed content. Nothing here catches it, so the exception
            ' reaches the caller instead of a False result.
            oXML.LoadXml(sLicenseContent)


            ' A bare name selects a child of the document, so the root element itself must be
            ' ApplicationLicenseFile.
            Dim oXMLSysNode As Xml.XmlNode = oXML.SelectSingleNode("ApplicationLicenseFile")
            If oXMLSysNode Is Nothing Then
                oSoftwareActivation.IsActivated = False
                Return False
            Else





                Dim oXMLSysSubNode As Xml.XmlNode = oXMLSysNode.SelectSingleNode("HardwareID")
                If Not oXMLSysSubNode Is Nothing Then
                    Dim strNodeValue As String = oXMLSysSubNode.InnerText

                    ' "XXXX" marks that no local hardware ID was picked for the file version; the
                    ' fallback block below keys off this marker.
                    Dim sSysComputerName As String = "XXXX"
                    Dim oS As DateTime = Date.Now
                    oXMLSysSubNode = oXMLSysNode.SelectSingleNode("LicenseVersion")
                    If Not oXMLSysSubNode Is Nothing Then
                        Try
                            ' Non-numeric text makes CInt throw and falls back to NotSupported. A
                            ' numeric value that matches no listed member passes through and lands
                            ' in Case Else.
                            oSoftwareActivation.FileLicenseVersion = CInt(oXMLSysSubNode.InnerText)
                        Catch ex As Exception
                            oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.NotSupported
                        End Try
                    Else
                        oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.NotSupported
                    End If


                    ' Chooses which form of the local hardware ID to compare with the file's
                    ' HardwareID. NotSupported, including a missing or unparsable LicenseVersion,
                    ' compares against the old format.
                    Select Case oSoftwareActivation.FileLicenseVersion
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_7
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V7.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_6
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V6.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_5
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V5.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_4
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V4.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_3
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V3.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_2
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V2.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.Version_1
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_V1.ToString
                        Case clsSoftwareActivation.enLicenseFileVersionEnum.NotSupported
                            sSysComputerName = oSoftwareActivation.LocalHardwareID_OldFormat.ToString
                        Case Else
                            sSysComputerName = "XXXX"
                    End Select

                    Dim bSuccess As Boolean = False
                    'MODIFICATION 11.03.2020
                    If bTrust Then
                        ' With bTrust, the hardware, fingerprint and key checks are all skipped,
                        ' and the file is accepted as long as its HardwareID node exists.
                        bSuccess = True
                    Else
                        ' The comparison ignores case because both sides are upper-cased.
                        If strNodeValue.ToUpper.Equals(sSysComputerName.ToUpper) Then
                            bSuccess = True
                        Else
                            'Due to hardware change, now the software must try to check with older versions in order not to lock the customer out...
                            If sSysComputerName.ToUpper = "XXXX" Then
                                ' These eight blocks run only while sSysComputerName is still
                                ' "XXXX", that is, only when the version hit Case Else. In that
                                ' case the file's ID is tried against every local form from V7
                                ' down to OldFormat, and any match succeeds.
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V7.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If

                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V6.ToString.ToUpper) Then
                                    bSuccess = True
                                End If

                            End If

                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V5.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If

                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V4.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If
                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V3.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If

                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V2.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If

                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V1.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If

                            If sSysComputerName.ToUpper = "XXXX" Then
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_OldFormat.ToString.ToUpper) Then
                                    bSuccess = True
                                End If
                            End If
                            'OP Ticket 2.0 - LDWindows 1.18 / CT Light 1.1 & BACKWARD COMPATIBILITY
                            If Not bSuccess Then
                                ' Whatever the file version, a failed match gets one more try
                                ' against the V3 ID. For example, a Version_5 file whose ID
                                ' differs from the V5 form but equals the V3 form is accepted.
                                If strNodeValue.ToUpper.Equals(oSoftwareActivation.LocalHardwareID_V3.ToString.ToUpper) Then
                                    bSuccess = True
                                Else
                                    bSuccess = False

                                End If
                            End If
                        End If

                    End If


                    If Not bSuccess Then
                        ' The fingerprint fallback applies only to file versions 3 through 7.
                        ' Version 1, version 2, NotSupported and unknown versions go straight on
                        ' to the TPK checks.
                        If oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.Version_3 OrElse
                            oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.Version_4 OrElse
                            oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.Version_5 OrElse
                            oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.Version_6 OrElse
                            oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.Version_7 Then
                            Try
                                oXMLSysSubNode = oXMLSysNode.SelectSingleNode("Finger")
                                If Not oXMLSysSubNode Is Nothing Then
                                    Dim strNodeValueFin As String = oXMLSysSubNode.InnerText
                                    ' Tries the file's own version first, then V7 down to V3. The
                                    ' first True result stops the chain, because every later call
                                    ' is guarded by Not bSuccess.
                                    bSuccess = oSoftwareActivation.checkFinger(oSoftwareActivation.FileLicenseVersion, strNodeValueFin)
                                    If Not bSuccess Then
                                        bSuccess = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.Version_7, strNodeValueFin)
                                    End If
                                    If Not bSuccess Then
                                        bSuccess = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.Version_6, strNodeValueFin)
                                    End If
                                    If Not bSuccess Then
                                        bSuccess = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.Version_5, strNodeValueFin)
                                    End If
                                    If Not bSuccess Then
                                        bSuccess = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.Version_4, strNodeValueFin)
                                    End If
                                    If Not bSuccess Then
                                        bSuccess = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.Version_3, strNodeValueFin)
                                    End If
                                End If


                            Catch ex As Exception
                            End Try
                        End If
                    End If

                    ' TPKH check: strTPKH must equal the MD5 of the file's CustomerKey joined with
                    ' ProductID in hex. For example, with CustomerKey "AB12" and ProductID 300,
                    ' the hash is taken over "AB1212C". Equals is an ordinal, case-sensitive
                    ' comparison, so the caller's hash must match getMD5Hash's output exactly.
                    If Not bSuccess And bUseTPKCheck Then
                        Try
                            If strTPKH <> "" Then
                                ' Placeholders used when a node is missing, so the hash is still
                                ' computed but over text that does not come from the file.
                                Dim strCustomerK As String = "NONE"
                                Dim strProdKId As String = "N/A"

                                oXMLSysSubNode = oXMLSysNode.SelectSingleNode("CustomerKey")
                                If Not oXMLSysSubNode Is Nothing Then
                                    strCustomerK = oXMLSysSubNode.InnerText

                                End If


                                oXMLSysSubNode = oXMLSysNode.SelectSingleNode("ProductID")
                                If Not oXMLSysSubNode Is Nothing Then
                                    strProdKId = oXMLSysSubNode.InnerText
                                    Try
                                        Dim iProdID As Integer = CInt(strProdKId)
                                        ' Hex is upper-case and unpadded: 300 becomes "12C".
                                        ' Non-numeric text becomes "ERR".
                                        strProdKId = iProdID.ToString("X")
                                    Catch ex As Exception
                                        strProdKId = "ERR"
                                    End Try

                                End If

                                bSuccess = strTPKH.Equals(Utilities.clsCryptor.getMD5Hash(strCustomerK + strProdKId))
                            End If
                        Catch ex As Exception
                            bSuccess = False
                        End Try
                    End If

                    If Not bSuccess And bUseTPKCheck Then
                        Try
                            ' strTPK carries the customer key in characters 1 to 4 and the product
                            ' ID in hex in characters 5 to 8. For example, "K1K21234" matches
                            ' CustomerKey "K1K2" with ProductID 4660, which is hex "1234". Strings
                            ' shorter than 8 characters skip this check.
                            If strTPK <> "" AndAlso strTPK.Length >= 8 Then
                                Dim strLicCustomerKey As String = strTPK.Substring(0, 4)
                                Dim strLicProductId As String = strTPK.Substring(4, 4)
                                Dim strCustomerK As String = "NONE"
                                Dim strProdKId As String = "N/A"

                                oXMLSysSubNode = oXMLSysNode.SelectSingleNode("CustomerKey")
                                If Not oXMLSysSubNode Is Nothing Then
                                    strCustomerK = oXMLSysSubNode.InnerText
                                End If


                                oXMLSysSubNode = oXMLSysNode.SelectSingleNode("ProductID")
                                If Not oXMLSysSubNode Is Nothing Then
                                    strProdKId = oXMLSysSubNode.InnerText
                                    Try
                                        Dim iProdID As Integer = CInt(strProdKId)
                                        strProdKId = iProdID.ToString("X")
                                    Catch ex As Exception
                                        strProdKId = "ERR"
                                    End Try

                                End If

                                ' Both parts are compared exactly, including length, so a
                                ' ProductID whose hex form is not four characters long (300 gives
                                ' "12C") can never match the four-character slice.
                                bSuccess = (strLicCustomerKey.Equals(strCustomerK) AndAlso strLicProductId.Equals(strProdKId))
                            End If
                        Catch ex As Exception
                            bSuccess = False
                        End Try
                    End If

                    ' Only a verified file copies its keys into the activation object; on failure
                    ' those properties keep their previous values.
                    If bSuccess Then
                        Dim oXMLSysSubNode3 As Xml.XmlNode = oXMLSysNode.SelectSingleNode("CustomerKey")
                        If Not oXMLSysSubNode3 Is Nothing Then
                            Dim sCustomerKey As String = oXMLSysSubNode3.InnerText
                            oSoftwareActivation.CustomerKey = sCustomerKey
                        End If

                        oXMLSysSubNode3 = oXMLSysNode.SelectSingleNode("ProductKey")
                        If Not oXMLSysSubNode3 Is Nothing Then
                            Dim strProductKey As String = oXMLSysSubNode3.InnerText
                            oSoftwareActivation.ProductKey = strProductKey
                        End If

                        oXMLSysSubNode3 = oXMLSysNode.SelectSingleNode("ActivationKey")
                        If Not oXMLSysSubNode3 Is Nothing Then
                            Dim strActivationKey As String = oXMLSysSubNode3.InnerText
                            oSoftwareActivation.ActivationKey = strActivationKey
                        End If

                        oXMLSysSubNode3 = oXMLSysNode.SelectSingleNode("RequestKey")
                        If Not oXMLSysSubNode3 Is Nothing Then
                            Dim strRequestKey As String = oXMLSysSubNode3.InnerText
                        End If


                        oXMLSysSubNode3 = oXMLSysNode.SelectSingleNode("ProductID")
                        If Not oXMLSysSubNode3 Is Nothing Then
                            Dim strProductID As String = oXMLSysSubNode3.InnerText
                            Try
                                ' The ProductID integer is cast straight to the enum, and the
                                ' value flows back through the ByRef oAppMode to loadLicense's
                                ' caller. Non-numeric text falls back to the same mode sum used in
                                ' internal light mode.
                                oAppMode = CType(CInt(strProductID), enLDProducts)
                            Catch ex As Exception
                                oAppMode = enLDProducts.FirmwareCommonTask + enLDProducts.ProductID_Legacy_FirmwareCommonTask
                            End Try
                            oSoftwareActivation.ProductIDEn = oAppMode
                        End If


                        Dim strNewProdKeyCust As String = ""
                        Dim strNewProdKeyPrd As String = ""


                        ' checkProductKey validates the stored ProductKey and reports the customer
                        ' and product parts it decoded through the two ByRef strings.
                        If oSoftwareActivation.checkProductKey(oSoftwareActivation.ProductKey, strNewProdKeyCust, strNewProdKeyPrd) Then

                        Else
                            ' When checkProductKey returns False, the license is still accepted
                            ' unless both the decoded customer part differs from CustomerKey and
                            ' the decoded product part differs from ProductID in hex.
                            If Not strNewProdKeyCust.Equals(oSoftwareActivation.CustomerKey) And Not strNewProdKeyPrd.Equals(oSoftwareActivation.ProductID.ToString("X")) Then
                                bSuccess = False
                            End If


                        End If

                        ' IsActivated is only ever raised on this path, never lowered, so a failed
                        ' check leaves whatever value the object already had.
                        If bSuccess Then
                            oSoftwareActivation.IsActivated = True
                        End If
                    End If


                    ' ActivationDate is read whether or not verification succeeded. CDate parses
                    ' with the current culture, and text it cannot parse is silently ignored.
                    oXMLSysSubNode = oXMLSysNode.SelectSingleNode("ActivationDate")
                    If Not oXMLSysSubNode Is Nothing Then
                        Dim strActivationDate As String = oXMLSysSubNode.InnerText
                        Try
                            Dim dActivationDate As Date = CDate(strActivationDate)
                            oSoftwareActivation.ActivationDate = dActivationDate


                        Catch ex As Exception

                        End Try
                    End If
                Else
                    oSoftwareActivation.IsActivated = False
                    Return False
                End If

            End If

        End If
        ' Always True at this point, because a failed zip read already returned False above.
        Return (oCommError = enCommunicationErrors.NoError)
    End Function

    ''' <summary>
    ''' The argument sets only the suffix of the new name; the file moved is always license.ldl.
    ''' When no such file exists, the function returns True without doing anything.
    ''' </summary>
    Public Shared Function renameLicenseFile(Optional ByVal sFileExtension As String = "ldl") As Boolean
        Dim sLicFilePath As String = Utilities.clsSysInfo.GetStartupPath(True) & "license.ldl"
        Dim fI As New FileInfo(sLicFilePath)
        Dim bRet As Boolean = True
        If fI.Exists Then
            Try
                ' The new name is "license.ldl_" followed by a yyyyMMdd-HHmmss timestamp, a dot
                ' and the given extension, in the same startup folder.
                Dim sNewFileName As String = Utilities.clsSysInfo.GetStartupPath(True) & fI.Name + "_" + Now.ToString("yyyyMMdd-HHmmss") + "." + sFileExtension
                fI.MoveTo(sNewFileName)
            Catch ex As Exception
                bRet = False
            End Try

        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Only the existence of license.ldc is tested, not whether its contents are readable or valid.
    ''' </summary>
    Public Shared Function checkNewLicenseFileAvailable() As Boolean
        Return My.Computer.FileSystem.FileExists(Utilities.clsSysInfo.GetStartupPath(True) & "license.ldc")
    End Function

    ''' <summary>
    ''' Migrates an old license.ldl to license.ldc. This happens only when the old file exists and
    ''' the new one does not; otherwise it returns False and changes nothing. The old file is left
    ''' in place afterwards.
    ''' </summary>
    Public Shared Function renewLicense() As Boolean
        Dim bRet As Boolean = False
        Try

            Dim sLicFileName As String = Utilities.clsSysInfo.GetStartupPath(True) & "license.ldl"
            Dim sLicFileNameNew As String = Utilities.clsSysInfo.GetStartupPath(True) & "license.ldc"
            Dim fI As New FileInfo(sLicFileName)
            Dim fINew As New FileInfo(sLicFileNameNew)
            If fI.Exists And Not fINew.Exists Then


                ' A seed value only, since loadOldLicenseFile replaces it when the file carries a
                ' ProductID.
                Dim oAppMode As enLDProducts = enLDProducts.FirmwareCommonTask + enLDProducts.ProductID_Legacy_FirmwareCommonTask

                Dim oSA As New clsSoftwareActivation
                ' loadOldLicenseFile can return True even when verification failed, which is why
                ' IsActivated is checked separately below.
                bRet = loadOldLicenseFile(oSA, oAppMode)

                If bRet Then
                    If oSA.IsActivated Then
                        ' saveLicense's default bNewFF writes the encrypted license.ldc, which
                        ' checkNewLicenseFileAvailable will then find on later loads.
                        bRet = saveLicense(New clsSoftwareActivation(True, oSA))


                    Else
                        bRet = False
                    End If
                Else
                    bRet = False
                End If
            End If
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Writes getLicenseSaveInfo's text as license.xml inside the zip, encrypted for license.ldc or
    ''' plain for license.ldl. Any existing file of that name is cleared out of the way first.
    ''' </summary>
    Public Shared Function saveLicense(ByVal oSoftwareActivation As clsSoftwareActivation, Optional ByVal bNewFF As Boolean = True) As Boolean
        Dim sLicFileExt As String = "ldc"
        Dim sLicFileName As String = "license.ldc"
        ' The content is built before the target file is chosen, so the format flag has no effect
        ' on what is written, only on where and how it is stored.
        Dim sSavedLicFileContent As String = oSoftwareActivation.getLicenseSaveInfo()
        If Not bNewFF Then
            sLicFileExt = "ldl"
            sLicFileName = "license.ldl"
        End If

        Dim licFile As String = Utilities.clsSysInfo.GetStartupPath(True) & sLicFileName
        Dim fI As New FileInfo(licFile)

        If fI.Exists Then
            Try
                ' If deleting fails, the file is moved aside under a timestamped name. If the move
                ' also fails, the error is ignored and the write is attempted anyway.
                fI.Delete()

            Catch ex As Exception
                Try
                    File.Move(licFile, licFile + "_" + Now.ToString("yyyyMMdd-HHmmss") + "." + sLicFileExt)
                Catch ex2 As Exception

                End Try

            End Try
        End If


        Dim oCommError As enCommunicationErrors = 0

        If bNewFF Then
            oCommError = ObjectData.clsFileTypes.saveStringToZipFile(ObjectData.clsFileTypes.EnumEncr.Encr, sSavedLicFileContent, licFile, "license.xml")
        Else
            oCommError = ObjectData.clsFileTypes.saveStringToZipFile(sSavedLicFileContent, licFile, "license.xml")
        End If

        ' The result reflects only the zip write; a failed delete or move earlier does not by
        ' itself make this False.
        Return (oCommError = enCommunicationErrors.NoError)


    End Function

End Class
