' Converts controlbox parameter data to and from a fixed-layout binary dongle image, and reads
' dongle-related ID values from the controlbox. BuildDongleData takes product, configuration
' revision, build number, displayed name, branding, file name and parameterization info from
' either the loaded parameter file or the live session. It packs them at a running offset into a
' zero-filled buffer and ends it with a CRC16. ParseDongleData first has CheckDongleDataValid
' confirm that CRC on CommData.DongleDataImage, then walks the same offsets in the same order.
' Both methods fill an SDongleData record that mirrors the fields, so any change to a field's size
' or position must be made in the builder and the parser together.
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities

Namespace CommHigh
    ''' <summary>
    ''' Class for communication handling.
    '''
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class CommBase : Implements IDisposable

        ''' <summary>
        ''' Builds the dongle image for writing. If bUseImageFile is true then the image file will be used.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info of the controlbox for which the dongler image will be created including all needed data of this controlbox in the simulation scenario.</param>
        ''' <param name="iDongleRev">The dongle revision for which the bin is built</param>
        ''' <param name="bUseImageFile">Use the image file for reading the dongle data, otherwise the session data will be used</param>
        ''' <param name="btBinaryImage">The dongle image.</param>
        ''' <returns>bool, Operation success?</returns>
        Public Function BuildDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                        iDongleRev As Integer,
                                        bUseImageFile As Boolean,
                                        ByRef btBinaryImage As Byte(),
                                        ByRef oDongleData As clsCommunicationBaseHandler.SDongleData) As Boolean
            ' Returns True only when the whole image was built. btBinaryImage is assigned only at
            ' the very end, so on any failure the caller's array stays as passed. oDongleData is
            ' always replaced and may hold the fields filled before the failure.
            Dim eIntProductType As EInternalProductType = Nothing
            Dim eIntProductVariant As EInternalProductVariant = Nothing
            Dim bSuccess As Boolean = False
            Dim iDonglesize As Integer = C_DONGLEDATASIZE_REV2
            Dim iPtr As Integer = 0
            Dim displayedCBName As String
            Dim displayedCBNameLength As Integer = 0
            Dim displayedCBNameAsByteArray As Byte()
            Dim templength As Integer
            Dim filename As String
            Dim filenameLength As Integer = 0
            Dim filenameAsByteArray As Byte()
            Dim strParametrizationUserPC As String
            Dim arParametrizationUserPC As Byte()
            Dim strParametrizationDateTime As String
            Dim arParametrizationDateTime As Byte()
            Dim filepath As String

            oDongleData = New clsCommunicationBaseHandler.SDongleData(True)

            ' The requested revision is normalised before sizing: anything above 1 becomes 1, and
            ' 1 is then stored as 0 with the revision-0 size. For example, a request for 2 yields
            ' byte 0 = 0 and a buffer of C_DONGLEDATASIZE_REV0 bytes.
            If iDongleRev > 1 Then iDongleRev = 1
            If iDongleRev = 0 Then
                iDonglesize = C_DONGLEDATASIZE_REV0
            ElseIf iDongleRev = 1 Then
                ' dongle rev1 equals dongle rev 0 
                iDonglesize = C_DONGLEDATASIZE_REV0
                iDongleRev = 0
            ElseIf iDongleRev >= 2 Then
                iDonglesize = C_DONGLEDATASIZE_REV2
            End If

            ' The buffer starts zero-filled, so skipped bytes and the unused tail of every
            ' fixed-width text field stay 0. The last two bytes are reserved for the CRC written
            ' at the end.
            Dim myCommDatatoWriter(iDonglesize - 1) As Byte
            oDongleData.DongleVersion = iDongleRev
            ' Byte 0 carries the revision, so the parser can pick the matching layout before it
            ' reads any other field.
            myCommDatatoWriter(0) = CByte(iDongleRev)
            iPtr = iPtr + 1

            Try
                Dim device As EDevice

                'Step 1 : Product
                If bUseImageFile Then
                    ' The device type comes from the same source, file or session, as the
                    ' parameter fields that follow.
                    device = XmlZipFileHandler.ParameterFile.ControlboxTypeEn
                Else
                    device = SessionData.getControlbox().DeviceTypeEn
                End If

                ' Without a product type for this device no image is produced and the method
                ' returns False. All remaining steps run inside this branch.
                If oConnectedControlboxInfo.getProductType(device, eIntProductType) Then
                    oDongleData.InternalProductType = eIntProductType
                    oDongleData.DeviceType = device
                    If iDongleRev = 0 Then
                        ' Revision 0 stores the product type in two bytes using clsConvert's
                        ' integer layout. ParseDongleData reverses this with
                        ' convertByteArray2Int32 over the same two bytes.
                        Array.Copy(clsConvert.convertInteger2ByteArray(eIntProductType, 2), 0, myCommDatatoWriter, iPtr, 2) : iPtr = iPtr + 2
                    ElseIf iDongleRev >= 1 Then
                        If Not oConnectedControlboxInfo.getProductDefaultVariant(device, eIntProductVariant) Then eIntProductVariant = 0
                        Dim bt(1) As Byte
                        bt(0) = CByte(eIntProductType And &HFF)
                        bt(1) = CByte((eIntProductType >> 8 And &HF) + ((eIntProductVariant And &HF) << 4))
                        myCommDatatoWriter(iPtr) = bt(0)
                        myCommDatatoWriter(iPtr + 1) = bt(1)
                        iPtr = iPtr + 2
                        Array.Copy(New Byte() {0}, 0, myCommDatatoWriter, iPtr, 1) : iPtr = iPtr + 1 'dongle version 2 (one byte used for something)
                    End If

                    'Step 3 : Configuration Revision
                    Dim conrev As version

                    '*** directly get information from file ***
                    If bUseImageFile Then
                        conrev = XmlZipFileHandler.ParameterFile.ConfigRevisionVersion
                    Else
                        conrev = SessionData.getFirmware().ConfigRevisionVersion
                    End If
                    oDongleData.ConfigVersion = conrev
                    ' The configuration revision takes four entries: Major, Minor, then Build
                    ' split low byte first. For example, 1.2.300 (300 = &H012C) is written as 1,
                    ' 2, &H2C, &H01. A Major or Minor above 255 makes CByte throw, which the outer
                    ' Catch turns into False.
                    Array.Copy(New Byte() {CByte(conrev.Major), CByte(conrev.Minor), CByte(conrev.Build And &HFF), CByte((conrev.Build And &HFF00) >> 8)}, 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_CONFIGREV_SIZE) : iPtr = iPtr + C_DONGLEDATA_CONFIGREV_SIZE '0.00S

                    'Step 4 : Build number
                    Dim buildnrAsInteger As Integer = 0

                    If bUseImageFile Then
                        buildnrAsInteger = XmlZipFileHandler.ParameterFile.BuildNr

                    Else
                        ' In session mode a missing active parameter set collection is not an
                        ' error; the build number falls back to 0. The name, branding and file
                        ' path steps below make the same check, each with its own default.
                        Dim objParamSetCollection As GarroVik.ObjectData.clsParameterSetCollection = SessionData.getFirmware().ActiveParameterSetCollection
                        If objParamSetCollection IsNot Nothing Then
                            buildnrAsInteger = objParamSetCollection.BuildNr
                        Else
                            buildnrAsInteger = 0
                        End If
                    End If
                    oDongleData.BuildNr = buildnrAsInteger
                    ' The build number is written with the fixed width
                    ' C_DONGLEDATA_CONFIGBUILD_SIZE in clsConvert's layout, and the parser reads
                    ' it back with the same width.
                    Array.Copy(clsConvert.convertInteger2ByteArray(buildnrAsInteger, C_DONGLEDATA_CONFIGBUILD_SIZE), 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_CONFIGBUILD_SIZE) : iPtr = iPtr + C_DONGLEDATA_CONFIGBUILD_SIZE

                    If iDongleRev >= 1 Then
                        Array.Copy(New Byte() {0}, 0, myCommDatatoWriter, iPtr, 1) : iPtr = iPtr + 1 'dongle version 2 (one byte used for something)
                    End If
                    'Step 6 : Controlbox name
                    displayedCBName = ""
                    If bUseImageFile Then
                        If XmlZipFileHandler.ParameterFile.HasDisplayedControlboxName Then
                            displayedCBName = XmlZipFileHandler.ParameterFile.DisplayedControlboxName
                        Else
                            displayedCBName = ""
                        End If
                    Else
                        Dim objParamSetCollection As GarroVik.ObjectData.clsParameterSetCollection = SessionData.getFirmware().ActiveParameterSetCollection
                        If objParamSetCollection IsNot Nothing Then
                            If objParamSetCollection.HasDisplayedControlboxName Then
                                displayedCBName = objParamSetCollection.DisplayedControlboxName
                            Else
                                displayedCBName = ""
                            End If
                        Else
                            displayedCBName = ""
                        End If
                    End If

                    ' Names longer than the field are cut, not rejected. The cut value is what
                    ' SDongleData reports, so the record matches the bytes written.
                    If displayedCBName.Length > C_DONGLEDATA_DISPLAYEDCBNAME_SIZE Then
                        displayedCBName = displayedCBName.Substring(0, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                    End If
                    oDongleData.DisplayedControlboxName = displayedCBName
                    displayedCBNameAsByteArray = New Byte(C_DONGLEDATA_DISPLAYEDCBNAME_SIZE - 1) {}
                    ' Each character is stored as its single-byte Asc code, and shorter names
                    ' leave trailing zeros that the parser trims. A character whose Asc code
                    ' exceeds 255 makes CByte throw, and the whole build then returns False.
                    For ctr = 0 To displayedCBName.Length - 1
                        displayedCBNameAsByteArray(ctr) = CByte(Asc(displayedCBName.Chars(ctr)))
                    Next
                    Array.Copy(displayedCBNameAsByteArray, 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                    iPtr += C_DONGLEDATA_DISPLAYEDCBNAME_SIZE

                    ' Branding defaults to 255 when the session has no active parameter set
                    ' collection. It is written with width C_DONGLEDATA_BRANDING_SIZE in
                    ' clsConvert's layout.
                    Dim brandingEn As enBranding = 255
                    If bUseImageFile Then
                        brandingEn = XmlZipFileHandler.ParameterFile.Branding
                    Else

                        Dim objParamSetCollection As GarroVik.ObjectData.clsParameterSetCollection = SessionData.getFirmware().ActiveParameterSetCollection
                        If objParamSetCollection IsNot Nothing Then
                            brandingEn = objParamSetCollection.BrandingEn
                        Else
                            brandingEn = 255
                        End If

                    End If
                    oDongleData.Branding = brandingEn
                    Array.Copy(clsConvert.convertInteger2ByteArray(brandingEn, C_DONGLEDATA_BRANDING_SIZE), 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_BRANDING_SIZE)
                    iPtr += C_DONGLEDATA_BRANDING_SIZE

                    'Step 7 : Filename
                    filepath = ""
                    filename = ""
                    If bUseImageFile Then
                        filepath = XmlZipFileHandler.ParameterFile.FilePath.FilePath
                    Else
                        Dim objParamSetCollection As GarroVik.ObjectData.clsParameterSetCollection = SessionData.getFirmware().ActiveParameterSetCollection
                        If objParamSetCollection IsNot Nothing Then
                            filepath = objParamSetCollection.Filepath.FilePath
                        Else
                            filepath = ""
                        End If
                    End If

                    filename = Tools.Utilities.PathHandler.shortenToElipsisString(filepath, C_DONGLEDATA_FILENAME_SIZE)
                    ' Only the file-name part of the path is stored. An empty path is recorded as
                    ' N/A, so this field is never blank.
                    If filepath <> "" Then
                        Try
                            filename = IO.Path.GetFileName(filepath)
                        Catch ex As Exception
                            ' If IO.Path.GetFileName throws, for example on characters it rejects,
                            ' the last backslash-separated segment is used instead.
                            Dim arFileNamePath() As String = filepath.Split(New Char() {"\"c})
                            If arFileNamePath.Length >= 1 Then
                                filename = arFileNamePath(arFileNamePath.Length - 1)
                            Else
                                filename = filepath
                            End If
                        End Try
                    Else
                        filename = "N/A"
                    End If

                    ' Shortening happens in two stages. First a trailing .lpf is dropped (the
                    ' match is case-sensitive); only if the name still does not fit is it
                    ' ellipsis-shortened by clsTools.shortenToElipsisString. For example, with a
                    ' 20-byte field, a 22-character name ending in .lpf becomes 18 characters and
                    ' gets no ellipsis.
                    If filename.Length > C_DONGLEDATA_FILENAME_SIZE Then
                        If filename.EndsWith(".lpf") Then
                            filename = filename.Substring(0, filename.Length - 4)
                        End If
                    End If

                    If filename.Length > C_DONGLEDATA_FILENAME_SIZE Then
                        filename = clsTools.shortenToElipsisString(filename, C_DONGLEDATA_FILENAME_SIZE, 0.75, "..")
                    End If
                    oDongleData.FileName = filename
                    filenameAsByteArray = New Byte(C_DONGLEDATA_FILENAME_SIZE - 1) {}
                    ' Same byte conversion as the displayed name: one Asc code per character, zero
                    ' padding, and a throw on codes above 255.
                    For ctr = 0 To filename.Length - 1
                        filenameAsByteArray(ctr) = CByte(Asc(filename.Chars(ctr)))
                    Next
                    Array.Copy(filenameAsByteArray, 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_FILENAME_SIZE)
                    iPtr += C_DONGLEDATA_FILENAME_SIZE

                    'Step 8 : Parameterization info user PC &  DateTime
                    strParametrizationUserPC = ""
                    ' The user/PC string is cut to C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE.
                    ' The cut value is both stored in SDongleData and written zero-padded into the
                    ' image.
                    strParametrizationUserPC = GenerateParametrizationUserInfoString()

                    If strParametrizationUserPC.Length > C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE Then
                        strParametrizationUserPC = strParametrizationUserPC.Substring(0, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
                    End If
                    arParametrizationUserPC = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE - 1) {}
                    For cntr As Integer = 0 To strParametrizationUserPC.Length - 1
                        arParametrizationUserPC(cntr) = CByte(Asc(strParametrizationUserPC.Chars(cntr)))
                    Next
                    oDongleData.ParameterizationInfoUserPC = strParametrizationUserPC
                    Array.Copy(arParametrizationUserPC, 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
                    iPtr += C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE

                    strParametrizationDateTime = ""
                    ' The date string is generated from FirstConnectedControlboxInfo, not from the
                    ' oConnectedControlboxInfo argument. It is then cut and zero-padded to its
                    ' field like the user/PC string.
                    strParametrizationDateTime = GenerateParametrizationDateInfoString(New clsCBIDData(FirstConnectedControlboxInfo))
                    If strParametrizationDateTime.Length > C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then
                        strParametrizationDateTime = strParametrizationDateTime.Substring(0, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
                    End If
                    arParametrizationDateTime = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1) {}
                    For cntr As Integer = 0 To strParametrizationDateTime.Length - 1
                        arParametrizationDateTime(cntr) = CByte(Asc(strParametrizationDateTime.Chars(cntr)))
                    Next
                    oDongleData.ParameterizationInfoDateTime = strParametrizationDateTime
                    Array.Copy(arParametrizationDateTime, 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
                    iPtr += C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE

                    'Step 9 : write valid variable
                    Array.Copy(New Byte() {0}, 0, myCommDatatoWriter, iPtr, C_DONGLEDATA_DONGLEDATA_VALID_SIZE) : iPtr = iPtr + C_DONGLEDATA_DONGLEDATA_VALID_SIZE

                    If iDongleRev >= 1 Then
                        Array.Copy(New Byte() {0}, 0, myCommDatatoWriter, iPtr, 1) : iPtr = iPtr + 1 'dongle version 2 (one byte used for something)
                    End If

                    'Step xx : write CRC16
#If True Then
                    Dim iCrc16 As Integer
                    Dim crccheck As Integer = 1
                    ' The CRC16 covers every byte except the last two, the same range
                    ' CheckDongleDataValid recomputes when the image is read back.
                    iCrc16 = ControlBoxXCP.CalculateCRC16CCITT1021(myCommDatatoWriter, myCommDatatoWriter.Length - 2)
                    If crccheck <> 0 Then
                        ' The CRC is stored high byte first: a CRC of &H1A2B puts &H1A at Length-2
                        ' and &H2B at Length-1, the order CheckDongleDataValid reassembles.
                        myCommDatatoWriter(myCommDatatoWriter.Length - 1) = CByte(iCrc16 And &HFF)
                        myCommDatatoWriter(myCommDatatoWriter.Length - 2) = CByte((iCrc16 And &HFF00) >> 8)
                    Else
                        myCommDatatoWriter(myCommDatatoWriter.Length - 2) = CByte(iCrc16 And &HFF)
                        myCommDatatoWriter(myCommDatatoWriter.Length - 1) = CByte((iCrc16 And &HFF00) >> 8)
                    End If
#End If
                    iPtr = iPtr + 2
                    oDongleData.DongleFomat = EDongleFormat.DF_Binary
                    ' The image is handed out, and the format marked binary, only after the CRC is
                    ' in place, so a returned image is always complete.
                    btBinaryImage = myCommDatatoWriter
                    bSuccess = True
                Else
                    bSuccess = False
                End If
            Catch ex As Exception
                ' Any exception, including a CByte overflow from an out-of-range value or
                ' character, ends the build with False; nothing is rethrown.
                bSuccess = False
            End Try
            Return bSuccess
        End Function

        ''' <summary>
        ''' Parses the image held in CommData.DongleDataImage into a fresh SDongleData, reading each
        ''' field at the offset BuildDongleData writes it. The returned error reflects the CRC
        ''' check, the product lookup and any exception. oParsedDongleData is replaced on every
        ''' call, even on failure.
        ''' </summary>
        Public Function ParseDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As SCommunicationError
            ' Assign a success at the start of the function, because the error code returned by the read call to the device acrosses the entire function
            Dim oCommError As New SCommunicationError(ECommunicationError.CE_NONE)
            Dim iReadPointer As Integer = 0
            Dim readDongleData As Byte()
            oParsedDongleData = New clsCommunicationBaseHandler.SDongleData(True)

            Try
                readDongleData = CommData.DongleDataImage

                ' The CRC is verified before any field is read, so an image whose checksum does
                ' not match is rejected without decoding anything.
                If CheckDongleDataValid(readDongleData) Then
                    oParsedDongleData.DongleVersion = readDongleData(0)
                    iReadPointer += 1

                    ' Revision 0 has no variant, so the variant is forced to 0 and the product
                    ' type is read from two bytes.
                    If oParsedDongleData.DongleVersion = 0 Then
                        oParsedDongleData.InternalProductVariant = 0
                        oParsedDongleData.InternalProductType = CType(Tools.Utilities.clsConvert.convertByteArray2Int32(readDongleData, iReadPointer, 2, False), EInternalProductType) : iReadPointer += 2
                    ElseIf oParsedDongleData.DongleVersion >= 1 Then
                        ' From revision 1 on, product type and variant share two bytes. The first
                        ' byte plus the low nibble of the second give a 12-bit type, and the high
                        ' nibble gives the variant. For example, bytes &H34 and &H52 yield type
                        ' &H234 and variant 5. A spare byte follows.
                        oParsedDongleData.InternalProductType = CType(readDongleData(iReadPointer) + ((readDongleData(iReadPointer + 1) And &HF) << 8), EInternalProductType)
                        oParsedDongleData.InternalProductVariant = CType(((readDongleData(iReadPointer + 1) And &HF0) >> 4), EInternalProductVariant) : iReadPointer += 2
                        iReadPointer += 1 'dongle version 2 (one byte used for something)
                    End If
                    Dim device As EDevice = 0 '0000 0000 0000 0000
                    ' A product/variant pair with no matching device does not stop parsing.
                    ' DeviceType becomes ANY_OR_NOT_AVAILABLE, the error is kept, and the
                    ' remaining fields are still read.
                    If oConnectedControlboxInfo.getDeviceType(oParsedDongleData.InternalProductType, oParsedDongleData.InternalProductVariant, device) Then
                        oParsedDongleData.DeviceType = device
                    Else
                        oParsedDongleData.DeviceType = EDevice.ANY_OR_NOT_AVAILABLE
                        oCommError = New SCommunicationError(ECommunicationError.CE_CB_ERROR_NO_SUCH_PRODUCTCODE_AND_VARIANTCODE)
                    End If

                    '*** configuration revision && SOFTWAREVERSION && Filename **
                    oParsedDongleData.ConfigVersion = New version(CInt(readDongleData(iReadPointer + 0)), CInt(readDongleData(iReadPointer + 1)), ((CInt(readDongleData(iReadPointer + 3)) << 8) + CInt(readDongleData(iReadPointer + 2)))) : iReadPointer += C_DONGLEDATA_CONFIGREV_SIZE ' 0.00S

                    '*** buildnr && Filename **
                    oParsedDongleData.BuildNr = Tools.Utilities.clsConvert.convertByteArray2Int32(readDongleData, iReadPointer, C_DONGLEDATA_CONFIGBUILD_SIZE, False) : iReadPointer += C_DONGLEDATA_CONFIGBUILD_SIZE

                    ' The spare byte after the build number exists only from revision 1 on.
                    ' Skipping it keeps later offsets in line with the layout BuildDongleData uses
                    ' for that revision.
                    If oParsedDongleData.DongleVersion >= 1 Then
                        iReadPointer += 1 'dongle version 2 (one byte used for something)
                    End If

                    '*** Displayed  Controlbox name && Filename **
                    oParsedDongleData.DisplayedControlboxName = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(readDongleData, iReadPointer, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE).Trim(CChar(Chr(0))) : iReadPointer += C_DONGLEDATA_DISPLAYEDCBNAME_SIZE

                    ' Branding is read with the same width and clsConvert layout used when
                    ' writing, and is cast to enBranding without a range check.
                    oParsedDongleData.Branding = CType(Tools.Utilities.clsConvert.convertByteArray2Int32(readDongleData, iReadPointer, C_DONGLEDATA_BRANDING_SIZE, False), enBranding) : iReadPointer += C_DONGLEDATA_BRANDING_SIZE

                    '*** filename **
                    oParsedDongleData.FileName = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(readDongleData, iReadPointer, C_DONGLEDATA_FILENAME_SIZE).Trim(CChar(Chr(0))) : iReadPointer += C_DONGLEDATA_FILENAME_SIZE

                    '*** Parameterization info : User PC and  time date  **
                    oParsedDongleData.ParameterizationInfoUserPC = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(readDongleData, iReadPointer, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE).Trim(CChar(Chr(0))) : iReadPointer += C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE

                    ' Like the other text fields, the date string is decoded with the current
                    ' culture's ANSI code page, and NUL padding is trimmed from both ends. This
                    ' reverses the writer's zero-padded Asc encoding.
                    oParsedDongleData.ParameterizationInfoDateTime = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(readDongleData, iReadPointer, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE).Trim(CChar(Chr(0))) : iReadPointer += C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE

                    ' The valid byte is read into the record but not evaluated here; only the CRC
                    ' decides whether the image is accepted.
                    oParsedDongleData.ValidByte = CByte(Tools.Utilities.clsConvert.convertByteArray2Int32(readDongleData, iReadPointer, C_DONGLEDATA_DONGLEDATA_VALID_SIZE, False)) : iReadPointer += C_DONGLEDATA_DONGLEDATA_VALID_SIZE

                    If oParsedDongleData.DongleVersion >= 1 Then
                        iReadPointer += 1 'dongle version 2 (one byte used for something)
                    End If

                    ' Only an image that passed the CRC and maps to a known device is marked
                    ' binary. An earlier lookup failure is returned as CE_READ_WRITE_FAILURE, and
                    ' the format keeps the value the SDongleData constructor gave it.
                    If Not oCommError.IsError Then
                        oParsedDongleData.DongleFomat = EDongleFormat.DF_Binary
                    Else
                        oCommError = New SCommunicationError(ECommunicationError.CE_READ_WRITE_FAILURE)
                    End If
                Else
                    'Checksum not ok => Dongle not ok
                    oParsedDongleData.DongleFomat = EDongleFormat.DF_NotValid
                    ' On a CRC mismatch the format is explicitly marked not valid, and no other
                    ' field is set.
                    oCommError = New SCommunicationError(ECommunicationError.CE_READ_WRITE_FAILURE)

                End If
            Catch ex As Exception
                ' Exceptions, such as an image too short for the field offsets or a missing image,
                ' are returned as CE_CB_ERROR_UNEXPECTED with the exception attached.
                oCommError = New SCommunicationError(ECommunicationError.CE_CB_ERROR_UNEXPECTED, ex)
            End Try


            Return oCommError
        End Function

        ''' <summary>
        ''' Compares the CRC stored in the last two bytes, high byte first, with a CRC16 recomputed
        ''' over all bytes before them. A null array, or one too short to index, throws inside the
        ''' Try and yields False instead of an exception.
        ''' </summary>
        Private Function CheckDongleDataValid(btar As Byte()) As Boolean
            Dim bOK As Boolean = False
            Try
                bOK = False
                Dim iProtocolVersion As Integer = btar(0)
                Dim iCrc16FromDonglePacket As Integer = ((CInt(btar(btar.Length - 2)) << 8) + btar(btar.Length - 1))
                Dim iCrc16Calculated As Integer = ControlBoxXCP.CalculateCRC16CCITT1021(btar, btar.Length - 2)
                bOK = (iCrc16FromDonglePacket = iCrc16Calculated)
            Catch ex As Exception
                bOK = False
            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Synchronized locks on this CommBase instance, so this request and its reply do not
        ''' interleave with other Synchronized members of the same object.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function ReadIDDongleConnectionState(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iDongleConnectionState As EDongleConnectionState) As SCommunicationError
            Dim oCommError As New SCommunicationError(ECommunicationError.CE_NONE)
            Dim bInfoData As Byte()
            Dim iBytesRead As Integer = 0
            iDongleConnectionState = EDongleConnectionState.Unknown

            ' An uninitialized controlbox is rejected before its parser or device type are
            ' touched, and the state stays Unknown.
            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return New SCommunicationError(ECommunicationError.CE_CONTROLBOXDEVICE_NOT_INITIALIZED)
            End If

            ' The expected reply length depends on the device type. It sets the only reply size
            ' that is accepted, and the width used to turn the bytes into an integer.
            Dim iLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.ControlboxDongleConnectionState, oConnectedControlboxInfo.Controlbox.DeviceType)
            '*** ID: dongle connection state
            bInfoData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.ControlboxDongleConnectionState, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(bInfoData, 0, bInfoData.Length)
            oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.ControlboxDongleConnectionState, bInfoData, iBytesRead, 1, ControlBoxXCP.EXCPErrorPacketCode.UNKNOWN)
            If Not oCommError.IsError = True AndAlso iBytesRead = iLength Then
                Dim iVal As Integer = clsConvert.convertByteArray2Int32(bInfoData, 0, iLength, False)
                ' A value the enum does not define is reported as DISCONNECTED rather than passed
                ' through, so a successful read only ever returns defined states.
                If System.Enum.IsDefined(GetType(EDongleConnectionState), iVal) Then
                    iDongleConnectionState = CType(iVal, EDongleConnectionState)
                Else
                    iDongleConnectionState = EDongleConnectionState.DISCONNECTED
                End If
            Else
                ' A transport error or a reply of the wrong length is wrapped as
                ' CE_CB_ERROR_VALUE_FROM_CB_INVALID with the original error attached, and the
                ' state stays Unknown.
                oCommError = New SCommunicationError(ECommunicationError.CE_CB_ERROR_VALUE_FROM_CB_INVALID, oCommError)
            End If

            Return oCommError
        End Function

        ''' <summary>
        ''' Reads the SUPPORTED_DONGLE_VERSION ID value with the same request, length check and
        ''' error wrapping as ReadIDDongleConnectionState. On any failure iDongleVersion is not
        ''' assigned and keeps the caller's value.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function ReadIDSupportedDongleVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iDongleVersion As Integer) As SCommunicationError
            Dim oCommError As New SCommunicationError(ECommunicationError.CE_NONE)
            Dim bInfoData As Byte()
            Dim iBytesRead As Integer = 0

            Dim iLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.SUPPORTED_DONGLE_VERSION, oConnectedControlboxInfo.Controlbox.DeviceType)

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return New SCommunicationError(ECommunicationError.CE_CONTROLBOXDEVICE_NOT_INITIALIZED)
            End If

            bInfoData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.SUPPORTED_DONGLE_VERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(bInfoData, 0, bInfoData.Length)
            oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.SUPPORTED_DONGLE_VERSION, bInfoData, iBytesRead, 1, ControlBoxXCP.EXCPErrorPacketCode.UNKNOWN)
            If Not oCommError.IsError = True AndAlso iBytesRead = iLength Then
                ' The raw integer is returned without a range check; for example, a one-byte reply
                ' of 2 gives 2.
                iDongleVersion = clsConvert.convertByteArray2Int32(bInfoData, 0, iLength, False)
            Else
                oCommError = New SCommunicationError(ECommunicationError.CE_CB_ERROR_VALUE_FROM_CB_INVALID, oCommError)
            End If
            Return oCommError
        End Function

        ''' <summary>
        ''' Reads the DONGLEVERSION ID value by the same pattern. On any failure iDongleVersion is
        ''' not assigned and keeps the caller's value.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function ReadIDDongleVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iDongleVersion As Integer) As SCommunicationError
            Dim oCommError As New SCommunicationError(ECommunicationError.CE_NONE)
            Dim bInfoData As Byte()
            Dim iBytesRead As Integer = 0

            Dim iLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.DONGLEVERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return New SCommunicationError(ECommunicationError.CE_CONTROLBOXDEVICE_NOT_INITIALIZED)
            End If

            bInfoData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DONGLEVERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(bInfoData, 0, bInfoData.Length)
            oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.DONGLEVERSION, bInfoData, iBytesRead, 1, ControlBoxXCP.EXCPErrorPacketCode.UNKNOWN)
            If Not oCommError.IsError = True AndAlso iBytesRead = iLength Then
                iDongleVersion = clsConvert.convertByteArray2Int32(bInfoData, 0, iLength, False)
            Else
                oCommError = New SCommunicationError(ECommunicationError.CE_CB_ERROR_VALUE_FROM_CB_INVALID, oCommError)
            End If
            Return oCommError
        End Function

        ''' <summary>
        ''' Clears the dongle by writing a zero-filled block of revision-0 size to the external data
        ''' location. Every failure (wrong phase, controlbox not alive, write error or short write)
        ''' is reported as CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE in both parts of the tuple.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function FormatDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
            Dim oCommError As New SCommunicationError(ECommunicationError.CE_NONE)
            Dim dataForWriter As Byte()

            ' Nothing is ever written into this buffer, so the dongle area receives only zeros,
            ' including the two bytes where BuildDongleData places its CRC.
            Dim myCommDatatoWriter(C_DONGLEDATASIZE_REV0 - 1) As Byte
            Dim iDonglesize As Integer = C_DONGLEDATASIZE_REV0

            ' An initialized controlbox and an open COM port are both required before anything is
            ' sent.
            If (Not oConnectedControlboxInfo.IsControlboxInitialized) Or (Not IsCOMPortOpen) Then
                Return (enCommunicationErrors.CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE, New SCommunicationError(ECommunicationError.CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE))
            End If

            ' Check if the controlbox is alive and if not set the controlbox to isalive true
            CheckCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.NONE)
            ' CheckCBIsAlive is called for its effect on IsControlboxAlive; only a controlbox that
            ' is alive afterwards is written to.
            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                Return (enCommunicationErrors.CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE, New SCommunicationError(ECommunicationError.CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE))
            End If

            ' The whole zero block is written to DL_EXTERN in one call. Success needs both no
            ' error and exactly iDonglesize units reported in AffectedDataBytesOrElements.
            oCommError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.DL_EXTERN, myCommDatatoWriter, 83L, iDonglesize)
            If oCommError.IsError OrElse oCommError.AffectedDataBytesOrElements <> iDonglesize Then
                Return (enCommunicationErrors.CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE, New SCommunicationError(ECommunicationError.CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE))
            End If

            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.CE_NONE))
        End Function

    End Class

End Namespace
