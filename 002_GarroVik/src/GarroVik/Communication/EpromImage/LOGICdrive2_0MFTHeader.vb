Imports GarroVik.LinMotDriveData

Namespace GarroVik.Communication.EpromImage

    ''' <summary>
    ''' Format of the EEPROM-Image MFT (Master File Table).
    ''' </summary>
    ''' <remarks>
    ''' Entry Version history
    '''    Version 0: First version
    '''    Version 1: Alignment limit and password removed. The still two reserved bytes are used for config build number
    '''    Version 2: Increased Pointer sizes: Meaning if Pointer size = 0, then Pointer not defined = 65535. Meaning, that bigger EEProms can be used.
    '''               Multi products are supported.
    ''' </remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class LOGICdrive2_0MFTHeader

        ''' <summary>
        ''' Standard/Set this flag to true to use the fixed EEPROM image size.
        ''' Set this flag to false if the EEPROM-Image has a variable size.
        ''' </summary>
        ''' <remarks>
        ''' Variable size was not tested. Fixed EEPROM size is standard.
        ''' </remarks>
        Public Const C_USE_FIXED_EEPROM_IMAGE_SIZE = True
        Friend Const C_IMAGE_STRUCTURE_VERSION As Byte = 0

        ''' <summary>
        ''' Size of the magic number in bytes in the MFT table.
        ''' </summary>
        Public Const C_MAGICNUMBER_BYTES = 2

        ''' <summary>
        ''' Size of the pointer to the MFT and overall CRC in bytes in the MFT table.
        ''' </summary>
        Public Const C_POINTER_BYTES = 2

#Region " Section header sizes in bytes "
        ''' <summary>
        ''' One byte, so the value it carries must stay within 0..255. BuildMFT writes
        ''' C_HEADERCRCOFFSET (26) here. That constant is a Byte, so a layout longer than 257 bytes
        ''' would no longer compile.
        ''' </summary>
        Friend Const C_POINTER_TO_MFT_OFFSET_BYTES = 1
        Friend Const C_IMAGEVERSION_BYTES = 1
        Friend Const C_IMAGETYPE_ALIGNMENTMODEL_BYTES = 1
        ''' <summary>
        ''' BuildMFT always writes 0 at this position (offset 5), and ParseAlignementLimit reads it
        ''' back as an integer.
        ''' </summary>
        Friend Const C_ALIGNMENTLIMIT_BYTES = 1
        ''' <summary>
        ''' BuildMFT appends FirmwareIdentity.ToByteArray without resizing it. Every later offset,
        ''' and the CRC position at 26, holds only while that array is exactly this long.
        ''' </summary>
        Friend Const C_FIRMWAREIDENTITY_BYTES = 4
        ''' <summary>
        ''' Fields written through ConvertInteger2ByteArray keep only their low-order bytes, so a
        ''' part above 255 wraps silently. For example, 300 is written as 44.
        ''' </summary>
        Friend Const C_CONFIG_MAJOR_VERSION_BYTES = 1
        Friend Const C_CONFIG_MINOR_VERSION_BYTES = 1
        Friend Const C_CONFIG_BUILD_VERSION_BYTES = 1
        ''' <summary>
        ''' Must equal the sum of the three parts above. The parse offsets add this constant, while
        ''' C_MFT_LENGTH and the pointer offsets add the parts.
        ''' </summary>
        Friend Const C_CONFIGVERSION_BYTES = 3
        Friend Const C_CONFIGVERSION_APPLICABLE_BYTES = 1
        Friend Const C_CONFIG_BUILD_BYTES = 1
        ''' <summary>
        ''' Reserved byte at offset 17. BuildMFT writes 0 here and no parser reads it.
        ''' </summary>
        Friend Const C_RESERVED_MFT_BYTES = 1
        Friend Const C_PASSWORD_BYTES = 2
        Friend Const C_CUSTOMERID_BRANDING_BYTES = 2

        ''' <summary>
        ''' Size of the CRC over the EEPROM Image in bytes in the MFT table.
        ''' </summary>
        Public Const C_OVERALLCRC_BYTES = 2

        ''' <summary>
        ''' Size of the CRC over the MFT table in bytes in the MFT table.
        ''' </summary>
        Public Const C_MFTCRC_BYTES = 2

#End Region

        ' Standard CRC start offset index. Is the length of the MFT table -2
        Private Const C_HEADERCRCOFFSET As Byte = C_MFT_LENGTH - C_MFTCRC_BYTES

        ''' <summary>
        ''' Overall length of the MFT table in bytes.
        ''' </summary>
        Public Const C_MFT_LENGTH As Integer = C_MAGICNUMBER_BYTES _
                    + C_POINTER_TO_MFT_OFFSET_BYTES _
                    + C_IMAGEVERSION_BYTES _
                    + C_IMAGETYPE_ALIGNMENTMODEL_BYTES _
                    + C_ALIGNMENTLIMIT_BYTES _
                    + C_POINTER_BYTES _
                    + C_FIRMWAREIDENTITY_BYTES _
                    + C_CONFIG_MAJOR_VERSION_BYTES _
                    + C_CONFIG_MINOR_VERSION_BYTES _
                    + C_CONFIG_BUILD_VERSION_BYTES _
                    + C_CONFIGVERSION_APPLICABLE_BYTES _
                    + C_CONFIG_BUILD_BYTES _
                    + C_RESERVED_MFT_BYTES _
                    + C_PASSWORD_BYTES _
                    + C_CUSTOMERID_BRANDING_BYTES _
                    + C_POINTER_BYTES _
                    + C_POINTER_BYTES _
                    + C_MFTCRC_BYTES

        ''' <summary>
        ''' Builds the MFT to be added to the EEPROM image using the passed data, regions and payloads.
        ''' </summary>
        ''' <param name="oHardwareInfo">The hardware information used</param>
        ''' <param name="oElements">The elements to add in the MFT of the EEPROM image and also their structure version</param>
        ''' <param name="iMFTCRC">Output the CRC value that is at the end of the MFT table</param>
        ''' <returns>MFT table to be added to the EEPROM image as a byte array.</returns>
        Public Shared Function BuildMFT(ByVal oHardwareInfo As clsHardwareInfo, ByVal oElements As SEEPROMImageBuildElements, ByRef iMFTCRC As Integer) As Byte()

            ' Create a list of byte arrays that will represent all elements of the MFT
            ' in order and then are concatenated to a byte array at the end of this method.
            Dim listByteArray As New List(Of Byte())

            ' Magic number to identify that this MFT is present in case of wants to upgrade a drive
            ' Available in all Firmware EEPROM Image Structure versions
            listByteArray.Add(ConvertInteger2ByteArray(oHardwareInfo.MagicNumber, C_MAGICNUMBER_BYTES))

            ' Pointer to the MFT start offset position including itself but exclude first two bytes (magic number)
            ' The offset is the first byte of the pointer to the MFT.
            ' Available in all Firmware EEPROM Image Structure versions
            listByteArray.Add(New Byte() {C_HEADERCRCOFFSET})


            ' ----------------------------------------------------------------------------------
            ' Set reserved bytes/bytes not used in LSM374.
            ' ----------------------------------------------------------------------------------

            ' Available in all Firmware EEPROM Image Structure versions
            ' In LSM374 this is not used and always 0.
            listByteArray.Add(New Byte() {0})

            ' Available in version 1 and higher Firmware EEPROM Image Structure versions
            ' Representing actuator, applicable products in "nibbles" alignment mode and one byte reserved
            ' first nibble is the product type
            ' and second nibble is the alignment mode. Bit 0 = Linear, Bit 1 = Rotary, Bit 2 = Pneumatic Cell Shutter
            Dim byteAlignmentNImageType As Byte
            ' Image type goes in the low nibble and alignment model in the high nibble. Each is
            ' masked to 4 bits first, so values above 15 lose their upper bits. For example, image
            ' type 2 and alignment model 1 give 2 + (1 << 4) = 0x12 = 18. ParseImageType and
            ' ParseAlignmentModel undo this split.
            byteAlignmentNImageType = (oElements.ImageType And 15) + (((oHardwareInfo.AlignmentModel And 15) << 4))
            listByteArray.Add(New Byte() {byteAlignmentNImageType})

            ' In LSM374 this is not used and always 0.
            listByteArray.Add(New Byte() {0})


            ' ----------------------------------------------------------------------------
            ' Part 1 and 2 are not maskable in the region table:
            ' Part 1:
            ' ----------------------------------------------------------------------------

            ' Pointer to the overall EEPROM image CRC-value.
            ' Available in version 2 and higher Firmware EEPROM Image Structure versions
            listByteArray.Add(ConvertInteger2ByteArray(oElements.PointerToOverAllCRC, C_POINTER_BYTES))

            ' Firmware identity. Fixed to 28 characters due to powerstate width.
            ' Available in version 2 and higher Firmware EEPROM Image Structure versions
            listByteArray.Add(oHardwareInfo.FirmwareIdentity.ToByteArray)


            ' ----------------------------------------------------------------------------
            ' Part 2:
            ' ----------------------------------------------------------------------------

            ' General config version major, minor, build
            ' Available in all Firmware EEPROM Image Structure versions  
            listByteArray.Add(ConvertInteger2ByteArray(oElements.ConfigVersion.Major, C_CONFIG_MAJOR_VERSION_BYTES))

            ' Available in all Firmware EEPROM Image Structure versions 
            listByteArray.Add(ConvertInteger2ByteArray(oElements.ConfigVersion.Minor, C_CONFIG_MINOR_VERSION_BYTES))

            ' Available in all Firmware EEPROM Image Structure versions 
            listByteArray.Add(ConvertInteger2ByteArray(oElements.ConfigVersion.Build, C_CONFIG_BUILD_VERSION_BYTES))

            ' Configuration is applicable
            ' The intended use is, that in case wants to update/upgrade a Drive, this byte must be set to 1
            ' Then it's sure, that the GUI must issue an update commend.
            ' Available in all Firmware EEPROM Image Structure versions 
            ' In LSM374 this is not used and always 1.
            listByteArray.Add(New Byte() {1})

            ' Configuration build number, available in Firmware EEPROM Image Structure version 1 and higher 
            listByteArray.Add(ConvertInteger2ByteArray(oElements.ConfigBuild, C_CONFIG_BUILD_BYTES))

            ' Reserved.
            ' Available in all version 1 and higher Firmware EEPROM Image Structure versions 
            listByteArray.Add(New Byte() {0})

            ' Password
            listByteArray.Add(ConvertInteger2ByteArray(oElements.Password, C_PASSWORD_BYTES))

            ' Customer id for branding, available in Firmware EEPROM Image Structure version 1 and higher 
            listByteArray.Add(ConvertInteger2ByteArray(oElements.Branding, C_CUSTOMERID_BRANDING_BYTES))

            ' Pointer to the data payload.
            ' Available in all Firmware EEPROM Image Structure versions. 
            ' In version 2 and higher, the unconfigured value of a pointer is 0xffff
            listByteArray.Add(ConvertInteger2ByteArray(oElements.PointerToPayloadDataStart, C_POINTER_BYTES))
            ' Add the pointer offsets to the list
            ' Pointer to the meta data payload. 
            ' Available in all Firmware EEPROM Image Structure versions. 
            ' In version 2 and higher, the unconfigured value of a pointer is 0xffff
            listByteArray.Add(ConvertInteger2ByteArray(oElements.PointerToMetadataStart, C_POINTER_BYTES))


            ' Convert the bytes and create the crc
            iMFTCRC = ControlBoxXCP.CalculateCRC16CCITT1021(listByteArray)
            ' The CRC is computed over the 26 bytes already in the list, before its own bytes are
            ' appended, so it must stay the last step. Only the two low-order bytes of the result
            ' are stored, low byte first, at offsets 26 and 27. For example, 0x1A2B is written as
            ' 2B 1A.
            Dim arrayCRC As Byte()

            ' Get the int as a byte array
            arrayCRC = BitConverter.GetBytes(iMFTCRC)
            ' Get last two bytes, as that will need to be included.
            GetLastTwoBytesFromInt(iMFTCRC)

            ' Add to the current list of byte arrays
            listByteArray.Add(New Byte() {arrayCRC(0), arrayCRC(1)})

            ' Convert the list of byte arrays to a single byte array
            Return ConvertListOfByteArraysToByteArray(listByteArray)

        End Function


        ''' <summary>
        ''' Parsing the pointer data from the EEPROM image at the expectable locations for specific data and
        ''' will check if the location of the data is available in the EEPROM image.
        ''' </summary>
        ''' <param name="oEEPROMImage">EEPROM image byte array to parse.</param>
        ''' <returns>Dictionary with the parsed elements.</returns>
        ''' <remarks>
        ''' For more versions than actually applicable in the EEPROM image structure are supported to be 
        ''' parsed by this function and the function will check on each parsing if the data to be parsed are 
        ''' really existing in the in the EEPROM image.
        ''' </remarks>
        Public Shared Function ParseMFTElements(ByVal oEEPROMImage As Byte()) As SEEPROMImageParsedElements
            ' The image must not be Nothing, because every parser reads its Length. Each field is
            ' checked and defaulted on its own. A truncated image therefore yields real values for
            ' the fields it covers and defaults (-1, 0, GLOBAL, LINEAR, Nothing, 0.0.0, False) for
            ' the rest.
            Dim oParsedElements As SEEPROMImageParsedElements

            ' This fixed value equals C_MFT_LENGTH - C_MFTCRC_BYTES (28 - 2), the same as
            ' C_HEADERCRCOFFSET, and has to change with the layout.
            oParsedElements.PointerToMftCRC = 26

            ' Must be parsed first, because the overall CRC and the image size below both depend
            ' on it.
            oParsedElements.PointerToOverAllCRC = ParsePointerToOverallCRC(oEEPROMImage)
            oParsedElements.OverallCrc = ParseOverallCRC(oEEPROMImage, oParsedElements.PointerToOverAllCRC)
            ' Assumes the overall CRC occupies the last two bytes of the image. For example, a
            ' pointer of 1022 gives an image size of 1024.
            oParsedElements.EpromImageSize = oParsedElements.PointerToOverAllCRC + C_OVERALLCRC_BYTES
            oParsedElements.ImageVersion = ParseImageVersion(oEEPROMImage)
            oParsedElements.ImageType = ParseImageType(oEEPROMImage)
            oParsedElements.AlignmentModel = ParseAlignmentModel(oEEPROMImage)
            oParsedElements.AlignmentLimit = ParseAlignementLimit(oEEPROMImage)
            oParsedElements.FirmwareIdentity = ParseFirmwareIdentity(oEEPROMImage)
            oParsedElements.ConfigVersion = ParseConfigVersion(oEEPROMImage)
            oParsedElements.ConfigVersionApplicable = ParseConfigVersionApplicable(oEEPROMImage)
            oParsedElements.ConfigBuild = ParseConfigBuildNr(oEEPROMImage)
            oParsedElements.Password = ParsePassword(oEEPROMImage)
            oParsedElements.Branding = ParseBrandingCustomerID(oEEPROMImage)
            oParsedElements.PointerToPayloadDataStart = ParsePointerToPayload(oEEPROMImage)
            oParsedElements.PointerToMetadataStart = ParsePointerToMetadata(oEEPROMImage)

            Return oParsedElements
        End Function

        ''' <summary>
        ''' Offset 6, two bytes read low byte first, so 0xFFFF reads as 65535. Returns -1 when the
        ''' image is shorter than 8 bytes; a real two-byte value is never negative.
        ''' </summary>
        Private Shared Function ParsePointerToOverallCRC(ByVal oEEPROMImage As Byte()) As Integer
            Dim iResult As Integer = 0
            Dim iPointerLocation As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES
            If CheckByteLimits(oEEPROMImage, iPointerLocation, C_POINTER_BYTES) Then
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerLocation, C_POINTER_BYTES)
            Else
                iResult = -1
            End If
            Return iResult
        End Function

        ''' <summary>
        ''' Returns -1 when the two bytes at the pointer lie beyond the end of the image.
        ''' </summary>
        Private Shared Function ParseOverallCRC(ByVal oEEPROMImage As Byte(), ByVal iPointerToOverAllCRC As Integer) As Integer
            Dim iResult As Integer = 0
            If iPointerToOverAllCRC >= 0 AndAlso CheckByteLimits(oEEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES) Then
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES)
            Else
                iResult = -1
            End If
            Return iResult
        End Function

        ''' <summary>
        ''' Offset 3. BuildMFT always writes 0 here, so images it builds read back as version 0.
        ''' </summary>
        Private Shared Function ParseImageVersion(ByVal oEEPROMImage As Byte()) As Integer
            Dim iResult As Integer = 0
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_IMAGEVERSION_BYTES) Then
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_IMAGEVERSION_BYTES)
            Else
                iResult = -1
            End If
            Return iResult
        End Function

        ''' <summary>
        ''' Offset 4, low nibble only. GLOBAL is returned when the image has 4 bytes or fewer.
        ''' </summary>
        Private Shared Function ParseImageType(ByVal oEEPROMImage As Byte()) As clsHardwareInfo.enFWParameterGroupType
            Dim iResult As clsHardwareInfo.enFWParameterGroupType = clsHardwareInfo.enFWParameterGroupType.GLOBAL

            ' All products shall use the same structure version and shall have the product type and alignment limit at this position.
            ' The product type is represented in the first nibble.
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_IMAGETYPE_ALIGNMENTMODEL_BYTES) Then
                ' CType to an enum does not check membership, so any nibble 0..15 passes through
                ' even without a matching member.
                iResult = CType((ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_IMAGETYPE_ALIGNMENTMODEL_BYTES) And 15), clsHardwareInfo.enFWParameterGroupType)
            Else
                iResult = clsHardwareInfo.enFWParameterGroupType.GLOBAL
            End If

            Return iResult
        End Function

        ''' <summary>
        ''' Same byte as the image type. The mask 240 (0xF0) and a right shift of 4 turn 0x12 into
        ''' 1. LINEAR is returned when the byte is missing.
        ''' </summary>
        Private Shared Function ParseAlignmentModel(ByVal oEEPROMImage As Byte()) As clsHardwareInfo.enAlignmentModel
            Dim iResult As clsHardwareInfo.enAlignmentModel

            ' All products shall use the same structure version and shall have the product type and alignment limit at this position.
            ' The alignment model is represented in the second nibble. 
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_IMAGETYPE_ALIGNMENTMODEL_BYTES) Then
                iResult = CType((ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_IMAGETYPE_ALIGNMENTMODEL_BYTES) And 240) >> 4, clsHardwareInfo.enAlignmentModel)
            Else
                iResult = clsHardwareInfo.enAlignmentModel.LINEAR
            End If

            Return iResult
        End Function

        ''' <summary>
        ''' Offset 5. -1 marks a missing byte; a present byte reads as 0..255.
        ''' </summary>
        Private Shared Function ParseAlignementLimit(ByVal oEEPROMImage As Byte()) As Integer

            ' All products shall use the same structure version and shall have the product type and alignment limit at this position.

            ' Result variable
            Dim iResult As Integer = 0

            ' Pointer start location
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES

            ' Check whether the data exists.
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_ALIGNMENTLIMIT_BYTES) Then
                ' Convert the data to the result
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_ALIGNMENTLIMIT_BYTES)
            Else
                ' Set to invalid
                iResult = -1
            End If

            ' Return the result
            Return iResult

        End Function

        ''' <summary>
        ''' Offset 8, four bytes. Returns Nothing when the image is shorter than 12 bytes, so
        ''' callers must handle that default.
        ''' </summary>
        Private Shared Function ParseFirmwareIdentity(ByVal oEEPROMImage As Byte()) As SFirmwareIdentity
            Dim iResult As SFirmwareIdentity
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_FIRMWAREIDENTITY_BYTES) Then
                ' Create Firmware identity structure based on available bytes.
                iResult = New SFirmwareIdentity(oEEPROMImage.Skip(iPointerToStart).Take(C_FIRMWAREIDENTITY_BYTES).ToArray)
            Else
                iResult = Nothing
            End If
            Return iResult

        End Function

        Private Shared Function ParseProductVariantProductTypeFirmwareTypeProductLine(ByVal oEEPROMImage As Byte()) As Integer
            Dim iResult As Integer = 0
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_FIRMWAREIDENTITY_BYTES) Then
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_FIRMWAREIDENTITY_BYTES)
            Else
                iResult = -1
            End If
            Return iResult
        End Function

        ''' <summary>
        ''' Offsets 12, 13 and 14, one byte each. Version 0.0.0 is returned when any of the three is
        ''' missing.
        ''' </summary>
        Private Shared Function ParseConfigVersion(ByVal oEEPROMImage As Byte()) As Version
            Dim oResult As Version
            Dim iMajor, iMinor, iBuild As Integer

            ' Pointer start location
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES

            ' Check whether the data exists.
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_CONFIGVERSION_BYTES) Then
                ' Convert the data to the result. 
                iMajor = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_CONFIG_MAJOR_VERSION_BYTES)
                iMinor = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart + C_CONFIG_MAJOR_VERSION_BYTES, C_CONFIG_MINOR_VERSION_BYTES)
                iBuild = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES, C_CONFIG_BUILD_VERSION_BYTES)
                ' Each part is 0..255, so the Version constructor never sees a negative value.
                oResult = New Version(iMajor, iMinor, iBuild)

            Else
                ' Set to invalid
                oResult = New Version(0, 0, 0)
            End If

            Return oResult

        End Function

        ''' <summary>
        ''' Offset 15. Only bit 0 counts: 1 or 3 read as True, while 2 reads as False. BuildMFT
        ''' always writes 1.
        ''' </summary>
        Private Shared Function ParseConfigVersionApplicable(ByVal oEEPROMImage As Byte()) As Boolean

            ' Result variable
            Dim bResult As Boolean = False ' By default, use the HEX-File to update the FLASH (Typically when the flag is not available).

            ' Pointer start location
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES + C_CONFIGVERSION_BYTES

            ' Check whether the data exists.
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_CONFIGVERSION_APPLICABLE_BYTES) Then
                ' Convert the data to the result
                bResult = ConvertByteArray2Int32(oEEPROMImage, iPointerToStart, C_CONFIGVERSION_APPLICABLE_BYTES) And 1
            Else
                ' By default, use the HEX-File to update the FLASH (Typically when the flag is not available).
                bResult = False
            End If

            ' Return the result
            Return bResult

        End Function

        ''' <summary>
        ''' Offset 16, read as the raw byte; 0 when missing.
        ''' </summary>
        Private Shared Function ParseConfigBuildNr(ByVal oEEPROMImage As Byte()) As Byte

            ' Result variable
            Dim iResult As Byte

            ' Pointer start location
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES + C_CONFIGVERSION_BYTES + C_CONFIGVERSION_APPLICABLE_BYTES

            ' Check whether the data exists.
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_CONFIG_BUILD_BYTES) Then
                ' Convert the data to the result
                iResult = oEEPROMImage(iPointerToStart)
            Else
                ' Set to invalid
                iResult = 0
            End If

            ' Return the result
            Return iResult

        End Function

        ''' <summary>
        ''' Offset 18; the reserved byte at 17 is skipped. Two bytes, low byte first; 0 when
        ''' missing.
        ''' </summary>
        Private Shared Function ParsePassword(ByVal oEEPROMImage As Byte()) As UInt16

            ' All products shall use the same structure version and shall have the password at this position.
            ' Result variable
            Dim iResult As UInt16

            ' Pointer start location
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES + C_CONFIGVERSION_BYTES + C_CONFIGVERSION_APPLICABLE_BYTES + C_CONFIG_BUILD_BYTES + C_RESERVED_MFT_BYTES

            ' Check whether the data exists.
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_PASSWORD_BYTES) Then
                ' Convert the data to the result
                iResult = ConvertByteArray2UInt16(oEEPROMImage, iPointerToStart, C_PASSWORD_BYTES)
            Else
                ' Set to invalid
                iResult = 0
            End If

            ' Return the result
            Return iResult

        End Function

        ''' <summary>
        ''' Offset 20, two bytes, low byte first; 0 when missing.
        ''' </summary>
        Private Shared Function ParseBrandingCustomerID(ByVal oEEPROMImage As Byte()) As UInt16

            ' Result variable
            Dim iResult As UInt16

            ' Pointer start location
            Dim iPointerToStart As Integer = C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES + C_CONFIGVERSION_BYTES + C_CONFIGVERSION_APPLICABLE_BYTES + C_CONFIG_BUILD_BYTES + C_RESERVED_MFT_BYTES + C_PASSWORD_BYTES

            ' Check whether the data exists.
            If CheckByteLimits(oEEPROMImage, iPointerToStart, C_CUSTOMERID_BRANDING_BYTES) Then
                ' Convert the data to the result
                iResult = ConvertByteArray2UInt16(oEEPROMImage, iPointerToStart, C_CUSTOMERID_BRANDING_BYTES)
            Else
                ' Set to invalid
                iResult = 0
            End If

            ' Return the result
            Return iResult

        End Function

        ''' <summary>
        ''' Offset 22. This sum adds the three config version parts instead of
        ''' C_CONFIGVERSION_BYTES; both give 3. -1 when missing.
        ''' </summary>
        Private Shared Function ParsePointerToPayload(ByVal oEEPROMImage As Byte()) As Integer
            Dim iResult As Integer = 0
            Dim iPointerLocation As Integer = (C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIGVERSION_APPLICABLE_BYTES + C_CONFIG_BUILD_BYTES + C_RESERVED_MFT_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES)
            If CheckByteLimits(oEEPROMImage, iPointerLocation, C_POINTER_BYTES) Then
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerLocation, C_POINTER_BYTES)
            Else
                iResult = -1
            End If
            Return iResult
        End Function

        ''' <summary>
        ''' Offset 24, directly after the payload pointer and directly before the MFT CRC at 26.
        ''' </summary>
        Private Shared Function ParsePointerToMetadata(ByVal oEEPROMImage As Byte()) As Integer
            Dim iResult As Integer = 0
            Dim iPointerLocation As Integer = (C_MAGICNUMBER_BYTES + C_POINTER_TO_MFT_OFFSET_BYTES + C_IMAGEVERSION_BYTES + C_IMAGETYPE_ALIGNMENTMODEL_BYTES + C_ALIGNMENTLIMIT_BYTES + C_POINTER_BYTES + C_FIRMWAREIDENTITY_BYTES + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIGVERSION_APPLICABLE_BYTES + C_CONFIG_BUILD_BYTES + C_RESERVED_MFT_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES + C_POINTER_BYTES)
            If CheckByteLimits(oEEPROMImage, iPointerLocation, C_POINTER_BYTES) Then
                iResult = ConvertByteArray2Int32(oEEPROMImage, iPointerLocation, C_POINTER_BYTES)
            Else
                iResult = -1
            End If
            Return iResult
        End Function

        ''' <summary>
        ''' Convert integer value into a byte array of the specified length.
        ''' </summary>
        ''' <param name="intValue">Integer value to be converted into an array.</param>
        ''' <param name="intLength">Desired array length.</param>
        ''' <returns>Byte array.</returns>
        Public Shared Function ConvertInteger2ByteArray(ByVal intValue As Integer, ByVal intLength As Integer) As Byte()
            ' Convert to byte array
            Dim intByteValue() As Byte = System.BitConverter.GetBytes(intValue)

            ' Resize the array to the required length, padding with 0 at end in case byte array is smaller than requested
            ReDim Preserve intByteValue(intLength - 1)

            ' Return result
            Return intByteValue
        End Function

        ''' <summary>
        ''' Copies iLength bytes into a zeroed four-byte buffer and reads it as Int32 on the
        ''' little-endian platform. iLength must be at most 4, or the buffer overruns. Results for
        ''' one or two bytes are 0..255 or 0..65535, so they never collide with the -1 used for
        ''' missing fields. Four bytes with the top bit set give a negative value.
        ''' </summary>
        Private Shared Function ConvertByteArray2Int32(ByVal bValue As Byte(), _
                                        ByVal iStart As Integer, _
                                        ByVal iLength As Integer, _
                                        Optional ByVal bInvertEndian As Boolean = False) As Int32

            ' Result variable
            Dim iResult As Int32 = 0


            Dim iNewByteArray(3) As Byte
            ' Create new array of size 4
            For iByteLoop As Integer = 0 To iLength - 1
                ' No caller in this class passes bInvertEndian, so only the low-byte-first branch
                ' runs here.
                If bInvertEndian Then
                    ' Start with the last number in the array and replace.
                    iNewByteArray(iNewByteArray.Length - 1 - iByteLoop) = bValue(iStart + iByteLoop)
                Else
                    ' Start with the first byte in array
                    iNewByteArray(iByteLoop) = bValue(iStart + iByteLoop)
                End If
            Next

            ' Convert the data
            iResult = BitConverter.ToInt32(iNewByteArray, 0)

            ' Return the result
            Return iResult

        End Function

        ''' <summary>
        ''' Reads only the first two buffer bytes, low byte first. iLength must be at most 4, and
        ''' callers here always pass 2.
        ''' </summary>
        Private Shared Function ConvertByteArray2UInt16(ByVal bValue As Byte(), _
                                        ByVal iStart As Integer, _
                                        ByVal iLength As Integer, _
                                        Optional ByVal bInvertEndian As Boolean = False) As UInt16

            ' Result variable
            Dim iResult As UInt16 = 0


            Dim iNewByteArray(3) As Byte
            ' Create new array of size 4
            For iByteLoop As Integer = 0 To iLength - 1
                If bInvertEndian Then
                    ' Start with the last number in the array and replace.
                    iNewByteArray(iNewByteArray.Length - 1 - iByteLoop) = bValue(iStart + iByteLoop)
                Else
                    ' Start with the first byte in array
                    iNewByteArray(iByteLoop) = bValue(iStart + iByteLoop)
                End If
            Next

            ' Convert the data
            iResult = BitConverter.ToUInt16(iNewByteArray, 0)

            ' Return the result
            Return iResult
        End Function

        ''' <summary>
        ''' On the little-endian platform, indices 0 and 1 are the two least significant bytes, low
        ''' byte first. For example, 0x00012B3C gives {0x3C, 0x2B}.
        ''' </summary>
        Private Shared Function GetLastTwoBytesFromInt(ByVal iValue As Integer) As Byte()
            ' Convert the int into two bytes array
            Dim intByteValue() As Byte = System.BitConverter.GetBytes(iValue)
            ' Return an array with only the last two bytes
            Return New Byte() {intByteValue(0), intByteValue(1)}
        End Function

        ''' <summary>
        ''' Concatenates in list order, so the order of the Add calls in BuildMFT fixes every byte
        ''' offset the parsers rely on. An empty list gives an empty array.
        ''' </summary>
        Public Shared Function ConvertListOfByteArraysToByteArray(ByVal lstByteArray As List(Of Byte())) As Byte()
            Return lstByteArray.SelectMany(Function(x) x).ToArray()
        End Function

        ''' <summary>
        ''' Check whether the EEPROM image byte array is long enough.
        ''' </summary>
        ''' <param name="bValue">EEPROM image byte array</param>
        ''' <param name="iStart">Start value of the element to be checked.</param>
        ''' <param name="iLength">Length of the element to be checked.</param>
        ''' <returns>True when the EEProm image byte array is long enogh, false if not.</returns>
        Private Shared Function CheckByteLimits(ByVal bValue As Byte(), _
                                         ByVal iStart As Integer, _
                                         ByVal iLength As Integer) As Boolean
            ' True when the field's last byte, at iStart + iLength - 1, is inside the array. A
            ' 26-byte image without the MFT CRC still passes for every field up to the metadata
            ' pointer (24 + 2 = 26).
            Return bValue.Length >= iStart + iLength
        End Function

    End Class

End Namespace
