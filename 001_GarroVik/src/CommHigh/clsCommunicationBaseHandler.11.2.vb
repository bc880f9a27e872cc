' Handles the dongle data area in a control box's NVR and the loading and flashing of firmware
' images. Dongle data moves through the shared DongleDataImage buffer: uploadDongleData reads it
' from NVR offset 83, with the size chosen by the reported dongle version, and downloadDongleData
' writes it back. The verify methods snapshot that buffer, read the box again and compare either
' bytes or parsed fields. Firmware images are parsed into the shared CommunicationHelper.Flasher
' list by the load methods, which must run before flashFirmware. flashFirmware reorders that list,
' can re-detect the device per image, flashes each image in turn and stops at the first error.
' Parameterless overloads forward to FirstConnectedControlboxInfo.
Imports System.ComponentModel
Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.Communication.ControlBox
Imports Garrovik.Communication.ControlBoxXCP
Imports Garrovik.Communication.LogicLink
Imports Garrovik.CommHigh.clsCommunicationBaseHelper
Imports Garrovik.FlashTool
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO
Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

#Region " Properties "
    ''' <summary>
    ''' Reads the class's default indexed property at index 0. sortFlasher, the public flashFirmware
    ''' and isFlashImageNotReFlashableWithCT all check it before they touch the Flasher list.
    ''' </summary>
    Public ReadOnly Property IsFlashImageFileLoaded() As Boolean
        Get
            Return Me(0)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Returns True and sets iDongleVersion only when the low-level read returns exactly the length
    ''' the parser expects for this ID. On failure iDongleVersion is left as the caller passed it.
    ''' </summary>
    Protected Function readIDSupportedDongleVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iDongleVersion As Integer) As Boolean
        readIDSupportedDongleVersion = False   'init return value

        ' The parser supplies the expected reply length, and the comparison after
        ' readIDDataLowLevel is made against this value.
        Dim iResultLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.IDSupportedDongleVersion)
        If (oConnectedControlboxInfo.IsInitialized = False) Then Exit Function   'error! Controlbox is not initialized: How to get Controlbox info? 

        Dim STDResponseData() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.IDSupportedDongleVersion)
        ' Zeroes the buffer so that bytes the read does not fill cannot carry earlier values into
        ' the Int32 conversion.
        Array.Clear(STDResponseData, 0, STDResponseData.Length)
        ' Example: if the parser expects 2 bytes and the read returns 2, bytes 0..1 are converted
        ' into iDongleVersion. A return of 1 or 3 gives False.
        If (Me.readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.IDSupportedDongleVersion, STDResponseData, EnumXCPErrorPacketCode.NoError) = iResultLength) Then

            iDongleVersion = clsConvert.convertByteArray2Int32(STDResponseData, 0, iResultLength, False)
            readIDSupportedDongleVersion = True
        Else
            readIDSupportedDongleVersion = False
        End If

    End Function

    Private Function readIDDongleVersion(ByRef iDongleVersion As Integer) As Boolean
        Return Me.readIDDongleVersion(Me.FirstConnectedControlboxInfo, iDongleVersion)
    End Function

    ''' <summary>
    ''' Uses the same sequence as readIDSupportedDongleVersion, but for the dongle version ID.
    ''' uploadDongleData relies on this result to pick the NVR read size.
    ''' </summary>
    Private Function readIDDongleVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iDongleVersion As Integer) As Boolean
        readIDDongleVersion = False   'init return value

        Dim iResultLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.IDDongleVersion)
        If (oConnectedControlboxInfo.IsInitialized = False) Then Exit Function   'error! Controlbox is not initialized: How to get Controlbox info? 

        Dim STDResponseData() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.IDDongleVersion)
        Array.Clear(STDResponseData, 0, STDResponseData.Length)
        If (Me.readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.IDDongleVersion, STDResponseData, EnumXCPErrorPacketCode.NoError) = iResultLength) Then

            iDongleVersion = clsConvert.convertByteArray2Int32(STDResponseData, 0, iResultLength, False)
            readIDDongleVersion = True
        Else
            readIDDongleVersion = False
        End If

    End Function

    Protected Function formatDongle() As enCommunicationErrors
        Return Me.formatDongle(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Erases the dongle area by writing a newly allocated, all-zero array of C_DONGLEDATASIZE_REV0
    ''' bytes to NVR offset 83. This is the same offset that upload and download use, and the size
    ''' does not depend on the dongle's version.
    ''' </summary>
    Protected Function formatDongle(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError   'init error code
        Dim iDongleDataImage_Size As Integer = C_DONGLEDATASIZE_REV0
        Dim DongleDataImage(iDongleDataImage_Size - 1) As Byte

        ' Requires an initialized box and an open COM port. checkCBIsAlive then refreshes
        ' IsControlboxAlive, which is read on the next line, so the two calls must stay in this
        ' order.
        If ((oConnectedControlboxInfo.IsInitialized = False) Or (Me.IsCOMPortOpen = False)) Then
            Return enCommunicationErrors.ControlboxNotAvailableForPreMounted
        Else
            'Check if Controlbox is alive
            Me.checkCBIsAlive(oConnectedControlboxInfo, False, EnumDeviceClass.EMPTY)
            'error! Controlbox not connected
            If (oConnectedControlboxInfo.IsControlboxAlive = False) Then Return enCommunicationErrors.ControlboxNotAvailableForPreMounted
        End If

        ' The erase succeeds only if the box reports the full size as written. A short write
        ' returns the same code as a missing box.
        If (oConnectedControlboxInfo.Controlbox.Write(IControlBox.EnumDataLocation.NVR, DongleDataImage, 83, iDongleDataImage_Size, Nothing) = iDongleDataImage_Size) Then
            iRet = enCommunicationErrors.NoError
        Else
            iRet = enCommunicationErrors.ControlboxNotAvailableForPreMounted
        End If

        Return iRet
    End Function

    Private Function uploadDongleData() As enCommunicationErrors
        Return Me.uploadDongleData(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Replaces Me.DongleDataImage with a fresh read of the dongle area. On success it holds the
    ''' read bytes; after a failed read it is Nothing; after an early return it is empty or
    ''' unchanged.
    ''' </summary>
    Private Function uploadDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError
        Dim iDongleDataImage_Size As Integer = C_DONGLEDATASIZE_REV0
        Dim DongleDataImage(iDongleDataImage_Size - 1) As Byte
        Dim iDongleDataVersion As Integer = 0

        If Me.readIDDongleVersion(oConnectedControlboxInfo, iDongleDataVersion) = True Then
            ' The shared image is emptied before any further check. As a result, even the
            ' incompatible-version return leaves it empty, and downloadDongleData then refuses it.
            Me.DongleDataImage = New Byte() {}  'clear old data

            ' Example: version 0 or 1 reads C_DONGLEDATASIZE_REV0 bytes. Versions 2, 3 or higher
            ' read C_DONGLEDATASIZE_REV2 bytes.
            Select Case iDongleDataVersion
                Case 0
                    iDongleDataImage_Size = C_DONGLEDATASIZE_REV0
                Case 1
                    iDongleDataImage_Size = C_DONGLEDATASIZE_REV0      'DongleVersion 1 == DongleVersion 0 -> for Controlbox 355
                    iDongleDataVersion = 0                                   'DongleVersion 1 == DongleVersion 0 -> for Controlbox 355
                Case Is >= 2
                    iDongleDataImage_Size = C_DONGLEDATASIZE_REV2
                ' Because Case Is >= 2 takes every higher value, only negative versions reach this
                ' branch.
                Case Else
                    Return enCommunicationErrors.ControlboxNotCompatible
            End Select

            ' ReDim allocates a new zeroed buffer at the chosen size, replacing the REV0-sized one
            ' declared above.
            ReDim DongleDataImage(iDongleDataImage_Size - 1)

            If ((oConnectedControlboxInfo.IsInitialized = False) Or (Me.IsCOMPortOpen = False)) Then
                Return enCommunicationErrors.ControlboxNoFirmwareResponse
            Else
                'Check if Controlbox is alive
                Me.checkCBIsAlive(oConnectedControlboxInfo, False, EnumDeviceClass.EMPTY)
                ' Unlike formatDongle and downloadDongleData, the read still goes ahead when the
                ' alive check fails, provided checkIsDongleConnected reports a dongle.
                If (oConnectedControlboxInfo.IsControlboxAlive = False) AndAlso (Me.checkIsDongleConnected(oConnectedControlboxInfo, False) = False) Then Return enCommunicationErrors.ControlboxNoFirmwareResponse
            End If

            ' Any count at least as large as the requested size counts as success. The local
            ' buffer only becomes the shared image after that check.
            If (oConnectedControlboxInfo.Controlbox.Read(IControlBox.EnumDataLocation.NVR, DongleDataImage, 83, iDongleDataImage_Size, Nothing) >= iDongleDataImage_Size) Then
                'read successful
                Me.DongleDataImage = DongleDataImage
                iRet = enCommunicationErrors.NoError
            Else
                'error!
                Me.DongleDataImage = Nothing
                iRet = enCommunicationErrors.ControlboxNoFirmwareResponse
            End If
        Else
            'error! dongle version can not be read
            iRet = enCommunicationErrors.ControlboxNoFirmwareResponse
        End If

        Return iRet
    End Function

    Private Function downloadDongleData() As enCommunicationErrors
        Return Me.downloadDongleData(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Writes the cached Me.DongleDataImage back to NVR offset 83 at its own length, so an image
    ''' read as REV2 is written back at REV2 size.
    ''' </summary>
    Private Function downloadDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError
        Dim iDongleDataImage_Size As Integer = C_DONGLEDATASIZE_REV0
        Dim DongleDataImage() As Byte = Me.DongleDataImage
        ' A missing or empty cached image is refused before the port or the box is touched.
        ' uploadDongleData leaves the image in this state after its failures.
        If (DongleDataImage Is Nothing) OrElse (DongleDataImage.Length = 0) Then Return enCommunicationErrors.ControlboxNotAvailableForPreMounted
        iDongleDataImage_Size = DongleDataImage.Length

        If ((oConnectedControlboxInfo.IsInitialized = False) Or (Me.IsCOMPortOpen = False)) Then
            Return enCommunicationErrors.ControlboxNotAvailableForPreMounted
        Else
            'Check if Controlbox is alive
            Me.checkCBIsAlive(oConnectedControlboxInfo, False, EnumDeviceClass.EMPTY)
            'error! Controlbox not connected
            If (oConnectedControlboxInfo.IsControlboxAlive = False) Then Return enCommunicationErrors.ControlboxNotAvailableForPreMounted

            ' Success only when the box reports exactly the image length written. Any
            ' other count maps to ControlboxNotAvailableForPreMounted.
            If (oConnectedControlboxInfo.Controlbox.Write(IControlBox.EnumDataLocation.NVR, DongleDataImage, 83, iDongleDataImage_Size, Nothing) = iDongleDataImage_Size) Then
                iRet = enCommunicationErrors.NoError
            Else
                iRet = enCommunicationErrors.ControlboxNotAvailableForPreMounted
            End If
        End If

        Return iRet
    End Function

    Private Function downloadAndVerifyDongleData() As enCommunicationErrors
        Return Me.downloadAndVerifyDongleData(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Writes first and then reads back. The comparison uses Me.DongleDataImage as its reference,
    ''' so the image that was just written is what the box must return.
    ''' </summary>
    Private Function downloadAndVerifyDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError

        iRet = Me.downloadDongleData(oConnectedControlboxInfo)
        If (iRet = enCommunicationErrors.NoError) Then
            iRet = Me.verifyDongleDataUploadCompareCheck(oConnectedControlboxInfo)
        End If

        Return iRet
    End Function

    Protected Function verifyDongleParameterFileAndDongleData(ByVal bUseImageFileInfo As Boolean, Optional ByVal bCommit As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
        Return Me.verifyDongleParameterFileAndDongleData(Me.FirstConnectedControlboxInfo, bUseImageFileInfo, bCommit, iVerifyImageSize)
    End Function

    ''' <summary>
    ''' Runs the format/CRC and field check first. verifyImage is called only if that check returns
    ''' NoError, and it receives True as its third argument.
    ''' </summary>
    Protected Function verifyDongleParameterFileAndDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFileInfo As Boolean, Optional ByVal bCommit As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError

        iRet = Me.verifyDongleDataUploadFormatAndCRC(oConnectedControlboxInfo, bUseImageFileInfo)
        If (iRet = enCommunicationErrors.NoError) Then
            iRet = Me.verifyImage(oConnectedControlboxInfo, bCommit, True, iVerifyImageSize)
        End If

        Return iRet
    End Function

    Protected Function verifyDongleDataUploadCompareCheck() As enCommunicationErrors
        Return Me.verifyDongleDataUploadCompareCheck(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Uploads the dongle area and compares it byte for byte with the image that was cached before
    ''' the call. Returns VerificationError on a length or byte difference, or the upload's own
    ''' error.
    ''' </summary>
    Protected Function verifyDongleDataUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError
        Dim aDongleDataImageReference() As Byte = New Byte() {}
        ' The snapshot is taken before the upload because uploadDongleData overwrites
        ' Me.DongleDataImage. Clone keeps later changes to the shared buffer out of the reference.
        If (Not Me.DongleDataImage Is Nothing) Then aDongleDataImageReference = Me.DongleDataImage.Clone

        ' Read data from control box
        iRet = Me.uploadDongleData(oConnectedControlboxInfo)
        ' When the upload fails, its error is returned and the reference is not put back, so the
        ' cached image stays as uploadDongleData left it.
        If (iRet = enCommunicationErrors.NoError) Then
            'Compare check
            If (aDongleDataImageReference.Length <> Me.DongleDataImage.Length) Then
                Me.DongleDataImage = aDongleDataImageReference
                Return enCommunicationErrors.VerificationError
            End If
            Dim aDongleDataImage() As Byte = Me.DongleDataImage.Clone
            For i = 0 To aDongleDataImage.Length - 1
                If (aDongleDataImage(i) <> aDongleDataImageReference(i)) Then
                    ' On a mismatch, Me.DongleDataImage gets back the expected data, not the
                    ' data read back.
                    Me.DongleDataImage = aDongleDataImageReference
                    Return enCommunicationErrors.VerificationError
                End If
            Next
        End If
        Return iRet
    End Function

    Protected Function verifyDongleDataUploadFormatAndCRC(ByVal bUseImageFileInfo As Boolean) As enCommunicationErrors
        Return Me.verifyDongleDataUploadFormatAndCRC(Me.FirstConnectedControlboxInfo, bUseImageFileInfo)
    End Function

    ''' <summary>
    ''' Uploads the dongle area, checks it with checkDongleDataValid, and then compares its parsed
    ''' fields with the fields buildDongleData produces for the same dongle version.
    ''' </summary>
    Protected Function verifyDongleDataUploadFormatAndCRC(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFileInfo As Boolean) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError
        Dim aDongleDataImageReference() As Byte = New Byte() {}
        If (Not Me.DongleDataImage Is Nothing) Then aDongleDataImageReference = Me.DongleDataImage.Clone

        iRet = Me.uploadDongleData(oConnectedControlboxInfo)
        If (iRet = enCommunicationErrors.NoError) Then
            ' Check valid CRC
            Dim aDongleDataImage() As Byte = Me.DongleDataImage.Clone
            ' An image rejected by checkDongleDataValid returns VerificationError before any
            ' parsing.
            If (Me.checkDongleDataValid(aDongleDataImage) = False) Then Return enCommunicationErrors.VerificationError

            'Parse dongle data
            Dim ParsedDongleData As New SDongleData(True)
            ' parseDongleData works on the box rather than on the clone above. Any result other
            ' than NoError or ControlboxOnboard is returned unchanged and skips the comparison.
            iRet = Me.parseDongleData(oConnectedControlboxInfo, ParsedDongleData)  'parse data 
            If (iRet = enCommunicationErrors.NoError) Or (iRet = enCommunicationErrors.ControlboxOnboard) Then

                'Parse offline prepared dongle data and compare them
                Dim EncodedDongleData As New SDongleData(True)
                ' The expected data is built for the version that was just parsed, so a version
                ' difference cannot fail the comparison by itself. bUseImageFileInfo selects the
                ' source that buildDongleData uses.
                If (Me.buildDongleData(oConnectedControlboxInfo, ParsedDongleData.DongleVersion, bUseImageFileInfo, New Byte() {}, EncodedDongleData)) Then
                    iRet = Me.compareDongleData(ParsedDongleData, EncodedDongleData)
                Else
                    iRet = enCommunicationErrors.VerificationError 'error!  
                End If

            End If
        End If

        Return iRet
    End Function

    ''' <summary>
    ''' Both arguments must match in all seven listed fields. The first difference, evaluated left
    ''' to right through AndAlso, makes the result VerificationError.
    ''' </summary>
    Private Function compareDongleData(ByVal oParsedDongleData As SDongleData, ByVal oParsedDongleData2 As SDongleData) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError

        If ((1 = 1) AndAlso _
            (oParsedDongleData.DongleFomat = oParsedDongleData2.DongleFomat) AndAlso _
            (oParsedDongleData.DongleVersion = oParsedDongleData2.DongleVersion) AndAlso _
            (oParsedDongleData.InternalProductType = oParsedDongleData2.InternalProductType) AndAlso _
            (oParsedDongleData.DeviceType = oParsedDongleData2.DeviceType) AndAlso _
            (oParsedDongleData.Branding = oParsedDongleData2.Branding) AndAlso _
            (oParsedDongleData.ConfigVersion = oParsedDongleData2.ConfigVersion) AndAlso _
            (oParsedDongleData.DisplayedControlboxName = oParsedDongleData2.DisplayedControlboxName) _
           ) = False Then Return enCommunicationErrors.VerificationError


        Return iRet
    End Function

    ''' <summary>
    ''' Finds the lowest variant that GetProductInfo lists for oDevice. Returns True only if that
    ''' variant is above 0; on any failure the variant is left at -1 or 0.
    ''' </summary>
    Private Function getProductDefaultVariant(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oDevice As Communication.Communication.EnumDevice, ByRef oProdVariant As enInternalProductVariant) As Boolean
        Dim imCtrlBox As IControlBox = Nothing
        Dim bRet As Boolean = False
        oProdVariant = CType(-1, enInternalProductVariant)

        ' imCtrlBox is still Nothing at this point, so the choice depends on IsInitialized: an
        ' uninitialized box gets a new UnknownXCPControlbox on the current serial port, otherwise
        ' the connected box is used.
        If (oConnectedControlboxInfo.IsInitialized = False) AndAlso (TypeOf (imCtrlBox) Is UnknownXCPControlbox = False) Then
            imCtrlBox = New UnknownXCPControlbox(Me.CBCommunicationObject.SerialPort)
        Else
            imCtrlBox = oConnectedControlboxInfo.Controlbox
        End If
        ' Only an UnknownXCPControlbox is queried. Any other box type returns False without a
        ' call.
        If (TypeOf (imCtrlBox) Is UnknownXCPControlbox) Then
            Try
                Dim oProduct As IControlBox.SProduct = imCtrlBox.GetProductInfo(oDevice)
                If Not (oProduct.ProductVariants Is Nothing) Then
                    For Each ProdVariant In oProduct.ProductVariants
                        ' The -1 start value is replaced by the first entry, and after that by any
                        ' smaller entry. Example: variants {3, 1, 2} give 1, so the result is
                        ' True. A list holding only 0 gives False.
                        If (oProdVariant < 0) OrElse (oProdVariant > ProdVariant) Then oProdVariant = ProdVariant
                    Next
                    ' An empty variant list leaves -1 in place, which also gives False.
                    bRet = (oProdVariant > 0)
                Else
                    oProdVariant = 0
                    bRet = False
                End If
            Catch ex As Exception
                bRet = False
            End Try
        Else
            bRet = False
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Uses the same box selection as getProductDefaultVariant. Success means GetProductType
    ''' returned something other than the -1 sentinel; an exception gives False.
    ''' </summary>
    Private Function getProductType(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oDevice As Communication.Communication.EnumDevice, ByRef oProdType As enInternalProductType) As Boolean
        Dim imCtrlBox As IControlBox = Nothing
        Dim bRet As Boolean = False
        oProdType = CType(-1, enInternalProductType)

        If (oConnectedControlboxInfo.IsInitialized = False) AndAlso (TypeOf (imCtrlBox) Is UnknownXCPControlbox = False) Then
            imCtrlBox = New UnknownXCPControlbox(Me.CBCommunicationObject.SerialPort)
        Else
            imCtrlBox = oConnectedControlboxInfo.Controlbox
        End If
        If (TypeOf (imCtrlBox) Is UnknownXCPControlbox) Then
            Try
                oProdType = imCtrlBox.GetProductType(oDevice)
                bRet = (oProdType <> CType(-1, enInternalProductType))
            Catch ex As Exception
                bRet = False
            End Try
        Else
            bRet = False
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Asks the box for the device matching the product type and variant. A result of 0 is treated
    ''' as failure.
    ''' </summary>
    Private Function getDeviceType(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oProdType As enInternalProductType, ByVal oProdVariant As enInternalProductVariant, ByRef oDevice As Communication.Communication.EnumDevice) As Boolean
        Dim imCtrlBox As IControlBox = Nothing
        Dim bRet As Boolean = False
        Dim iVCs As Integer = 0
        oDevice = 0

        If (oConnectedControlboxInfo.IsInitialized = False) AndAlso (TypeOf (imCtrlBox) Is UnknownXCPControlbox = False) Then
            imCtrlBox = New UnknownXCPControlbox(Me.CBCommunicationObject.SerialPort)
        Else
            imCtrlBox = oConnectedControlboxInfo.Controlbox
            ' The channel count comes from the connected box's version info only when it is
            ' initialized. A temporary box passes 0.
            iVCs = oConnectedControlboxInfo.CBVersionInfo.MFChannels
        End If
        If (TypeOf (imCtrlBox) Is UnknownXCPControlbox) Then
            Try
                oDevice = imCtrlBox.GetDeviceType(oProdType, oProdVariant, iVCs)
                bRet = (oDevice <> 0)
            Catch ex As Exception
                bRet = False
            End Try
        Else
            bRet = False
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Gets either the normal or the dongle display name for the product type and variant.
    ''' strDisplayName stays empty when the call fails.
    ''' </summary>
    Private Function getDeviceDisplayName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oProdType As enInternalProductType, ByVal oProdVariant As enInternalProductVariant, ByVal bDongle As Boolean, ByRef strDisplayName As String) As Boolean
        Dim imCtrlBox As IControlBox = Nothing
        Dim bRet As Boolean = False
        Dim iVCs As Integer = 0
        strDisplayName = ""

        If (oConnectedControlboxInfo.IsInitialized = False) AndAlso (TypeOf (imCtrlBox) Is UnknownXCPControlbox = False) Then
            imCtrlBox = New UnknownXCPControlbox(Me.CBCommunicationObject.SerialPort)
        Else
            imCtrlBox = oConnectedControlboxInfo.Controlbox
            iVCs = oConnectedControlboxInfo.CBVersionInfo.MFChannels
        End If
        If (TypeOf (imCtrlBox) Is UnknownXCPControlbox) Then
            Try
                ' IIf is an ordinary function, so both name methods are called before bDongle
                ' selects a result. An exception from either one makes the call return False.
                strDisplayName = IIf(bDongle = False, imCtrlBox.GetDeviceDisplayName(oProdType, oProdVariant, iVCs), imCtrlBox.GetDongleDeviceDisplayName(oProdType, oProdVariant, iVCs))
                bRet = True
            Catch ex As Exception
                bRet = False
            End Try
        Else
            bRet = False
        End If

        Return bRet
    End Function

    ' Sort CT Bootdownloader flasher, no need to reflash LOGIClink app
    Private Sub sortFlasher()
        ' Moves flashers whose .bin image header reports DeviceInterface None to the front. All
        ' other flashers follow, and each group keeps its original order.
        Dim oFlasherLL As New List(Of IFlasher)
        Dim oFlasher As New List(Of IFlasher)

        If (Me.IsFlashImageFileLoaded) Then
            Dim iIndex As Integer = 0
            For Each oflsh As IFlasher In Me.CommunicationHelper.Flasher

                If (TypeOf (oflsh.FlashImageParser) Is clsLogicLinkHexFileParser) Then
                    If (CType(oflsh.FlashImageParser, clsLogicLinkHexFileParser).LOGIClinkAppHeader.DeviceInterface = EnumInterface.None) Then
                        oFlasherLL.Add(oflsh)
                    Else
                        oFlasher.Add(oflsh)
                    End If
                Else
                    oFlasher.Add(oflsh)
                End If
                iIndex += 1
            Next
        End If

        oFlasherLL.AddRange(oFlasher)

        ' When no image is loaded, both lists stay empty, so Flasher becomes an empty list.
        Me.CommunicationHelper.Flasher = oFlasherLL
    End Sub

    ''' <summary>
    ''' Flashes every image in Flasher in order and returns the first error. If no image is loaded,
    ''' it returns NoError without doing anything.
    ''' </summary>
    Protected Function flashFirmware(Optional ByVal bReconnectAfterFlash As Boolean = False,
                                     Optional ByVal bDetectAndWakeUpDevice As Boolean = True,
                                     Optional ByVal bFlashImageDeviceAutoDetect As Boolean = False) As enCommunicationErrors

        flashFirmware = enCommunicationErrors.NoError
        Dim iIndex As Integer = 0

        If (Me.IsFlashImageFileLoaded) Then
            ' Sorting happens before the loop because iIndex selects both the flasher and the
            ' per-index flag read through Me(iIndex). Both must follow the sorted order.
            Me.sortFlasher()
            For Each oflsh As IFlasher In Me.CommunicationHelper.Flasher
                If (bDetectAndWakeUpDevice) Then
                    Dim iDevClass As EnumDeviceClass
                    iDevClass = EnumDeviceClass.EMPTY
                    'Get supported device from image and detect supported devices
                    If (bFlashImageDeviceAutoDetect AndAlso Me.IsFlashImageFileLoaded) Then
                        iDevClass = Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.getSupportedDeviceClasses
                    ElseIf (Me.IsLOGIClinkAdapterConnected) Then    'Reflash LOGIClink
                        iDevClass = EnumDeviceClass.LOGIClink
                    ElseIf (IsUSB2LogicDriveConverterConnected) Then
                        iDevClass = EnumDeviceClass.BL40_KART_BOX_SP320_BOOTDOWNLOADER
                    Else
                        iDevClass = EnumDeviceClass.UNKNOWN_40_KART_BOX_SPC320
                    End If
                    Me.initControlbox(False, iDevClass, False)

                End If
                ' Every image goes to FirstConnectedControlboxInfo. The loop ends at the first
                ' result other than NoError.
                flashFirmware = flashFirmware(Me.FirstConnectedControlboxInfo, iIndex, bReconnectAfterFlash, bFlashImageDeviceAutoDetect)

                If (flashFirmware <> enCommunicationErrors.NoError) Then Exit Function
                iIndex += 1
            Next

        End If
    End Function

    ''' <summary>
    ''' Flashes one image, selected by index, through the current communication object. Afterwards
    ''' it always tries to reconnect, and errors from that step do not affect the returned code.
    ''' </summary>
    Private Function flashFirmware(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal iIndex As Integer, Optional ByVal bReconnectAfterFlash As Boolean = False, Optional ByVal bFlashImageDeviceAutoDetect As Boolean = False) As enCommunicationErrors
        flashFirmware = enCommunicationErrors.NoError

        ' When the default indexed property reports False for this index, the image is not flashed
        ' and ControlboxNotAvailableForBootdownload is returned.
        If (Me(iIndex)) Then 'flashing activated
            'Check if Controlbox is alive
            Me.checkCBIsAlive(oConnectedControlboxInfo, False, EnumDeviceClass.EMPTY)

            Dim iFlashRet As enFlashToolErrors
            ' A missing communication object is created by opening the port first. The flasher
            ' needs that object before it can send anything.
            If (Me.CBCommunicationObject Is Nothing) Then Me.initControlboxOpenPort(False, EnumDeviceClass.EMPTY, False)
            Me.CommunicationHelper.Flasher(iIndex).CBCommunicationObject = Me.CBCommunicationObject 'set the communication object

            If (oConnectedControlboxInfo.IsInitialized = True) Then
                oConnectedControlboxInfo.Controlbox.Connect()
                'Check if Controlbox is alive
                Me.checkCBIsAlive(oConnectedControlboxInfo, False, EnumDeviceClass.EMPTY)
            End If

            ' Whether the flasher checks the image's control box identifier is read from the
            ' setting AppSettings_FlashToolCBHexFileCheck, which defaults to False.
            Me.CommunicationHelper.Flasher(iIndex).CheckHexFileControlboxIdentifier = clsSysInfo.getConfigBoolean(My.Settings, "AppSettings_FlashToolCBHexFileCheck", False, False)
            iFlashRet = Me.CommunicationHelper.Flasher(iIndex).flashFirmware(bFlashImageDeviceAutoDetect)
            ' -100 is mapped to FlashFirmwareError and 0 to NoError. Every other flash-tool code
            ' is cast numerically into enCommunicationErrors.
            Select Case iFlashRet
                Case -100
                    flashFirmware = enCommunicationErrors.FlashFirmwareError
                Case 0
                    flashFirmware = enCommunicationErrors.NoError
                Case Else
                    flashFirmware = CType(iFlashRet, enCommunicationErrors)
            End Select
        Else
            flashFirmware = enCommunicationErrors.ControlboxNotAvailableForBootdownload
        End If

        Try
            ' The sleep uses ReconnectAfterFirmwareFlashTimeoutMin in milliseconds, as
            ' Thread.Sleep expects. reinitCB then runs whether or not the flash succeeded.
            If (bReconnectAfterFlash = True) Then Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)   'let the controlbox boot up
            Me.reinitCB()
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Waits until the first box answers the alive check. It returns the estimated milliseconds
    ''' since flashing (polling time plus the minimum timeout), or -1 once the maximum timeout is
    ''' reached.
    ''' </summary>
    Public Function reconnectAfterFlashing() As Long
        Dim oConnectedControlboxInfo As clsConnectedControlboxInfo = Me.FirstConnectedControlboxInfo
        ' The boot-up wait and reinitCB run first only for DeviceType 0 or 1. Other device types
        ' begin polling at once.
        If (oConnectedControlboxInfo.DeviceType = 1 Or oConnectedControlboxInfo.DeviceType = 0) Then
            Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)   'let the controlbox boot up
            Me.reinitCB()
        End If
        Dim iTime1 As Long = Now.Ticks
        Dim iSleep As Integer = 150
        While (Me.checkCBIsAlive(oConnectedControlboxInfo, False, EnumDeviceClass.EMPTY) = False)
            If (iSleep >= 0) Then Thread.Sleep(iSleep)
            ' Ticks are 100 ns, so dividing by 10^4 gives milliseconds. Example: with a minimum of
            ' 3000 and a maximum of 20000, polling stops after about 17000 ms, with 150 ms pauses
            ' between checks.
            If (((((Now.Ticks - iTime1) \ (10 ^ 4)) + oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)) >= oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMax) Then
                reconnectAfterFlashing = -1
                Exit Function
            End If
        End While
        ' Example: with a minimum of 3000 and an answer after 1200 ms of polling, the function
        ' returns 4200.
        reconnectAfterFlashing = ((Now.Ticks - iTime1) \ (10 ^ 4)) + oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin
    End Function

    ''' <summary>
    ''' Parses an Intel hex image held in a string into a new single-entry Flasher list. An empty
    ''' string returns FlashFiles without touching the list.
    ''' </summary>
    Public Function parseFlashImageString(ByVal strHexData As String) As enCommunicationErrors 'Load Hex Image String only if no channel is with Firmware update activated
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError   'init error code with no error
        Dim oHexFileParser As IHexFileParser

        If (strHexData <> "") Then
            oHexFileParser = New clsIntelHexFileParser

            'Create and initialise new Hex image
            Me.CommunicationHelper.Flasher = New List(Of IFlasher)
            ' The previous list is dropped before parsing, so a failed parse still replaces it.
            Me.CommunicationHelper.Flasher.Add(New clsFlasher(oHexFileParser))
            'read hex File
            iRet = Me.CommunicationHelper.Flasher(0).readFlashImageString(strHexData)
            ' The codes -102, -182 and NoError are returned as they come. Every other parser
            ' result becomes FlashFirmwareImageInvalidError.
            If (iRet <> -102) AndAlso (iRet <> -182) AndAlso (iRet <> enCommunicationErrors.NoError) Then iRet = enCommunicationErrors.FlashFirmwareImageInvalidError
        Else
            iRet = enCommunicationErrors.FlashFiles
        End If

        If (iRet <> enCommunicationErrors.NoError) Then oHexFileParser = Nothing 'reset Hex File

        Return iRet
    End Function

    ''' <summary>
    ''' Builds one flasher per path in the order given, and installs the collection only if every
    ''' file loaded with NoError. After a failure the previous Flasher list stays in place. An empty
    ''' path list installs an empty list.
    ''' </summary>
    Public Function loadAndParseFlashHexFile(ByVal lstFilePath As List(Of String)) As enCommunicationErrors
        loadAndParseFlashHexFile = enCommunicationErrors.NoError
        Dim oHexFileParser As IHexFileParser
        Dim oFlashImageCollection As New List(Of IFlasher)

        For Each strFile In lstFilePath
            If My.Computer.FileSystem.FileExists(strFile) = True Then
                ' The parser is chosen by extension, ignoring case. Example: "fw.BIN" gives
                ' ".BIN", then "bin", so it gets the .bin parser; every other extension gets the
                ' Intel hex parser.
                If IO.Path.GetExtension(strFile).Replace(".", "").ToLower = "bin" Then
                    oHexFileParser = New clsLogicLinkHexFileParser(strFile)
                Else
                    oHexFileParser = New clsIntelHexFileParser
                End If

                Dim oFlasher As IFlasher = New clsFlasher(oHexFileParser)
                oFlashImageCollection.Add(oFlasher)

                'read hex File
                loadAndParseFlashHexFile = CType(oFlasher.readFlashImageFile(strFile), enCommunicationErrors)
                ' Only -102, FlashFiles and NoError are returned as they come. Any other result
                ' becomes FlashFirmwareImageInvalidError.
                If (loadAndParseFlashHexFile <> -102) AndAlso (loadAndParseFlashHexFile <> enCommunicationErrors.FlashFiles) AndAlso (loadAndParseFlashHexFile <> enCommunicationErrors.NoError) Then
                    loadAndParseFlashHexFile = enCommunicationErrors.FlashFirmwareImageInvalidError
                End If
            Else
                loadAndParseFlashHexFile = enCommunicationErrors.FlashFiles
            End If
            ' The first file that does not end with NoError stops the loop. Its code becomes the
            ' function's result.
            If (loadAndParseFlashHexFile <> enCommunicationErrors.NoError) Then
                oHexFileParser = Nothing 'reset Hex File
                Exit For
            End If
        Next

        If loadAndParseFlashHexFile = enCommunicationErrors.NoError Then
            Me.CommunicationHelper.Flasher = oFlashImageCollection
        End If
    End Function

    ''' <summary>
    ''' Loads a single image file into a new single-entry Flasher list, choosing the parser by
    ''' extension in the same way as the list overload.
    ''' </summary>
    Public Function loadAndParseFlashHexFile(ByVal strPath As String) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = enCommunicationErrors.NoError

        Dim oHexFileParser As IHexFileParser
        If My.Computer.FileSystem.FileExists(strPath) = True Then
            If IO.Path.GetExtension(strPath).Replace(".", "").ToLower = "bin" Then
                oHexFileParser = New clsLogicLinkHexFileParser(strPath)
            Else
                oHexFileParser = New clsIntelHexFileParser
            End If
            'Create and initialise new Hex image
            Me.CommunicationHelper.Flasher = New List(Of IFlasher)
            ' The list is replaced before the file is read, so a failed read also discards the
            ' previous images.
            Me.CommunicationHelper.Flasher.Add(New clsFlasher(oHexFileParser))
            'read hex File
            iRet = Me.CommunicationHelper.Flasher(0).readFlashImageFile(strPath)
        Else
            iRet = enCommunicationErrors.FlashFiles
        End If

        ' The mapping applies to the results of both branches. Only -102, -182 and NoError pass
        ' through unchanged.
        If (iRet <> -102) AndAlso (iRet <> -182) AndAlso (iRet <> enCommunicationErrors.NoError) Then iRet = enCommunicationErrors.FlashFirmwareImageInvalidError

        If (iRet <> enCommunicationErrors.NoError) Then oHexFileParser = Nothing 'reset Hex File

        Return iRet
    End Function

    ''' <summary>
    ''' Looks only at the first flasher's image header. It returns True when the MCU type is one of
    ''' the two listed and the build type is Release; without a loaded image or header it returns
    ''' False.
    ''' </summary>
    Public Function isFlashImageNotReFlashableWithCT() As Boolean
        If (Me.IsFlashImageFileLoaded) AndAlso Not (Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader Is Nothing) Then
            Return ((Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.MCUType = enMCUType.stm32fx2xx) Or (Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.MCUType = enMCUType.stm32fx107)) AndAlso (Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.BuildType = enBuildType.Release)
        Else
            Return False
        End If
    End Function

End Class
End Namespace
