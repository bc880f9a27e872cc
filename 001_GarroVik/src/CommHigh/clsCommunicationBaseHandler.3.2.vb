Imports System.Threading
Imports System.Runtime.CompilerServices

Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.Communication.LogicLink
Imports Garrovik.Communication.CAN
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities

Imports Garrovik.DataAccessLayer
Imports Garrovik.ObjectData
Imports Garrovik.SQLDBXMLStore

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Base Parameterization function for LogicLink"

        Private Function uploadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As EnumParameterLayer, ByVal lstParameterList As List(Of Integer), ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors

            uploadLOGIClinkParameter = uploadSingleParameter(oConnectedControlboxInfo, lstParameterList, oParameterType, lstSingleParameterList)

        End Function

        ''' <summary>
        ''' The Protected overloads act on FirstConnectedControlboxInfo. The Private ones take the
        ''' device explicitly.
        ''' </summary>
        Protected Function verifyLOGIClinkParameter(ByVal oParameterType As EnumParameterLayer, ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True) As enCommunicationErrors

            verifyLOGIClinkParameter = verifyLOGIClinkParameter(FirstConnectedControlboxInfo, oParameterType, lstSingleParameterList, bCommit, bFirstDeviceAccess)

        End Function

        Private Function verifyLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As EnumParameterLayer, ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True) As enCommunicationErrors

            verifyLOGIClinkParameter = verifySingleParameter(oConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType)

        End Function

        Protected Function downloadLOGIClinkParameter(ByVal iLocation As EnumParameterLayer, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                             ByVal bCommit As Boolean, ByVal bVerify As Boolean) As enCommunicationErrors

            downloadLOGIClinkParameter = downloadLOGIClinkParameter(FirstConnectedControlboxInfo, iLocation, lstSingleParameterParameterization, bCommit, bVerify)

        End Function

        Private Function downloadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As EnumParameterLayer, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                             ByVal bCommit As Boolean, ByVal bVerify As Boolean) As enCommunicationErrors

            downloadLOGIClinkParameter = downloadSingleParameter(oConnectedControlboxInfo, lstSingleParameterParameterization, oParameterType, bCommit, bVerify, True)

        End Function

        Protected Function commitLOGIClinkParameter(ByVal oParameterType As EnumParameterLayer) As enCommunicationErrors

            ' Unlike the other first-device wrappers, this one passes no device info.
            commitLOGIClinkParameter = commitSingleParameter(oParameterType)

        End Function

        Protected Function commitLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As EnumParameterLayer) As enCommunicationErrors

            commitLOGIClinkParameter = commitSingleParameter(oConnectedControlboxInfo, oParameterType)

        End Function

#End Region

#Region "LogicLinkPowerSupply"

        Public Function loadLPCParameterFile(ByVal strPath As String, ByRef sPowerSupplyParameter As String, ByRef sVersion As String) As enCommunicationErrors

            'reset the power supply parameters, to ensure that no old and incorrect data is saved to the lpc file if an error occours
            sPowerSupplyParameter = String.Empty

            ' Pending window messages are processed before the file load blocks, so UI event
            ' handlers can run at this point.
            System.Windows.Forms.Application.DoEvents()
            loadLPCParameterFile = XmlZipFileHandler.loadLPCParameterFile(strPath, sPowerSupplyParameter, sVersion)

        End Function

        Public Function saveLPCParameterFile(ByVal strFilename As String, ByVal sPowerSupplyParameter As String) As enCommunicationErrors

            saveLPCParameterFile = XmlZipFileHandler.saveLPCParameterFile(strFilename, sPowerSupplyParameter)

        End Function

        Protected Function uploadPowerSupplyParameter(ByRef sPowerSupplyParameter As String) As enCommunicationErrors

            uploadPowerSupplyParameter = uploadPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter)

        End Function

        Private Function uploadPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sPowerSupplyParameter As String) As enCommunicationErrors

            Dim iReturn As Integer
            Dim bPowerSupplyParameter() As Byte

            ReDim bPowerSupplyParameter(255)

            uploadPowerSupplyParameter = enCommunicationErrors.errNone

            ' Reads into a fixed 256-byte buffer. The return value is used as the byte count, or
            ' is negative on failure.
            iReturn = oConnectedControlboxInfo.Controlbox.Read(bPowerSupplyParameter, 0, bPowerSupplyParameter.Length)

            If iReturn < 0 Then
                ' The output is cleared on failure, so a stale value from the caller is never
                ' passed on.
                sPowerSupplyParameter = ""
                uploadPowerSupplyParameter = enCommunicationErrors.errUploadPowerSupplyParameter
            Else
                Dim bSetLength As Int32 = iReturn
                ' Trims the buffer to the bytes actually read, e.g. 40 of 256 leaves a 40-byte
                ' array. A count of 0 gives an empty array and so an empty string.
                ReDim Preserve bPowerSupplyParameter(bSetLength - 1)
                sPowerSupplyParameter = clsConvert.convertBytesToHexString(bPowerSupplyParameter)
            End If

        End Function

        Protected Function verifyPowerSupplyParameter(ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            verifyPowerSupplyParameter = verifyPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)

        End Function

        Private Function verifyPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            Dim iReturn As Integer
            Dim bPowerSupplyParameter() As Byte

            ' Convert string in HEX to Byte Array
            bPowerSupplyParameter = clsConvert.convertHexStringToBytes(sPowerSupplyParameter)

            ' The hex string is already converted here. A box that is not a LogicPower gets
            ' errASCIIReplyIsWrong without any transfer.
            If Not TypeOf oConnectedControlboxInfo.Controlbox Is LogicPower Then
                Return enCommunicationErrors.errASCIIReplyIsWrong
            End If

            iReturn = CType(oConnectedControlboxInfo.Controlbox, LogicPower).Verify(oVersion, bPowerSupplyParameter)

            ' Every negative Verify result maps to this one code, so the device's own value is
            ' lost.
            If iReturn < 0 Then
                verifyPowerSupplyParameter = enCommunicationErrors.errMultiParameterizationBufferWasNotEqualSeveralAddresses
            Else
                verifyPowerSupplyParameter = enCommunicationErrors.errNone
            End If

        End Function

        Protected Function downloadPowerSupplyParameter(ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            downloadPowerSupplyParameter = downloadPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)

        End Function

        Private Function downloadPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            Dim iReturn As Integer
            Dim bPowerSupplyParameter() As Byte

            downloadPowerSupplyParameter = enCommunicationErrors.errNone

            ' Convert string in HEX to Byte Array
            bPowerSupplyParameter = clsConvert.convertHexStringToBytes(sPowerSupplyParameter)

            iReturn = oConnectedControlboxInfo.Controlbox.Write(oVersion, bPowerSupplyParameter, 0, bPowerSupplyParameter.Length)

            ' Only a negative Write result counts as a failure. Zero and positive values pass.
            If iReturn < 0 Then
                downloadPowerSupplyParameter = enCommunicationErrors.errDownloadPowerSupplyParameter
            End If

        End Function

        Protected Function downloadAndVerifyPowerSupplyParameter(ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            downloadAndVerifyPowerSupplyParameter = downloadAndVerifyPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)

        End Function

        Private Function downloadAndVerifyPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            ' Send Paramterisation 
            downloadAndVerifyPowerSupplyParameter = downloadPowerSupplyParameter(oConnectedControlboxInfo, sPowerSupplyParameter, oVersion)

            ' Verify Device
            If downloadAndVerifyPowerSupplyParameter = enCommunicationErrors.errNone Then
                ' Verification runs only after a successful download. It converts the same hex
                ' string again, so Verify gets the same bytes that Write was given.
                downloadAndVerifyPowerSupplyParameter = verifyPowerSupplyParameter(oConnectedControlboxInfo, sPowerSupplyParameter, oVersion)
            End If

        End Function

#End Region

#Region "clsCommunicationBaseHandler.CBIDData"

        '''<summary>
        ''' Reads the Build Number of the Control Box or Bootladet.
        ''' The Build Number is a 32 Bit integer.
        ''' </summary>
        ''' <param name="intBuildNr"></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function readBuildNr(ByRef intBuildNr As Integer) As enCommunicationErrors

            readBuildNr = readBuildNr(FirstConnectedControlboxInfo, intBuildNr)

        End Function

        '''<summary>
        ''' Reads the Build Number of each Control Box or Bootladet from the list of the ConnectedControlboxInfoList.
        ''' The Build Number is a 32 Bit integer.
        ''' </summary>
        ''' <param name="dictBuildNr">List of Build Numbers for each <see cref="clsConnectedControlboxInfo"/></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function readBuildNrAllConnectedControlboxList(ByRef dictBuildNr As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            readBuildNrAllConnectedControlboxList = readBuildNr(ConnectedControlboxInfoList, dictBuildNr, dictConnectedControlboxInfoWithErrors)

        End Function

        '''<summary>
        ''' Reads the Build Number of each Control Box or Bootladet from a given list of <see cref="clsConnectedControlboxInfo"/>.
        ''' The Build Number is a 32 Bit integer.
        ''' </summary>
        ''' <param name="dictBuildNr">List of Build Numbers for each <see cref="clsConnectedControlboxInfo"/></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function readBuildNr(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictBuildNr As Dictionary(Of clsConnectedControlboxInfo, Integer),
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim iTempBuildNr As Integer

            readBuildNr = enCommunicationErrors.errNone

            ' Both output dictionaries are always replaced, so anything the caller passed in is
            ' discarded and Nothing is accepted.
            dictBuildNr = New Dictionary(Of clsConnectedControlboxInfo, Integer)
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)


            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim oTempErrorCode As enCommunicationErrors = readBuildNr(oConnectedControlboxInfo, iTempBuildNr)
                ' The entry is added even when the read fails. It then holds 0, because the
                ' single-device read resets intBuildNr first. Callers must check
                ' dictConnectedControlboxInfoWithErrors to tell a real 0 from a failed read. If
                ' the list holds the same device info twice, Dictionary.Add throws
                ' ArgumentException.
                dictBuildNr.Add(oConnectedControlboxInfo, iTempBuildNr)

                If oTempErrorCode <> enCommunicationErrors.errNone Then
                    ' With several failures only the last error code is returned. The full set of
                    ' failures is in the error dictionary.
                    readBuildNr = oTempErrorCode

                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oTempErrorCode)
                End If

            Next

        End Function

        '''<summary>
        ''' Reads the Build Number of the Control Box or Bootladet.
        ''' The Build Number is a 32 Bit integer.
        ''' </summary>
        ''' <param name="intBuildNr"></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Private Function readBuildNr(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef intBuildNr As Integer) As enCommunicationErrors

            readBuildNr = enCommunicationErrors.errNone

            Dim bData() As Byte
            Dim iDataLength As Integer = 0

            intBuildNr = 0

            ' intBuildNr is already 0 here, so callers see 0 for an uninitialized box.
            If oConnectedControlboxInfo.IsInitialized = False Then
                Return enCommunicationErrors.errControlBoxNotInitialized
            End If


            Dim wResultCodeLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.E_DAMOS_BUILD_NO_32_BIT)
            bData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.E_DAMOS_BUILD_NO_32_BIT)
            ' The buffer starts zeroed before the single-attempt read.
            Array.Clear(bData, 0, bData.Length)

            Call readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.E_DAMOS_BUILD_NO_32_BIT, bData, iDataLength, 1)

            ' Only a reply of exactly the expected length is converted. A shorter or longer reply
            ' is reported as errControlBoxNotInitialized, with intBuildNr left at 0.
            If iDataLength = wResultCodeLength Then
                intBuildNr = clsConvert.convertByteArray2Int32(bData, 0, bData.Length, False)
            Else
                readBuildNr = enCommunicationErrors.errControlBoxNotInitialized
            End If

        End Function

#End Region

#Region "ControlBoxConnection handler"

        '''<summary>
        ''' Calculates a 16 bit CRC-Value with a given byte array input and the length of the byte array.
        ''' </summary>
        ''' <param name="aData"></param>
        ''' <returns>A 16 Bit Integer</returns>
        Public Function calculateCRC16CCITT(ByRef aData() As Byte) As Integer

            ' Covers the whole array. Use the overload with iLength to checksum a prefix.
            calculateCRC16CCITT = ControlBoxXCP.CalculateCRC16CCITT1021(aData, aData.Length)

        End Function

        '''<summary>
        ''' Calculates a 16 bit CRC-Value with a given byte array input and the length of the byte array.
        ''' </summary>
        ''' <param name="aData"></param>
        ''' <param name="iLength"></param>
        ''' <returns>A 16 Bit Integer</returns>
        Public Function calculateCRC16CCITT(ByRef aData() As Byte, ByVal iLength As Integer) As Integer

            calculateCRC16CCITT = ControlBoxXCP.CalculateCRC16CCITT1021(aData, iLength)

        End Function

        '''<summary>
        ''' Connects the first Control Box of the ConnectedControlboxInfoList.
        ''' </summary>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function connectControlbox() As enCommunicationErrors

            connectControlbox = connectControlbox(FirstConnectedControlboxInfo)

        End Function

        '''<summary>
        ''' Connects all the Control Boxes in the ConnectedControlboxInfoList sequentially.
        ''' </summary>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function connectControlboxAllConnectedControlboxList() As enCommunicationErrors

            connectControlboxAllConnectedControlboxList = connectControlbox(ConnectedControlboxInfoList)

        End Function

        '''<summary>
        ''' Connects the Control Boxe from the given list of <see cref="clsConnectedControlboxInfo"/> sequentially.
        ''' </summary>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function connectControlbox(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As enCommunicationErrors

            Dim iTempErrorCode As enCommunicationErrors = enCommunicationErrors.errNone
            connectControlbox = enCommunicationErrors.errNone

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                iTempErrorCode = connectControlbox(oConnectedControlboxInfo)
                If iTempErrorCode <> enCommunicationErrors.errNone Then
                    ' Every box is tried even after a failure. Only the last error code is
                    ' returned.
                    connectControlbox = iTempErrorCode
                End If

            Next

        End Function

        '''<summary>
        ''' Connects the given Control Box <see cref="clsConnectedControlboxInfo"/>.
        ''' </summary>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        Protected Function connectControlbox(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

            Dim iConErr As Integer

            If oConnectedControlboxInfo.IsInitialized Then

                Dim i As Integer = 0
                iConErr = 0

                ' Try to connect Control Box at least 10 times
                Do
                    ' Connect
                    iConErr = oConnectedControlboxInfo.Controlbox.Connect()

                    If iConErr < 0 Then
                        Thread.Sleep(25)
                    Else
                        Exit Do
                    End If

                    i += 1

                    ' i counts failed attempts and the loop stops once it exceeds 10, so Connect
                    ' runs at most 11 times. With 25 ms after each failure, a box that never
                    ' answers costs about 275 ms of sleep plus the call times.
                    If i > 10 Then
                        Exit Do
                    End If

                Loop

            Else
                iConErr = -1
            End If

            ' A nonzero Integer converts to True, so only a value of exactly 0 returns errNone.
            ' Any other value left by Connect, or the -1 from the uninitialized branch, is
            ' reported as errConnectControlBoxPortIsAlreadyInUse.
            If iConErr Then
                ' Analog to old functions
                connectControlbox = enCommunicationErrors.errConnectControlBoxPortIsAlreadyInUse
            Else
                connectControlbox = enCommunicationErrors.errNone
            End If

        End Function

        '''<summary>
        ''' Disconnects all Control Boxes in the ConnectedControlboxInfoList sequentially and close the COM Port afterwards if bCloseCOMPort = True.
        ''' </summary>
        ''' <param name="bCloseCOMPort"></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        ''' <remarks></remarks>
        Protected Function disconnectControlbox(ByVal bCloseCOMPort As Boolean) As enCommunicationErrors

            disconnectControlbox = disconnectControlboxAllConnectedControlboxList(bCloseCOMPort)

        End Function

        '''<summary>
        ''' Disconnects all Control Boxes in the ConnectedControlboxInfoList sequentially and close the COM Port afterwards if bCloseCOMPort = True.
        ''' </summary>
        ''' <param name="bCloseCOMPort"></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        ''' <remarks></remarks>
        Protected Function disconnectControlboxAllConnectedControlboxList(ByVal bCloseCOMPort As Boolean) As enCommunicationErrors

            disconnectControlboxAllConnectedControlboxList = disconnectControlbox(ConnectedControlboxInfoList, bCloseCOMPort)

        End Function

        '''<summary>
        ''' Disconnects all Control Boxes of a given list of <see cref="clsConnectedControlboxInfo"/> sequentially and close the COM Port afterwards if bCloseCOMPort = True.
        ''' </summary>
        ''' <param name="bCloseCOMPort"></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        ''' <remarks></remarks>
        Protected Function disconnectControlbox(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bCloseCOMPort As Boolean) As enCommunicationErrors

            Dim iTempErrorCode As enCommunicationErrors = enCommunicationErrors.errNone
            disconnectControlbox = enCommunicationErrors.errNone

            For iConnectedControlboxInfo As Integer = 0 To lstConnectedControlboxInfo.Count - 1

                ' The per-device close flag is always False here, because False And anything is
                ' False. The port is closed at most once, after every device has been handled, and
                ' only when bCloseCOMPort is set.
                iTempErrorCode = disconnectControlbox(lstConnectedControlboxInfo(iConnectedControlboxInfo), False And (iConnectedControlboxInfo = lstConnectedControlboxInfo.Count - 1))
                If iTempErrorCode <> enCommunicationErrors.errNone Then
                    ' Every box is disconnected even after a failure. Only the last error code is
                    ' returned.
                    disconnectControlbox = iTempErrorCode
                End If

            Next

            If bCloseCOMPort Then
                closeCOMPort()
            End If

        End Function

        '''<summary>
        ''' Disconnects a given Control Box <see cref="clsConnectedControlboxInfo"/> and close the COM Port afterwards if bCloseCOMPort = True.
        ''' </summary>
        ''' <param name="bCloseCOMPort"></param>
        ''' <returns>A <see cref="enCommunicationErrors"/>Enum</returns>
        ''' <remarks></remarks>
        Protected Function disconnectControlbox(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bCloseCOMPort As Boolean) As enCommunicationErrors

            Dim iDisconErr As Integer

            If oConnectedControlboxInfo.IsInitialized Then

                Dim i As Integer = 0

                ' Try to disconnect Control Box at least 3 times
                Do
                    iDisconErr = oConnectedControlboxInfo.Controlbox.Disconnect()
                    If iDisconErr < 0 Then
                        Thread.Sleep(25)
                        i += 1
                        ' Disconnect runs at most 3 times with 25 ms after each failure, so a box
                        ' that never answers costs about 75 ms of sleep.
                        If i > 2 Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

            Else
                ' An uninitialized box is never contacted and is reported as not closed. The
                ' device info below is still recreated for it.
                iDisconErr = -1
            End If

            ' create new ConnectedControlboxInfo
            createNewConnectedControlboxInfo()

            ' This runs after the device info was recreated and whatever the disconnect result
            ' was, so a failed disconnect still releases the port when asked.
            If bCloseCOMPort Then
                closeCOMPort()
            End If

            ' Control Box cannot be disconnected
            If iDisconErr < 0 Then
                ' Analog to old functions
                disconnectControlbox = enCommunicationErrors.errDisconnectControlBoxNotClosed
            Else
                disconnectControlbox = enCommunicationErrors.errNone
            End If

        End Function

        '''<summary>
        ''' Checks if the first Control Box in ConnectedControlboxInfoList is alive and return True if it is alive orherwise it returns False.
        ''' </summary>
        ''' <param name="bFastMode">
        '''    If bFastMode is set to <c>True</c>, then the function will check if the ControlBox is connected,
        '''    otherwise it will send a XCP connect command.
        ''' </param>
        ''' <param name="oLimitCBClassesCheck">
        '''    If oLimitCBClassesCheck is <c>EnumDeviceClass.E_UNDEFINED</c>, then the function checks
        '''    if a CAN Control Box is connected or an Logic Power, otherwise it will check
        '''    if the connected Control Box (Logic Power or CAN connected to Logic Power) is the
        '''    defined Control Box Class in <see cref="D:EnumDeviceClass"/>
        ''' </param>
        ''' <returns>A <see cref="Boolean"/>Boolean value</returns>
        Protected Function checkCBIsAlive(Optional ByVal bFastMode As Boolean = False, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.E_UNDEFINED) As Boolean

            checkCBIsAlive = checkCBIsAlive(FirstConnectedControlboxInfo, bFastMode, oLimitCBClassesCheck)

        End Function

        '''<summary>
        ''' Checks if each Control Box in ConnectedControlboxInfoList is alive.
        ''' </summary>
        ''' <returns><c>True</c> if all Control Boxes are alive, otherwise <c>False</c></returns>
        Protected Function checkCBIsAliveAllConnectedControlboxList(Optional ByVal bFastMode As Boolean = False, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.E_UNDEFINED,
                                          Optional ByVal bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            checkCBIsAliveAllConnectedControlboxList = checkCBIsAlive(ConnectedControlboxInfoList, bFastMode, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstAliveControlboxInfo, lstNotAliveControlboxInfo)

        End Function

        '''<summary>
        ''' Checks if each Control Box in ConnectedControlboxInfoList is alive,
        ''' The result <c>True</c> in the case if all Control Box are alive, <c>False</c> when one or many of them are not alive.
        ''' Depending on optional parameters it will break his check, when on the first Control Box it is not alive,
        ''' or it will return a list of all alive and / or not alive Control Box.
        ''' If the first optional parameter is not passed, the deepness depends on the base parameter bFastMode.
        ''' </summary>
        ''' <param name="bFastMode">
        ''' If bFastMode is set to <c>True</c>, then the function will check if the ControlBox is connected,
        ''' otherwise it will send a XCP connect command.
        ''' </param>
        ''' <param name="oLimitCBClassesCheck">
        ''' If oLimitCBClassesCheck is <c>EnumDeviceClass.E_UNDEFINED</c>, then the function checks
        ''' if a CAN Control Box is connected or an Logic Power, otherwise it will check
        ''' if the connected Control Box (Logic Power or CAN connected to Logic Power) is the
        ''' defined Control Box Class in <see cref="D:EnumDeviceClass"/>.
        ''' </param>
        ''' <param name="bBreakOnFirstLostDevice">
        ''' If this optional parameter is set to <c>False</c> or not passed, then the function
        ''' will check all devices in the ConnectedControlboxInfoList,
        ''' otherwise the check will be stopped on the first device which is not alive.
        ''' </param>
        ''' <param name="lstAliveControlboxInfo">
        ''' If this optional parameter is passed, (optional must only be passed to return =True, if all Control Box are alive,
        ''' otherwise every ControlBoxInfo in the list is considered as alive. If the list is empty no Control
        ''' Box is alive, or the first passed Control Box is not alive if bFirstDeviceLostBreak is True.
        ''' </param>
        ''' <param name="lstNotAliveControlboxInfo">
        ''' If this optional parameter is passed, (optional must only be passed to return=True, if all Control Box are alive,
        ''' otherwise every ControlBoxInfo in the list is considered as not alive.
        ''' If the list is empty all Control Box are alive, otherwise the not alive ones.
        ''' </param>
        ''' <returns></returns>
        Protected Function checkCBIsAlive(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef bFastMode As Boolean = False, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.E_UNDEFINED,
                                          Optional ByVal bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            checkCBIsAlive = True
            ' Both result lists start empty on every call.
            lstNotAliveControlboxInfo = New List(Of clsConnectedControlboxInfo)
            lstAliveControlboxInfo = New List(Of clsConnectedControlboxInfo)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If checkCBIsAlive(oConnectedControlboxInfo, bFastMode, oLimitCBClassesCheck) = False Then
                    checkCBIsAlive = False
                    lstNotAliveControlboxInfo.Add(oConnectedControlboxInfo)
                    ' When stopping early, devices after the failing one are in neither list, so
                    ' the two lists together may not cover the input. An empty input list returns
                    ' True.
                    If bBreakOnFirstLostDevice Then
                        Exit For
                    End If
                Else
                    lstAliveControlboxInfo.Add(oConnectedControlboxInfo)
                End If
            Next

        End Function

        '''<summary>
        ''' Checks if the given Control Box <see cref="clsConnectedControlboxInfo"/> is alive
        ''' <b>and</b> if the communication to the Connected Control Box is open [IsControlBoxAlive] of same name property in the Control Box Info class.
        ''' </summary>
        ''' <param name="bFastMode">
        ''' If bFastMode is set to <c>True</c>, then the function will check if the ControlBox is connected,
        ''' otherwise it will send a XCP connect command.
        ''' </param>
        ''' <param name="oLimitCBClassesCheck">
        ''' If oLimitCBClassesCheck is <c>EnumDeviceClass.E_UNDEFINED</c>, then the function checks
        ''' if a CAN Control Box is connected or an Logic Power, otherwise it will check
        ''' if the connected Control Box (Logic Power or CAN connected to Logic Power) is the
        ''' defined Control Box Class in <see cref="D:EnumDeviceClass"/>
        ''' </param>
        ''' <returns>A Boolean value</returns>
        Protected Function checkCBIsAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bFastMode As Boolean = False, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.E_UNDEFINED) As Boolean

            If oConnectedControlboxInfo.IsInitialized Then
                If bFastMode Then
                    oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsOnline()
                Else
                    oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsAlive()
                End If
            Else

                'try to connect
                If IsCOMPortOpen = False Then
                    ' With the port closed, the port is opened and the box initialised. Otherwise
                    ' only the box is initialised. Both paths pass the same fast-mode and class
                    ' limits.
                    initControlboxOpenPort(bFastMode, oLimitCBClassesCheck, False)
                Else
                    Call initControlbox(bFastMode, oLimitCBClassesCheck, False)
                End If

                ' Re-checked after the init attempt. If init still failed, the box is marked not
                ' alive.
                If oConnectedControlboxInfo.IsInitialized Then
                    If bFastMode Then
                        oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsOnline()
                    Else
                        oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsAlive()
                    End If

                Else

                    oConnectedControlboxInfo.IsControlboxAlive = False
                End If

            End If

            ' The outcome is kept in IsControlboxAlive on every call, so later code can read the
            ' last result without a new check.
            checkCBIsAlive = oConnectedControlboxInfo.IsControlboxAlive

        End Function

        '''<summary>
        ''' Send a XCP-Command Burst for the first Control Box in the <see cref="clsConnectedControlboxInfo"/>
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Sub sendBurst()

            sendBurst(FirstConnectedControlboxInfo)

        End Sub

        '''<summary>
        ''' Send a XCP-Command Burst for each Control Box in the <see cref="clsConnectedControlboxInfo"/>
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Sub sendBurstAllConnectedControlboxList()

            sendBurst(ConnectedControlboxInfoList)

        End Sub

        '''<summary>
        ''' Send a XCP-Command Burst for each Control Box of a given list of <see cref="clsConnectedControlboxInfo"/>.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Sub sendBurst(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo))

            ' MethodImplOptions.Synchronized locks on this instance and the lock is reentrant. The
            ' list overloads can therefore call the single-device overload without blocking, while
            ' bursts from other threads wait.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                sendBurst(oConnectedControlboxInfo)
            Next

        End Sub

        '''<summary>
        ''' Send a XCP-Command Burst for a given Control Box <see cref="clsConnectedControlboxInfo"/>
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Sub sendBurst(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo)

            oConnectedControlboxInfo.Controlbox.SendBurst()

        End Sub

        ''' <summary>
        ''' Shares the instance lock with sendBurst, so a converter check never overlaps a burst.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function checkUSB2LogicDriveConverterConnected() As Boolean

            Return USB2LogicDrive.Connect(CBCommunicationObject.SerialPort)

        End Function

#End Region

#Region "Bootloader Connection Handler"

        '''<summary>
        ''' Checks if the first bootloader in ConnectedControlboxInfoList is alive and return True if it is alive orherwise it returns False.
        ''' </summary>
        ''' <returns>Boolean value
        ''' </returns>
        Protected Function isBootloaderAlive() As Boolean

            isBootloaderAlive = isBootloaderAlive(FirstConnectedControlboxInfo)

        End Function


        '''<summary>
        ''' Checks if each bootloader in the ConnectedControlboxInfoList is alive.
        ''' If all bootloader in the ConnectedControlboxInfoList is alive, it returns True.
        ''' If all bootloader in the ConnectedControlboxInfoList is eighter not alive it returns False.
        ''' It contains an optional parameter 
        ''' <i>lstNotConnectedControlboxInfo</i> which can handles a <see cref="List(Of ClientControlboxInfo)"/>
        ''' </summary>
        ''' <param name="lstNotConnectedControlboxInfo">
        ''' A <see cref="List(Of ClientControlboxInfo)"/> optional parameter
        ''' which contains not alive bootloader. The default value of this parameter is nothing or null.
        ''' </param>
        ''' <returns>Boolean value
        ''' </returns>
        Protected Function isBootloaderAliveAllConnectedControlboxList(Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            isBootloaderAliveAllConnectedControlboxList = isBootloaderAlive(ConnectedControlboxInfoList, lstNotConnectedControlboxInfo)

        End Function

        '''<summary>
        ''' Checks if each bootloader of a given <see cref="clsConnectedControlboxInfo"/> is alive, 
        ''' otherwise it returns False.
        ''' It contains an optional parameter 
        ''' <i>lstNotConnectedControlboxInfo</i> which can handles a <see cref="List(Of ClientControlboxInfo)"/>
        ''' </summary>
        ''' <param name="lstNotConnectedControlboxInfo">
        ''' A <see cref="List(Of ClientControlboxInfo)"/> optional parameter
        ''' </param>
        ''' <returns>Boolean value
        ''' </returns>
        Protected Function isBootloaderAlive(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            ' An empty list yields True. The not-connected list is always replaced, so the caller
            ' gets a new list on each call.
            isBootloaderAlive = True

            lstNotConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If isBootloaderAlive(oConnectedControlboxInfo) = False Then
                    isBootloaderAlive = False
                    lstNotConnectedControlboxInfo.Add(oConnectedControlboxInfo)
                End If
            Next

        End Function

        '''<summary>
        ''' Checks if the given bootloader is alive, if it is the function returns True,
        ''' otherwise it returns False.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">
        ''' A given Bootloader <see cref="clsConnectedControlboxInfo"/>
        ''' </param>
        ''' <returns>Boolean value
        ''' </returns>
        Protected Function isBootloaderAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

            isBootloaderAlive = False

            ' A device info without a bootloader counts as not alive instead of raising an error.
            If oConnectedControlboxInfo.Bootloader Is Nothing = False Then
                isBootloaderAlive = oConnectedControlboxInfo.Bootloader.IsAlive()
            End If

        End Function

        '''<summary>
        ''' Finds the first usable bootloader based on its limited dectectable <see cref="EnumBootloaderClass"/> parameter and
        ''' connects to it. If a usable bootloader is found it will create a new <see cref="clsConnectedControlboxInfo"/>
        ''' object and add it to the <see cref="ConnectedControlboxInfoList"/> variable
        ''' </summary>
        ''' <param name="oLimitedDetectedDeviceEnumClass">
        ''' A <see cref="EnumBootloaderClass"/> parameter which limits the bootloader detection for increased performance
        ''' </param>
        ''' <returns>If a usable bootloader is found it will return True
        ''' otherwise it will return False
        ''' </returns>
        Protected Function initBootloader(ByVal oLimitedDetectedDeviceEnumClass As EnumBootloaderClass) As Boolean

            ' The list filled by the search is discarded here. Because
            ' bDoNotAddToConnectedDeviceList is False, the found bootloaders replace
            ' ConnectedControlboxInfoList instead.
            initBootloader = initBootloader(oLimitedDetectedDeviceEnumClass, False, New List(Of clsConnectedControlboxInfo))

        End Function

        Public Property BootloaderFullRangeScan As Boolean
            Get
                Return _BootloaderFullRangeScan
            End Get
            Set(ByVal value As Boolean)
                _BootloaderFullRangeScan = value
            End Set
        End Property

        '''<summary>
        ''' Finds the first usable bootloader based on its limited dectectable <see cref="EnumBootloaderClass"/> parameter and
        ''' connects to it. If a usable bootloader is found it will create a new <see cref="clsConnectedControlboxInfo"/>
        ''' object and add it to the <see cref="ConnectedControlboxInfoList"/> variable
        ''' </summary>
        ''' <param name="oLimitedDetectedDeviceEnumClass">
        ''' A <see cref="EnumBootloaderClass"/> parameter which limits the bootloader detection for increased performance
        ''' </param>
        ''' <param name="bDoNotAddToConnectedDeviceList">
        ''' A <see cref="Boolean"/> parameter which if set to False will create a new
        ''' <see cref="clsConnectedControlboxInfo"/> and add it to the
        ''' <see cref="ConnectedControlboxInfoList"/> variable
        ''' </param>
        ''' <param name="lstConnectedBootloader">
        ''' A <see cref="List(Of clsConnectedControlboxInfo)"/> parameter which list 
        ''' all bootloader devices in a <see cref="clsConnectedControlboxInfo"/> instance
        ''' </param>
        ''' <returns>If a usable bootloader is found it will return True
        ''' otherwise it will return False
        ''' </returns>
        Protected Function initBootloader(ByVal oLimitedDetectedDeviceEnumClass As EnumBootloaderClass, ByVal bDoNotAddToConnectedDeviceList As Boolean, ByRef lstConnectedBootloader As List(Of clsConnectedControlboxInfo)) As Boolean

            Dim bNoErrors As Boolean = False
            Dim oTempEnumCBClass As EnumBootloaderClass = Nothing

            lstConnectedBootloader = New List(Of clsConnectedControlboxInfo)

            If bDoNotAddToConnectedDeviceList = False Then
                createNewConnectedControlboxInfo()
            End If

            Select Case oLimitedDetectedDeviceEnumClass

                Case EnumBootloaderClass.E_UNDEFINED

                    oTempEnumCBClass = CBCommunicationObject.GetConnectedBootloader(False)

                Case Else

                    ' BootloaderFullRangeScan only takes effect when a specific class is
                    ' requested. The undefined case always scans without it.
                    oTempEnumCBClass = CBCommunicationObject.GetConnectedBootloader(oLimitedDetectedDeviceEnumClass, BootloaderFullRangeScan)

            End Select

            Select Case oTempEnumCBClass

                ' The known LPC classes and any other recognised class are accepted alike. Only
                ' unknown and undefined end the search.
                Case EnumBootloaderClass.E_LPC17X8, EnumBootloaderClass.E_LPC21xx_23xx, EnumBootloaderClass.E_LPC178X, EnumBootloaderClass.E_LPC18XX
                    bNoErrors = True

                Case EnumBootloaderClass.E_UNKNOWN_BOOTLOADER
                    ' Returning here leaves lstConnectedBootloader as the empty list set above.
                    ' When bDoNotAddToConnectedDeviceList is False, the device info has already
                    ' been recreated.
                    Return False

                Case EnumBootloaderClass.E_UNDEFINED
                    Return False

                Case Else

                    'found bootloader device type
                    bNoErrors = True

            End Select

            Dim bAllDevicesAreAlive As Boolean = bNoErrors
            If bNoErrors Then
                Dim oFoundBootloader As New List(Of clsConnectedControlboxInfo)
                For Each oBootloaderTemp As IBootloader In CBCommunicationObject.BootloaderList
                    ' Each found bootloader gets its own new device info bound to this session's
                    ' data.
                    Dim oTempConnectedControlboxInfo As New clsConnectedControlboxInfo(Me.SessionData)
                    oTempConnectedControlboxInfo.Bootloader = oBootloaderTemp
                    If bNoErrors Then
                        ' And does not short-circuit, so IsAlive is queried on every bootloader
                        ' even after one has failed. The result is True only if all of them
                        ' answered.
                        bAllDevicesAreAlive = bAllDevicesAreAlive And oBootloaderTemp.IsAlive()
                    End If
                    oFoundBootloader.Add(oTempConnectedControlboxInfo)
                Next

                lstConnectedBootloader = oFoundBootloader

                ' An empty BootloaderList leaves ConnectedControlboxInfoList untouched. The
                ' function then returns True with an empty lstConnectedBootloader.
                If bDoNotAddToConnectedDeviceList = False AndAlso oFoundBootloader.Count > 0 Then
                    ConnectedControlboxInfoList = oFoundBootloader
                End If
            End If

            Return bAllDevicesAreAlive

        End Function

        '''<summary>
        ''' Finds a usable bootloader and adds it to the given <see cref="clsConnectedControlboxInfo"/> 
        ''' and/or ConnectedControlboxInfoList variable.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">
        ''' A given <see cref="clsConnectedControlboxInfo"/> object in which the bootloader should
        ''' be saved
        ''' </param>
        ''' <returns>If a usable bootloader is found it will return True
        ''' otherwise it will return False
        ''' </returns>
        Private Function initBootloader(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oLimitedDetectedDeviceEnumClass As EnumBootloaderClass, Optional ByVal bMultiDeviceSystem_OR_AddToDeviceList As Boolean = False) As Boolean

            Dim bNoErrors As Boolean = False

            ' Passing False recreates the device info before detection. Pass True to keep the
            ' current device list.
            If bMultiDeviceSystem_OR_AddToDeviceList = False Then
                createNewConnectedControlboxInfo()
            End If

            ' This overload never uses the full range scan, whatever BootloaderFullRangeScan is
            ' set to.
            Dim oTempEnumCBClass As EnumBootloaderClass = CBCommunicationObject.GetConnectedBootloader(oLimitedDetectedDeviceEnumClass, False)

            Select Case oTempEnumCBClass

                Case EnumBootloaderClass.E_LPC17X8, EnumBootloaderClass.E_LPC21xx_23xx, EnumBootloaderClass.E_LPC178X, EnumBootloaderClass.E_LPC18XX
                    bNoErrors = CBCommunicationObject.Bootloader.IsAlive()

                Case EnumBootloaderClass.E_UNKNOWN_BOOTLOADER
                    bNoErrors = False

                Case EnumBootloaderClass.E_UNDEFINED
                    bNoErrors = False

                Case Else

                    'found bootloader device type
                    bNoErrors = CBCommunicationObject.Bootloader.IsAlive()

            End Select

            ' The bootloader is stored whatever the outcome. Only the return value tells whether
            ' detection and IsAlive succeeded.
            oConnectedControlboxInfo.Bootloader = CBCommunicationObject.Bootloader

            Return bNoErrors

        End Function

        '''<summary>
        ''' Finds a usable bootloader and adds it to the given <see cref="clsConnectedControlboxInfo"/> 
        ''' and/or ConnectedControlboxInfoList variable.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">
        ''' A given <see cref="clsConnectedControlboxInfo"/> object in which the bootloader should
        ''' be saved
        ''' </param>
        ''' <returns>If a usable bootloader is found it will return True
        ''' otherwise it will return False
        ''' </returns>
        Protected Function initBootloader(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bMultiDeviceSystem_OR_AddToDeviceList As Boolean = False) As Boolean

            Dim bNoErrors As Boolean = False

            If bMultiDeviceSystem_OR_AddToDeviceList = False Then
                createNewConnectedControlboxInfo()
            End If

            ' Detection here is not limited to any bootloader class.
            Dim oTempEnumCBClass As EnumBootloaderClass = CBCommunicationObject.GetConnectedBootloader(False)

            Select Case oTempEnumCBClass

                Case EnumBootloaderClass.E_LPC17X8, EnumBootloaderClass.E_LPC21xx_23xx, EnumBootloaderClass.E_LPC178X, EnumBootloaderClass.E_LPC18XX
                    bNoErrors = CBCommunicationObject.Bootloader.IsAlive()

                Case EnumBootloaderClass.E_UNKNOWN_BOOTLOADER
                    bNoErrors = False

                Case EnumBootloaderClass.E_UNDEFINED
                    bNoErrors = False

                Case Else

                    'found bootloader device type
                    bNoErrors = CBCommunicationObject.Bootloader.IsAlive()

            End Select

            ' Stored even when detection failed, so callers must rely on the return value.
            oConnectedControlboxInfo.Bootloader = CBCommunicationObject.Bootloader

            Return bNoErrors

        End Function

        '''<summary>
        ''' Returns the version of the connected <see cref="IBootloader"/>
        ''' </summary>
        ''' <param name="strBootloaderVersion">
        ''' A given <see cref="String"/> Parameter in which the version should
        ''' be saved
        ''' </param>
        ''' <returns>A <see cref="enCommunicationErrors"/> and the bootloader version
        ''' in a <see cref="String"/> value
        ''' </returns>
        Protected Function getBootloaderVersionInfo(Optional ByRef strBootloaderVersion As String = "") As String

            getBootloaderVersionInfo = getBootloaderVersionInfo(FirstConnectedControlboxInfo, strBootloaderVersion)

        End Function

        '''<summary>
        ''' Gets the version of each bootloader in a Dictionary which in the <see cref="clsConnectedControlboxInfo"/> object
        ''' as the Key
        ''' </summary>
        ''' <param name="dictBootloaderVersion">
        ''' A given <see cref="Dictionary(Of clsConnectedControlboxInfo, String)"/> Parameter in which the versions should
        ''' be saved
        ''' </param>
        ''' <returns>A <see cref="Dictionary(Of clsConnectedControlboxInfo, String)"/> which the <see cref="IBootloader"/> 
        ''' versions
        ''' </returns>
        Protected Function getBootloaderVersionInfoAllConnectedControlboxList(Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)

            getBootloaderVersionInfoAllConnectedControlboxList = getBootloaderVersionInfo(ConnectedControlboxInfoList, dictBootloaderVersion)

        End Function

#End Region

    End Class

End Namespace
