#Region "Imports"

Imports System
Imports System.IO
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.Helper
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.ControlBoxXCP.DataTypes
Imports GarroVik.Communication.CAN
Imports GarroVik.Communication.Accessory
Imports GarroVik.CommHigh.SoftGear
Imports GarroVik.CommHigh.Logging

#End Region 'Imports

Namespace CommHigh


Partial Public Class CommBase
    Implements IDisposable

#Region "Const"


#End Region

#Region "Methods"


#Region "General"

#Region "XCP"


    ''' <summary>
    ''' Unset a specific single parameter from the volatile memory and optionally (bCommit = True) commit it to the non
    ''' volatile memory.
    ''' </summary>
    ''' <param name="oParameterType">Parameter layer</param>
    ''' <param name="iParameterID">Parameter ID</param>
    ''' <param name="bFirstWrite">First Write according SetMode XCP command</param>
    ''' <param name="bCommit">Optional flag for commit</param>
    ''' <returns>E_COMM_NO_ERR - This value means success</returns>
    ''' <history>
    ''' [CH12640]  30.05.2022    initial version
    ''' </history>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UnsetParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, oParameterType As LOGIClink.EParameterLayers, iParameterID As Integer, bFirstWrite As Boolean, bCommit As Boolean) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim SCommunicationError = New SCommunicationError

        If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.ControlBox Then
            ' DirectCast throws InvalidCastException if a device reporting ControlBox is not a
            ' LOGIClink.
            Dim oControlbox = DirectCast(oConnectedControlboxInfo.Controlbox, Communication.Accessory.LOGIClink)
            SCommunicationError = oControlbox.UnsetParameter(oParameterType, iParameterID, bFirstWrite)
            If SCommunicationError.IsError Then
                Return (enCommunicationErrors.E_COMM_UNSET_PARAMETER_WRONG_ANSWER_ERR, SCommunicationError)
            End If

            If bCommit AndAlso SCommunicationError.IsError = False Then
                ' With bCommit, the caller gets the commit result in place of E_COMM_NO_ERR.
                Return CommitSingleParameter(oConnectedControlboxInfo, oParameterType)
            End If
        Else
            Return (enCommunicationErrors.E_COMM_UNSUPPORTED_DEVICE_ERR, New SCommunicationError(ECommunicationError.E_COMM_UNSUPPORTED_DEVICE_ERR))
        End If

        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

#End Region ' XCP


#Region "Dongle"

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadPowerSupplyParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sPowerSupplyParameter As String) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim SCommunicationError = New SCommunicationError
        ' The array bound is 255, so the read buffer holds 256 bytes.
        Dim parameter(255) As Byte

        SCommunicationError = oConnectedControlboxInfo.Controlbox.Read(parameter, 0, parameter.Length)

        If SCommunicationError.IsError Then
            ' An empty string is returned on a read error, so no previous value leaks through the
            ' ByRef parameter.
            sPowerSupplyParameter = ""
            Return (enCommunicationErrors.E_COMM_READ_ERR, SCommunicationError)
        End If

        Dim readBytes = SCommunicationError.AffectedDataBytesOrElements
        ' readBytes comes from the transfer result. A count of 0 gives an empty array and an empty
        ' hex string. A count above the 256-byte buffer makes Array.Copy throw.
        Dim convertedParameter(readBytes - 1) As Byte

        Array.Copy(parameter, convertedParameter, readBytes)
        sPowerSupplyParameter = clsConvert.convertBytesToHexString(convertedParameter)

        Return (enCommunicationErrors.OK, New SCommunicationError())
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function VerifyPowerSupplyParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (String, Version)) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim parameterData = clsConvert.convertHexStringToBytes(parameter.Item1)

        ' The hex string is converted above before this type check, so a malformed string fails
        ' even for a wrong device.
        If Not TypeOf oConnectedControlboxInfo.Controlbox Is Communication.CAN.Accessory.LOGICpower Then
            Return (enCommunicationErrors.E_COMM_WRONG_DEVICE_TYPE_ERR, New SCommunicationError(ECommunicationError.E_COMM_WRONG_DEVICE_TYPE_ERR))
        End If

        Dim managerECU = DirectCast(oConnectedControlboxInfo.Controlbox, Communication.CAN.Accessory.LOGICpower)
        Dim verifyResult = managerECU.Verify(parameter.Item2, parameterData)

        ' The detailed verify error is dropped. The caller sees only the generic power-supply
        ' verify error.
        If verifyResult.IsError Then
            Return (enCommunicationErrors.E_COMM_POWER_SUPPLY_VERIFY_ERR, New SCommunicationError(ECommunicationError.E_COMM_POWER_SUPPLY_VERIFY_ERR))
        End If

        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadPowerSupplyParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (String, Version, Boolean)) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim parameterData = clsConvert.convertHexStringToBytes(parameter.Item1)

        Dim result = oConnectedControlboxInfo.Controlbox.Write(parameter.Item2, parameterData, 0, parameterData.Length)
        If result.IsError Then
            Return (enCommunicationErrors.E_COMM_POWER_SUPPLY_WRITE_ERR, result)
        End If

        ' Item3 asks for a verify after the write. The same hex string and version are passed, so
        ' the data is converted again there.
        If parameter.Item3 Then
            Return VerifyPowerSupplyParameter(oConnectedControlboxInfo, (parameter.Item1, parameter.Item2))
        End If

        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

#End Region ' Dongle


#Region "Control Box Information"

    ''' <summary>
    ''' Reads ID Specific data out of control box and return result as build number.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="intBuildNr"></param>
    ''' <returns>error code</returns>
    ''' <history>
    ''' 24.04.2007   SEN-625: initially created
    ''' </history> 
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadBuildNr(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef intBuildNr As Integer) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim SCommunicationError = New SCommunicationError
        Dim iActID As Integer = 0
        ' Cleared first so every failure path leaves 0 in the ByRef result.
        intBuildNr = 0

        ' check only opened channel
        If oConnectedControlboxInfo.IsControlboxInitialized = False Then
            Return (enCommunicationErrors.E_COMM_CHANNEL_IS_NOT_OPEN_ERR, New SCommunicationError(ECommunicationError.E_COMM_CHANNEL_IS_NOT_OPEN_ERR))
        End If

        Dim iSpcDataRevLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.SpecificDataRev, oConnectedControlboxInfo.Controlbox.DeviceType)
        Dim aSpcDataRevBytes() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.SpecificDataRev, oConnectedControlboxInfo.Controlbox.DeviceType)
        ' The buffer is zeroed before the read, so no bytes from array creation reach the
        ' conversion.
        Array.Clear(aSpcDataRevBytes, 0, aSpcDataRevBytes.Length)

        SCommunicationError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.SpecificDataRev, aSpcDataRevBytes, iActID, 1, EXCPErrorPacketCode.None)
        ' A read that returns fewer or more bytes than the parser's expected length is treated as
        ' a failure, and intBuildNr stays 0.
        If SCommunicationError.IsError OrElse iActID <> iSpcDataRevLength Then
            Return (enCommunicationErrors.E_COMM_READ_ERR, New SCommunicationError(ECommunicationError.E_COMM_READ_BUILD_NR_ERR, SCommunicationError))
        Else
            intBuildNr = clsConvert.convertByteArray2Int32(aSpcDataRevBytes, 0, aSpcDataRevBytes.Length, False)
        End If

        Return (enCommunicationErrors.OK, SCommunicationError)
    End Function


    ''' <summary>
    ''' Checks if the dongle the dongleData are not for is connected and sets oConnectedControlboxInfo.IsDongleConnected
    ''' to True and corresponding dongle data to oConnectedControlboxInfo.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">Connected ControlboxInfo; note oConnectedControlboxInfo must be and stay locked.</param>
    ''' <param name="bFastMode">Optional true reduces the equality amount to one so CheckIsDongleConnected will run twice, to check if the dongle is already connected but bad status is given, but self corrects.</param>
    ''' <returns>error code</returns>
    ''' <history>
    ''' [CH11159]  30.04.2020   initially created
    ''' </history>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CheckIsDongleConnected(oConnectedControlboxInfo As clsConnectedControlboxInfo, bFastMode As Boolean) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim SCommunicationError As New SCommunicationError
        Dim bResultInterpretation As Boolean = False
        Dim DongleStatus As EDongleConnectionState = EDongleConnectionState.UNKNOWN
        Dim equalCount As Integer = 3

        ' Legacy detection, dongle support and a single-device system are all required. Any one
        ' failing returns before the dongle is queried.
        If LegacyDeviceDetection = False Then
            Return (enCommunicationErrors.E_COMM_CB_VERSION_NOT_SUPPORTED_ERR, New SCommunicationError(ECommunicationError.E_COMM_CB_VERSION_NOT_SUPPORTED))
        ElseIf Me.CBCommunicationObject.ControlBox.ControlboxVersionInfo.DongleSupport = False Then
            Return (enCommunicationErrors.E_COMM_CB_VERSION_NOT_SUPPORTED_ERR, New SCommunicationError(ECommunicationError.E_COMM_CB_VERSION_NOT_SUPPORTED))
        ElseIf Me.IsMultiDeviceSystemConnected OrElse
            oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport Then
            Return (enCommunicationErrors.E_COMM_CB_VERSION_NOT_SUPPORTED_ERR, New SCommunicationError(ECommunicationError.E_COMM_CB_VERSION_NOT_SUPPORTED))
        End If

        ' Polls the dongle state up to four times, because i runs from 0 to equalCount (3). It
        ' stops early on an error in fast mode, or on any error-free read whose state is nonzero.
        ' Otherwise it waits before the next poll, so a zero state or a non-fast error is retried.
        For i As Integer = 0 To equalCount
            SCommunicationError = ReadIDDongleConnectionState(oConnectedControlboxInfo, DongleStatus)
            If (bFastMode And SCommunicationError.IsError) OrElse
                (Not SCommunicationError.IsError And CType(DongleStatus, Long) <> 0) Then
                ' If first test is bad then the dongle is not connected
                ' If the first test is good but the dongle is Unknown then we retest to get the current status of the dongle
                Exit For
            Else
                ' Waits 50 ms between polls, so a dongle that never settles costs about 200 ms in
                ' total.
                Threading.Thread.Sleep(50)
            End If
        Next
        ' Only an error-free read with state Good counts as connected. IsDongleConnected is
        ' overwritten on every path that reaches the loop, but the early returns above leave it
        ' unchanged.
        bResultInterpretation = (Not SCommunicationError.IsError And DongleStatus = EDongleConnectionState.CONNECTED)
        oConnectedControlboxInfo.IsDongleConnected = bResultInterpretation

        If bResultInterpretation = True Then
            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.E_COMM_NO_ERR))
        Else
            Return (enCommunicationErrors.E_COMM_DONGLE_IS_NOT_CONNECTED_ERR, New SCommunicationError(ECommunicationError.E_COMM_DONGLE_IS_NOT_CONNECTED_ERR))
        End If
    End Function

#End Region


#Region "Dongle"


    ''' <summary>
    ''' Builds the dongle data and downloads the built dongleData by default.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="bCommit"></param>
    ''' <param name="bVerifyDongleData"></param>
    ''' <param name="bVerifyEpromImage"></param>
    ''' <param name="bUseImageFile">If false will build from scratch with the current user set dongleData and config data</param>
    ''' <param name="iVerifyImageSize">global image file size for verification. Only needed, if file is changed since otherwise it's known.</param>
    ''' <return>The global error code and the communication error object.</return>
    ''' <history>
    ''' [CH11091]  24.06.2019   VerifyDongleWait added
    ''' [CH10525]  22.06.2018   NullReference Exception Fix
    ''' [CH9624]   03.03.2018   VerifyDongleWait added
    ''' </history> 
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ParametrizeDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo, bCommit As Boolean,
                                      bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean, bUseImageFile As Boolean, Optional iVerifyImageSize As Integer = -1) _
                                                                                                                                                 As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)

        Dim result = (enCommunicationErrors.OK, New SCommunicationError)
        Dim iVersion As Integer = 0    ' 0 -> no version supported

        ' A failed version read is not fatal. The build proceeds with version 0, meaning no
        ' version supported.
        If ReadIDSupportedDongleVersion(oConnectedControlboxInfo, iVersion).IsError Then
            ' try to read even the configuration till to end
            ' this call was need till V210, starting with some V220 builds, this id can be read
            iVersion = 0
        End If

        If bVerifyDongleData Then
            If BuildDongleData(oConnectedControlboxInfo, iVersion, bUseImageFile) = False Then
                result = (enCommunicationErrors.E_COMM_BUILD_DONGLE_IMAGE_ERR, New SCommunicationError(ECommunicationError.E_COMM_BUILD_DONGLE_IMAGE_ERR))
            Else
                result = DownloadAndVerifyDongleData(oConnectedControlboxInfo)
            End If
        Else
            If BuildDongleData(oConnectedControlboxInfo, iVersion, bUseImageFile) = False Then
                result = (enCommunicationErrors.E_COMM_BUILD_DONGLE_IMAGE_ERR, New SCommunicationError(ECommunicationError.E_COMM_BUILD_DONGLE_IMAGE_ERR))
            Else
                Dim SCommunicationError = DownloadDongleData(oConnectedControlboxInfo)
                If SCommunicationError.IsError Then
                    result = (enCommunicationErrors.E_COMM_DOWNLOAD_DONGLE_DATA_ERR, SCommunicationError)
                End If
            End If
        End If

        ' The global image is sent only after the dongle data was built and downloaded without
        ' error. bCommit reaches only the non-verifying DownloadGlobalImage call.
        If result.Item2.IsError = False Then
            If bVerifyEpromImage Then
                result = DownloadGlobalImageAndVerify(oConnectedControlboxInfo, (bUseImageFile, True, True, iVerifyImageSize), LastCommitError)
            Else
                result = DownloadGlobalImage(oConnectedControlboxInfo, (bCommit, True, bUseImageFile, True, True), LastCommitError)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Uploads current dongle data and configuration. 
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <return>The global error code and the communication error object.</return>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim result = (enCommunicationErrors.OK, New SCommunicationError)

        result = ReadDongleDataImage(oConnectedControlboxInfo)
        ' The global image is uploaded only after the dongle data image was read successfully.
        If result.Item2.IsError = False Then
            result = UploadGlobalImage(oConnectedControlboxInfo, True)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads the dongle data image application version and returns it as a string in the format Major.Minor.Build Beta
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="strConfigVersion"></param>
    ''' <return>The global error code and the communication error object.</return>
    ''' <history>
    ''' [CH11247] 21.04.2021   initial version
    ''' </history> 
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadAndGetConnectedDongleVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strConfigVersion As String) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim result = (enCommunicationErrors.OK, New SCommunicationError)

        ' The version string stays empty unless the dongle image was read and parsed.
        strConfigVersion = ""

        result = ReadDongleDataImage(oConnectedControlboxInfo)
        If result.Item2.IsError = False Then
            oConnectedControlboxInfo.getConnectedDongleVersionInfo(strConfigVersion)
        End If

        Return result
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadDongleDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim oResult = (enCommunicationErrors.OK, New SCommunicationError)
        Dim oConnectedDongle As New clsCommunicationBaseHandler.SDongleData(True)
        ' get and parse connected dongle data
        oResult = ReadDongleDataImage(oConnectedControlboxInfo, oConnectedDongle)
        If oResult.Item2.IsError = False Then
            oConnectedControlboxInfo.ConnectedDongle = oConnectedDongle
        Else
            ' On failure the stored dongle data is replaced by a fresh default, so stale data from
            ' an earlier read is not kept.
            oConnectedControlboxInfo.ConnectedDongle = New clsCommunicationBaseHandler.SDongleData(True)
        End If

        Return oResult
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadDongleDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As _
                                            (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)

        Dim result = New SCommunicationError

        ' The output is reset first, so a caller gets a default object when the upload or parse
        ' fails.
        oParsedDongleData = New clsCommunicationBaseHandler.SDongleData(True)
        ' get and parse connected dongle data
        result = UploadDongleData(oConnectedControlboxInfo)
        If result.IsError Then
            Return (enCommunicationErrors.E_COMM_UPLOAD_DONGLE_DATA_ERR, result)
        End If

        ' Parsing runs only after a successful upload.
        result = ParseDongleData(oConnectedControlboxInfo, oParsedDongleData)
        If result.IsError Then
            Return (enCommunicationErrors.E_COMM_PARSE_DONGLE_DATA_ERR, result)
        End If

        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

    Public Function BuildDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo, iDongleRev As Integer, bUseImageFile As Boolean) As Boolean
        Dim retVal As Boolean
        Dim aDongleDataImage(-1) As Byte
        Dim currentDongleData As New clsCommunicationBaseHandler.SDongleData(True)

        retVal = BuildDongleData(oConnectedControlboxInfo, iDongleRev, bUseImageFile, aDongleDataImage, currentDongleData)

        If retVal = True Then
            ' The shared image is replaced only on a successful build. On failure the previous
            ' image stays in CommData.
            CommData.DongleDataImage = aDongleDataImage
        End If

        Return retVal
    End Function


#End Region 'Dongle


#End Region 'General

#End Region 'Methods

End Class
End Namespace
