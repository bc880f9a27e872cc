' Transfers dongle data between the control box and the shared CommData.DongleDataImage, and finds
' bootloaders and reads their versions. UploadDongleData reads the dongle revision to pick a
' buffer size, then reads the dongle bytes into the image. DownloadDongleData writes the image
' back. The verifiers re-upload and either compare the bytes with a snapshot or check format and
' content against data built by BuildDongleData. InitBootloader scans for bootloaders and wraps
' each one in a connected control box entry, and the version helpers read from the bootloader
' object or from control box ID data.
Option Explicit On

Imports System.Runtime.CompilerServices
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.SysTypes
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.BL
Imports GarroVik.Communication.Base.BL.DataTypes


Namespace CommHigh
Partial Public Class CommBase

#Region "Structures, Enums and Constants"

#End Region

#Region "XCP errrors - ASC Slave Specific Command"

#Region "Dongle - Upload/download"
    ''' <summary>
    ''' Synchronized locks the whole CommBase instance for the call, as on every method here; the
    ''' verifiers call UploadDongleData on the same thread and re-enter that lock. On success the
    ''' image holds exactly iDataSize uploaded bytes; on a failed dongle read it is Nothing.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function UploadDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As SCommunicationError

        UploadDongleData = New SCommunicationError

        Dim iDataSize As Integer = CommBase.C_DONGLEDATASIZE_REV0
        Dim aucData As Byte() = New Byte(iDataSize - 1) {}
        Dim iDataBytesRead As Integer = 0

        ' ReadIDDongleVersion reports the dongle revision through iDataBytesRead. Any error it
        ' returns is replaced by DONGLE_UPLOAD_FAILED in the final Else.
        UploadDongleData = ReadIDDongleVersion(oConnectedControlboxInfo, iDataBytesRead)

        If UploadDongleData.IsError = False Then

            'clear imag
            CommData.DongleDataImage = New Byte() {}
            'get size to dongle revision
            If iDataBytesRead >= 0 And iDataBytesRead <= 1 Then
                'Set size to upload legacy dongle data format
                If iDataBytesRead = 0 Then
                    ' Only revisions 0 and 1 pass the range test above, and both get the REV0
                    ' buffer size.
                    iDataSize = CommBase.C_DONGLEDATASIZE_REV0
                ElseIf iDataBytesRead = 1 Then
                    iDataSize = CommBase.C_DONGLEDATASIZE_REV0
                    ' The revision value is reset to 0 here, and this method does not read it
                    ' again.
                    iDataBytesRead = 0
                ElseIf iDataBytesRead >= 2 Then
                    iDataSize = CommBase.C_DONGLEDATASIZE_REV2
                End If
                ' ReDim replaces the buffer with a zeroed array of the chosen size, so the read
                ' below fills exactly iDataSize bytes.
                ReDim aucData(iDataSize - 1)
            Else
                ' Any revision outside 0 and 1, whether negative or 2 and above, stops here.
                ' CommData.DongleDataImage then stays the empty array set above, not Nothing.
                UploadDongleData = New SCommunicationError(ECommunicationError.DONGLE_TYPE_MISMATCH)
                Exit Function
            End If

            'Dongle version fits to this expected length.
            If oConnectedControlboxInfo.IsControlboxInitialized = False Or IsCOMPortOpen = False Then
                ' An upload needs an initialized control box and an open COM port. The image is
                ' again left as the empty array.
                UploadDongleData = New SCommunicationError(ECommunicationError.DONGLE_UPLOAD_FAILED)
                Exit Function
            End If

            'check if on line
            CheckCBIsAlive(oConnectedControlboxInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE})
            ' If the control box does not answer, the upload still goes ahead when
            ' CheckIsDongleConnected reports no error in the second item of its result tuple.
            If oConnectedControlboxInfo.IsControlboxAlive = False Then
                Dim oResult = CheckIsDongleConnected(oConnectedControlboxInfo, False)
                If oResult.Item2.IsError Then
                    UploadDongleData = New SCommunicationError(ECommunicationError.DONGLE_UPLOAD_FAILED)
                    Exit Function
                End If
            End If

            ' Reads iDataSize bytes of the dongle area into aucData. DownloadDongleData passes the
            ' same 83 argument to Write.
            UploadDongleData = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.DongleData, aucData, 83, iDataSize)
            ' A short read counts as a failure: the reported byte count must reach iDataSize
            ' before the whole buffer becomes the shared image.
            If UploadDongleData.IsError = False AndAlso UploadDongleData.AffectedDataBytesOrElements >= iDataSize Then
                CommData.DongleDataImage = aucData
            Else
                ' After a failed read the image is Nothing rather than an empty array. Both
                ' verifiers check IsError before reading the image's Length.
                CommData.DongleDataImage = Nothing
                UploadDongleData = New SCommunicationError(ECommunicationError.DONGLE_UPLOAD_FAILED) 'No data received
            End If
        Else
            ' A failed version read is reported as DONGLE_UPLOAD_FAILED, and the image is left
            ' untouched.
            UploadDongleData = New SCommunicationError(ECommunicationError.DONGLE_UPLOAD_FAILED) 'No data received
        End If

    End Function


    ''' <summary>
    ''' Writes the current CommData.DongleDataImage to the dongle area. The write length is always
    ''' the REV0 size, whatever the image length. A reported byte count other than that size is a
    ''' failure.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function DownloadDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As SCommunicationError

        DownloadDongleData = New SCommunicationError

        Dim iDataSize As Integer = CommBase.C_DONGLEDATASIZE_REV0
        Dim swDongleData As Byte() = CommData.DongleDataImage

        If oConnectedControlboxInfo.IsControlboxInitialized = False Or IsCOMPortOpen = False Then
            DownloadDongleData = New SCommunicationError(ECommunicationError.DONGLE_DOWNLOAD_FAILED)
            Exit Function
        End If

        ' There is no dongle-presence fallback here, unlike UploadDongleData: a control box that
        ' does not answer fails the download at once.
        CheckCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.NONE)
        If oConnectedControlboxInfo.IsControlboxAlive = False Then
            DownloadDongleData = New SCommunicationError(ECommunicationError.DONGLE_DOWNLOAD_FAILED)
            Exit Function
        End If

        '---   write parameterization file   ----------------------------------------------------------------------------
        DownloadDongleData = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.DongleData, swDongleData, 83, iDataSize)
        ' The reported count must equal iDataSize exactly. A call error and a count mismatch both
        ' become DONGLE_DOWNLOAD_FAILED.
        If DownloadDongleData.IsError OrElse DownloadDongleData.AffectedDataBytesOrElements <> iDataSize Then
            DownloadDongleData = New SCommunicationError(ECommunicationError.DONGLE_DOWNLOAD_FAILED)
        End If

    End Function


    ''' <summary>
    ''' Writes the image, then reads it back for a byte comparison. A write failure maps to
    ''' GlobalPassiveWriteError, and a failed upload or a mismatch maps to
    ''' GlobalPassiveWriteVerificationError. The order matters: the compare check snapshots
    ''' CommData.DongleDataImage as its reference before uploading over it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function DownloadAndVerifyDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        Dim oCommError As New SCommunicationError

        oCommError = DownloadDongleData(oConnectedControlboxInfo)
        If oCommError.IsError Then Return (enCommunicationErrors.GlobalPassiveWriteError, oCommError)

        oCommError = VerifyDongleDataUploadCompareCheck(oConnectedControlboxInfo)
        If oCommError.IsError Then Return (enCommunicationErrors.GlobalPassiveWriteVerificationError, oCommError)

        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function


    ''' <summary>
    ''' Checks the dongle's content for validity and for agreement with built data, then calls
    ''' VerifyGlobalImage with bCommit, True and iVerifyImageSize packed into one tuple, plus
    ''' LastCommitError. If the dongle check fails, the method returns
    ''' GlobalPassiveWriteVerificationError and does not call VerifyGlobalImage.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function VerifyDongleParameterFileAndDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                           bUseImageFileInfo As Boolean,
                                                           Optional bCommit As Boolean = False,
                                                           Optional iVerifyImageSize As Integer = -1) _
                                                       As (enCommunicationErrors, SCommunicationError)

        VerifyDongleParameterFileAndDongleData = (enCommunicationErrors.OK, New SCommunicationError)
        Dim oCommError As New SCommunicationError

        oCommError = VerifyDongleDataUploadFormatAndCRC(oConnectedControlboxInfo, bUseImageFileInfo)
        If oCommError.IsError Then Return (enCommunicationErrors.GlobalPassiveWriteVerificationError, oCommError)

        Return VerifyGlobalImage(oConnectedControlboxInfo, (bCommit, True, iVerifyImageSize), LastCommitError)
    End Function

    ''' <summary>
    ''' Compares the image as it stood before the call with a fresh upload. On a mismatch the image
    ''' is restored to the snapshot, so callers keep the data they meant to write. On success it
    ''' holds the uploaded bytes, which equal the snapshot.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function VerifyDongleDataUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As SCommunicationError

        VerifyDongleDataUploadCompareCheck = New SCommunicationError

        '---   "memorize"/copy current eprom data   ---------------------------------------------------------------------
        Dim swDongleData As Byte() = New Byte() {}
        ' Clone makes a separate copy, because UploadDongleData replaces CommData.DongleDataImage.
        ' A Nothing image becomes an empty snapshot, so any successful upload of nonzero length
        ' then fails the length check.
        If CommData.DongleDataImage IsNot Nothing Then swDongleData = CType(CommData.DongleDataImage.Clone(), Byte())

        '---   read and check eeprom data   -----------------------------------------------------------------------------
        VerifyDongleDataUploadCompareCheck = UploadDongleData(oConnectedControlboxInfo)

        ' If the upload itself fails, its error is returned and the snapshot is not restored. The
        ' image stays empty or Nothing, as UploadDongleData left it.
        If VerifyDongleDataUploadCompareCheck.IsError = False Then

            '---   Dongle data length changed   -----------------------------------------------------------------------------
            If swDongleData.Length <> CommData.DongleDataImage.Length Then
                ' The lengths are checked first so that the byte loop below can index both arrays
                ' within the same bounds.
                CommData.DongleDataImage = swDongleData
                VerifyDongleDataUploadCompareCheck = New SCommunicationError(ECommunicationError.DONGLE_COMPARISON_CHECK_FAILED)
                Exit Function
            End If

            '---   check data   ---------------------------------------------------------------------------------------------
            Dim swImage As Byte() = CType(CommData.DongleDataImage.Clone(), Byte())
            ' Example: a snapshot of {1, 2, 3} and an upload of {1, 2, 4} differ at index 2. The
            ' loop stops there, the image goes back to {1, 2, 3}, and
            ' DONGLE_COMPARISON_CHECK_FAILED is returned.
            For i As Integer = 0 To swImage.Length - 1
                If swImage(i) <> swDongleData(i) Then

                    '---   (write) verification error   -------------------------------------------------------------------------
                    CommData.DongleDataImage = swDongleData
                    VerifyDongleDataUploadCompareCheck = New SCommunicationError(ECommunicationError.DONGLE_COMPARISON_CHECK_FAILED)
                    Exit Function
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Re-uploads the dongle and checks it in three steps: CheckDongleDataValid on a copy of the
    ''' raw bytes, then ParseDongleData into a structured value, then a comparison with data from
    ''' BuildDongleData for the same dongle version. A failed step returns
    ''' DONGLE_COMPARISON_CHECK_FAILED, except a parse error, which is returned as it stands.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function VerifyDongleDataUploadFormatAndCRC(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, bUseImageFileInfo As Boolean) As SCommunicationError

        VerifyDongleDataUploadFormatAndCRC = New SCommunicationError

        '---   "memorize"/copy current eprom data   ---------------------------------------------------------------------
        Dim swDongleData As Byte() = New Byte() {}
        If CommData.DongleDataImage IsNot Nothing Then swDongleData = CType(CommData.DongleDataImage.Clone(), Byte())

        '---   read and check eeprom data   -----------------------------------------------------------------------------
        VerifyDongleDataUploadFormatAndCRC = UploadDongleData(oConnectedControlboxInfo)

        If VerifyDongleDataUploadFormatAndCRC.IsError = False Then
            Dim DongleDataImage As Byte() = CType(CommData.DongleDataImage.Clone(), Byte())

            '-------------------------------------------------------------------------------------------------------------------
            If Not CheckDongleDataValid(DongleDataImage) Then
                VerifyDongleDataUploadFormatAndCRC = New SCommunicationError(ECommunicationError.DONGLE_COMPARISON_CHECK_FAILED)
                Exit Function
            End If

            '-------------------------------------------------------------------------------------------------------------------
            Dim DongleDatafromDongle As New clsCommunicationBaseHandler.SDongleData(True)
            VerifyDongleDataUploadFormatAndCRC = ParseDongleData(oConnectedControlboxInfo, DongleDatafromDongle)
            ' A zero-calibration parse error still goes on to the comparison. If the comparison
            ' passes, that error code is what the method returns, because it is only overwritten
            ' on failure.
            If Not VerifyDongleDataUploadFormatAndCRC.IsError OrElse VerifyDongleDataUploadFormatAndCRC.ErrorCode = ECommunicationError.DONGLE_ZERO_CALIBRATION_ERROR Then
                Dim DongleDatafromCalibFile As New clsCommunicationBaseHandler.SDongleData(True)
                ' The built data uses the version parsed from the dongle, so both sides follow the
                ' same revision. BuildDongleData returning False counts as a comparison failure.
                If BuildDongleData(oConnectedControlboxInfo,
                                   DongleDatafromDongle.DongleVersion,
                                   bUseImageFileInfo,
                                   New Byte() {},
                                   DongleDatafromCalibFile) Then

                    '-----------------------------------------------------------------------------------------------------------
                    If DongleDatafromDongle.compareDongleData(DongleDatafromCalibFile) <> enCommunicationErrors.OK Then
                        ' compareDongleData reports through enCommunicationErrors, and any result
                        ' other than OK is treated as a mismatch.
                        VerifyDongleDataUploadFormatAndCRC = New SCommunicationError(ECommunicationError.DONGLE_COMPARISON_CHECK_FAILED)
                    End If
                Else
                    VerifyDongleDataUploadFormatAndCRC = New SCommunicationError(ECommunicationError.DONGLE_COMPARISON_CHECK_FAILED)
                End If
            End If
        End If

    End Function
#End Region

#Region "Bootloader specific functions"
    ''' <summary>
    ''' Gives one of three outcomes: OK when the bootloader answers, BOOTLOADER_NOT_ALIVE when it
    ''' does not, and BootloaderInitializationError with BOOTLOADER_IS_NOTHING when no bootloader
    ''' object is attached to the entry.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function IsBootloaderAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        If oConnectedControlboxInfo.Bootloader IsNot Nothing Then
            If oConnectedControlboxInfo.Bootloader.IsAlive() Then
                Return (enCommunicationErrors.OK, New SCommunicationError)
            Else
                Return (enCommunicationErrors.BOOTLOADER_NOT_ALIVE, New SCommunicationError(ECommunicationError.BOOTLOADER_NOT_ALIVE))
            End If
        Else
            Return (enCommunicationErrors.BootloaderInitializationError, New SCommunicationError(ECommunicationError.BOOTLOADER_IS_NOTHING))
        End If
    End Function

#End Region

#Region "Bootloader Init"
    ''' <summary>
    ''' InitBootloader reads this flag only when a specific bootloader class is requested.
    ''' </summary>
    Private _BootloaderFullRangeScan As Boolean
    Public Property BootloaderFullRangeScan() As Boolean
        Get
            Return _BootloaderFullRangeScan
        End Get
        Set(ByVal value As Boolean)
            _BootloaderFullRangeScan = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only if the scan finds a bootloader class and every entry in
    ''' CBCommunicationObject.BootloaderList answers IsAlive. lstConnectedBootloader is reset first,
    ''' so when the scan finds nothing it is an empty list.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function InitBootloader(ByVal oLimitedDetectedDeviceEnumClass As EBootloaderClasses,
                               ByVal bDoNotAddToConnectedDeviceList As Boolean,
                               ByRef lstConnectedBootloader As List(Of clsConnectedControlboxInfo),
                               Optional ByVal oDeviceClassification As EDeviceClassifications = EDeviceClassifications.ALL) _
                           As Boolean

        Dim bBootloaderFound As Boolean = False
        Dim oBootloaderClassFound As EBootloaderClasses = EBootloaderClasses.NONE
        lstConnectedBootloader = New List(Of clsConnectedControlboxInfo)

        ' When the result is to be published, a fresh connected-device entry is created before the
        ' scan.
        If bDoNotAddToConnectedDeviceList = False Then
            CreateNewConnectedControlboxInfo()
        End If

        ' NONE means no restriction: the classification-only overload is used, and
        ' BootloaderFullRangeScan is ignored.
        If oLimitedDetectedDeviceEnumClass = EBootloaderClasses.NONE Then
            oBootloaderClassFound = CBCommunicationObject.GetConnectedBootloader(oDeviceClassification)
        Else
            oBootloaderClassFound = CBCommunicationObject.GetConnectedBootloader(oLimitedDetectedDeviceEnumClass, BootloaderFullRangeScan, oDeviceClassification)
        End If

        ' NONE and SERIAL count as not found, and every other class, listed or not, counts as
        ' found. The explicit list therefore gives the same result as Case Else.
        Select Case oBootloaderClassFound
            Case EBootloaderClasses.NONE
                bBootloaderFound = False
            Case EBootloaderClasses.SERIAL
                bBootloaderFound = False
            Case EBootloaderClasses.IEC_KMD1xxxBL, EBootloaderClasses.IEC_HMAxxBL, EBootloaderClasses.IEC_IMA01xBL, EBootloaderClasses.LH_S12BL, EBootloaderClasses.ST_BL, EBootloaderClasses.ST_BL2, EBootloaderClasses.LH_S12_BL, EBootloaderClasses.SERIAL_GW1ST_BL, EBootloaderClasses.LH_STM32F_BL
                bBootloaderFound = True
            Case Else
                bBootloaderFound = True
        End Select

        InitBootloader = bBootloaderFound
        If bBootloaderFound Then
            Dim oBootloader As IBootloader
            Dim lstCBIinternal As New List(Of clsConnectedControlboxInfo)
            For Each oBootloader In CBCommunicationObject.BootloaderList
                Dim oCBInfo As clsConnectedControlboxInfo = New clsConnectedControlboxInfo(SessionData) With {.Bootloader = oBootloader}
                ' bBootloaderFound is always True inside this loop. And does not short-circuit, so
                ' IsAlive is called on every bootloader even after one has failed. With an empty
                ' BootloaderList the result stays True.
                If bBootloaderFound = True Then
                    'Conteollbox alive after init bootloader
                    InitBootloader = InitBootloader And oBootloader.IsAlive()
                End If
                lstCBIinternal.Add(oCBInfo)
            Next
            lstConnectedBootloader = lstCBIinternal

            ' ConnectedControlboxInfoList is replaced only when publishing is allowed and at least
            ' one bootloader was wrapped. An empty list of bootloaders leaves the existing list in
            ' place.
            If bDoNotAddToConnectedDeviceList = False Then
                If lstCBIinternal.Count > 0 Then
                    Me.ConnectedControlboxInfoList = lstCBIinternal
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the bootloader's short info string and software version. An initialized bootloader
    ''' is answered from the bootloader object's existing info. Otherwise ReadBootloaderInfo queries
    ''' the device first, and the strings are again read from the bootloader object; the
    ''' StructBootloaderInfo passed in is a temporary that is then discarded.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetBootloaderVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sBootloaderVersion As (String, String)) As (enCommunicationErrors, SCommunicationError)
        Dim oCommError As New SCommunicationError
        If oConnectedControlboxInfo.IsBootloaderInitialized Then
            sBootloaderVersion = (oConnectedControlboxInfo.BootloaderShortInfoString, oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion.ToString)
        Else
            oCommError = ReadBootloaderInfo(oConnectedControlboxInfo, New StructBootloaderInfo)
            If Not oCommError.IsError Then
                sBootloaderVersion = (oConnectedControlboxInfo.BootloaderShortInfoString, oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion.ToString)
            Else
                ' On failure both strings are empty, and BootloaderInitializationError is returned
                ' with the underlying error.
                sBootloaderVersion = ("", "")
            End If
        End If
        If oCommError.IsError Then
            Return (enCommunicationErrors.BootloaderInitializationError, oCommError)
        Else
            Return (enCommunicationErrors.OK, oCommError)
        End If
    End Function


    ''' <summary>
    ''' Connects, asks for the version, and always disconnects in Finally, even when Connect or
    ''' GetVersion throws. An exception yields BOOTLOADER_ERROR carrying it. A missing bootloader,
    ''' or GetVersion returning False, yields INIT_BOOTLOADER_FAILED.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function ReadBootloaderInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBootloaderInfo As StructBootloaderInfo) As SCommunicationError
        Dim bOK As Boolean
        If oConnectedControlboxInfo.Bootloader Is Nothing Then
            bOK = False
        Else
            Try
                oConnectedControlboxInfo.Bootloader.Connect()
                bOK = oConnectedControlboxInfo.Bootloader.GetVersion(oBootloaderInfo)
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.BOOTLOADER_ERROR, ex)
            Finally
                oConnectedControlboxInfo.Bootloader.Disconnect()
            End Try
        End If
        If bOK Then Return New SCommunicationError
        Return New SCommunicationError(ECommunicationError.INIT_BOOTLOADER_FAILED)
    End Function

    ''' <summary>
    ''' Reads the bootloader version from control box ID data, trying BOOTLOADERVERSION first and
    ''' BOOTLOADER_VERSION as the fallback. If neither gives enough bytes, the version is 0.0.0.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadBootloaderVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBLVersion As System.Version) _
                                      As (enCommunicationErrors, SCommunicationError)
        Dim oCommError As New SCommunicationError
        Dim hData As Integer = 0
        Dim aucData As Byte()
        ' The ID parser sizes the buffer for this field and device type, and the buffer is then
        ' zeroed. Creating it and the first read sit outside the Try, so exceptions there reach
        ' the caller.
        aucData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.BOOTLOADERVERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
        Array.Clear(aucData, 0, aucData.Length)
        oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.BOOTLOADERVERSION, aucData, hData, 1, EXCPErrorPacketCode.NONE)
        Try
            ' Two bytes are enough here: major and minor, with build 0. For example, bytes {3, 1}
            ' give 3.1.0.
            If Not oCommError.IsError AndAlso hData >= 0 AndAlso aucData.Length >= 2 Then
                oBLVersion = New System.Version(aucData(0), aucData(1), 0)
            Else
                ' The fallback read replaces oCommError, so a failed first read followed by a
                ' successful second one returns OK.
                hData = 0
                aucData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.BOOTLOADER_VERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
                Array.Clear(aucData, 0, aucData.Length)
                oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.BOOTLOADER_VERSION, aucData, hData, 1, EXCPErrorPacketCode.NONE)
                If Not oCommError.IsError AndAlso hData >= 0 AndAlso aucData.Length >= 3 Then
                    ' The build is a little-endian 16-bit value from bytes 2 and 3, or byte 2
                    ' alone when there are only three bytes. Example: {2, 5, 0x34, 0x12} gives
                    ' 2.5.4660, because 0x12 shifted left by 8 is 4608 and adding 0x34 (52) gives
                    ' 4660.
                    oBLVersion = New System.Version(aucData(0), aucData(1), If(aucData.Length >= 4, CInt(aucData(3)) << 8, 0) + aucData(2))
                Else
                    ' A read without error that returns too few bytes yields 0.0.0 and still
                    ' returns OK.
                    oBLVersion = New System.Version(0, 0, 0)
                End If
            End If
        Catch ex As Exception
            ' Any exception inside the Try resets the version to 0.0.0 and reports
            ' BOOTLOADER_ERROR, which maps to CBIDReadFailure below.
            oBLVersion = New System.Version(0, 0, 0)
            oCommError = New SCommunicationError(ECommunicationError.BOOTLOADER_ERROR, ex)
        End Try

        If oCommError.IsError = True Then
            Return (enCommunicationErrors.CBIDReadFailure, oCommError)
        Else
            Return (enCommunicationErrors.OK, oCommError)
        End If
    End Function

#End Region

#End Region

End Class

End Namespace
