Option Explicit On

Imports Garrovik.Communication.ControlBoxXCP
Imports Garrovik.Communication.Communication
Imports Garrovik.Communication.Communication.EnumErrorReadCommand
Imports Garrovik.Communication
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.Communication.IControlBox
Imports Garrovik.Communication.ControlBox

Imports Garrovik.Tools.Utilities

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler

#Region " ConnectedControlboxInfoList INTERACTION Write, Verify,  Read "

#Region " WRITE SINGELPARAMETER"

#Region " Write SingleParameterList "

        ''' <summary>
        ''' Downloads a single parameter parameterization to the first
        ''' controlbox in the connected controlbox info list.
        ''' </summary>
        ''' <param name="lstSingleParameterParameterization">The single parameter parameterization list containing parameters</param>
        ''' <param name="bCommit">If set the parameter gets commited as well</param>
        ''' <param name="oParameterType">Parametertype</param>
        ''' <param name="bVerify">If set the parameters are verified as well</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function downloadSingleParameter(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal oParameterType As IControlBox.EnumParameterType, ByVal bVerify As Boolean) As enCommunicationErrors

            ' The single-box overload takes oParameterType before bCommit, while the list overload
            ' takes bCommit first. Keep the argument order when calling either one.
            Return downloadSingleParameter(FirstConnectedControlboxInfo, lstSingleParameterParameterization, oParameterType, bCommit, bVerify)

        End Function

        ''' <summary>
        ''' Downloads a single parameter parameterization to all
        ''' controlboxes in the connected controlbox info list.
        ''' </summary>
        ''' <param name="lstSingleParameterParameterization">The single parameter parameterization containing parameters</param>
        ''' <param name="bCommit">If set the parameters gets commited as well</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <param name="bVerify">If set the parameters are verified as well</param>
        ''' <param name="bSendConnect">If set the connect is sended</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The result dictionary of controlbox info with errors</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function downloadSingleParameterAllConnectedControlboxList(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal oParameterType As IControlBox.EnumParameterType, ByVal bVerify As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Return downloadSingleParameter(ConnectedControlboxInfoList, lstSingleParameterParameterization, bCommit, oParameterType, bVerify, bSendConnect, dictConnectedControlboxInfoWithErrors)

        End Function

        ''' <summary>
        ''' Downloads a single parameter parameterization to all controlboxes 
        ''' in the connected controlbox info list
        ''' </summary> 
        ''' <param name="lstConnectedControlboxInfo">The connected controlbox info list of cotrolboxes to be programmed</param>
        ''' <param name="lstSingleParameterParameterization">The single parameter parameterization containing parameters</param>
        ''' <param name="bCommit">If set the parameters gets commited as well</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <param name="bVerify">If set the parameters are verified</param>
        ''' <param name="bSendConnect">If set the connect is send</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The errror controlbox info dictionary </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function downloadSingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal oParameterType As IControlBox.EnumParameterType, ByVal bVerify As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            ' The ByRef dictionary is always replaced, so anything the caller passed in is
            ' discarded. A box is added only when its download returned a non-zero code.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                'Step 1: Send Connect
                If bSendConnect Then
                    ' The result of connectControlbox is not checked here, and the box is written
                    ' afterwards either way.
                    connectControlbox(oConnectedControlboxInfo)
                End If

                'Step 2: Download Parameter
                Dim oSingleCommunicationError As enCommunicationErrors = downloadSingleParameter(oConnectedControlboxInfo, lstSingleParameterParameterization, oParameterType, bCommit, bVerify, bBreakOnError:=True)

                If oSingleCommunicationError <> 0 Then
                    oErrorCode = oSingleCommunicationError
                    ' Dictionary.Add throws ArgumentException if the same box info occurs twice in
                    ' the list and both attempts fail.
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oSingleCommunicationError)
                End If

            Next

            ' Holds the code of the last failing box only. 0 means every box succeeded or the list
            ' was empty; the dictionary lists every failure.
            Return oErrorCode
        End Function

        ''' <summary>
        ''' Downloads a single parameter parameterization to
        ''' a connected Controlbox and commits the parameters
        ''' </summary>
        ''' <param name="lstSingleParameterParameterization">The single parameter parameterization list containing parameters</param>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info containing the controlbox to be programmed</param>
        ''' <param name="oParameterType">Parameter type</param>
        ''' <param name="bCommit">If set the parameter will be commited</param>
        ''' <param name="bVerify">If set the parameters will be verified</param>
        ''' <param name="bBreakOnError">If set the routine breaks on error else continues</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function downloadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal oParameterType As IControlBox.EnumParameterType, ByVal bCommit As Boolean, ByVal bVerify As Boolean, Optional ByVal bBreakOnError As Boolean = True) As enCommunicationErrors
            Dim oErrorCode As enCommunicationErrors = 0

            Dim blnFirstDeviceAccess As Boolean = True

            For Each oSingleParameterParameterization As KeyValuePair(Of Integer, Byte()) In lstSingleParameterParameterization
                'Step 1: Change Endian if necessary
                Dim dataToWrite = CType(oSingleParameterParameterization.Value.Clone(), Byte())
                ' Only the clone is reversed, so the caller's arrays keep their byte order and the
                ' same list can be sent to the next box unchanged. Reversal happens only when
                ' Endianess is 0 on a little-endian host; for example {01, 02, 03, 04} is sent as
                ' {04, 03, 02, 01}.
                If oConnectedControlboxInfo.CBVersionInfo.Endianess = 0 AndAlso BitConverter.IsLittleEndian Then
                    Array.Reverse(dataToWrite)
                End If

                'Step 2: Write single parameter to CB
                If oConnectedControlboxInfo.Controlbox.Write(oParameterType, oSingleParameterParameterization.Key, dataToWrite, blnFirstDeviceAccess) < 0 Then
                    ' Without bBreakOnError a failed write still falls through to the verify step
                    ' for the same key, and the loop goes on. oErrorCode keeps only the most
                    ' recent error, and a later successful key does not clear it.
                    oErrorCode = CType(enCommunicationErrors.RETURN_VALUE_BELOW_ZERO, enCommunicationErrors)
                    If bBreakOnError Then
                        GoTo LoopExit
                    End If
                End If
                ' Cleared after the first write attempt even if that write failed. So the verify
                ' Read below always gets False, and only the first Write of the list passes True.
                blnFirstDeviceAccess = False

                'Step 3: Verify (if necessary)
                If bVerify Then
                    Dim dataRead() As Byte = {}
                    ' dataRead starts empty, and the requested length is the length of the
                    ' caller's unreversed value. The compare below checks what Read leaves in
                    ' dataRead against the bytes as sent to the box, without reversing the read
                    ' data back.
                    If oConnectedControlboxInfo.Controlbox.Read(oParameterType, oSingleParameterParameterization.Key, dataRead, oSingleParameterParameterization.Value.Length, blnFirstDeviceAccess) < 0 Then
                        oErrorCode = CType(enCommunicationErrors.READ_VALUE_ERROR, enCommunicationErrors)
                        If bBreakOnError Then
                            GoTo LoopExit
                        Else
                            ' Skips only the compare for this key. The read error stays in
                            ' oErrorCode unless a later failure replaces it.
                            Continue For
                        End If
                    End If
                    If Not clsConvert.compareArraysEqual(dataToWrite, dataRead) Then
                        oErrorCode = CType(enCommunicationErrors.READ_DATA_ERROR_VERIFY_FAILED, enCommunicationErrors)
                        If bBreakOnError Then
                            GoTo LoopExit
                        End If
                    End If
                End If
            Next

' Commit below runs only when no error was recorded. Every GoTo lands here, so a break on error
' still reaches the commit check. With
' an empty list the loop does nothing, oErrorCode stays 0 and commit runs if bCommit is set.
LoopExit:

            'Step 3: Commit
            If bCommit AndAlso oErrorCode = 0 Then
                ' The commit result replaces oErrorCode, so a write or verify error recorded above
                ' is returned only when commit is skipped.
                oErrorCode = commitSingleParameter(oConnectedControlboxInfo, oParameterType)
            End If

            Return oErrorCode
        End Function

#End Region

#End Region

#Region " READ "

#Region " Upload SingleParameterList "

        Protected Function uploadSingleParameter(ByVal lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors

            ' Works on FirstConnectedControlboxInfo only, and no connect is sent here.
            Return uploadSingleParameter(FirstConnectedControlboxInfo, lstParameterList, oParameterType, lstSingleParameterList)

        End Function

        ''' <summary>
        ''' Uploads a SingleParameterParameterization of a given Composite- or RIOParameterization
        ''' structure. 
        ''' </summary>
        ''' <param name="lstParameterList">The parameter list containing the parameter to be uploaded</param>
        ''' <param name="oParameterType">Parameter type</param>
        ''' <param name="dictSingleParameterList">A dictionary containing the uploaded single parameters for each controlbox</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function uploadSingleParameterAllConnectedControlboxList(ByVal lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return uploadSingleParameter(ConnectedControlboxInfoList, lstParameterList, oParameterType, dictSingleParameterList, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Uploads a single parameter list of the given parameter list 
        ''' to all controlboxes of the connected controlbox info list.
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">The connected controlbox info list</param>
        ''' <param name="lstParameterList">The parameter list containing the parameters to be uploaded</param>
        ''' <param name="dictSingleParameterList">A dictionary containing the uploaded single parameters for each controlbox</param>
        ''' <param name="bSendConnect">If set the connect is sent</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The resulting error dictionary</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function uploadSingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Both output dictionaries are replaced on every call. Each box ends up in exactly one
            ' of them: the result dictionary on success, the error dictionary on failure.
            dictSingleParameterList = New Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte())))

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                'Step 0: Create Result List of single parameters 
                Dim lstSingleParameterList = New List(Of KeyValuePair(Of Integer, Byte()))

                'Step 1: Send Connect
                If bSendConnect Then
                    ' The result of connectControlbox is not checked here, and the box is read
                    ' afterwards either way.
                    connectControlbox(oConnectedControlboxInfo)
                End If

                'Step 2: Call main upload routine for one controlbox
                Dim oSingleCommunicationError As enCommunicationErrors = uploadSingleParameter(oConnectedControlboxInfo, lstParameterList, oParameterType, lstSingleParameterList)

                If oSingleCommunicationError <> 0 Then
                    oErrorCode = oSingleCommunicationError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oSingleCommunicationError)
                Else
                    ' A box's list is stored only when its whole upload succeeded.
                    dictSingleParameterList.Add(oConnectedControlboxInfo, lstSingleParameterList)
                End If

            Next

            ' Holds the code of the last failing box only. 0 means every box succeeded or the list
            ' was empty.
            Return oErrorCode
        End Function

        ''' <summary>
        ''' Uploads a single parameter list of the given parameter list
        ''' from the connected controlbox.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info containing the controlbox to be read from</param>
        ''' <param name="lstParameterList">The parameter list containing the parameters to be uploaded</param>
        ''' <param name="lstSingleParameterParameterization">The resulting single parameter list</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function uploadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, ByRef lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0
            Dim intResult As Integer = 0
            Dim blnFirstDeviceAccess As Boolean = True

            ' The ByRef list is always replaced, so anything the caller passed in is lost, even
            ' when the first read fails.
            lstSingleParameterParameterization = New List(Of KeyValuePair(Of Integer, Byte()))

            'Step 1 Read all given parameters
            For Each intParameter As Integer In lstParameterList

                ' Dim with bounds inside the loop allocates a fresh 4-byte array on each pass, so
                ' every list entry owns its own buffer. Every parameter is requested as 4 bytes,
                ' whatever its real size.
                Dim btar(3) As Byte

                intResult = oConnectedControlboxInfo.Controlbox.Read(oParameterType, intParameter, btar, 4, blnFirstDeviceAccess)
                ' A failed read stops the loop. Entries read before the failure remain in the
                ' ByRef list, but the multi-box caller drops that list for a failing box.
                If intResult < 0 AndAlso intResult <> 196610 Then
                    oErrorCode = CType(enCommunicationErrors.READ_VALUE_ERROR, enCommunicationErrors)
                    Exit For
                End If

                ' Runs only when Endianess is 0 on a little-endian host. On a big-endian host the
                ' bytes stay as read; otherwise {01, 02, 03, 04} becomes {04, 03, 02, 01}.
                If oConnectedControlboxInfo.CBVersionInfo.Endianess = 0 AndAlso BitConverter.IsLittleEndian AndAlso btar IsNot Nothing Then
                    Array.Reverse(btar) 'Convert Big Endian To Little Endian
                End If

                lstSingleParameterParameterization.Add(New KeyValuePair(Of Integer, Byte())(intParameter, btar))

                ' Only the first Read of the list passes True.
                blnFirstDeviceAccess = False

            Next

            Return oErrorCode
        End Function

#End Region

#End Region

#Region " VERIFY "

#Region " Verify Single Parameter "

        ''' <summary>
        ''' Verifies a single parameter parameterization with the current 
        ''' connected controlbox and may commit alterations and returns error on failure.
        ''' </summary>
        ''' <param name="lstSingleParameterList"></param>
        ''' <param name="bCommit"></param>
        ''' <param name="bFirstDeviceAccess"></param>
        ''' <param name="oParameterType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function verifySingleParameter(ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As IControlBox.EnumParameterType = EnumParameterType.Application) As enCommunicationErrors
            ' Works on FirstConnectedControlboxInfo only. The parameter type defaults to
            ' Application when not given.
            Return verifySingleParameter(FirstConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType)
        End Function

        ''' <summary>
        ''' Verifies a single parameter parameterization to all 
        ''' controlboxes in the connected controlbox info list. 
        ''' </summary>
        ''' <param name="lstSingleParameterList">The single parameter list containing the parameters to be verified</param>
        ''' <param name="bCommit">If set the parameters gets commited as well if equal</param>
        ''' <param name="bFirstDeviceAccess">If set a connect is send to each controlbox</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <param name="bSendConnect">If set connect is send</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The connected controlbox info dictionary on error containing corresponding error codes</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function verifySingleParameterAllConnectedControlboxList(ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As IControlBox.EnumParameterType = EnumParameterType.Application, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return verifySingleParameter(ConnectedControlboxInfoList, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies a single parameter parameterization to all controlboxes 
        ''' in the connected controlbox info list
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">The connected controlbox info list of cotrolboxes to be verified</param>
        ''' <param name="lstSingleParameterList">The singleparameter parameterization list</param>
        ''' <param name="bCommit">If set the parameters gets commited as well if equal</param>
        ''' <param name="bFirstDeviceAccess">If set a connect is send to each controlbox</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <param name="bSendConnect">If set a connect is send</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The error connected controlbox info with corresponding error codes</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function verifySingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As IControlBox.EnumParameterType = EnumParameterType.Application, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' bFirstDeviceAccess is passed ByVal, so every box starts from the caller's value.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                'Step 2: Verify and commit single parameter
                Dim oSingleCommunicationError As enCommunicationErrors = verifySingleParameter(oConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType)

                If oSingleCommunicationError <> 0 Then
                    oErrorCode = oSingleCommunicationError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oSingleCommunicationError)
                End If

            Next

            ' Holds the code of the last failing box only. 0 means every box succeeded or the list
            ' was empty.
            Return oErrorCode
        End Function

        ''' <summary>
        ''' Verifies a single parameter parameterization with
        ''' a connected Controlbox and may commit alterations and returns error on failure.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connectedControlbox info containing the controlbox to be verified</param>
        ''' <param name="lstSingleParameterParameterization">The single parameter list to be verified if equal</param>
        ''' <param name="bCommit">If set the parameters are to be commited as well</param>
        ''' <param name="bFirstDeviceAccess">If set a connect is send to the controlbox</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function verifySingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As IControlBox.EnumParameterType = EnumParameterType.Application) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            'If CB = InRange Check, need to trim acquired array (0xFF only used)
            Dim blnIsInRange As Boolean = False
            ' The flag only changes how compareArraysEqual compares at the compare step; it does
            ' not change what is read.
            If oConnectedControlboxInfo.DeviceType = EnumDevice.InrangeCB Then
                blnIsInRange = True
            End If

            For Each oSingleParameterParameterization As KeyValuePair(Of Integer, Byte()) In lstSingleParameterParameterization

                Dim btar(3) As Byte
                Dim intLength As Integer
                Dim btarWrite As Byte()

                'Step 1: Get the right parameter length
                If oSingleParameterParameterization.Value.Length > 0 Then
                    ' The read length follows the expected value, so a 2-byte value reads 2 bytes.
                    ' An empty expected value falls back to 4 below.
                    intLength = oSingleParameterParameterization.Value.Length
                Else
                    intLength = 4
                End If

                'Step 2: Read parameter
                If oConnectedControlboxInfo.Controlbox.Read(oParameterType, oSingleParameterParameterization.Key, btar, intLength, bFirstDeviceAccess) < 0 Then
                    oErrorCode = CType(enCommunicationErrors.READ_VALUE_ERROR, enCommunicationErrors)
                    ' The first read failure or mismatch ends the loop, so later keys are not
                    ' checked and commit is skipped.
                    Exit For
                End If

                'Step 3: Change Endianess if necessary
                If oConnectedControlboxInfo.CBVersionInfo.Endianess = 0 AndAlso BitConverter.IsLittleEndian Then
                    Array.Reverse(btar)
                End If
                ' Refers to the caller's array itself. Only the AppCon branch below replaces both
                ' sides with trimmed results.
                btarWrite = oSingleParameterParameterization.Value

                'Step 4: Remove leading 0x00 for verify
                If oConnectedControlboxInfo.CBVersionInfo.DeviceClass = IControlBox.enCBDeviceClass.AppCon Then
                    btar = clsConvert.TrimByteArray(btar, True)
                    btarWrite = clsConvert.TrimByteArray(oSingleParameterParameterization.Value, True)
                End If

                'Step 3: Compare
                If Not clsConvert.compareArraysEqual(btar, btarWrite, blnIsInRange) Then
                    oErrorCode = CType(enCommunicationErrors.READ_DATA_ERROR_VERIFY_FAILED, enCommunicationErrors)
                    Exit For
                End If

                ' Only the first Read of the list uses the caller's bFirstDeviceAccess.
                bFirstDeviceAccess = False

            Next

            'Step 4: If Commit = true commit after verify
            If bCommit AndAlso oErrorCode = 0 Then
                oErrorCode = commitSingleParameter(oConnectedControlboxInfo, oParameterType)
            End If

            Return oErrorCode
        End Function
#End Region

#End Region

#Region " COMMIT "

#Region " Commit Single Parameter "

        ''' <summary>
        ''' Commits a single parameter parameterization
        ''' </summary>
        ''' <param name="oParameterType"></param>
        ''' <returns>Returns an enCommunicationError on failure</returns>
        ''' <remarks></remarks>
        Protected Function commitSingleParameter(ByVal oParameterType As IControlBox.EnumParameterType) As enCommunicationErrors
            ' Works on FirstConnectedControlboxInfo only.
            Return commitSingleParameter(FirstConnectedControlboxInfo, oParameterType)
        End Function

        ''' <summary>
        ''' Commits a single parameter parameterization to 
        ''' all controlboxes of the connected controlbox info list.
        ''' </summary>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <returns></returns>
        ''' <remarks></remarks> 
        Protected Function commitSingleParameterAllConnectedControlboxList(ByVal oParameterType As IControlBox.EnumParameterType, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return commitSingleParameter(ConnectedControlboxInfoList, oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Commits a single parameter parameterization to 
        ''' all controlboxes of the given connected controlbox info list.
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">The connected controlbox info list</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <param name="bSendConnect">If set the connect is sent to each controlbox</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">Contains the controlbox info with errors</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function commitSingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oParameterType As IControlBox.EnumParameterType, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' Each box is committed even after an earlier box failed.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                'Step 1: Send Connect
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If

                'Call Method to commit parameter for single controlbox
                Dim oSingleCommunicationError As enCommunicationErrors = commitSingleParameter(oConnectedControlboxInfo, oParameterType)
                If oSingleCommunicationError <> 0 Then
                    oErrorCode = oSingleCommunicationError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oSingleCommunicationError)
                End If

            Next

            ' Holds the code of the last failing box only. 0 means every box committed or the list
            ' was empty.
            Return oErrorCode
        End Function

        ''' <summary>
        ''' Commits a single parameter parameterization to the given controlbox info
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info containing the controlbox</param>
        ''' <param name="oParameterType">The parameter type</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function commitSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As IControlBox.EnumParameterType) As enCommunicationErrors
            Dim oErrorCode As enCommunicationErrors = 0

            ' Only a negative return counts as failure; zero and positive values are success.
            If oConnectedControlboxInfo.Controlbox.SingleParameterCommit(oParameterType) < 0 Then
                oErrorCode = CType(enCommunicationErrors.COMMIT_ERROR, enCommunicationErrors)
            End If

            Return oErrorCode
        End Function

#End Region

#End Region

#Region " Read Identification Data "

        ''' <summary>
        ''' Reads the id data parsed e.g. Serialnumber (not raw data) from the
        ''' first controlbox in the connected controlbox info list.
        ''' </summary>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <returns>Parsed value of Controlbox</returns>
        ''' <remarks></remarks>
        Protected Function readIDDataParsed(ByVal oEnCBID As enCBIDData) As String

            ' Works on FirstConnectedControlboxInfo only. An empty string means the read failed.
            Return readIDDataParsed(FirstConnectedControlboxInfo, oEnCBID)

        End Function

        ''' <summary>
        ''' Reads the id data parsed e.g. Serialnumber (not raw data) 
        ''' from all controlboxes in the connected controlbox info list.
        ''' </summary>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <returns>Parsed value of Controlboxes</returns>
        ''' <remarks></remarks>
        Protected Function readIDDataParsedAllConnectedControlboxList(ByVal oEnCBID As enCBIDData) As Dictionary(Of clsConnectedControlboxInfo, String)

            Return readIDDataParsed(ConnectedControlboxInfoList, oEnCBID)

        End Function

        ''' <summary>
        ''' Reads the id data parsed e.g. Serialnumber (not raw data) 
        ''' from all controlboxes in the given connected controlbox info list.
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">The connected controlbox info list</param>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <returns>Parsed value of Controlboxes</returns>
        ''' <remarks></remarks>
        Protected Function readIDDataParsed(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oEnCBID As enCBIDData) As Dictionary(Of clsConnectedControlboxInfo, String)

            Dim dictIDParsedData As Dictionary(Of clsConnectedControlboxInfo, String)
            dictIDParsedData = New Dictionary(Of clsConnectedControlboxInfo, String)

            'Read ID-Data for each controlbox in lstConnectedControlboxInfo
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim strParsedString As String

                'Call method to read ID Data of single CB
                strParsedString = readIDDataParsed(oConnectedControlboxInfo, oEnCBID)

                ' A box whose read failed is stored with an empty string, so this method reports
                ' no error codes. Add throws ArgumentException if the same box info occurs twice
                ' in the list.
                dictIDParsedData.Add(oConnectedControlboxInfo, strParsedString)

            Next

            Return dictIDParsedData

        End Function

        ''' <summary>
        ''' Reads the id data parsed e.g. Serialnumber (not raw data) 
        ''' from the given connected controlbox info.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info</param>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <returns>Parsed value of Controlbox</returns>
        ''' <remarks></remarks>
        Protected Function readIDDataParsed(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oEnCBID As enCBIDData) As String

            Dim aDataRead() As Byte
            ' Returned unchanged when the read fails, so an empty string is the only failure
            ' signal.
            Dim strParsedString As String = ""

            'Step 1: Call method to read ID Data
            aDataRead = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oEnCBID)
            ' aDataRead is the array the parser builds for this ID, handed ByRef to the low-level
            ' read. Any negative result skips parsing.
            If readIDDataLowLevel(oConnectedControlboxInfo, oEnCBID, aDataRead) >= 0 Then
                'Step 2: Parse ID Data
                Dim cDE As clsControlboxIDDataElement = New clsControlboxIDData(oConnectedControlboxInfo).getControlboxIDDataElement(oEnCBID)
                cDE.RawData = aDataRead
                strParsedString = cDE.FormattedValue
            End If

            'Step 3: Return ID Data
            Return strParsedString

        End Function

#End Region

#Region " Read Identification Data Raw "

        ''' <summary>
        ''' Reads the id data raw e.g. Serialnumber (raw data) from the
        ''' first controlbox in the connected controlbox info list.
        ''' </summary>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <param name="btar">The parameter values of the CB</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function readIDDataRaw(ByVal oEnCBID As enCBIDData, ByRef btar() As Byte) As enCommunicationErrors
            ' Works on FirstConnectedControlboxInfo only. btar is replaced by the array read for
            ' this ID.
            Return readIDDataRaw(FirstConnectedControlboxInfo, oEnCBID, btar)
        End Function

        ''' <summary>
        ''' Reads the id data raw e.g. Serialnumber (raw data) fro all
        ''' controlboxes of the connected controlbox info list.
        ''' </summary>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <param name="dictIDRawData">The resuliting list containing raw id data of each controlbox</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function readIDDataRawAllConnectedControlboxList(ByVal oEnCBID As enCBIDData, ByRef dictIDRawData As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return readIDDataRaw(ConnectedControlboxInfoList, oEnCBID, dictIDRawData, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads the id data raw e.g. Serialnumber (raw data) 
        ''' fro all controlboxes of the given connected controlbox info list.
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">The conencted controlbox info list</param>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <param name="dictIDRawData">The resuliting list containing raw id data of each controlbox</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function readIDDataRaw(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oEnCBID As enCBIDData, ByRef dictIDRawData As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' Replaced on every call, so entries the caller passed in are discarded.
            dictIDRawData = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            'Read ID Data
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim oSingleCommunicationError As enCommunicationErrors
                ' Placeholder only; the single-box overload replaces it with the parser's array
                ' for this ID.
                Dim btar() As Byte = New Byte() {}

                oSingleCommunicationError = readIDDataRaw(oConnectedControlboxInfo, oEnCBID, btar)


                'Add error if occured otherwise add id data to list
                If oSingleCommunicationError <> 0 Then
                    oErrorCode = oSingleCommunicationError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oSingleCommunicationError)
                Else
                    ' Raw data is stored only for boxes that read without error; failing boxes go
                    ' to the error dictionary instead.
                    dictIDRawData.Add(oConnectedControlboxInfo, btar)
                End If

            Next

            ' Holds the code of the last failing box only. 0 means every box was read or the list
            ' was empty.
            Return oErrorCode

        End Function

        ''' <summary>
        ''' Reads the raw ID Data of a given controlbox into a byte array
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info containing the controlbox to be read from</param>
        ''' <param name="oEnCBID">The CbID to read</param>
        ''' <param name="btar">The resulting raw byte array</param>
        ''' <returns></returns>
        ''' <remarks>This sub used a XCP3-Master</remarks>
        Private Function readIDDataRaw(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oEnCBID As enCBIDData, ByRef btar() As Byte) As enCommunicationErrors

            'Step 0: Initialize return value
            Dim oErrorCode As enCommunicationErrors = 0

            'Step 1: Setup ByteArray
            btar = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oEnCBID)

            'Step 2: Read ID's
            If readIDDataLowLevel(oConnectedControlboxInfo, oEnCBID, btar) >= 0 Then
                'Method successful-> Do nothing
                oErrorCode = 0
            Else
                'Reading failed -> Return with error
                oErrorCode = enCommunicationErrors.READ_VALUE_ERROR
            End If

            'Step 3: Return value
            Return oErrorCode

        End Function

        ''' <summary>
        ''' Reads the ID Data of the currently connected Controlbox, the given number of times, until it returns an error-code or the value given.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connected controlbox info containing the controlbox to be read from</param>
        ''' <param name="oCBID">The CbID to read</param>
        ''' <param name="aDataRead">The dataarray to read the parameter to</param>
        ''' <param name="intResult">Integer value to indicate an error or the parameterlength on success</param>
        ''' <param name="iRetries">The number of retries to read the parameter</param>
        ''' <param name="oErrorCode">Error Code on readfailure</param>
        ''' <returns></returns>
        ''' <remarks>This sub uses a XCP3-Master</remarks>
        Private Function readAndRetryIDDataLowLevel(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oCBID As enCBIDData, ByRef aDataRead() As Byte, ByRef intResult As Integer, Optional ByVal iRetries As Integer = 1, Optional ByRef oErrorCode As EnumXCPErrorPacketCode = EnumXCPErrorPacketCode.UNKNOWN) As Boolean
            Dim blnSuccess As Boolean = False
            Dim blnValueIsString As Boolean = False
            ' Reset so the caller never sees a value it passed in when no attempt completes.
            intResult = 0
            ' A negative count is treated as 0. The loop below runs iRetries + 1 times, so the
            ' default of 1 gives two attempts and 0 gives one.
            If iRetries < 0 Then iRetries = 0
            Try
                For intCounter As Integer = 0 To iRetries
                    intResult = readIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataRead, oErrorCode)
                    ' An attempt counts as success when the result equals the expected length for
                    ' this ID, or when the result is positive while blnValueIsString is True.
                    If intResult = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, blnValueIsString) OrElse (intResult > 0 And blnValueIsString) Then

                        blnSuccess = True
                        Exit For
                    End If
                    ' A sequence error ends the retries at once instead of trying again.
                    If oErrorCode = Communication.ControlBoxXCP.EnumXCPErrorPacketCode.XCP_ERR_SEQUENCE Then
                        Exit For
                    End If
                Next
            Catch ex As Exception
                ' Any exception counts as failure, and intResult keeps the value of the last
                ' completed attempt.
                blnSuccess = False
            End Try
            Return blnSuccess
        End Function

        ''' <summary>
        ''' Reads the parameter read from the specified controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">The connectedcontrolboxinfo of the controlbox to be read from</param>
        ''' <param name="oCBID">The CBID to read</param>
        ''' <param name="aDataRead">The byte array containing the parameter read</param>
        ''' <param name="oErrorCode">The resulting EnumXCPErrorPacketCode if any error</param>
        ''' <returns>Returns &lt; 0 on failure</returns>
        ''' <remarks>This function uses a XCP3-Master</remarks>
        Private Function readIDDataLowLevel(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oCBID As enCBIDData, ByRef aDataRead() As Byte, Optional ByRef oErrorCode As EnumXCPErrorPacketCode = EnumXCPErrorPacketCode.UNKNOWN) As Integer

            Dim intResult As Integer = -1
            Dim eErrorPack As New ControlBox.SErrorPacket

            ' The checks run in order: port, box info initialisation, then liveness. Each failing
            ' check yields its own enCommunicationErrors code instead of a read.
            If Not IsCOMPortOpen Then
                intResult = enCommunicationErrors.COMMUNICATIONLAYER_NOT_INITIALIZED
            ElseIf Not oConnectedControlboxInfo.IsInitialized Then
                intResult = enCommunicationErrors.CONTROLBOXINFO_NOT_INITIALIZED
            Else
                If Not oConnectedControlboxInfo.IsControlboxAlive Then 'Master works with aliveinfoList. If not alive-->periodic check lost-->next cmd fails -> try alive
                    ' Liveness is checked only once. If the box is still not alive, the method
                    ' returns before ReadID is called.
                    checkCBIsAlive(oConnectedControlboxInfo, False, CType(0, EnumDeviceClass))
                    If Not oConnectedControlboxInfo.IsControlboxAlive Then
                        Return enCommunicationErrors.CONTROLBOX_NOT_ALIVE
                    End If
                End If

                Try
                    ' The expected length for this ID comes from the parser. Callers treat a
                    ' negative return as failure and any other value as success.
                    intResult = CType(oConnectedControlboxInfo.Controlbox.ReadID(aDataRead, CType(oCBID, [Enum]), oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID), eErrorPack), Integer)
                    ' For any result up to 250, including negative ones, oErrorCode is copied from
                    ' the error packet. Above 250 the caller's value is left as it was.
                    If intResult <= 250 Then
                        oErrorCode = CType(eErrorPack.ErrorCode, EnumXCPErrorPacketCode)
                    End If
                Catch ex As Exception
                    ' An exception from ReadID becomes -1 and leaves oErrorCode unchanged.
                    intResult = -1
                End Try

            End If

            Return intResult
        End Function

#End Region

#Region " Write ID Data "

        ''' <summary>
        ''' Writes the id data additional information to the first
        ''' controlbox of the connected controlbox info list.
        ''' </summary>
        ''' <param name="oCBID">The CbID to write</param>
        ''' <param name="aDataWrite">The data to be written</param>
        ''' <returns>enCommunicationError on failure else nothing</returns>
        ''' <remarks></remarks>
        Protected Function writeIDData(ByVal oCBID As enCBIDData, ByVal aDataWrite() As Byte) As enCommunicationErrors
            ' Works on FirstConnectedControlboxInfo only.
            Return writeIDData(FirstConnectedControlboxInfo, oCBID, aDataWrite)
        End Function

        ''' <summary>
        ''' Writes the id data additional information of the
        ''' given connected controlbox info list.
        ''' </summary>
        ''' <param name="oCBID">The CbID to write</param>
        ''' <param name="aDataWrite">The data to be written</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The error dictionary containing the connectedcontrolboxinfo and corresponding error code on failure</param>
        ''' <returns>enCommunicationError on failure</returns>
        ''' <remarks></remarks>
        Protected Function writeIDDataAllConnectedControlboxList(ByVal oCBID As enCBIDData, ByVal aDataWrite() As Byte, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return writeIDData(ConnectedControlboxInfoList, oCBID, aDataWrite, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes the id data additional information of the
        ''' given connected controlbox info list.
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">The connected controlbox info list containing controlboxes to be written</param>
        ''' <param name="oCBID">The CbID to write</param>
        ''' <param name="aDataWrite">The data to be written</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The error dictionary containing the connectedcontrolboxinfo and corresponding error code on failure</param>
        ''' <returns>enCommunicationError on failure</returns>
        ''' <remarks></remarks>
        Protected Function writeIDData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oCBID As enCBIDData, ByVal aDataWrite() As Byte, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oErrorCode As enCommunicationErrors = 0

            ' Replaced on every call. A box is added only when its write returned a non-zero code.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            'Programm all controlboxes in lstConnectedControlboxInfo
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                ' Each box is written even after an earlier box failed.
                Dim oSingleCommunicationError As enCommunicationErrors = writeIDData(oConnectedControlboxInfo, oCBID, aDataWrite)

                'Add error if occured otherwise add id data to list
                If oSingleCommunicationError <> 0 Then
                    oErrorCode = oSingleCommunicationError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oSingleCommunicationError)
                End If

            Next

            ' Holds the code of the last failing box only. 0 means every box was written or the
            ' list was empty.
            Return oErrorCode
        End Function

#End Region

#End Region

    End Class

End Namespace
