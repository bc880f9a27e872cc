' Handles three jobs for a connected control box: merging hardware calibration strings, reading
' and writing the displayed product name, and collecting a diagnosis record.
' MergeHWCalibrationData first turns a pattern into a list of run-length parts and then takes
' hex-character slices from two input strings. The public name and diagnosis methods carry
' MethodImplOptions.Synchronized, so calls to them on one CommBase instance run one at a time.
' WriteDisplayedControlboxName can call ReadDisplayedControlboxName to verify a write, and this
' works because Monitor locks are reentrant. UploadAndGenerateDiagnosisData calls
' ConnectControlbox again before each later group of reads.
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.IdentificationProtocol
Imports GarroVik.Tools.Utilities
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.Devices
Imports GarroVik.Communication.LIN.Base
Imports GarroVik.ObjectData

Namespace CommHigh
	Partial Public Class CommBase

#Region "Fields"

#Region "Private"

#End Region 'Private

#End Region 'Fields

#Region "Methods"

#Region "SubRoutines"

#End Region 'SubRoutines

#Region "Functions"

		''' <summary>
		''' Builds a 112-character merged string by taking each segment from either the passed
		''' string ('*') or the uploaded string ('#'), as the merge pattern describes. For example,
		''' pattern "50*6#" takes the first 100 characters from strHWCalibDataString and the next 12
		''' from strUploadedHWCalibData. The result is appended to strMergedHWCalibDataString, so
		''' its incoming value is kept at the front.
		''' </summary>
		Public Function MergeHWCalibrationData(ByVal strHWCalibDataString As String, ByVal strUploadedHWCalibData As String, ByVal strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As SCommunicationError
			Dim oCommError As New SCommunicationError(CType(0, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9304)

			' True while digits are being collected into strDigit for an explicit repeat count.
			Dim bDigit2NumberStarted As Boolean = False
			Dim iDataLength As Integer = 0
			Dim iDigitValue As Integer = 0
			Dim strDigit As String = ""
			' Holds the marker of the last implicit (uncounted) part, so that repeated bare
			' markers are merged into one part; "-" means no such part.
			Dim lastCharacter As Char = "-"c

			Dim lstMergePatternParts As New List(Of String)

			Try

				'--------------------------------------------------------------------------
				' Generate MergePattern list
				'--------------------------------------------------------------------------
				For Each ch As Char In strHWCalibDataMergePattern
					' Digits build up a count that takes effect only when a '*' or '#' closes it;
					' for example "12" followed by '#' gives the part "12#".
					If ch >= "0"c And ch <= "9"c Then
						bDigit2NumberStarted = True
						strDigit = strDigit & ch
					Else
						' An explicit count creates a new part and resets lastCharacter, so a bare
						' marker that follows always starts a fresh part.
						If (ch = "*"c Or ch = "#"c) And bDigit2NumberStarted Then
							bDigit2NumberStarted = False
							iDigitValue = CInt(strDigit)
							lstMergePatternParts.Add(String.Concat(iDigitValue.ToString, ch.ToString))
							lastCharacter = "-"c
						ElseIf (ch = "*"c Or ch = "#"c) And Not bDigit2NumberStarted Then
							iDigitValue = 1
							If ch <> lastCharacter Then
								lstMergePatternParts.Add(String.Concat("1", ch.ToString))
								lastCharacter = ch
							Else
								' Strips the trailing marker, adds one to the numeric prefix and
								' puts the same marker back.
								lstMergePatternParts(lstMergePatternParts.Count - 1) = CStr(CInt(lstMergePatternParts(lstMergePatternParts.Count - 1).Remove(lstMergePatternParts(lstMergePatternParts.Count - 1).Length - 1, 1)) + 1) & CStr(ch)
							End If
						Else
							' Any character other than a digit, '*' or '#' makes the whole pattern
							' invalid and stops parsing.
							oCommError = New SCommunicationError(CType(-23591, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9338)
							Exit For
						End If
						' Sums the data units of every closed part; a part covering n units takes
						' 2n characters from the source strings.
						iDataLength = iDataLength + iDigitValue
						strDigit = ""
					End If
				Next

				If Not oCommError.IsError Then
					' The pattern must cover exactly 56 units, which matches the 112 characters
					' required of both inputs, so every Substring call below stays in range.
					If iDataLength <> 56 Then
						oCommError = New SCommunicationError(CType(-23591, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9349)
					ElseIf strHWCalibDataString.Length <> 112 Then
						oCommError = New SCommunicationError(CType(-23584, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9351)
					ElseIf strUploadedHWCalibData.Length <> 112 Then
						oCommError = New SCommunicationError(CType(-23584, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9353)
					End If
				End If

				'--------------------------------------------------------------------------
				' Generate MergeHWCalibrationData string
				'--------------------------------------------------------------------------
				If Not oCommError.IsError Then
					Dim iStringPosition As Integer = 0

					For Each sPattern As String In lstMergePatternParts
						' Each part is a decimal count followed by one marker character, as built
						' by the loop above.
						Dim iPartLength As Integer = CInt(sPattern.Remove(sPattern.Length - 1, 1))
						Dim [cType] As Char = CChar(sPattern.Substring(sPattern.Length - 1, 1))

						If [cType] = "*"c Then
							'Take the data from the passed HW calibration string
							strMergedHWCalibDataString &= strHWCalibDataString.Substring(iStringPosition, iPartLength * 2)
						ElseIf [cType] = "#"c Then
							'Take the data from the uploaded HW calibration string
							strMergedHWCalibDataString &= strUploadedHWCalibData.Substring(iStringPosition, iPartLength * 2)
						Else
							oCommError = New SCommunicationError(CType(-23591, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9371)
							Exit For
						End If

						' Both sources share one position, so a slice taken from one input skips
						' the same characters in the other.
						iStringPosition = iStringPosition + iPartLength * 2
					Next

				End If

			Catch ex As Exception
				' Any exception, for example a digit run too large for CInt, is returned as a
				' communication error instead of being thrown.
				oCommError = New SCommunicationError(CType(-32514, ECommunicationError), ex, "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "MergeHWCalibrationData", 9379)
			End Try

			Return oCommError

		End Function

		''' <summary>
		''' Reads the displayed product name from the control box ID data, decodes it as ASCII and
		''' cleans it. It updates the connection info object only when setToCB is True.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal setToCB As Boolean, ByRef strDisplayedControlboxName As String) As (enCommunicationErrors, SCommunicationError)
			Dim oCommError As New SCommunicationError(CType(0, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "ReadDisplayedControlboxName", 9400)

			'=============================================================================================
			Dim arDataBuffer() As Byte
			Dim iDataBuffer As Integer
			' The expected byte length depends on the device type and is obtained from the ID
			' parser before any hardware access.
			Dim iExpectedLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)

			strDisplayedControlboxName = ""

			'=============================================================================================
			If Not oConnectedControlboxInfo.IsControlboxInitialized Then
				' An uninitialised control box is rejected before any read is attempted;
				' strDisplayedControlboxName has already been set to "".
				Return (enCommunicationErrors.ErrorControlboxNotInitialized, New SCommunicationError(CType(-23299, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "ReadDisplayedControlboxName", 9408))
			End If

			'=============================================================================================
			arDataBuffer = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)
			' Zeroes the buffer so that bytes the read does not fill decode as NUL and are trimmed
			' away.
			Array.Clear(arDataBuffer, 0, arDataBuffer.Length)
			oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.DISPLAYED_PRODUCT_NAME, arDataBuffer, iDataBuffer, 1, EXCPErrorPacketCode.Undefined)


			' The read counts as successful only if it returned exactly the expected number of
			' bytes; a shorter or longer answer is reported as a read error.
			If Not oCommError.IsError() AndAlso iDataBuffer = iExpectedLength Then
				' Trimming vbNullChar removes the NUL padding at both ends of the fixed-length
				' field.
				strDisplayedControlboxName = System.Text.Encoding.ASCII.GetString(arDataBuffer, 0, iExpectedLength).Trim(vbNullChar)
				' \p{C} matches the Unicode "Other" categories (control, format, unassigned and
				' similar), so such characters are removed anywhere in the name, not only at the
				' ends.
				strDisplayedControlboxName = Regex.Replace(strDisplayedControlboxName, "\p{C}+", String.Empty)
				If setToCB Then
					If strDisplayedControlboxName <> "" Then
						oConnectedControlboxInfo.DisplayedControlboxName = strDisplayedControlboxName
					Else
						oConnectedControlboxInfo.DisplayedControlboxName = ""
					End If
				End If
			Else
				' Wraps the low-level error, or the length mismatch, in a read-specific error
				' while keeping the original as inner information.
				Return (enCommunicationErrors.ErrorReadingDisplayedControlboxNameFromCB, New SCommunicationError(CType(-23305, ECommunicationError), oCommError))
			End If

			'=============================================================================================
			Return (enCommunicationErrors.OK, oCommError)

		End Function

		''' <summary>
		''' Selects the name source: when bUseImageFile is True it takes the name from the parameter
		''' file held by XmlZipFileHandler, otherwise from the active parameter set of the session
		''' firmware. A missing value becomes "".
		''' </summary>
		Private Function WriteDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFile As Boolean, verify As Boolean) As (enCommunicationErrors, SCommunicationError)
			If bUseImageFile Then
				If XmlZipFileHandler.ParameterFile.HasDisplayedControlboxName Then
					Return WriteDisplayedControlboxName(oConnectedControlboxInfo, XmlZipFileHandler.ParameterFile.DisplayedControlboxName, verify)
				Else
					Return WriteDisplayedControlboxName(oConnectedControlboxInfo, "", verify)
				End If
			Else
				' The null-conditional chain and If() give "" when there is no firmware, no active
				' parameter set or no name.
				Return WriteDisplayedControlboxName(oConnectedControlboxInfo, If(SessionData.getFirmware()?.ActiveParameterSetCollection?.DisplayedControlboxName, ""), verify)
			End If
		End Function

		''' <summary>
		''' Writes the name into the DISPLAYED_PRODUCT_NAME ID field and can read it back to confirm
		''' it. The name is cut to the field length first; for example, a 25-character name written
		''' to a 20-byte field keeps its first 20 characters.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strDisplayedControlboxName As String, verify As Boolean) As (enCommunicationErrors, SCommunicationError)
			Dim oCommError As New SCommunicationError(CType(0, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "WriteDisplayedControlboxName", 9459)

			'=============================================================================================
			Dim iExpectedLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)
			If strDisplayedControlboxName.Length > iExpectedLength Then
				strDisplayedControlboxName = strDisplayedControlboxName.Substring(0, iExpectedLength)
			End If

			Dim arDataBuffer() As Byte
			Dim iDataBuffer As Integer = 0         'IDData: without length and without DoublePress
			Dim i As Integer

			'=============================================================================================
			If Not oConnectedControlboxInfo.IsControlboxInitialized Then
				Return (enCommunicationErrors.ErrorControlboxNotInitialized, New SCommunicationError(CType(-23299, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "WriteDisplayedControlboxName", 9473))
			End If

			'=============================================================================================
			arDataBuffer = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)

			' Each character is stored as its Asc code in order from the start of the buffer;
			' bytes after the name keep the contents of the array returned by
			' createByteArrayForControlboxID.
			For i = 0 To strDisplayedControlboxName.Length - 1
				arDataBuffer(i) = CByte(Asc(strDisplayedControlboxName(i)))
			Next
			oCommError = WriteIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.DISPLAYED_PRODUCT_NAME, arDataBuffer, iDataBuffer, 1, EXCPErrorPacketCode.Undefined)

			' The write counts as successful only if the byte count reported by
			' WriteIDDataLowLevel equals the parser's length for this field.
			If Not oCommError.IsError AndAlso iDataBuffer = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType, False) Then
				' Verification is skipped for LINRaspberryPi devices, and also when verify is
				' False.
				If verify AndAlso oConnectedControlboxInfo.Controlbox?.DeviceClassType <> EDeviceClasses.LINRaspberryPi Then
					'Verification of written value (value will be trimmed, no length check because ReadIDData has already checked it
					Dim strDisplayedControlboxNameFromCB As String = ""
					' setToCB is False, so this read-back leaves the stored
					' DisplayedControlboxName unchanged.
					Dim oCommResult = ReadDisplayedControlboxName(oConnectedControlboxInfo, False, strDisplayedControlboxNameFromCB)
					If oCommResult.Item2.IsError Then
						Return oCommResult
					End If
					' The comparison uses the truncated name against the cleaned read-back value.
					' A name with leading or trailing NULs or with control characters therefore
					' fails verification even if the bytes were written.
					If Not strDisplayedControlboxName.Equals(strDisplayedControlboxNameFromCB) Then
						Return (enCommunicationErrors.ErrorVerificationFailed, New SCommunicationError(CType(-23308, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "WriteDisplayedControlboxName", 9495))
					End If
				End If
			Else
				Return (enCommunicationErrors.ErrorWritingDisplayedControlboxNameInCB, New SCommunicationError(CType(-23304, ECommunicationError), oCommError))
			End If

			'=============================================================================================
			Return (enCommunicationErrors.OK, oCommError)
		End Function


		''' <summary>
		''' Builds a diagnosis file object from one control box: the global parameter image
		''' (required), optional LCL, factory and adaptive images, version and parametrization
		''' metadata, ID data with the serial number, and fault entries. oDiagnosisData is created
		''' at once, so a caller that gets an early error may still hold a partly filled object.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function UploadAndGenerateDiagnosisData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oDiagnosisData As ObjectData.clsDiagnosisDataFile) As (enCommunicationErrors, SCommunicationError)
			Dim retVal As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(CType(0, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9523))
			oDiagnosisData = New ObjectData.clsDiagnosisDataFile(SessionData)

			retVal = ConnectControlbox(oConnectedControlboxInfo)
			If retVal.Item2.IsError Then
				Return retVal

				'--------------------------------------------------------------------------------------------------------------------------------------------------	
			Else
				' The listed XCP-style classes go on to the upload steps; the listed non-XCP
				' classes are rejected, and any class not named in the Select continues as well.
				Select Case oConnectedControlboxInfo.Controlbox.DeviceClassType
					Case EDeviceClasses.LINXCP,
					   EDeviceClasses.UARTXCP,
					   EDeviceClasses.XNetXCP,
					   EDeviceClasses.CanXCP,
					   EDeviceClasses.LINRaspberryPi,
					   EDeviceClasses.LINIBo,
					   EDeviceClasses.UnknownXCPOnLinUartCan

					Case EDeviceClasses.SUNChemicals
						Return (enCommunicationErrors.ErrorDeviceClassNotImplemented, New SCommunicationError(CType(-23298, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9535))

					Case EDeviceClasses.UARTStatic
						Return (enCommunicationErrors.ErrorDeviceClassNotImplemented, New SCommunicationError(CType(-23298, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9537))

					Case EDeviceClasses.LINSatellite, EDeviceClasses.LINTransceiver
						Return (enCommunicationErrors.ErrorDeviceClassNotImplemented, New SCommunicationError(CType(-23298, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9539))
					Case EDeviceClasses.None
						Return (enCommunicationErrors.ErrorDeviceClassNotImplemented, New SCommunicationError(CType(-23298, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9541))
				End Select
			End If
			'--------------------------------------------------------------------------------------------------------------------------------------------------

			CheckCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.None)

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			Dim iSize As Integer = 0
			Dim oCommError As New SCommunicationError(CType(0, ECommunicationError), "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9552)

			If oConnectedControlboxInfo.IsControlboxInitialized Then
				' Tries the size read up to four times (i = 0 to 3) and stops at the first
				' successful read that gives a positive size.
				For i As Integer = 0 To 3
					oCommError = ReadGlobalParameterImageSize(oConnectedControlboxInfo, iSize)
					If Not oCommError.IsError AndAlso iSize > 0 Then
						Exit For
					End If
				Next
			End If

			' If the direct read failed or gave zero, GetGlobalParameterImageSize is used as a
			' second source for the size.
			If oCommError.IsError OrElse iSize <= 0 Then
				oCommError = GetGlobalParameterImageSize(oConnectedControlboxInfo, False, iSize)
			End If
			' Without a positive size no buffer can be allocated, so the diagnosis stops here.
			If iSize <= 0 Then
				Return (enCommunicationErrors.ErrorReadingDisplayedControlboxNameFromCB, New SCommunicationError(CType(-32768, ECommunicationError), retVal, "CommHigh\SRC\CoreClassesHelper\clsCommBase.vb", "UploadAndGenerateDiagnosisData", 9566))
			End If

			' VB array bounds are inclusive, so (iSize - 1) gives exactly iSize bytes for ReadData
			' to fill.
			Dim arBinaryImage(iSize - 1) As Byte
			retVal = ReadData(oConnectedControlboxInfo, arBinaryImage)
			' A failed global image read is fatal, unlike the optional images that follow.
			If retVal.Item2.IsError Then
				Return retVal
			End If
			oDiagnosisData.BinaryImage = arBinaryImage

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			retVal = UploadLCLImage(oConnectedControlboxInfo)
			' On success the LCL image is taken from oCommData, where the upload step leaves it;
			' if the upload fails, BinaryLCLImage is left unset.
			If Not retVal.Item2.IsError Then
				oDiagnosisData.BinaryLCLImage = oCommData.LCLImage
			End If

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			Dim iFactorySize As Integer = 0
			oCommError = ReadFactoryParameterSize(oConnectedControlboxInfo, iFactorySize)
			' Factory and adaptive images are uploaded only when their size reads succeed and give
			' a positive size; failures leave those properties unset and do not stop the
			' diagnosis.
			If Not oCommError.IsError AndAlso iFactorySize > 0 Then
				Dim arFactoryBinaryImage(iFactorySize - 1) As Byte
				retVal = UploadFactoryImage(oConnectedControlboxInfo, iFactorySize, arFactoryBinaryImage)
				If Not retVal.Item2.IsError Then
					oDiagnosisData.FactoryImage = arFactoryBinaryImage
				End If
			End If

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			Dim iAdaptiveSize As Integer = 0
			oCommError = ReadAdaptiveParameterSize(oConnectedControlboxInfo, iAdaptiveSize)
			If Not oCommError.IsError AndAlso iAdaptiveSize > 0 Then
				Dim arAdaptiveBinaryImage(iAdaptiveSize - 1) As Byte
				retVal = UploadAdaptiveImage(oConnectedControlboxInfo, iAdaptiveSize, arAdaptiveBinaryImage)
				If Not retVal.Item2.IsError Then
					oDiagnosisData.AdaptiveImage = arAdaptiveBinaryImage
				End If
			End If

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			retVal = ConnectControlbox(oConnectedControlboxInfo)
			If retVal.Item2.IsError Then
				Return retVal
			End If

			oDiagnosisData.ControlboxDeviceType = CInt(oConnectedControlboxInfo.Controlbox.DeviceType)
			oDiagnosisData.CustomControlboxName = oConnectedControlboxInfo.DisplayedControlboxName

			Dim oControlbox As clsControlbox
			oControlbox = SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.DeviceType, False)

			If oControlbox IsNot Nothing Then
				oDiagnosisData.FK_ControlboxID = oControlbox.ID
			Else
				' -1 marks a device type that the session has no control box entry for.
				oDiagnosisData.FK_ControlboxID = -1
			End If
			oDiagnosisData.FWRevision = oConnectedControlboxInfo.CTFirmwareRevisionString
			oDiagnosisData.ConfigRevision = oConnectedControlboxInfo.ConfigVersionString
			' Both revisions are normalised to three version components through
			' clsConvert.getParsedVersion.
			oDiagnosisData.FactoryConfigRevision = clsConvert.getParsedVersion(oConnectedControlboxInfo.CBVersionInfo.FactoryConfigVersion.ToString, 3).ToString(3)
			oDiagnosisData.AdaptiveConfigRevision = clsConvert.getParsedVersion(oConnectedControlboxInfo.CBVersionInfo.AdaptiveConfigVersion.ToString, 3).ToString(3)

			Dim strParametrizationDateTimeInfo As String = ""
			' Parametrization date and user, production data, raw production data and branding are
			' all optional; each failed read only leaves its property unset.
			If Not ReadParametrizationDateTimeInfo(oConnectedControlboxInfo, strParametrizationDateTimeInfo).IsError Then
				oDiagnosisData.ParametrizationDateTimeInfo = strParametrizationDateTimeInfo
			End If

			Dim strParametrizationUser As String = ""
			If Not ReadParametrizationUserInfo(oConnectedControlboxInfo, strParametrizationUser).IsError Then
				oDiagnosisData.ParametrizationUserInfo = strParametrizationUser
			End If

			Dim strIDData As String = ""
			retVal = ReadIDDataParsed(oConnectedControlboxInfo, ECBIDData.PRODUCTION_INFORMATION, strIDData)
			If Not retVal.Item2.IsError Then
				oDiagnosisData.ProductionData = strIDData
			End If

			Dim strProductionData As String = ""
			retVal = ReadProductionData(oConnectedControlboxInfo, False, strProductionData)
			If Not retVal.Item2.IsError Then
				oDiagnosisData.ProductionRawData = strProductionData
			End If

			Dim eBranding As enBranding = enBranding.Unknown
			retVal = ReadBranding(oConnectedControlboxInfo, False, eBranding)
			If Not retVal.Item2.IsError Then
				oDiagnosisData.Branding = CInt(eBranding)
			End If

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			retVal = ConnectControlbox(oConnectedControlboxInfo)
			If retVal.Item2.IsError Then
				Return retVal
			End If

			Dim lstCBInfoData As New List(Of IDataElement) 'List of Hex values
			' retVal is overwritten here, so the earlier optional read results do not affect what
			' the method returns.
			retVal = GetCBIDData(oConnectedControlboxInfo, New ValueTuple(Of Boolean, Boolean, List(Of ECBIDData))(True, True, Nothing), lstCBInfoData)

			Dim lstDiagnosisCBInfoData As New List(Of ObjectData.clsDiagnosisCBInfoData)
			If Not retVal.Item2.IsError Then
				For Each oFaultEntry As IDataElement In lstCBInfoData
					' Each ID data element is converted into a diagnosis entry, with -1 passed as
					' the second argument.
					Dim oDiagnosisFault As ObjectData.clsDiagnosisCBInfoData = ObjectData.clsDiagnosisCBInfoData.transferCBID2DiagnosisCBID(oFaultEntry, -1)
					lstDiagnosisCBInfoData.Add(oDiagnosisFault)
				Next
			End If

			Dim strProductionDataSerialNumber As String = ""
			' The serial number is parsed from the raw bytes of the PRODUCTION_INFORMATION entry;
			' without that entry it stays "".
			Dim oDataElement As clsDiagnosisCBInfoData = lstDiagnosisCBInfoData.Find(Function(o) o.CBInfoID = ECBIDData.PRODUCTION_INFORMATION)
			If oDataElement IsNot Nothing Then
				' For a LINRaspberryPi device whose controlbox is an UnknownXCPOnLINControlbox,
				' the serial is parsed only when PRODUCTION_DATA_LAYOUT is defined at compile
				' time; otherwise it stays "".
				If oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.LINRaspberryPi AndAlso TypeOf (oConnectedControlboxInfo.Controlbox) Is UnknownXCPOnLINControlbox Then
#If PRODUCTION_DATA_LAYOUT Then
					' the LIN XCP production-data layout is held by no file of the repo
					strProductionDataSerialNumber = clsCBIDData.parseProductionDataToSerialNumberLINXCP(oDataElement.RawData, False, False)
#End If
				Else
					strProductionDataSerialNumber = clsCBIDData.parseProductionDataToSerialNumberUARTXCP(oDataElement.RawData, False)
				End If
			End If

			oDiagnosisData.SerialNumber = strProductionDataSerialNumber
			oDiagnosisData.DiagnosisCBInfoDataList = lstDiagnosisCBInfoData

			'--------------------------------------------------------------------------------------------------------------------------------------------------
			retVal = ConnectControlbox(oConnectedControlboxInfo)
			If retVal.Item2.IsError Then
				Return retVal
			End If

			Dim lstFaultEntries As New List(Of IDataElement) 'List of Hex values
			' Fault entries are read last; if this read fails, DiagnosisFaultsDataList is set to
			' an empty list.
			retVal = GetFaultEntriesData(oConnectedControlboxInfo, New ValueTuple(Of Boolean, Boolean)(True, True), lstFaultEntries)

			Dim lstDiagnosisFaults As New List(Of ObjectData.clsDiagnosisFaultsData)

			If Not retVal.Item2.IsError Then
				' The loop variable is typed IFaultElement, so each IDataElement in the list is
				' cast to that interface as it is read.
				For Each oFaultEntry As IFaultElement In lstFaultEntries
					Dim oDiagnosisFault As ObjectData.clsDiagnosisFaultsData = ObjectData.clsDiagnosisFaultsData.transferFaultEntry2DiagnosisFault(oFaultEntry, -1)
					lstDiagnosisFaults.Add(oDiagnosisFault)
				Next
			End If

			oDiagnosisData.DiagnosisFaultsDataList = lstDiagnosisFaults

			' Returns the fault-read result, so a failure there is reported even though every
			' other part of oDiagnosisData has already been filled.
			Return retVal
		End Function

		''' <summary>
		''' Wraps ReadParametrizationInfo so that the user information string comes back as the
		''' third, Object-typed tuple item; on error that item is "" and the error pair is passed
		''' through unchanged.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadParametrizationInfoDataAlternateViaObject_NotUsed(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError, Object)
			Dim strParametrizationUserInfo As String = ""
			Dim retVal As (enCommunicationErrors, SCommunicationError)
			retVal = ReadParametrizationInfo(oConnectedControlboxInfo, strParametrizationUserInfo)
			If retVal.Item2.IsError Then
				Return (retVal.Item1, retVal.Item2, "")
			End If
			Return (enCommunicationErrors.OK, retVal.Item2, strParametrizationUserInfo)
		End Function

#End Region 'Functions

#End Region 'Methods

    End Class

End Namespace
