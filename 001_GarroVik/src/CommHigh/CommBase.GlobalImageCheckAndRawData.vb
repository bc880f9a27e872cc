' Moves data between the host and a connected control box, and checks that the host's copy of the
' global parameter image matches the box. Image checking works two ways. One reads the image back
' and compares it byte by byte with a copy taken beforehand, putting that copy back into
' CommData.EpromImage on any difference. The other compares a CRC-16 computed here with one the
' box computes. The remaining methods wrap the box's Read, Write and checksum calls and turn each
' SCommunicationError into a result tuple. Every method carries MethodImplOptions.Synchronized, so
' calls on one instance run one at a time, and because the lock is reentrant one method can call
' another on the same thread.
Option Explicit On

Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Tools
Imports GarroVik.Tools.Tracing.enTraceLevel
Imports GarroVik.Tools.Convert
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Tools.Checksums
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes.ECommunicationError
Imports GarroVik.Tools.Parameters
Imports GarroVik.Communication
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Tools.Logging
Imports GarroVik.Communication.Base.CB.ControlBox

Namespace CommHigh
	Partial Public Class CommBase
		Implements IDisposable


		''' <summary>
		''' If the upload fails, its own error is returned. Otherwise the result is OK, or a
		''' compare-failed code when the length or any byte differs, with the second error chosen by
		''' bDongle. The pre-upload image is restored only on a difference, so a passing check
		''' leaves the image read after the upload, equal in content, in CommData.EpromImage.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Private Function VerifyGlobalImageUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As (enCommunicationErrors, SCommunicationError)
			Dim oCommErr = (enCommunicationErrors.OK, New SCommunicationError)

			'memorize the old image
			Dim aOldImage As Byte() = CType(CommData.EpromImage.Clone(), Byte())

			clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck", "START", "CT-CMD", enLogType.Debug, enLogStatus.SUCCESS)
			'compare  image in cb by reading
			' no size given (-1): the box's image size, as the size-asking upload reads it
			oCommErr = If(iVerifyImageSize > 0, UploadGlobalImage(oConnectedControlboxInfo, (iVerifyImageSize, bDongle)), UploadGlobalImage(oConnectedControlboxInfo, bDongle))
			If Not oCommErr.Item2.IsError Then
				Dim iOldImageLen As Integer = aOldImage.Length, iNewImageLen As Integer = CommData.EpromImage.Length

				' Checking the lengths first keeps the byte loop below from indexing past the end
				' of aOldImage.
				If iOldImageLen <> iNewImageLen Then
					CommData.EpromImage = aOldImage
					If Not bDongle Then
						Return (enCommErr_EpromImageByteCompareFailed, New SCommunicationError(enCommErr_IsrCommNotActivated))
					Else
						Return (enCommErr_UsbDongleEpromImageByteCompareFailed, New SCommunicationError(enCommErr_UsbDongleNotPresent))
					End If

				Else
					' The loop stops at the first differing byte. For example, old {1,2,3} against
					' new {1,9,3} fails at index 1 and restores the old image.
					Dim aCurrentImageBytes As Byte() = CType(CommData.EpromImage.Clone(), Byte())
					For iByteIndex As Integer = 0 To aCurrentImageBytes.Length - 1
						If aCurrentImageBytes(iByteIndex) <> aOldImage(iByteIndex) Then
							CommData.EpromImage = aOldImage
							clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
							If Not bDongle Then
								Return (enCommErr_EpromImageByteCompareFailed, New SCommunicationError(enCommErr_IsrCommNotActivated))
							Else
								Return (enCommErr_UsbDongleEpromImageByteCompareFailed, New SCommunicationError(enCommErr_UsbDongleNotPresent))
							End If
						End If
					Next
				End If
				clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck", "STOP", "CT-CMD", enLogType.Debug, enLogStatus.SUCCESS)
			Else
				clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
			End If
			Return oCommErr
		End Function

		''' <summary> Updating interface to receive struct SCommunicationError instead of string vErrorText </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Private Function VerifyGlobalImageCRC(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False) As (enCommunicationErrors, SCommunicationError)
			Dim oCommErr = (enCommunicationErrors.OK, New SCommunicationError)

			Dim lCRCChecksumCB As Long

			Dim iCalculatedChecksum As Integer

			clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC", "START", "CT-CMD", enLogType.Debug, enLogStatus.SUCCESS)

			'get data from current oCommData
			iCalculatedChecksum = CalculateCRC16CCITT1021(CommData.EpromImage, CommData.EpromImage.Length)

			'connect to controlbox and get data
			oCommErr = ConnectControlbox(oConnectedControlboxInfo)
			If Not oCommErr.Item2.IsError Then
				Dim serr = GetChecksumFromCB(oConnectedControlboxInfo, lCRCChecksumCB)

				If Not serr.IsError Then

					Try
						' CInt on a Long outside the Integer range, such as 3000000000, throws
						' OverflowException. The Catch turns that into a checksum-failed result
						' instead of letting the exception escape.
						If iCalculatedChecksum <> CInt(lCRCChecksumCB) Then
							clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-Checksum", "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
							If Not bDongle Then
								Return (enCommErr_EpromImageByteCompareFailed, New SCommunicationError(enCommErr_IsrCommNotActivated))
							Else
								Return (enCommErr_UsbDongleEpromImageByteCompareFailed, New SCommunicationError(enCommErr_UsbDongleNotPresent))
							End If
						End If

					Catch ex As Exception
						clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-ChecksumException", "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
						Return (enCommErr_GetChecksumFailed, New SCommunicationError(enCommErr_ControlBoxCheckSquareSizeFailed, ex))

					End Try

					clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC", "STOP", "CT-CMD", enLogType.Debug, enLogStatus.SUCCESS)

				Else
					clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-GetChecksum", "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
					' The box's own error is passed on as the second item.
					Return (enCommErr_GetChecksumFailed, serr)
				End If

			Else
				Return oCommErr
			End If

			Return oCommErr
		End Function

		''' <summary>
		''' Asks the box for a CRC-16 CCITT over lBlockSize bytes starting at lAddress, and hands
		''' the value back through lCalculatedChecksum. A block size of zero or less is replaced by
		''' the global image size read from the box. If that read leaves the local variable
		''' unchanged, the block size passed on is 0.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Private Function GetChecksumFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lCalculatedChecksum As Long, Optional lAddress As Long = 0L, Optional lBlockSize As Long = -1L) As SCommunicationError
			Dim _err As New SCommunicationError
			If lBlockSize <= 0L Then
				Dim _iLocalParmeterLength As Integer = 0
				ReadGlobalParameterImageSize(oConnectedControlboxInfo, _iLocalParmeterLength)
				lBlockSize = _iLocalParmeterLength
			End If
			Return oConnectedControlboxInfo.Controlbox.GetChecksum(EChecksumType.CRC_16_CCITT, lCalculatedChecksum, lAddress, lBlockSize)
		End Function

		''' <summary> Reads the LCL image from the ControlBox. </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function UploadLCLImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
			' A literal passed to a ByRef parameter is copied into a temporary, so the length
			' found by the other overload is discarded here.
			Return UploadLCLImage(oConnectedControlboxInfo, 0)
		End Function

		''' <summary>
		''' Reads the local parameter length from the box's ID data, then reads that many bytes from
		''' the LCL location into oCommData.LCLImage. iLocalParmeterLength reports the length found,
		''' or stays 0 when the length read fails or returns no data.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function UploadLCLImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iLocalParmeterLength As Integer) As (enCommunicationErrors, SCommunicationError)
			Dim serr As New SCommunicationError
			Dim iActualDataLength As Integer = 0
			iLocalParmeterLength = 0
			' The buffer for the length field is sized by the ID parser for this box's device
			' type.
			Dim aReadData As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.LENGTH_OF_LOCAL_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

			serr = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.LENGTH_OF_LOCAL_PARAM, aReadData, iActualDataLength, 1, EXCPErrorPacketCode.NoError)
			Dim bIsError = serr.IsError
			If Not serr.IsError AndAlso iActualDataLength > 0 Then
				' The length arrives low byte first, so bytes {&H34, &H12} give &H1234 = 4660.
				Dim _iValue As Integer = (CInt(aReadData(1)) << 8) + CInt(aReadData(0))
				iLocalParmeterLength = _iValue
				' New Byte(n - 1) holds n bytes. A length of 0 gives an empty array and a read of
				' zero bytes.
				Dim aLCLImage As Byte() = New Byte(_iValue - 1) {}

				serr = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.LCL, aLCLImage, 0, _iValue)

				If Not serr.IsError Then
					oCommData.LCLImage = aLCLImage
					Return (enCommunicationErrors.OK, New SCommunicationError)
				Else
					' A failed read clears LCLImage, so no earlier image remains after it.
					oCommData.LCLImage = Nothing
					Return (enCommErr_UploadLCLDataFailed, New SCommunicationError(enCommErr_IdentifyDataFailed))
				End If
			Else
				' Reached both when the ID read fails and when it succeeds but returns no bytes.
				Return (enCommErr_ReadLCLDataLengthFailed, New SCommunicationError(enCommErr_UploadLCLDataLengthMissmatch))
			End If
		End Function


		''' <summary>
		''' Reads from address 0 for the full length of aDataRead, so the caller must size the
		''' buffer beforehand.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As (enCommunicationErrors, SCommunicationError)
			Dim serr As SCommunicationError = oConnectedControlboxInfo.Controlbox.Read(aDataRead, 0, aDataRead.Length)
			If serr.IsError Then
				Return (enCommErr_ControlBoxReadFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary>
		''' The read length comes from the tuple rather than from the buffer, so aDataRead must hold
		''' at least iLength bytes starting at its index expected by Read.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (lStartAddress As Long, iLength As Integer), ByRef aDataRead As Byte()) As (enCommunicationErrors, SCommunicationError)
			Dim serr As SCommunicationError = oConnectedControlboxInfo.Controlbox.Read(aDataRead, parameter.lStartAddress, parameter.iLength)
			If serr.IsError Then
				Return (enCommErr_ControlBoxReadFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary>
		''' Same as the address overload, but also names the data location on the box to read from.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (eDataLocalation As EDataLocation, lStartAddress As Long, iLength As Integer), ByRef aDataRead As Byte()) As (enCommunicationErrors, SCommunicationError)
			Dim serr As SCommunicationError = oConnectedControlboxInfo.Controlbox.Read(parameter.eDataLocalation, aDataRead, parameter.lStartAddress, parameter.iLength)
			If serr.IsError Then
				Return (enCommErr_ControlBoxReadFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary>
		''' Wraps the single byte in a one-element array, so the array-based Write can send it to
		''' the given location with a count of 1.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (eDataLocalation As EDataLocation, singleDataToWrite As Byte, lStartAddress As Long)) As (enCommunicationErrors, SCommunicationError)
			Dim serr As New SCommunicationError
			Dim aByteToWrite As Byte() = New Byte(0) {}
			aByteToWrite(0) = parameter.singleDataToWrite
			serr = oConnectedControlboxInfo.Controlbox.Write(parameter.eDataLocalation, aByteToWrite, parameter.lStartAddress, 1)
			If serr.IsError Then
				Return (enCommErr_ControlBoxWriteFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary>
		''' The whole array is written, with its Length used as the count.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (eDataLocalation As EDataLocation, dataArrayToWrite As Byte(), lStartAddress As Long)) As (enCommunicationErrors, SCommunicationError)
			Dim serr As New SCommunicationError
			serr = oConnectedControlboxInfo.Controlbox.Write(parameter.eDataLocalation, parameter.dataArrayToWrite, parameter.lStartAddress, parameter.dataArrayToWrite.Length)
			If serr.IsError Then
				Return (enCommErr_ControlBoxWriteFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary>
		''' Single-byte write without a data location, using the same one-element wrapping as above.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (singleDataToWrite As Byte, lStartAddress As Long)) As (enCommunicationErrors, SCommunicationError)
			Dim serr As New SCommunicationError
			Dim aByteToWrite As Byte() = New Byte(0) {}
			aByteToWrite(0) = parameter.singleDataToWrite
			serr = oConnectedControlboxInfo.Controlbox.Write(aByteToWrite, parameter.lStartAddress, 1)
			If serr.IsError Then
				Return (enCommErr_ControlBoxWriteFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary>
		''' Writes the whole array at lStartAddress, with no data location given.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (dataArrayToWrite As Byte(), lStartAddress As Long)) As (enCommunicationErrors, SCommunicationError)
			Dim serr As New SCommunicationError
			serr = oConnectedControlboxInfo.Controlbox.Write(parameter.dataArrayToWrite, parameter.lStartAddress, parameter.dataArrayToWrite.Length)
			If serr.IsError Then
				Return (enCommErr_ControlBoxWriteFailed, serr)

			End If

			Return (enCommunicationErrors.OK, serr)
		End Function

		''' <summary> Writes the specified data array and returns the number of bytes written. </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (Data As Byte(), BeginDownload As Boolean), ByRef iWrittenData As Integer) As (enCommunicationErrors, SCommunicationError)
			Dim serr As SCommunicationError = New SCommunicationError
			' When BeginDownload is set, the box's parameter download starts first. If starting it
			' fails, the write is skipped and that error is returned.
			If parameter.BeginDownload Then
				serr = oConnectedControlboxInfo.Controlbox.BeginParameterDownload()
			End If
			If Not serr.IsError Then
				' The data is always written from address 0.
				serr = oConnectedControlboxInfo.Controlbox.Write(parameter.Data, 0, parameter.Data.Length)
			End If
			If serr.IsError Then
				' -1 marks failure, so it cannot be mistaken for a count the box reports.
				iWrittenData = -1
				Return (enCommErr_ControlBoxWriteFailed, serr)
			Else
				' On success the count is the one the box reports, not Data.Length.
				iWrittenData = serr.AffectedDataBytesOrElements
				Return (enCommunicationErrors.OK, serr)
			End If
		End Function

	End Class

End Namespace
