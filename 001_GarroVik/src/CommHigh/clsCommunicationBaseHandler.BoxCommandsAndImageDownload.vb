' Runs batch and single-box operations on controlboxes: verifying a factory image by reading it
' back and comparing bytes, sending identify-drive, restart, S0 reset and reload-default commands,
' resolving bus collisions, and downloading the EPROM image with an optional version check, verify
' and commit. Each method ending in AllConnectedControlboxList uses the given list, or
' ConnectedControlboxInfoList when none is given, and calls the matching per-box method for every
' entry. It records each failing box in a fresh error dictionary and returns the code of the last
' box that failed. Commit flags from every box are ORed into the shared LastCommitError, which is
' cleared at the start of a committing batch. Some loops run inside a Using block of
' MulticastCBContainer built from the boxes' Controlbox objects.
Option Explicit On
Option Strict On

Imports GarroVik.Tools

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler
	
#Region "Calibration"

	''' <summary>
	''' Verifies Factory Image of all ControlboxList
	''' </summary>
	''' <param name="aDataVerify">Data to write</param>
	''' <param name="bCommit">true, if commit of factory image is done</param>
	''' <param name="bSendConnect">true, if connection must be done</param>
	''' <param name="dictConnectedControlboxInfoWithErrors">optional dictionary output of errors</param>
	''' <param name="lstConnectedControlboxInfo">optional controlbox list, if null the ConnectedControlboxInfoList will be used</param>
	''' <returns>error or errorcode</returns>
	Protected Function verifyFactoryImageAllConnectedControlboxList(ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		' A Nothing list, which is also the default, falls back to ConnectedControlboxInfoList, so
		' callers can omit the argument to act on every connected box.
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		' Starts at OK and is only overwritten by a failing box, so an empty list returns OK along
		' with an empty dictionary.
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK
		Dim oCommitErrorResult As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors

		' The ByRef output is always replaced, so any dictionary the caller passed in is
		' discarded, and a run with no failures hands back an empty dictionary rather than
		' Nothing.
		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		If bCommit = True Then
			' The flags are cleared only when committing, so a verify-only batch leaves the flags
			' from an earlier commit untouched.
			LastCommitError = CType(0UI, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
		End If
		' The container is built from each entry's Controlbox and lives for the whole loop; the
		' Using block disposes it when the loop ends, even if an exception leaves the loop.
		Using c As New GarroVik.Communication.Base.CB.MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList)
			For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

				If bSendConnect Then
					' The connect result is not checked; a box that fails to connect shows up
					' through the error returned by the verify step.
					connectControlbox(oConnectedControlboxInfo)
				End If

				Dim errorInternal As enCommunicationErrors = verifyFactoryImage(oConnectedControlboxInfo, aDataVerify, oCommitErrorResult, bCommit)
				If bCommit = True Then
					' The flags are ORed across boxes, so a flag raised by any one box stays set
					' in LastCommitError after the batch.
					LastCommitError = CType((LastCommitError Or oCommitErrorResult), GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
				End If
				' A failure does not stop the loop. For example, if box A passes, box B returns
				' IncompatibleFirmware and box C returns NoCommunicationWithCB, the method returns
				' NoCommunicationWithCB and the dictionary holds B and C. A box listed twice that
				' fails twice makes Dictionary.Add throw.
				If errorInternal <> enCommunicationErrors.OK Then
					errResult = errorInternal
					dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
				End If
			Next oConnectedControlboxInfo
		End Using

		Return errResult

	End Function

	''' <summary>
	''' Verifies Factory Image of Controlbox
	''' </summary>
	''' <param name="oConnectedControlboxInfo">controlbox which is connected</param>
	''' <param name="aDataVerify">Data to write</param>
	''' <param name="oCommitError">return value which returns some state flags</param>
	''' <param name="bCommit">true, if commit of factory image is done</param>
	''' <returns>error or errorcode</returns>
	Protected Function verifyFactoryImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataVerify() As Byte, ByRef oCommitError As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors, Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
		Dim errResult As enCommunicationErrors = 0

		Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

		' The image is read back and compared before anything is committed, so a box whose content
		' differs from aDataVerify is never committed.
		errResult = verifyFactoryImageUploadCompareCheck(oConnectedControlboxInfo, aDataVerify)

		If errResult = enCommunicationErrors.OK Then
			Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)
			If bCommit = True Then
				' The commit result replaces the OK from the comparison, so a failed commit is
				' reported even though the bytes matched.
				errResult = commitWrittenFactoryDataToCB(oConnectedControlboxInfo, oCommitError)
			End If
		Else
			Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", Tools.Logging.enLogType.[ERROR], Tools.Logging.enLogStatus.Error)
		End If

		Return errResult
	End Function

#End Region

#Region "IdentificationDrive"

	''' <summary>
	''' Reads the box's factory parameter size, uploads that many bytes and compares them one by one
	''' with aDataVerify. A negative size, a length difference or any differing byte gives
	''' IncompatibleFirmware, while an upload failure returns the upload's own error code.
	''' </summary>
	Private Function verifyFactoryImageUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataVerify() As Byte) As enCommunicationErrors
		Dim errInternal As enCommunicationErrors = 0
		Dim errResult As enCommunicationErrors = 0

		Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)
		'===>lesen
		Dim lengthOfFacotryParemterSpace As Integer
		' The reported size sets the buffer length, and a negative value is taken as a failed
		' read.
		lengthOfFacotryParemterSpace = readFactoryParameterSize(oConnectedControlboxInfo)
		' A reported size of zero passes this check and produces an empty buffer, so the result is
		' OK only if aDataVerify is also empty.
		If lengthOfFacotryParemterSpace >= 0 Then
			' VB sizes an array by its upper bound, so the bound is the reported size minus one
			' and the buffer holds exactly the reported size. A reported size of 256 gives 256
			' bytes, and the length check below then requires aDataVerify to be exactly 256 bytes long.
			Dim aDataRead(lengthOfFacotryParemterSpace - 1) As Byte
			' Arrays are reference types, so the upload fills aDataRead's elements in place even
			' though the array is passed ByVal.
			errInternal = uploadFactoryImage(oConnectedControlboxInfo, aDataRead, lengthOfFacotryParemterSpace)

			If errInternal = enCommunicationErrors.OK Then
				'===>vergleichen
				If aDataVerify.Length <> aDataRead.Length Then
					' Checking the length before the loop also keeps index i within aDataVerify's
					' bounds during the byte comparison.
					errResult = enCommunicationErrors.IncompatibleFirmware
					Return errResult
				End If
				For i As Integer = 0 To aDataRead.Length - 1 Step 1
					' The first differing byte ends the comparison; the mismatch position is not
					' logged.
					If aDataRead(i) <> aDataVerify(i) Then
						Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", Tools.Logging.enLogType.[ERROR], Tools.Logging.enLogStatus.Error)
						errResult = enCommunicationErrors.IncompatibleFirmware
						Return errResult
					End If
				Next i
				Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck", "STOP", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)
			Else
				Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-Upload", "STOP", "CT-CMD", Tools.Logging.enLogType.[ERROR], Tools.Logging.enLogStatus.Error)
			End If
		Else
			' Only errInternal is set here; it is copied into errResult below, so this path and
			' the upload-failure path share the same exit.
			errInternal = enCommunicationErrors.IncompatibleFirmware
			Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-Upload", "STOP", "CT-CMD", Tools.Logging.enLogType.[ERROR], Tools.Logging.enLogStatus.Error)
		End If

		' On the upload-failure branch this passes the upload's error code back unchanged instead
		' of mapping it to IncompatibleFirmware.
		errResult = errInternal

		Return errResult
	End Function

	''' <summary>
	''' Send Identification drive command to all COntrolboxes
	''' </summary>
	''' <param name="dictConnectedControlboxInfoWithErrors">optional output dictionary</param>
	''' <param name="lstConnectedControlboxInfo">optional controlbox list, if null the ConnectedControlboxInfoList will be used</param>
	''' <returns>error or errorcode</returns>
	Protected Function sendIdentificationDriveCMDAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		' Unlike the download and verify batches, this loop has no connect step and no
		' MulticastCBContainer; the per-box method connects on its own only when the box supports
		' the command.
		For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
			Dim errorInternal As enCommunicationErrors = sendIdentificationDriveCMD(oConnectedControlboxInfo)
			If errorInternal <> enCommunicationErrors.OK Then
				errResult = errorInternal
				dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
			End If
		Next oConnectedControlboxInfo

		Return errResult
	End Function

	''' <summary>
	''' Send Identification drive command to Controlbox
	''' </summary>
	''' <param name="oConnectedControlboxInfo">connected controlbox</param>
	''' <returns>error or errorcode</returns>
	Protected Function sendIdentificationDriveCMD(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		' Boxes whose version info reports no drive-identification support return
		' CommandNotSupported without any communication, not even a connect.
		If oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.DriveIdentificationSupport = True Then
			' The connect result is ignored; a failed connection surfaces as an error from
			' IdentifyDrive below.
			oConnectedControlboxInfo.Connect()
			' Any error from IdentifyDrive is reduced to NoCommunicationWithCB, so the detail of
			' the underlying communication error is not passed on.
			If oConnectedControlboxInfo.Controlbox.IdentifyDrive().IsError = True Then
				errResult = enCommunicationErrors.NoCommunicationWithCB
			End If
		Else
			errResult = enCommunicationErrors.CommandNotSupported
		End If
		Return errResult
	End Function

#End Region

#Region "VerifyFlash"

	''' <summary>
	''' Send restart command to controlbox
	''' </summary>
	''' <param name="oConnectedControlboxInfo">connected controlbox</param>
	''' <returns>error or errorcode</returns>
	Protected Function sendRestartDeviceCMD(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		' No connect is sent here, so the box must already be connected by the caller; any error
		' from RestartDevice becomes NoCommunicationWithCB.
		If oConnectedControlboxInfo.Controlbox.RestartDevice().IsError Then
			errResult = enCommunicationErrors.NoCommunicationWithCB
		End If

		Return errResult
	End Function

#End Region

#Region "S0Reset"

	''' <summary>
	''' Send s0 reset command to all connected controlboxes
	''' </summary>
	''' <param name="dictConnectedControlboxInfoWithErrors">optional output dictionary</param>
	''' <param name="lstConnectedControlboxInfo">optional controlbox list, if null the ConnectedControlboxInfoList will be used</param>
	''' <returns>error or errorcode</returns>
	Protected Function sendS0ResetCMDAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		' Same pattern as the identify-drive batch: there is no connect step, and each failure is
		' added to the dictionary while the loop goes on.
		For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
			Dim errorInternal As enCommunicationErrors = sendS0ResetCMD(oConnectedControlboxInfo)
			If errorInternal <> enCommunicationErrors.OK Then
				errResult = errorInternal
				dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
			End If
		Next oConnectedControlboxInfo

		Return errResult
	End Function

	''' <summary>
	''' Sends s0 reset command to controlbox
	''' </summary>
	''' <param name="oConnectedControlboxInfo">connected controlbox</param>
	''' <returns>error or errorcode</returns>
	Private Function sendS0ResetCMD(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		' No connect is sent first, so this relies on the box already being connected; any error
		' is reported as NoCommunicationWithCB.
		If oConnectedControlboxInfo.Controlbox.SendS0ResetCommand.IsError Then
			errResult = enCommunicationErrors.NoCommunicationWithCB
		End If

		Return errResult
	End Function

#End Region

#Region "Func_Dealer"

	''' <summary>
	''' Send s0 ReloadDefault command to all connected controlboxes
	''' </summary>
	''' <param name="dictConnectedControlboxInfoWithErrors">optional output dictionary</param>
	''' <param name="lstConnectedControlboxInfo">optional controlbox list, if null the ConnectedControlboxInfoList will be used</param>
	''' <returns>error or errorcode</returns>
	Protected Function sendS0DefaultAdaptiveAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		' Each box gets the reload-default command in list order; a failure is recorded and the
		' loop continues with the next box.
		For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
			Dim errorInternal As enCommunicationErrors = sendS0DefaultAdaptive(oConnectedControlboxInfo)
			If errorInternal <> enCommunicationErrors.OK Then
				errResult = errorInternal
				dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
			End If
		Next oConnectedControlboxInfo

		Return errResult
	End Function

	''' <summary>
	''' Sends s0 ReloadDefault command to controlbox
	''' </summary>
	''' <param name="oConnectedControlboxInfo">connected controlbox</param>
	''' <returns>error or errorcode</returns>
	Private Function sendS0DefaultAdaptive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		' As with the S0 reset, the error detail from SendS0ReloadDefault is reduced to
		' NoCommunicationWithCB.
		If oConnectedControlboxInfo.Controlbox.SendS0ReloadDefault.IsError Then
			errResult = enCommunicationErrors.NoCommunicationWithCB
		End If

		Return errResult
	End Function

#End Region

#Region "Autobaud"

	''' <summary>
	''' Resolves called bus collision on interface
	''' </summary>
	''' <returns>error or errorcode</returns>
	Protected Function ResolveBusCollision() As enCommunicationErrors
		Dim errResult As enCommunicationErrors = 0

		' Only these four port types are sent the LIN collision-resolution call on the
		' communication object's serial port.
		Select Case Me.PortType
			Case GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.LL, _
			  GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.CAN2LOGIC, _
			  GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.PIF2LOGIC, _
			  GarroVik.Communication.Wrapper.Base.DataTypes.EPortType.LIN2LOGIC
				'Resolve bus collision
				If GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox.ResolveBusCollision(Me.CBCommunicationObject.SerialPort).IsError Then
					errResult = enCommunicationErrors.NoCommunicationWithCB
				Else
					errResult = enCommunicationErrors.OK
				End If
			' Any other port type reports NoCommunicationWithCB without sending anything, so
			' callers cannot tell an unsupported port from a failed send.
			Case Else
				errResult = enCommunicationErrors.NoCommunicationWithCB
		End Select

		Return errResult
	End Function

	Protected Function sendRestartBroadcast() As enCommunicationErrors

		' Broadcasts the FindControlbox restart command over the serial port. A failure is
		' reported as NoComPortAvailable, not the NoCommunicationWithCB code the per-box commands
		' use.
		If GarroVik.Communication.Wrapper.Adapter.USB2LOGICdrive.SendRestartBroadcast(CBCommunicationObject.SerialPort, GarroVik.Communication.Wrapper.Adapter.USB2LOGICdrive.EUSB2LogicDriveBroadcastRestartCMD.FindControlbox).IsError Then
			Return enCommunicationErrors.NoComPortAvailable
		Else
			Return enCommunicationErrors.OK
		End If

	End Function

	Protected Function sendResolveCollision() As enCommunicationErrors

		' Makes the same call as ResolveBusCollision but skips the port-type check and maps a
		' failure to NoComPortAvailable instead of NoCommunicationWithCB.
		If GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox.ResolveBusCollision(Me.CBCommunicationObject.SerialPort).IsError Then
			Return enCommunicationErrors.NoComPortAvailable
		Else
			Return enCommunicationErrors.OK
		End If

	End Function
#End Region

#Region "Download"

	''' <summary>
	''' This overload always commits and begins a parameter download on every box, and it clears
	''' LastCommitError unconditionally. Unlike the overload below, it does not wrap the loop in a
	''' MulticastCBContainer.
	''' </summary>
	Protected Function downloadImageAllConnectedControlboxList(ByVal bUseImageFileInfo As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK
		Dim oCommitErrorResult As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors

		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		LastCommitError = CType(0UI, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
		For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
			If bSendConnect Then
				connectControlbox(oConnectedControlboxInfo)
			End If

			Dim errorInternal As enCommunicationErrors = downloadImage(oConnectedControlboxInfo, True, True, bUseImageFileInfo, oCommitErrorResult)
			' The box's commit flags are ORed in on every pass because this overload always
			' commits.
			LastCommitError = CType((LastCommitError Or oCommitErrorResult), GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
			If errorInternal <> enCommunicationErrors.OK Then
				errResult = errorInternal
				dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
			End If
		Next oConnectedControlboxInfo

		Return errResult
	End Function

	''' <summary>
	''' Single-box download that always commits. LastCommitError is passed ByRef, so anything the
	''' commit writes to its flags replaces the shared value instead of being ORed into it; a
	''' download that fails before the commit leaves it unchanged.
	''' </summary>
	Protected Function downloadImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFileInfo As Boolean, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
		Return downloadImage(oConnectedControlboxInfo, True, True, bUseImageFileInfo, LastCommitError, bDongle)
	End Function

	Protected Function downloadImage(ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, ByVal bUseImageFileInfo As Boolean, Optional ByVal bDongle As Boolean = False, Optional ByVal bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
		' Acts on FirstConnectedControlboxInfo only, and as above the commit flags go straight
		' into LastCommitError.
		Return downloadImage(FirstConnectedControlboxInfo, bCommit, bBeginParameterDownload, bUseImageFileInfo, LastCommitError, bDongle, bWriteDisplayedControlboxName)
	End Function

	''' <summary>
	''' Batch download with caller-chosen commit and parameter-download flags, run inside a
	''' MulticastCBContainer. LastCommitError is cleared and ORed only when bCommit is True.
	''' </summary>
	Protected Function downloadImageAllConnectedControlboxList(ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, ByVal bUseImageFileInfo As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK
		Dim oCommitErrorResult As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors

		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		If bCommit = True Then
			LastCommitError = CType(0UI, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
		End If
		Using c As New GarroVik.Communication.Base.CB.MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList)
			For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
				If bSendConnect Then
					connectControlbox(oConnectedControlboxInfo)
				End If

				' The empty argument slot leaves bDongle at its default of False, so the name and
				' parametrization writes run for every box.
				Dim errorInternal As enCommunicationErrors = downloadImage(oConnectedControlboxInfo, bCommit, bBeginParameterDownload, bUseImageFileInfo, oCommitErrorResult, , bWriteDisplayedControlboxName)
				If bCommit = True Then
					LastCommitError = CType((LastCommitError Or oCommitErrorResult), GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
				End If
				If errorInternal <> enCommunicationErrors.OK Then
					errResult = errorInternal
					dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
				End If
			Next oConnectedControlboxInfo
		End Using

		Return errResult

	End Function

	''' <summary>
	''' Writes EpromImage to the box, then writes the displayed name and parametrization info,
	''' except for dongle downloads, and commits if requested. bDongle switches which error code a
	''' failed write returns.
	''' </summary>
	Protected Function downloadImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, ByVal bUseImageFileInfo As Boolean, ByRef oCommitError As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors, Optional ByVal bDongle As Boolean = False, Optional ByVal bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
		Dim iErrCode As Integer = 0
		Dim iErrByteCount As Integer = 0

		Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

		' With no image loaded, the method returns CBImageNotFound before any communication, so
		' oCommitError is left as it was.
		If EpromImage Is Nothing Then
			Return enCommunicationErrors.CBImageNotFound
		End If

		' writeDataToCB's result is read three ways: a negative value is an error code, a positive
		' value is the number of bytes written, and zero passes as success without a byte-count
		' check.
		iErrCode = writeDataToCB(oConnectedControlboxInfo, EpromImage, bBeginParameterDownload)
		If iErrCode < 0 Then
			Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ErrorCode " & iErrCode, "CT-CMD", Tools.Logging.enLogType.[ERROR], Tools.Logging.enLogStatus.Error)
			If bDongle = False Then
				Return enCommunicationErrors.CBDataDownloadError
			Else
				Return enCommunicationErrors.DongleFilterDoesNotMatch
			End If
		Else
			If iErrCode > 0 Then
				' case of successfully written Byte > 0!
				iErrByteCount = iErrCode
				' A partial write counts as a failure. For example, with a 4096-byte image, a
				' return of 4000 gives CBDataDownloadError, or DongleFilterDoesNotMatch for a
				' dongle.
				If iErrByteCount <> EpromImage.Length Then
					Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ByteCount " & iErrByteCount, "CT-CMD", Tools.Logging.enLogType.[ERROR], Tools.Logging.enLogStatus.Error)
					If bDongle = False Then
						Return enCommunicationErrors.CBDataDownloadError
					Else
						Return enCommunicationErrors.DongleFilterDoesNotMatch
					End If
				End If
			End If

		End If

		' The name and parametrization writes happen only after a successful image write, and
		' their results are not checked, so they cannot change the return value.
		If bDongle = False Then
			If bWriteDisplayedControlboxName Then
				writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, bUseImageFileInfo)
			End If
			writeParametrizationInfos(oConnectedControlboxInfo)
		End If
		If bCommit = True Then
			' When committing, the commit result becomes the return value and fills oCommitError.
			Return commitWrittenDataToCB(oConnectedControlboxInfo, oCommitError, bDongle)
		Else
			Return enCommunicationErrors.OK
		End If

	End Function

	''' <summary>
	''' Overridable batch that runs the version check, download and optional verify for each box,
	''' reports progress through UpDownloadDeviceCounteDelegate, and ORs every box's commit flags
	''' into LastCommitError after clearing it.
	''' </summary>
	Protected Overridable Function downloadVerifyVersionCheckOfImageAllConnectedControlboxList(ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
		If lstConnectedControlboxInfo Is Nothing Then
			lstConnectedControlboxInfo = ConnectedControlboxInfoList
		End If
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK
		Dim oCommitErrorResult As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors

		dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
		LastCommitError = CType(0UI, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
		Dim oSW As New Stopwatch()
		oSW.Start()
		Using c As New GarroVik.Communication.Base.CB.MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList)
			Dim errVersioncheck As New GarroVik.Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.None, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "downloadVerifyVersionCheckOfImageAllConnectedControlboxList", 6827)
			If errResult = enCommunicationErrors.OK Then
				For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
					Dim errorInternal As enCommunicationErrors = enCommunicationErrors.OK
					' Progress is raised asynchronously with BeginInvoke as a 1-based position and
					' the total; for the third of five boxes the call is (3, 5). The
					' null-conditional skips the call when no delegate is set. IndexOf returns the
					' first match, so a box listed twice reports its earlier position.
					UpDownloadDeviceCounteDelegate?.BeginInvoke(lstConnectedControlboxInfo.IndexOf(oConnectedControlboxInfo) + 1, lstConnectedControlboxInfo.Count, Nothing, Nothing)
					If bSendConnect Then
						connectControlbox(oConnectedControlboxInfo)
					End If
					' Download and verify Image!
					errorInternal = downloadVerifyVersionCheckOfImage(oConnectedControlboxInfo, bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, oCommitErrorResult)
					' The flags are ORed in whatever the outcome, so a box that returned early
					' contributes whatever value oCommitErrorResult still holds.
					LastCommitError = CType((LastCommitError Or oCommitErrorResult), GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)
					If errorInternal <> enCommunicationErrors.OK Then
						errResult = errorInternal
						dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errorInternal)
					End If
					' Restart stopwatch!
					oSW.Restart()
				Next oConnectedControlboxInfo
			End If
		End Using
		Return errResult
	End Function

	Protected Function downloadVerifyVersionCheckOfImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, ByRef oCommitError As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
		Dim errResult As enCommunicationErrors = enCommunicationErrors.OK

		' When the version check is enabled and fails, its error is returned and no download is
		' attempted.
		If bVersioncheck Then
			errResult = checkImageVersion(oConnectedControlboxInfo, False, bUseImageFileInfo, bDownwardCompatibilityOnly)
		End If

		If errResult = enCommunicationErrors.OK Then
			If bVerify = True Then
				' The verify path passes iVerifyImageSize through unchanged; its default of -1 is
				' left for downloadImageAndVerify to interpret.
				errResult = downloadImageAndVerify(oConnectedControlboxInfo, bUseImageFileInfo, oCommitError, False, True, iVerifyImageSize)
			Else
				' Without verification the image is downloaded, committed and the parameter
				' download begun, as in the always-commit batch above.
				errResult = downloadImage(oConnectedControlboxInfo, True, True, bUseImageFileInfo, oCommitError)
			End If
		End If
		Return errResult
	End Function

#End Region

End Class
End Namespace
