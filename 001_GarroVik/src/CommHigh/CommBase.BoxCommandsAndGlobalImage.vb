' Sends single commands to a connected control box (drive identification, restart, S0 reset and
' reload, bus-collision resolution, restart broadcast) and moves the global parameter image
' between CommData.EpromImage and the device. A download writes the image with WriteData and
' checks the returned byte count. Outside the factory process it then writes name and
' parametrization info, and it can optionally commit. Verification either checks a CRC or uploads
' and compares, and a successful verify may then commit. Every public method is marked
' Synchronized, so calls on one instance run one at a time, and overloads calling each other
' re-enter the same reentrant instance lock. Paths that commit copy the ByRef commit error into
' LastCommitError in a Finally block, so it reflects the latest attempt even if an exception
' escapes.
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.LIN.Base
Imports GarroVik.Communication.Wrapper.Adapter
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.CommHigh.CPack
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Logging

Imports ObjectData

Namespace CommHigh

    Partial Public Class CommBase
        Implements IDisposable

#Region "Methods"

        ''' <summary>
        ''' Reads the factory parameter count, uploads that many bytes into a fresh buffer and
        ''' compares them with aDataVerify. A failed size read, a negative count, a length mismatch
        ''' and a byte mismatch all give the same ErrorVerifyData/ErrorParameterInvalid pair.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function VerifyFactoryImageUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataVerify As Byte()) As (enCommunicationErrors, SCommunicationError)
            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.SUCCESS)

            Dim iVerifyParameterCount = 0

            Dim oReadFactoryParameterSizeResult = ReadFactoryParameterSize(oConnectedControlboxInfo, iVerifyParameterCount)
            If oReadFactoryParameterSizeResult.IsError OrElse iVerifyParameterCount < 0 Then Return (enCommunicationErrors.ErrorVerifyData, New SCommunicationError(ECommunicationError.ErrorParameterInvalid))

            ' VB takes the bound as the upper index, so this buffer holds iVerifyParameterCount
            ' bytes. A count of 256 gives 256 bytes, and a count of 0 gives an empty buffer.
            Dim aDataUploadVerify(iVerifyParameterCount - 1) As Byte
            ' On an upload error the upload's own tuple is handed back unchanged, so the caller
            ' sees the device detail rather than a generic verify error.
            Dim oUploadFactoryImageResult = UploadFactoryImage(oConnectedControlboxInfo, iVerifyParameterCount, aDataUploadVerify)
            If oUploadFactoryImageResult.Item2.IsError Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.[ERROR], enLogStatus.[Error])
                Return oUploadFactoryImageResult
            End If

            ' aDataVerify must have exactly the buffer's length (count). Any other length
            ' fails before a single byte is compared.
            If aDataVerify.Length <> aDataUploadVerify.Length Then Return (enCommunicationErrors.ErrorVerifyData, New SCommunicationError(ECommunicationError.ErrorParameterInvalid))

            ' Stops at the first differing position. For example, uploaded [1,2,3] against
            ' expected [1,9,3] fails at i = 1. With a count of 0 the loop never runs and the check
            ' succeeds.
            For i = 0 To aDataUploadVerify.Length - 1
                If aDataUploadVerify(i) <> aDataVerify(i) Then
                    clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", enLogType.[ERROR], enLogStatus.[Error])
                    Return (enCommunicationErrors.ErrorVerifyData, New SCommunicationError(ECommunicationError.ErrorParameterInvalid))
                End If
            Next
            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck", "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.SUCCESS)

            ' On a full match the upload's tuple is returned rather than a fresh OK, so any detail
            ' it carried is kept.
            Return oUploadFactoryImageResult
        End Function

        ''' <summary>
        ''' Functionality Identificaion of the drive (sw, build number, serial number)
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function SendIdentificationDriveCMD(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)

            Dim oCommError = New SCommunicationError(ECommunicationError.ErrorNone)
            ' Identification runs only when the box's version info reports support. Connect is
            ' called first, then IdentifyDrive. Without support the method returns
            ' NotSupportedFunction and never touches the device.
            If oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.DriveIdentificationSupport Then
                oConnectedControlboxInfo.Connect()
                oCommError = oConnectedControlboxInfo.Controlbox.IdentifyDrive()

            Else
                Return (enCommunicationErrors.NotSupportedFunction, New SCommunicationError(ECommunicationError.NotSupportedFunction))
            End If

            ' A device error is reported with the coarse code ErrorIgnored while the detailed
            ' SCommunicationError is passed through unchanged.
            If oCommError.IsError Then
                Return (enCommunicationErrors.ErrorIgnored, oCommError)
            End If
            Return (enCommunicationErrors.OK, oCommError)

        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function SendRestartDeviceCMD(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)

            ' Unlike identification, no Connect call is made here, so the control box must already
            ' be usable.
            Dim oCommError = oConnectedControlboxInfo.Controlbox.RestartDevice()
            If oCommError.IsError Then
                Return (enCommunicationErrors.ErrorIgnored, oCommError)
            End If
            Return (enCommunicationErrors.OK, oCommError)

        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function SendS0ResetCMD(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)

            ' A failed reset maps to ErrorOnCallingFunction. On success a fresh ErrorNone is
            ' returned, not the struct the device call produced.
            Dim oS0ResetError = oConnectedControlboxInfo.Controlbox.SendS0ResetCommand()
            If oS0ResetError.IsError Then
                Return (enCommunicationErrors.ErrorOnCallingFunction, oS0ResetError)
            End If

            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
        End Function


        ''' <summary>
        ''' Same error mapping as the S0 reset. It carries no Synchronized attribute, so it takes no
        ''' instance lock of its own.
        ''' </summary>
        Private Function SendS0DefaultAdaptive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)

            Dim oS0ResetError = oConnectedControlboxInfo.Controlbox.SendS0ReloadDefault()
            If oS0ResetError.IsError Then
                Return (enCommunicationErrors.ErrorOnCallingFunction, oS0ResetError)
            End If

            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ResolveBusCollision() As (enCommunicationErrors, SCommunicationError)
            Dim oCommunicationError = New SCommunicationError(ECommunicationError.ErrorNone)

            ' Only the four LIN-based port types reach the collision resolver over the serial
            ' port. Any other port type returns ErrorPortTypeNotSupported without any I/O.
            Select Case PortType
                Case EPortType.USB2LIN, EPortType.LINCAB, EPortType.MiniEVAL, EPortType.USB2MiniEVAL
                    oCommunicationError = UnknownXCPOnLINControlbox.ResolveBusCollision(Me.CBCommunicationObject.SerialPort)
                Case Else : Return (enCommunicationErrors.StandardErrorValue, New SCommunicationError(ECommunicationError.ErrorPortTypeNotSupported))
            End Select

            If oCommunicationError.IsError Then
                Return (enCommunicationErrors.StandardErrorValue, oCommunicationError)
            End If
            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function SendRestartBroadcast() As (enCommunicationErrors, SCommunicationError)
            ' Sends the standard restart broadcast over the serial port. There is no port-type
            ' check here, unlike ResolveBusCollision.
            Dim oCommunicationError = USB2LOGICdrive.SendRestartBroadcast(Me.CBCommunicationObject.SerialPort, USB2LOGICdrive.EUSB2LogicDriveBroadcastRestartCMD.eStandard)

            If oCommunicationError.IsError Then
                Return (enCommunicationErrors.ErrorIgnored, oCommunicationError)
            End If
            Return (enCommunicationErrors.OK, oCommunicationError)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function SendResolveCollision() As (enCommunicationErrors, SCommunicationError)
            ' Makes the same resolver call as ResolveBusCollision, but skips the port-type filter
            ' and maps failures to ErrorIgnored instead of StandardErrorValue.
            Dim oCommunicationError = UnknownXCPOnLINControlbox.ResolveBusCollision(Me.CBCommunicationObject.SerialPort)
            If oCommunicationError.IsError Then
                Return (enCommunicationErrors.ErrorIgnored, oCommunicationError)
            End If
            Return (enCommunicationErrors.OK, oCommunicationError)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (bCommit As Boolean, bCompareCheck As Boolean)) As (enCommunicationErrors, SCommunicationError)
            ' Forwards to the full overload with the commit and compare-check positions fixed to
            ' True. LastCommitError is passed ByRef, so whatever the commit writes is copied back
            ' into it.
            Return DownloadGlobalImage(oConnectedControlboxInfo, (True, True, parameter.bCommit, parameter.bCompareCheck, True), LastCommitError)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (bCommit As Boolean, bCompareCheck As Boolean, bCheckVersion As Boolean, bFactoryProcess As Boolean, bWriteDNA As Boolean), ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)

            clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.SUCCESS)
            ' Without a loaded image the method returns ErrorNoImageToSend before any device
            ' traffic.
            If (Me.CommData.EpromImage Is Nothing) Then Return (enCommunicationErrors.ErrorNoImageToSend, New SCommunicationError(ECommunicationError.ErrorNoImageToSend)) 'keine Parameter zu downloaden
            Dim oDataToSend() As Byte = Me.CommData.EpromImage
            Dim oDownloadError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
            ' Starts at -1, so if WriteData leaves it untouched the result counts as a failure. A
            ' positive value is the number of bytes the device received.
            Dim iErrorCode As Integer = -1

            oDownloadError = WriteData(oConnectedControlboxInfo, (oDataToSend, parameter.bCompareCheck), iErrorCode)

            ' Both failure cases share one mapping: ErrorDownloadImage with a wrong-count detail
            ' outside the factory process, and ErrorDownloadImageFactory inside it.
            If oDownloadError.Item2.IsError Or iErrorCode < 0 Then 'Errorcode >0 Datenl채nge empfangen
                clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ErrorCode " & iErrorCode, "CT-CMD", enLogType.[ERROR], enLogStatus.[Error])

                If parameter.bFactoryProcess = False Then
                    Return (enCommunicationErrors.ErrorDownloadImage, New SCommunicationError(ECommunicationError.ErrorWrongParameterCountReceived)) 'Download fehlgeschlagen
                End If

                Return (enCommunicationErrors.ErrorDownloadImageFactory, New SCommunicationError(ECommunicationError.ErrorDownloadImageFactory))


            ElseIf iErrorCode > 0 AndAlso iErrorCode <> Me.CommData.EpromImage.Length Then 'downgeloadete Parameteranzahl stimmt nicht mit zu sendenen Parameteranzahl
                ' Reached when a positive count differs from the image length, for example 500
                ' received for a 512-byte image. A count of exactly 0 passes both checks and
                ' reaches the final branch.
                clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ByteCount " & iErrorCode, "CT-CMD", enLogType.[ERROR], enLogStatus.[Error])

                If parameter.bFactoryProcess = False Then
                    Return (enCommunicationErrors.ErrorDownloadImage, New SCommunicationError(ECommunicationError.ErrorWrongParameterCountReceived))
                End If

                Return (enCommunicationErrors.ErrorDownloadImageFactory, New SCommunicationError(ECommunicationError.ErrorDownloadImageFactory))

            Else
                'Wenn im factory - Prozess d체rfen diese Schreibvorg채nge nicht durchgef체hrt werden
                If parameter.bFactoryProcess = False Then
                    ' The control box name is written only when bWriteDNA is set, with
                    ' bCheckVersion passed through. Parametrization info is written whenever this
                    ' is not a factory process.
                    If parameter.bWriteDNA Then
                        Me.WriteDisplayedControlboxName(oConnectedControlboxInfo, parameter.bCheckVersion, True)
                    End If
                    Me.WriteParametrizationInfo(oConnectedControlboxInfo)
                End If

                ' Without bCommit the download ends as OK here. With it, the commit's result
                ' becomes the method's result, and the factory flag goes on to
                ' CommitGlobalParameter.
                If parameter.bCommit Then
                    Try
                        Return (CommitGlobalParameter(oConnectedControlboxInfo, parameter.bFactoryProcess, oCommitError))
                    Finally
                        ' The Finally records the commit error even if CommitGlobalParameter
                        ' throws.
                        Me.LastCommitError = oCommitError
                    End Try
                Else
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
                End If
            End If

        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImageVerifyVersionCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (bGenerateParameterCrc As Boolean, bCheckImageversion As Boolean, bCommit As Boolean, bFactoryProcess As Boolean, iParameterCrc As Integer), ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)
            Dim oDownloadError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
            ' The version check runs only on request. A failed check returns its own tuple, and no
            ' download takes place.
            If parameter.bCheckImageversion = True Then
                'check Version is OK
                oDownloadError = CheckImageVersion(oConnectedControlboxInfo, (False, parameter.bCommit, parameter.bFactoryProcess))
            End If

            If oDownloadError.Item2.IsError = False Then
                'image compare
                Try
                    ' With CRC generation requested, the work goes through
                    ' DownloadGlobalImageAndVerify, passing the commit flag, CRC check off, DNA
                    ' write on and the caller's CRC. Otherwise it does a plain
                    ' DownloadGlobalImage.
                    If parameter.bGenerateParameterCrc Then
                        Return DownloadGlobalImageAndVerify(oConnectedControlboxInfo, (parameter.bCommit, False, True, parameter.iParameterCrc), oCommitError)
                    Else
                        Return DownloadGlobalImage(oConnectedControlboxInfo, (True, True, parameter.bCommit, False, True), oCommitError)
                    End If
                Finally
                    ' If no commit happened, oCommitError still holds the value the caller passed
                    ' in, and that value is what LastCommitError receives.
                    Me.LastCommitError = oCommitError
                End Try
            End If
            Return oDownloadError
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImageAndVerify(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (bCommit As Boolean, bCheckCRC As Boolean, bWriteDNA As Boolean, iParameterCRC As Int32), ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)

            Dim oDownloadError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))

            'For the VLIN mode there is no intermediate execute command before performing the verify command
            Try
                ' The first tuple element is False, so this download never commits by itself.
                ' Commit or verification follows below, and a download error returns early.
                oDownloadError = DownloadGlobalImage(oConnectedControlboxInfo, (False, True, parameter.bCommit, parameter.bCheckCRC, parameter.bWriteDNA), oCommitError)
                If oDownloadError.Item2.IsError Then
                    Return oDownloadError
                End If

                ' On the four LIN-based port types, verification is done by the commit
                ' (load_execute) call with the factory flag False. Other ports call
                ' VerifyGlobalImage with bCommit True, so verification commits on success.
                If Me.PortType = EPortType.LINCAB OrElse Me.PortType = EPortType.USB2LIN OrElse Me.PortType = EPortType.USB2MiniEVAL OrElse Me.PortType = EPortType.MiniEVAL Then
                    'verify image - is done by load_execute - command
                    oDownloadError = CommitGlobalParameter(oConnectedControlboxInfo, False, oCommitError)
                Else
                    'verify image
                    oDownloadError = VerifyGlobalImage(oConnectedControlboxInfo, (True, parameter.bCheckCRC, parameter.iParameterCRC), oCommitError)
                End If

            Finally
                Me.LastCommitError = oCommitError
            End Try
            Return oDownloadError

        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadGlobalImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bDongle As Boolean) As (enCommunicationErrors, SCommunicationError)
            'get the size
            Dim oCommError = New SCommunicationError(ECommunicationError.ErrorNone)
            Dim iImageSize As Integer = 0

            ' The size query reads the device, with Not bDongle as its second argument. Only the
            ' resulting size decides what happens next.
            oCommError = GetGlobalParameterImageSize(oConnectedControlboxInfo, Not bDongle, iImageSize)

            ' A positive size moves on to the sized overload, with bDongle passed as its bFactory
            ' flag. A size of 0 or below returns ErrorUploadImage wrapping the size query's error
            ' as the inner detail.
            If iImageSize > 0 Then
                'upload the data
                Return Me.UploadGlobalImage(oConnectedControlboxInfo, (iImageSize, bDongle))

            Else
                Return (enCommunicationErrors.ErrorUploadImage, New SCommunicationError(ECommunicationError.ErrorSystem, oCommError))
            End If
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadGlobalImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (iImageSize As Integer, bFactory As Boolean)) As (enCommunicationErrors, SCommunicationError)

            Dim oCommError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))

            ' A non-positive size is rejected before any logging or device access.
            If parameter.iImageSize <= 0 Then
                Return (enCommunicationErrors.StandardErrorValue, New SCommunicationError(ECommunicationError.ErrorCountInvalidParameter))
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("uploadImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.SUCCESS)

            ' The buffer holds exactly iImageSize bytes: a size of 1024 gives indices 0 to 1023,
            ' which ReadData fills.
            Dim oData(0 To parameter.iImageSize - 1) As Byte
            'upload the data
            oCommError = ReadData(oConnectedControlboxInfo, oData)

            ' On a read error CommData.EpromImage keeps its previous content. In the factory case
            ' the detail is wrapped inside ErrorVerifyImageFailedFactory.
            If oCommError.Item2.IsError Then
                clsFastDebugLogger.doFastLoggingDebugMode("uploadImage", "STOP", "CT-CMD", enLogType.[ERROR], enLogStatus.[Error])

                If Not parameter.bFactory Then
                    Return oCommError
                Else
                    Return (enCommunicationErrors.ErrorVerifyImageFailedFactory, New SCommunicationError(ECommunicationError.ErrorVerifyImageFailedFactory, oCommError.Item2))
                End If
            End If
            ' Only a successful read replaces the stored image, which later downloads then send
            ' back to the device.
            Me.CommData.EpromImage = oData
            Return oCommError
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyGlobalImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)
            Try
                ' The short form verifies without committing, without CRC checking, and with -1 as
                ' the parameter CRC.
                Return VerifyGlobalImage(oConnectedControlboxInfo, (False, False, -1), oCommitError)
            Finally
                Me.LastCommitError = oCommitError
            End Try
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyGlobalImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (bCommit As Boolean, bCRCCheck As Boolean, iParameterCRC As Integer), ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)
            Dim oCommError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.ErrorNone))
            clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.SUCCESS)

            ' The instance setting UseCRCCheck chooses the method. bCRCCheck goes to either path,
            ' and iParameterCRC is used only by the upload-compare path.
            If UseCRCCheck Then
                oCommError = VerifyGlobalImageCRC(oConnectedControlboxInfo, parameter.bCRCCheck)
            Else
                oCommError = VerifyGlobalImageUploadCompareCheck(oConnectedControlboxInfo, parameter.bCRCCheck, parameter.iParameterCRC)
            End If

            If Not oCommError.Item2.IsError Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.SUCCESS)

                ' A commit is attempted only after a successful verify, and its result replaces
                ' the verify result.
                If parameter.bCommit Then
                    Try
                        Return CommitGlobalParameter(oConnectedControlboxInfo, parameter.bCRCCheck, oCommitError)
                    Finally
                        Me.LastCommitError = oCommitError
                    End Try
                End If
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "STOP", "CT-CMD", enLogType.[ERROR], enLogStatus.[Error])

            End If
            ' Reached when verification failed or no commit was requested, returning the verify
            ' result as it stands.
            Return oCommError
        End Function

#End Region

    End Class

End Namespace
