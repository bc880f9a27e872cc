' Reads, checks and reports data about flash images and connected control boxes: flash image
' export and info, parameter image sizes, whether branding allows communication, production-data
' metadata and firmware versions. Most features come in three overload layers. A parameterless or
' first-device overload forwards to FirstConnectedControlboxInfo or index 0. A list overload walks
' ConnectedControlboxInfoList and collects per-box results into a dictionary keyed by the info
' object. A private single-box overload does the actual read through readAndRetryIDDataLowLevel,
' readIDDataLowLevel or the box's Controlbox object. Size checks resolve the global parameter
' image size from the box first and fall back to session database values.
Imports System.Collections.Generic
Imports System.Linq
Imports Garrovik.FlashTool
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.Communication.ControlBoxXCP
Imports Garrovik.Communication.Bootloader
Imports Garrovik.EpromImage
Imports Garrovik.Communication.IBootloader
Imports Garrovik.Tools.Logging

Namespace CommHigh
  Partial Public MustInherit Class clsCommunicationBaseHandler

    ' //////////////////////////////////////////////////////////////////////////////////
    ' // global
    ' //////////////////////////////////////////////////////////////////////////////////


    ' //////////////////////////////////////////////////////////////////////////////////
    ' // Flash
    ' //////////////////////////////////////////////////////////////////////////////////
    Public Function saveFlashImageToHDD(ByVal strPath As String) As enCommunicationErrors
      ' Forwards to the indexed overload with index 0, so only the first flasher's image is saved.
      Return saveFlashImageToHDD(strPath, 0)
    End Function

    Public Function saveFlashImageToHDD(ByVal strPath As String, ByVal iIndex As Integer) As enCommunicationErrors

      ' With no image loaded at iIndex, the method returns FLASHLOADER_NO_FLASHFILE_LOADED and
      ' does not touch the file system.
      If Me.IsFlashImageFileLoaded(iIndex) Then
        ' FlashData is cast to clsFlashAppHeaderInfo; if it holds another runtime type, CType
        ' throws InvalidCastException instead of returning an error code. A successful save falls
        ' through to the OK return below.
        If clsFileTypes.saveBinaryToHDD(strPath, CType(Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.FlashData, clsFlashAppHeaderInfo).FlashImageData, True) Then
        Else
          Return enCommunicationErrors.FLASHFILE_WRITE_ERROR
        End If
        Return enCommunicationErrors.OK
      Else
        Return enCommunicationErrors.FLASHLOADER_NO_FLASHFILE_LOADED
      End If

    End Function

    Public Function getFlashImageFWRev() As Version
      Return getFlashImageFWRev(0)
    End Function

    Public Function getFlashImageFWRev(ByVal iIndex As Integer) As Version

      ' AndAlso short-circuits, so AppInfoHeader is only read when an image is loaded at that
      ' index.
      If Me.IsFlashImageFileLoaded(iIndex) AndAlso Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.AppInfoHeader IsNot Nothing Then
        Return Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.AppInfoHeader.AppVersion
      Else
        ' Version 0.0.0 stands for both "no image" and "no app header", so callers cannot tell
        ' those cases apart from the return value.
        Return (New Version(0, 0, 0))
      End If

    End Function

    Public Function getFlashImageFileInfo() As List(Of String)
      Dim lstOut As List(Of String) = New List(Of String)

      ' Checks first whether any image is loaded at all, then checks each flasher by its position.
      If Me.IsFlashImageFileLoaded Then
        ' The counter is kept by hand to match the enumeration position of oFlasher, so that
        ' IsFlashImageFileLoaded(iIndex) tests the same flasher that is being enumerated.
        Dim iIndex As Integer = 0
        For Each oFlasher As IFlasher In Me.CommunicationHelper.Flasher
          If Me.IsFlashImageFileLoaded(iIndex) Then
            ' Only loaded flashers add an entry, so list positions do not match flasher indices:
            ' with flashers 0 and 2 loaded and 1 not, the list has two entries and the second
            ' describes flasher 2.
            lstOut.Add(oFlasher.FlashImageParser.ToString)
          End If
          iIndex = iIndex + 1
        Next
      End If

      Return lstOut

    End Function

    Private Function getFlashImageFileInfo(ByVal iIndex As Integer) As String
      ' An index without a loaded image yields an empty string rather than Nothing.
      Dim strOut As String = ""

      If Me.IsFlashImageFileLoaded(iIndex) Then
        strOut = Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.ToString
      End If

      Return strOut

    End Function

    Public Function setFlashFirmwareInfoDelegate(oFlashInfoDelegate As delegateFlashToolInfoUpdate) As Boolean
      Return Me.setFlashFirmwareInfoDelegate(oFlashInfoDelegate, 0)
    End Function

    Public Function setFlashFirmwareInfoDelegate(oFlashInfoDelegate As delegateFlashToolInfoUpdate, ByVal iIndex As Integer) As Boolean

      ' The delegate is only attached to a flasher that has an image loaded; otherwise the method
      ' returns False and the flasher's existing delegate stays as it was.
      If Not Me.IsFlashImageFileLoaded(iIndex) Then
        Return False
      End If

      Me.CommunicationHelper.Flasher(iIndex).InfoUpdateDelegate = oFlashInfoDelegate

      Return True

    End Function

    '////////////////////////////////////////////////////////////////////////////////
    '// EpromImage
    '////////////////////////////////////////////////////////////////////////////////
    ''' <summary>
    ''' Reads the parameter image size from the given parameter storage id inside the product id info string from the GTI.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <returns>returns the value, negative values for reading failure</returns>
    ''' <remarks></remarks>
    Private Function readFactoryParameterSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

      ' The received length is filled in by the low-level read but is not used further here.
      Dim iRxLength As Integer = 0
      Dim iFactoryParameterSize As Integer = 0

      ' The field length from the parser decides how many leading bytes of the buffer are
      ' converted to the result.
      Dim iFieldLength As Integer
      ' Get the length of the respective field from the guidings
      iFieldLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.FactoryParameterSize)

      ' Check if necessary data is known
      If Not oConnectedControlboxInfo.IsInitialized Then
        ' A result of -1 means the box info is not initialized, and -2 (below) means the read
        ' failed, so any negative value is a failure.
        Return -1
      End If

      ' The buffer is sized by the parser for this ID field and cleared before the read.
      Dim bReadBuffer() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.FactoryParameterSize)
      ' Clear array
      Array.Clear(bReadBuffer, 0, bReadBuffer.Length)

      If Me.readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.FactoryParameterSize, bReadBuffer, iRxLength, 1, EnumXCPErrorPacketCode.NO_ERROR) Then
        ' Only the first iFieldLength bytes of the buffer are converted into the Int32 size.
        iFactoryParameterSize = clsConvert.convertByteArray2Int32(bReadBuffer, 0, iFieldLength, False)
      Else
        iFactoryParameterSize = -2
      End If

      Return iFactoryParameterSize

    End Function

    ''' <summary>
    ''' Reads the parameter image size from the given parameter storage id inside the product id info string from the GTI.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <returns>returns the value, negative values for reading failure</returns>
    ''' <remarks></remarks>
    Private Function readAdaptiveParameterSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

      ' Same sequence as readFactoryParameterSize, applied to the AdaptiveParameterSize field: -1
      ' for uninitialized info, -2 for a failed read, otherwise the converted field value.
      Dim iRxLength As Integer = 0
      Dim iAdaptiveParameterSize As Integer = 0

      Dim iFieldLength As Integer
      ' Get the length of the respective field from the guidings
      iFieldLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.AdaptiveParameterSize)

      ' Check if necessary data is known
      If Not oConnectedControlboxInfo.IsInitialized Then
        Return -1
      End If

      Dim bReadBuffer() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.AdaptiveParameterSize)
      ' Clear array
      Array.Clear(bReadBuffer, 0, bReadBuffer.Length)

      If Me.readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.AdaptiveParameterSize, bReadBuffer, iRxLength, 1, EnumXCPErrorPacketCode.NO_ERROR) Then
        iAdaptiveParameterSize = clsConvert.convertByteArray2Int32(bReadBuffer, 0, iFieldLength, False)
      Else
        iAdaptiveParameterSize = -2
      End If

      Return iAdaptiveParameterSize

    End Function

    ''' <summary>
    ''' Reads the parameter image size from the given parameter storage id inside the product id info string from the GTI.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <returns>returns the value, negative values for reading failure</returns>
    ''' <remarks></remarks>
    Private Function readLocalParameterSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

      ' Same sequence as readFactoryParameterSize, applied to the LocalParameterSize field, with
      ' the same -1 and -2 failure values.
      Dim iRxLength As Integer = 0
      Dim iLocalParameterSize As Integer = 0

      Dim iFieldLength As Integer
      ' Get the length of the respective field from the guidings
      iFieldLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.LocalParameterSize)

      ' Check if necessary data is known
      If Not oConnectedControlboxInfo.IsInitialized Then
        Return -1
      End If

      Dim bReadBuffer() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.LocalParameterSize)
      ' Clear array
      Array.Clear(bReadBuffer, 0, bReadBuffer.Length)

      If Me.readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.LocalParameterSize, bReadBuffer, iRxLength, 1, EnumXCPErrorPacketCode.NO_ERROR) Then
        iLocalParameterSize = clsConvert.convertByteArray2Int32(bReadBuffer, 0, iFieldLength, False)
      Else
        iLocalParameterSize = -2
      End If

      Return iLocalParameterSize

    End Function

    Protected Function readGlobalParameterSizeImageFirstConnectedDevice() As Integer

      ' Reads straight from the first box, with no retry loop and no database fallback, unlike
      ' getGlobalParameterImageSizeFirstConnectedDevice.
      Return readGlobalParameterImageSize(FirstConnectedControlboxInfo)

    End Function

    Protected Function readGlobalParameterImageSize() As Dictionary(Of clsConnectedControlboxInfo, Integer)

      Return readGlobalParameterImageSize(ConnectedControlboxInfoList)

    End Function

    Protected Function readGlobalParameterImageSize(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)

      ' One entry per box, keyed by the info object. Negative values (-1, -2) are stored as they
      ' are. If the same info object appears twice in the list, Dictionary.Add throws
      ' ArgumentException.
      Dim dictLocalParameterImageSize = New Dictionary(Of clsConnectedControlboxInfo, Integer)
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        Dim iGlobalParameterImageSize As Integer = readGlobalParameterImageSize(oConnectedControlboxInfo)
        dictLocalParameterImageSize.Add(oConnectedControlboxInfo, iGlobalParameterImageSize)
      Next
      Return dictLocalParameterImageSize

    End Function

    Private Function readGlobalParameterImageSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

      ' Same pattern as the other size readers, applied to GlobalParameterImageSize: -1 for
      ' uninitialized info, -2 for a failed read. The retry and fallback wrapper is
      ' getGlobalParameterImageSize.
      Dim iRxLength As Integer = 0
      Dim iGlobalParameterImageSize As Integer = 0

      Dim iFieldLength As Integer
      ' Get the length of the respective field from the guidings
      iFieldLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.GlobalParameterImageSize)

      ' Check if necessary data is known
      If Not oConnectedControlboxInfo.IsInitialized Then
        Return -1
      End If

      Dim bReadBuffer() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.GlobalParameterImageSize)
      ' Clear array
      Array.Clear(bReadBuffer, 0, bReadBuffer.Length)

      If Me.readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.GlobalParameterImageSize, bReadBuffer, iRxLength, 1, EnumXCPErrorPacketCode.NO_ERROR) Then
        iGlobalParameterImageSize = clsConvert.convertByteArray2Int32(bReadBuffer, 0, iFieldLength, False)
      Else
        iGlobalParameterImageSize = -2
      End If

      Return iGlobalParameterImageSize

    End Function

    Public Function getEPROMImageSize() As Integer
      ' A missing EEPROM image reports size 0 instead of throwing.
      If (Me.EpromImage Is Nothing) Then
        Return 0
      End If
      Return Me.EpromImage.Length
    End Function

    Protected Function getGlobalParameterImageSizeFirstConnectedDevice(bReadSizeFromCB As Boolean) As Integer

      ' Resolves the size for the first box only, using the same read-then-database logic as the
      ' per-box overload.
      Return getGlobalParameterImageSize(bReadSizeFromCB, FirstConnectedControlboxInfo)

    End Function

    Protected Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean) As Dictionary(Of clsConnectedControlboxInfo, Integer)

      Return getGlobalParameterImageSize(bReadSizeFromCB, ConnectedControlboxInfoList)

    End Function

    Protected Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)

      ' Each box gets one entry. Duplicate info objects in the list make Dictionary.Add throw.
      Dim dictGlobalParameterImageSize = New Dictionary(Of clsConnectedControlboxInfo, Integer)
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        Dim iGlobalParameterImageSize As Integer = getGlobalParameterImageSize(bReadSizeFromCB, oConnectedControlboxInfo)
        dictGlobalParameterImageSize.Add(oConnectedControlboxInfo, iGlobalParameterImageSize)
      Next
      Return dictGlobalParameterImageSize

    End Function

    ''' <summary>
    ''' Gets the global parameter image size in bytes.
    ''' </summary>
    ''' <remarks>Handles GTI-specific sizes and DB-defined sizes.</remarks>
    ''' <returns>Image size in bytes. On error smaller or equal than 0.</returns>
    Private Function getGlobalParameterImageSize(ByVal bReadSizeFromCB As Boolean, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

      Dim iImageSize As Integer = 0

      clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", "START", "CT-CMD", enLogType.DEBUG, enLogStatus.OK)

      ' When reading from the box is requested, up to four attempts are made (0 To 3). Any
      ' non-positive result, including -1 for uninitialized info, triggers another attempt.
      If (bReadSizeFromCB) Then
        'Try to read the size from the connected CB
        For iIndex = 0 To 3
          iImageSize = readGlobalParameterImageSize(oConnectedControlboxInfo)

          ' The first positive size ends the retries; the result from earlier failed attempts is
          ' overwritten.
          If (iImageSize > 0) Then
            Exit For
          End If
        Next
      End If

      ' The database is used when box reading was skipped or all four attempts returned a value of
      ' zero or less. For example, with bReadSizeFromCB False, iImageSize is still 0 and goes
      ' straight to the database.
      If (iImageSize <= 0) Then
        'If something failed, load the sizes from the DB
        iImageSize = getDatabaseDefinedGlobalParameterImageSize(oConnectedControlboxInfo)
      End If

      ' Only the log entry type and status depend on the outcome; the size is returned either way.
      If (iImageSize > 0) Then
        clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", "STOP", "CT-CMD", enLogType.DEBUG, enLogStatus.OK)
      Else
        clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILED)
      End If

      Return iImageSize

    End Function

    ''' <summary>
    ''' Gets the global parameter image size in bytes from the database.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <returns>Image size in bytes. On error smaller or equal than 0.</returns>
    ''' <remarks>Finds firmware and controlbox. The controlbox is found using GTI information.</remarks>
    Private Function getDatabaseDefinedGlobalParameterImageSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

      ' Returns 0 when the device type is not found in session data or neither the firmware nor
      ' the controlbox entry defines a positive size.
      Dim iImageSize As Integer = 0

      ' Looks up the session controlbox by the device type enum of the connected box's Controlbox
      ' object.
      Dim oControlbox As clsControlbox = Me.SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.GetDeviceTypeEnum, False)
      If oControlbox IsNot Nothing Then
        ' Looks up the firmware entry by the box's ConfigVersionString.
        Dim oFirmware As clsFirmware = SessionData.getFirmware(oControlbox, oConnectedControlboxInfo.ConfigVersionString, True)
        ' A firmware-specific size takes precedence over the controlbox default. For example,
        ' firmware size 0 and controlbox size 4096 gives 4096; firmware size 8192 gives 8192
        ' whatever the controlbox value is.
        If oFirmware IsNot Nothing AndAlso oFirmware.EpromImageSize > 0 Then
          iImageSize = oFirmware.EpromImageSize
        Else
          If oControlbox IsNot Nothing AndAlso oControlbox.EpromImageSize > 0 Then
            iImageSize = oControlbox.EpromImageSize
          Else
            iImageSize = 0
          End If
        End If
      Else
        iImageSize = 0
      End If

      Return iImageSize

    End Function

    Private Function checkEPROMSize(ByVal bReadEpromSizeFromCB As Boolean) As enCommunicationErrors

      ' Checks against the first connected box only.
      Return checkEPROMSize(bReadEpromSizeFromCB, FirstConnectedControlboxInfo)

    End Function

    Private Function checkEPROMSize(ByVal bReadEpromSizeFromCB As Boolean, oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

      ' Whether the size is read from the box depends on the flag; the database fallback applies
      ' in every case.
      Dim iImageSize As Integer = getGlobalParameterImageSize(bReadEpromSizeFromCB, oConnectedControlboxInfo)

      ' OK only when an image exists and its length equals a positive resolved size. For example,
      ' an image of 8192 bytes with a resolved size of 8192 passes. A resolved size of 0 always
      ' fails, even for an empty image.
      If EpromImage IsNot Nothing AndAlso
         (iImageSize > 0 And
         EpromImage.Length = iImageSize) Then
        Return enCommunicationErrors.OK
      Else
        Return enCommunicationErrors.EPROM_IMAGE_LENGTH_WRONG
      End If

    End Function

    ''' <summary>
    ''' Check branding of connected controlbox
    ''' </summary>
    ''' <returns>True if branding of connected controlbox is ok, false in case of error</returns>
    ''' <remarks></remarks>
    Protected Function isCBCommunicationAllowedOfBranding() As Boolean

      ' Checks only the first connected box; the result is also stored on that box's
      ' WrongCBBranding.
      Return isCBCommunicationAllowedOfBranding(FirstConnectedControlboxInfo)

    End Function

    ''' <summary>
    ''' Check branding of connected controlbox
    ''' </summary>
    ''' <returns>True if branding of connected controlbox is ok, false in case of error</returns>
    ''' <remarks></remarks>
    Protected Function isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(Optional ByRef lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

      ' Forwards both ByRef lists, so a caller receives the allowed and not-allowed boxes from
      ' ConnectedControlboxInfoList.
      Return isCBCommunicationAllowedOfBranding(ConnectedControlboxInfoList, lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo)

    End Function

    ''' <summary>
    ''' Check branding of connected controlbox
    ''' </summary>
    ''' <param name="lstConnectedControlboxInfo">Controlboxes to be checked for branding</param>
    ''' <returns>True if branding of connected controlbox is ok</returns>
    ''' <remarks></remarks>
    Protected Function isCBCommunicationAllowedOfBranding(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

      ' Returns True only if every box passes; an empty list gives True and two empty output
      ' lists.
      Dim bOut As Boolean = True
      ' Both ByRef lists are replaced with new instances, whatever the caller passed in. Each box
      ' then lands in exactly one of them.
      lstNotAllowedConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)
      lstAllowedConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        If Not isCBCommunicationAllowedOfBranding(oConnectedControlboxInfo) Then
          bOut = False
          lstNotAllowedConnectedControlboxInfo.Add(oConnectedControlboxInfo)
        Else
          lstAllowedConnectedControlboxInfo.Add(oConnectedControlboxInfo)
        End If
      Next

      Return bOut

    End Function

    ''' <summary>
    ''' Check branding of connected controlbox
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">Controlbox to be checked for branding</param>
    ''' <returns>True if branding of connected controlbox is ok</returns>
    ''' <remarks></remarks>
    Private Function isCBCommunicationAllowedOfBranding(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

      ' The verdict is stored on the info object as WrongCBBranding, so later code can read it
      ' without running the check again.
      oConnectedControlboxInfo.WrongCBBranding = Not checkIfCBCommunicationIsAllowed(oConnectedControlboxInfo)

      Return Not oConnectedControlboxInfo.WrongCBBranding

    End Function

    ''' <summary>
    ''' Check branding of connected controlbox
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">Controlbox to be checked for branding</param>
    ''' <returns>True if branding of connected controlbox is ok</returns>
    ''' <remarks></remarks>
    Private Function checkIfCBCommunicationIsAllowed(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

      ' The three early returns grant access without looking at branding or device type: the
      ' all-boxes recognition flag, membership via SessionData.IsLDMember, and the DONGLE or
      ' LAMBDA_CONTROL device classes.
      If Me.IsRecognitionOfAllCBAllowed Then
        Return True
      End If

      If Me.SessionData.IsLDMember Then
        Return True
      End If

      If oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.DONGLE Or oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.LAMBDA_CONTROL Then
        Return True
      End If


      Dim oCBBranding As enBranding = -1

      ' The branding already on the info object is used first. Only when it is zero or less is it
      ' read from the box. If that read fails, the earlier value of zero or less stays.
      oCBBranding = oConnectedControlboxInfo.Branding
      If oCBBranding <= 0 Then
        Dim iCBBrandingTemp As enBranding = 0
        If readIDBrandingParsed(oConnectedControlboxInfo, iCBBrandingTemp) Then
          oCBBranding = iCBBrandingTemp
        End If
      End If

      Dim bIsDeviceTypeOk As Boolean = False
      ' With RecognizeRivalryCB set, any device type is accepted. Otherwise the listed types are
      ' decided here explicitly.
      If Me.RecognizeRivalryCB Then
        bIsDeviceTypeOk = True
      Else
        Select Case oConnectedControlboxInfo.DeviceType
          Case EnumDevice.MV3_S800, EnumDevice.MV4_S8000_MS_803, EnumDevice.MV4_S8000_ES_603, EnumDevice.MV3_CUST_SPEC_787_80, EnumDevice.MV4_S8000_MS_803_Tanksystem, EnumDevice.MV4_CUST_SPEC_7001
            bIsDeviceTypeOk = False
          Case EnumDevice.MV4_GDI
            bIsDeviceTypeOk = False
          Case EnumDevice.MV4_S8000, EnumDevice.MV4_S8000_VI, EnumDevice.MV4_S8000_EV
            bIsDeviceTypeOk = True
          Case EnumDevice.MV4_S6000_VI, EnumDevice.MV4_S6000_EV, EnumDevice.MV4_S6000_MS
            bIsDeviceTypeOk = True
          Case EnumDevice.ECU_XYZ_MIT_OEM
            bIsDeviceTypeOk = True
          Case EnumDevice.MC01
            bIsDeviceTypeOk = True
          Case Else
            ' A device type not listed is accepted only if session data knows a controlbox for it
            ' and that entry is visible.
            Dim oControlbox As clsControlbox = Me.SessionData.getControlbox(oConnectedControlboxInfo.DeviceType, True)
            If oControlbox Is Nothing Then
              bIsDeviceTypeOk = False
            Else
              bIsDeviceTypeOk = oControlbox.IsVisible
            End If
        End Select
      End If

      ' The login is important!
      Return (Me.RecognizeAllBrandings Or (oCBBranding = 0 Or isUserActionPermittedForUserBranding(oCBBranding))) And bIsDeviceTypeOk

    End Function

    Private Function isUserActionPermittedForUserBranding(oCBBranding As enBranding) As Boolean

      ' Branding 0 is rejected here. The caller accepts 0 through its own separate test.
      If oCBBranding = 0 Then
        Return False
      End If

      ' ALL_CUSTOMERS and NO_CUSTOMER are accepted for any logged-in customer. Any other branding
      ' must equal the current customer's BrandingEn.
      If oCBBranding = enBranding.ALL_CUSTOMERS Then
        Return True
      End If

      ' Search for specific branging
      If oCBBranding = enBranding.NO_CUSTOMER Then
        Return True
      End If

      If oCBBranding = Me.SessionData.Customer.Branding.BrandingEn Then
        Return True
      End If

      Return False

    End Function

    ''' <summary>
    ''' Reads JSON-String from connected control box for firmware information
    ''' </summary>
    ''' <param name="lstMetadata">Received meta data of control box </param>
    ''' <returns>State of call - <c>True</c> in success case, otherwise <c>False</c></returns>
    ''' <remarks></remarks>
    Protected Function uploadMetadataFromCB(ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors

      ' Uploads only from the first connected box.
      Return uploadMetadataFromCB(Me.FirstConnectedControlboxInfo, lstMetadata)

    End Function

    ''' <summary>
    ''' Reads JSON-String from connected control box for firmware information
    ''' </summary>
    ''' <param name="dictMetadata">Received meta data of control box </param>
    ''' <returns>State of call - <c>True</c> in success case, otherwise <c>False</c></returns>
    ''' <remarks></remarks>
    Protected Function uploadMetadataFromCBAllConnectedControlboxList(ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement)), Optional dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

      ' Forwards the optional error dictionary unchanged; see the list overload for how it is
      ' filled.
      Return uploadMetadataFromCB(Me.ConnectedControlboxInfoList, dictMetadata, dictConnectedControlboxInfoWithErrors)

    End Function

    ''' <summary>
    ''' Reads JSON-String from connected control box for firmware information
    ''' </summary>
    ''' <param name="dictMetadata">Received meta data of control box </param>
    ''' <returns>State of call - <c>True</c> in success case, otherwise <c>False</c></returns>
    ''' <remarks></remarks>
    Protected Function uploadMetadataFromCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement)), Optional dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

      Dim iErrorCodeOverall As enCommunicationErrors = enCommunicationErrors.OK
      ' dictMetadata is always replaced with a new dictionary. Every box gets an entry there, and
      ' a failed box gets an empty list.
      dictMetadata = New Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement))
      ' The error dictionary is passed ByVal. When the caller supplies one, it is cleared and
      ' filled. When none is supplied, a local one is created that the caller never sees.
      If dictConnectedControlboxInfoWithErrors Is Nothing Then
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
      Else
        dictConnectedControlboxInfoWithErrors.Clear()
      End If
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        Dim lstMetadata As List(Of clsMetadataElement) = New List(Of clsMetadataElement)
        Dim iErrorCode As enCommunicationErrors = uploadMetadataFromCB(oConnectedControlboxInfo, lstMetadata)
        dictMetadata.Add(oConnectedControlboxInfo, lstMetadata)
        If iErrorCode <> enCommunicationErrors.OK Then
          ' The overall code is the last non-OK code seen. For example, box A failing with X, box
          ' B OK and box C failing with Y returns Y. OK is returned only if all boxes succeed.
          iErrorCodeOverall = iErrorCode
          dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iErrorCode)
        End If
      Next

      Return iErrorCodeOverall

    End Function

    ''' <summary>
    ''' Reads JSON-String from connected control box for firmware information
    ''' </summary>
    ''' <param name="lstMetadata">Received meta data of control box </param>
    ''' <returns>State of call - <c>True</c> in success case, otherwise <c>False</c></returns>
    Protected Function uploadMetadataFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors

      ' Only CONTROLBOX and DRIVE class devices are handled; any other class returns
      ' INVALID_CONNECTED_DEVICE_TYPE without any read.
      If Not oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.CONTROLBOX And Not oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.DRIVE Then
        Return enCommunicationErrors.INVALID_CONNECTED_DEVICE_TYPE
      End If

      Dim iReturnCode As enCommunicationErrors = enCommunicationErrors.OK
      Dim lstProductionData As List(Of clsMetadataElement) = New List(Of clsMetadataElement)
      Dim bReadBuffer() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.CBCodeInfo)
      ' The CBCodeInfo field holds a 2-byte start address followed by a 2-byte length. If the read
      ' fails, both stay -1.
      Dim iResult As Integer = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.CBCodeInfo, bReadBuffer, EnumXCPErrorPacketCode.NO_ERROR)
      Dim iStartAddress As Integer = -1
      Dim iLength As Integer = -1
      If iResult >= 0 Then
        ' checkByteLimits guards each 2-byte slice before conversion. A slice that fails the check
        ' leaves its value at -1.
        If clsConvert.checkByteLimits(bReadBuffer, 0, 2) Then
          iStartAddress = clsConvert.convertByteArray2Int32(bReadBuffer, 0, 2, False)
        Else
          iStartAddress = -1
        End If
        If clsConvert.checkByteLimits(bReadBuffer, 2, 2) Then
          iLength = clsConvert.convertByteArray2Int32(bReadBuffer, 2, 2, False)
        Else
          iLength = -1
        End If
      End If

      ' The size is resolved with box reading enabled, so this may make up to four reads before
      ' falling back to the database.
      Dim iImageSize As Integer = getGlobalParameterImageSize(True, oConnectedControlboxInfo)

      ' Both the start address and start plus length must lie below the image size. For example,
      ' size 1024, start 1000 and length 30 gives 1030, so the result is
      ' GUIDINGS_PARAMETER_ADDRESS_INCOMPATIBLE. With -1 and -1 from a failed read, the check
      ' passes, but the iLength test below still rejects it.
      If iStartAddress >= iImageSize Or iStartAddress + iLength >= iImageSize Then
        iReturnCode = enCommunicationErrors.GUIDINGS_PARAMETER_ADDRESS_INCOMPATIBLE
      End If

      If iReturnCode = enCommunicationErrors.OK And iLength >= 0 Then
        ' A VB array declared with upper bound iLength has iLength + 1 elements. A length of 100
        ' therefore requests 101 bytes starting at iStartAddress.
        Dim bReadBuffer2(iLength) As Byte

        ' A negative return from Read counts as a failure and gives the same incompatible-address
        ' code.
        If oConnectedControlboxInfo.Controlbox.Read(bReadBuffer2, iStartAddress, bReadBuffer2.Length) >= 0 Then
          ' PRODUCTION_DATA is the default structure for CONTROLBOX devices, and DRIVE devices are
          ' parsed as GUIDINGS.
          Dim enStructureType As enParameterStructureType = enParameterStructureType.PRODUCTION_DATA
          If oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.CONTROLBOX Then
            enStructureType = enParameterStructureType.PRODUCTION_DATA
          ElseIf oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.DRIVE Then
            enStructureType = enParameterStructureType.GUIDINGS
          End If
          lstProductionData = clsEpromImageHandler.parseMetdata(enStructureType, enMetadataScope.ALL_CONTROLBOX_METADATA, bReadBuffer2)
        Else
          iReturnCode = enCommunicationErrors.GUIDINGS_PARAMETER_ADDRESS_INCOMPATIBLE
        End If
      Else
        iReturnCode = enCommunicationErrors.GUIDINGS_PARAMETER_ADDRESS_INCOMPATIBLE
      End If


      ' The parsed list is only handed out on OK. Otherwise the caller gets a new empty list,
      ' never Nothing.
      If iReturnCode = enCommunicationErrors.OK Then
        lstMetadata = lstProductionData
      Else
        lstMetadata = New List(Of clsMetadataElement)
      End If

      Return iReturnCode

    End Function

    ''' <summary>
    ''' Reads product data from connected controlbox for product information
    ''' </summary>
    ''' <returns>Hexadecimial string value</returns>
    ''' <remarks></remarks>
    Protected Function readProductionDataHexString() As String

      ' Reads only the first connected box.
      Return readProductionDataHexString(Me.FirstConnectedControlboxInfo)

    End Function

    ''' <summary>
    ''' Reads product data from connected controlbox for product information
    ''' </summary>
    ''' <returns>Hexadecimial string value</returns>
    ''' <remarks></remarks>
    Protected Function readProductionDataHexStringAllConnectedControlboxList() As Dictionary(Of clsConnectedControlboxInfo, String)

      Return readProductionDataHexString(ConnectedControlboxInfoList)

    End Function

    ''' <summary>
    ''' Reads product data from connected controlbox for product information
    ''' </summary>
    ''' <returns>Hexadecimial string value</returns>
    ''' <remarks></remarks>
    Protected Function readProductionDataHexString(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, String)

      ' One hex string per box, keyed by the info object; duplicate info objects make
      ' Dictionary.Add throw.
      Dim dictProductionDataHexString = New Dictionary(Of clsConnectedControlboxInfo, String)
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        Dim strProductionDataHexString As String = readProductionDataHexString(oConnectedControlboxInfo)
        dictProductionDataHexString.Add(oConnectedControlboxInfo, strProductionDataHexString)
      Next

      Return dictProductionDataHexString

    End Function

    ''' <summary>
    ''' Reads product data from connected controlbox for product information
    ''' </summary>
    ''' <returns>Hexadecimial string value</returns>
    ''' <remarks></remarks>
    Private Function readProductionDataHexString(oConnectedControlboxInfo As clsConnectedControlboxInfo) As String

      Dim oControlbox As IControlBox
      ' An uninitialized box has no usable Controlbox object, so a new UnknownXCPControlbox on the
      ' communication object's serial port is used instead.
      If oConnectedControlboxInfo.IsInitialized = False Then
        oControlbox = New UnknownXCPControlbox(Me.CBCommunicationObject.SerialPort)
      Else
        oControlbox = oConnectedControlboxInfo.Controlbox
      End If

      Return oControlbox.ReadProductionDataHexString()

    End Function

    Protected Function readIDProductionDataParsed() As String

      ' Parses the ProductionData ID field of the first box only.
      Return readIDProductionDataParsed(FirstConnectedControlboxInfo)

    End Function

    Protected Function readIDProductionDataParsedAllConnectedControlboxList() As Dictionary(Of clsConnectedControlboxInfo, String)

      Return readIDProductionDataParsed(ConnectedControlboxInfoList)

    End Function

    Protected Function readIDProductionDataParsed(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, String)

      ' One parsed string per box, keyed by the info object.
      Dim dictReadIDProductionDataParsed = New Dictionary(Of clsConnectedControlboxInfo, String)
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        Dim strReadIDProductionDataParsed As String = readIDProductionDataParsed(oConnectedControlboxInfo)
        dictReadIDProductionDataParsed.Add(oConnectedControlboxInfo, strReadIDProductionDataParsed)
      Next

      Return dictReadIDProductionDataParsed

    End Function

    Private Function readIDProductionDataParsed(oConnectedControlboxInfo As clsConnectedControlboxInfo) As String

      ' Parses the ProductionData ID field through the shared readIDDataParsed helper.
      Return readIDDataParsed(oConnectedControlboxInfo, enCBIDData.ProductionData)

    End Function

    Protected Function readIDFWVersion(ByRef oFWVersion As Version) As Boolean

      ' Reads only the first box; the ByRef version is passed straight through.
      Return readIDFWVersion(FirstConnectedControlboxInfo, oFWVersion)

    End Function

    Protected Function readIDFWVersionAllConnectedControlboxList(ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

      ' Forwards the optional error list unchanged; see the list overload for how it is filled.
      Return readIDFWVersion(ConnectedControlboxInfoList, dictVersionInfo, lstConnectedControlboxInfoWithErrors)

    End Function

    Protected Function readIDFWVersion(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

      Dim bOut As Boolean = True
      ' dictVersionInfo is always replaced. Every box gets an entry, including boxes whose read
      ' failed.
      dictVersionInfo = New Dictionary(Of clsConnectedControlboxInfo, Version)
      ' The error list is passed ByVal: a supplied list is cleared and filled, while a missing one
      ' is created locally and is not visible to the caller.
      If lstConnectedControlboxInfoWithErrors Is Nothing Then
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
      Else
        lstConnectedControlboxInfoWithErrors.Clear()
      End If
      For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
        ' Each box starts from a new Version (0.0). A failed box's entry holds whatever the
        ' single-box overload left in the ByRef variable.
        Dim versionToRead As Version = New Version
        If Not readIDFWVersion(oConnectedControlboxInfo, versionToRead) Then
          bOut = False
          lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
        End If
        dictVersionInfo.Add(oConnectedControlboxInfo, versionToRead)
      Next

      ' True only if every box's version read succeeded; an empty list gives True.
      Return bOut

    End Function

  End Class

End Namespace
