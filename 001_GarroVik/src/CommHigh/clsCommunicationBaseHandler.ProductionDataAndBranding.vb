' Reads and writes identification data for the handler's connected controlboxes:
' design-information metadata from the parameter image, production data, firmware version,
' branding code and internal product info. Each function whose name ends in
' AllConnectedControlboxList walks either the list it is given or ConnectedControlboxInfoList,
' calls its single-box counterpart and gathers the per-box results. Several of these report the
' code of the last failing box. Most single-box readers build a buffer with
' CBIDInfoParser.createByteArrayForControlboxID, fill it through readIDDataLowLevel and decode the
' bytes. Production data is read and written through the IControlBox instead. A box that is not
' yet initialized is replaced by a new UART XCP controlbox on the shared serial port.
Option Explicit On
Option Strict On

Imports System.Threading
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports GarroVik.ObjectData
Imports GarroVik.CommMiddle
Imports GarroVik.Tools.Miscellaneous
Imports GarroVik.GlobalUiTexts
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.Device
Imports GarroVik.EpromImage
Imports GarroVik.CBCommunicationDataElement

Namespace CommHigh
	Partial Public MustInherit Class clsCommunicationBaseHandler
		Implements IDisposable

		''' <summary>
		''' Results are keyed by the box object. A list holding the same box twice makes
		''' Dictionary.Add throw. The error dictionary is passed ByVal, so a caller sees the errors
		''' only if it passes in its own instance.
		''' </summary>
		Protected Function uploadMetadataFromCBAllConnectedControlboxList(ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement)), Optional dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
			If (lstConnectedControlboxInfo Is Nothing) Then
				lstConnectedControlboxInfo = ConnectedControlboxInfoList
			End If

			Dim commError As enCommunicationErrors = enCommunicationErrors.OK
			dictMetadata = New Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement))
			If (dictConnectedControlboxInfoWithErrors Is Nothing) Then
				dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
			Else
				' Clears a reused error dictionary so it holds only the failures from this run.
				dictConnectedControlboxInfoWithErrors.Clear()
			End If
			For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
				Dim lstMetadata As New List(Of clsMetadataElement)
				Dim iTmpCommError As enCommunicationErrors = uploadMetadataFromCB(oConnectedControlboxInfo, lstMetadata)

				' Every box gets an entry, even a failed one. In that case uploadMetadataFromCB
				' has set its list to a new empty list.
				dictMetadata.Add(oConnectedControlboxInfo, lstMetadata)

				If (iTmpCommError <> enCommunicationErrors.OK) Then
					' Later failures overwrite earlier ones. The return value is the last failing
					' box's code, while the dictionary keeps all of them.
					commError = iTmpCommError
					dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iTmpCommError)
				End If
			Next

			Return commError
		End Function
		''' <summary>
		''' Reads the design-information header to get an offset and a length into the global
		''' parameter image. It then reads that range from the box and parses it as metadata. Any
		''' failure gives an empty list and, apart from unsupported device classes,
		''' InvalidParameter.
		''' </summary>
		Protected Function uploadMetadataFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors
			Dim commError As enCommunicationErrors = enCommunicationErrors.OK
			Dim oSCommError As New SCommunicationError()

			' Only the DONGLEDATA_DESIGN_INFO, PARAMETERIZATIONINFO and STANDARD classes carry
			' this metadata. Other classes return at once and leave lstMetadata untouched.
			If oConnectedControlboxInfo.Controlbox.DeviceClassType <> EDeviceClasses.DONGLEDATA_DESIGN_INFO AndAlso oConnectedControlboxInfo.Controlbox.DeviceClassType <> EDeviceClasses.PARAMETERIZATIONINFO AndAlso oConnectedControlboxInfo.Controlbox.DeviceClassType <> EDeviceClasses.STANDARD Then
				Return enCommunicationErrors.CbNotSupported
			End If

			Dim lstMetadataTmp As New List(Of clsMetadataElement)

			Dim byArr As Byte()
			Dim iBytesRead As Integer = 0

			byArr = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DESIGN_INFORMATION, oConnectedControlboxInfo.Controlbox.DeviceType)
			oSCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.DESIGN_INFORMATION, byArr, iBytesRead, EXCPErrorPacketCode.InvalidDataReceived)

			' The -1 defaults stay in place when the header read fails or holds fewer than four
			' bytes. The length check further down then rejects them.
			Dim iOffset As Integer = -1
			Dim iLength As Integer = -1
			If ((Not oSCommError.IsError) AndAlso iBytesRead >= 0) Then
				' The first two header bytes give the offset into the image and the next two give
				' the length. The checkByteLimits guard keeps a short buffer from being read past
				' its end.
				If (clsConvert.checkByteLimits(byArr, 0, 2)) Then
					iOffset = clsConvert.convertByteArray2Int32(byArr, 0, 2, False)
				Else
					iOffset = -1
				End If
				If (clsConvert.checkByteLimits(byArr, 2, 2)) Then
					iLength = clsConvert.convertByteArray2Int32(byArr, 2, 2, False)
				Else
					iLength = -1
				End If
			End If

			Dim iGlobalParameterImageSize As Integer = getGlobalParameterImageSize(True, oConnectedControlboxInfo)

			' Rejects a range that reaches the end of the image. For example, with an image size
			' of 1000, an offset of 900 and a length of 100, the sum 1000 is >= 1000, so the
			' result is InvalidParameter. Offset and length of -1 pass this test but fail the
			' iLength >= 0 check that follows.
			If (iOffset >= iGlobalParameterImageSize Or (iOffset + iLength) >= iGlobalParameterImageSize) Then
				commError = enCommunicationErrors.InvalidParameter
			End If

			If (commError = enCommunicationErrors.OK And iLength >= 0) Then
				' A VB array bound is the upper index, so this allocates iLength + 1 bytes. That
				' full count is what Read requests starting at iOffset.
				Dim byMetadataArr As Byte() = New Byte(iLength) {}
				oSCommError = oConnectedControlboxInfo.Controlbox.Read(byMetadataArr, iOffset, byMetadataArr.Length)

				If (Not oSCommError.IsError) Then
					' STANDARD boxes keep the GLOBAL_PARAMETER_DOMINANT default. Only
					' PARAMETERIZATIONINFO switches the layout to GLOBAL_PARAMETER_GC500.
					Dim enStructeType As ObjectData.enParameterStructureType = ObjectData.enParameterStructureType.GLOBAL_PARAMETER_DOMINANT
					If oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.DONGLEDATA_DESIGN_INFO Then
						enStructeType = ObjectData.enParameterStructureType.GLOBAL_PARAMETER_DOMINANT
					ElseIf oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.PARAMETERIZATIONINFO Then
						enStructeType = ObjectData.enParameterStructureType.GLOBAL_PARAMETER_GC500
					End If
					lstMetadataTmp = clsEpromImageHandler.parseMetdata(enStructeType, enMetadataScope.GlobalParameterDominant, byMetadataArr)
				Else
					commError = enCommunicationErrors.InvalidParameter
				End If
			Else
				commError = enCommunicationErrors.InvalidParameter
			End If


			' The caller receives the parsed list only on full success. Otherwise it gets a new
			' empty list, so it never sees a partly parsed result.
			If (commError = enCommunicationErrors.OK) Then
				lstMetadata = lstMetadataTmp
			Else
				lstMetadata = New List(Of clsMetadataElement)
			End If

			Return commError
		End Function
		''' <summary>
		''' Unlike the other list functions, this one returns a code for every box, including the OK
		''' ones, rather than a single summary code.
		''' </summary>
		Protected Function writeProductionDataAllConnectedControlboxList(sDataString As String, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
			If (lstConnectedControlboxInfo Is Nothing) Then
				lstConnectedControlboxInfo = ConnectedControlboxInfoList
			End If

			Dim dictReturn As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

			For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
				Dim commError As enCommunicationErrors = writeProductionData(oConnectedControlboxInfo, sDataString)
				dictReturn.Add(oConnectedControlboxInfo, commError)
			Next
			Return dictReturn
		End Function
		''' <summary>
		''' Maps the controlbox's detailed ECommunicationError onto the handler's coarser
		''' enCommunicationErrors. Any code not listed becomes rbUnknown.
		''' </summary>
		Protected Function writeProductionData(oConnectedControlboxInfo As clsConnectedControlboxInfo, sDataString As String) As enCommunicationErrors
			Dim commError As enCommunicationErrors = enCommunicationErrors.OK
			Dim oSCommError As New SCommunicationError()
			Dim oTmpControlbox As IControlBox
			' An uninitialized box is written through a new UART XCP controlbox on this handler's
			' serial port. That temporary object is not stored back into oConnectedControlboxInfo.
			If oConnectedControlboxInfo.IsControlboxInitialized = False Then
				oTmpControlbox = New GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox(Me.CBCommunicationObject.SerialPort)
			Else
				oTmpControlbox = oConnectedControlboxInfo.Controlbox
			End If
			oSCommError = oTmpControlbox.WriteProductionData(sDataString)
			If oSCommError.IsError Then
				Select Case oSCommError.ErrorCode
					' A wrong branding is reported the same way as a plain refusal, as
					' WriteProductionDataForbidden.
					Case ECommunicationError.WRITE_PRODUCTION_DATA_FORBIDDEN, ECommunicationError.WRITE_PRODUCTION_DATA_WRONG_BRANDING
						commError = enCommunicationErrors.WriteProductionDataForbidden
					Case ECommunicationError.WRITE_PRODUCTION_DATA_WRONG_PRODUCTION_DATA_STATUS, ECommunicationError.INVALID_DATA_CLASS_VERSION, ECommunicationError.WRONG_VOLATILE_CONFIGURATION_SIZE, ECommunicationError.FLASH_WRITE_ERROR, ECommunicationError.FLASH_ERASE_ERROR
						commError = enCommunicationErrors.WriteProductionDataError
					Case ECommunicationError.GENERAL_SECURITY_KEY_ERROR
						commError = enCommunicationErrors.GeneralSecurityKeyError
					Case ECommunicationError.XCP_INCORRECT_NUMBER_OF_DATA_BYTES_TO_READ, ECommunicationError.XCP_READ_DATA_ERROR, ECommunicationError.XCP_WRITE_DATA_ERROR
						commError = enCommunicationErrors.WrongDataLength
					Case ECommunicationError.XCP_WRITE_SNPM_NOT_ALLOWED
						commError = enCommunicationErrors.UnknownXCPCommandOnSerialProtocol
					Case Else
						commError = enCommunicationErrors.rbUnknown
				End Select
			Else
				commError = enCommunicationErrors.OK
			End If
			Return commError
		End Function
		''' <summary>
		''' Unlike uploadMetadataFromCBAllConnectedControlboxList, the error dictionary here is
		''' ByRef and is always replaced, so the caller's own instance is never filled.
		''' </summary>
		Protected Function readProductionDataAllConnectedControlboxList(ByRef dictProductionData As Dictionary(Of clsConnectedControlboxInfo, String), Optional bReadProductionDataFromImage As Boolean = False, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
			If (lstConnectedControlboxInfo Is Nothing) Then
				lstConnectedControlboxInfo = ConnectedControlboxInfoList
			End If

			Dim commError As enCommunicationErrors = enCommunicationErrors.OK
			dictProductionData = New Dictionary(Of clsConnectedControlboxInfo, String)
			dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
			For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
				Dim sProductionData As String = ""

				Dim iTmpCommError As enCommunicationErrors = readProductionData(oConnectedControlboxInfo, sProductionData, bReadProductionDataFromImage)

				' Failed boxes are still added, carrying whatever string readProductionData left,
				' which may be the initial empty string.
				dictProductionData.Add(oConnectedControlboxInfo, sProductionData)

				If (iTmpCommError <> enCommunicationErrors.OK) Then
					commError = iTmpCommError
					dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iTmpCommError)
				End If
			Next

			Return commError
		End Function
		''' <summary>
		''' Connects the chosen controlbox, then asks it for production data. Every read error
		''' collapses to InvalidParameter.
		''' </summary>
		Protected Function readProductionData(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sProductionData As String, Optional bReadProductionDataFromImage As Boolean = False) As enCommunicationErrors
			Dim oTmpControlbox As IControlBox
			If oConnectedControlboxInfo.IsControlboxInitialized = False Then
				oTmpControlbox = New GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox(Me.CBCommunicationObject.SerialPort)
			Else
				oTmpControlbox = oConnectedControlboxInfo.Controlbox
			End If
			' Connect is called every time, both on the stored box and on a temporary UART box.
			oTmpControlbox.Connect()
			' The from-image flag is passed on only to STANDARD-class LIN XCP boxes. Every other
			' box type ignores bReadProductionDataFromImage.
			If (oTmpControlbox.DeviceClassType = EDeviceClasses.STANDARD) AndAlso (TypeOf (oTmpControlbox) Is GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox) Then
				CType(oTmpControlbox, GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox).ReadProductionDataFromImage = bReadProductionDataFromImage
			End If
			Dim oSCommError As SCommunicationError = oTmpControlbox.ReadProductionData(sProductionData)
			If oSCommError.IsError Then
				Return enCommunicationErrors.InvalidParameter
			Else
				Return enCommunicationErrors.OK
			End If
		End Function
		Protected Function readIDProductionDataParsedAllConnectedControlboxList(Optional bReadProductionDataFromImage As Boolean = False, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
			If (lstConnectedControlboxInfo Is Nothing) Then
				lstConnectedControlboxInfo = ConnectedControlboxInfoList
			End If

			Dim dictProductionData As New Dictionary(Of clsConnectedControlboxInfo, String)
			For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
				Dim sTypePlateSerial As String = ""
				Dim sProductionDataHexString As String = ""
				' Only the parsed string is kept. The type plate serial and hex string that come
				' back through ByRef are thrown away for each box.
				Dim sProductionData As String = readIDProductionDataParsed(oConnectedControlboxInfo, sTypePlateSerial, sProductionDataHexString, bReadProductionDataFromImage)
				dictProductionData.Add(oConnectedControlboxInfo, sProductionData)
			Next
			Return dictProductionData
		End Function
		''' <summary>
		''' Returns the formatted production data and, through ByRef, the raw bytes as a hex string
		''' and the type plate serial. STANDARD LIN XCP boxes take the first branch, and all other
		''' boxes go through clsCBIDData.
		''' </summary>
		Protected Function readIDProductionDataParsed(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sTypePlateSerial As String, ByRef sProductionDataHexString As String, Optional bReadProductionDataFromImage As Boolean = False) As String
			Dim oCBCommError As New SCommunicationError()

			' VB upper bound -1 gives an empty array. The real buffer is assigned before use.
			Dim byArrProductionData As Byte() = New Byte(-1) {}
			Dim iBytesRead As Integer = 0
			Dim sProductionData As String = ""

			' On this path sProductionData is filled only when the PRODUCTION_DATA_LAYOUT symbol
			' is defined. Otherwise the function returns an empty string, with only the hex string
			' set.
			If (oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.STANDARD) AndAlso (TypeOf (oConnectedControlboxInfo.Controlbox) Is GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox) Then
				CType(oConnectedControlboxInfo.Controlbox, GarroVik.Communication.LIN.Base.UnknownXCPOnLINControlbox).ReadProductionDataFromImage = bReadProductionDataFromImage

				byArrProductionData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PRODUCTION_INFORMATION, oConnectedControlboxInfo.Controlbox.DeviceType)

				Dim enErr As EXCPErrorPacketCode = EXCPErrorPacketCode.InvalidDataReceived
				oCBCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PRODUCTION_INFORMATION, byArrProductionData, iBytesRead, enErr)

				If ((Not oCBCommError.IsError) AndAlso iBytesRead >= 0) Then
					' Only a 32-byte reply is treated as direct production data. Any other length
					' falls through to the image read when bReadProductionDataFromImage is set.
					If (byArrProductionData IsNot Nothing AndAlso byArrProductionData.Length = 32) Then
						Try
							'String erzeugen
							sProductionDataHexString = ""
							If (byArrProductionData IsNot Nothing) Then
								For iCntBytes As Integer = 0 To byArrProductionData.Length - 1
									' "X2" writes two uppercase hex digits per byte, so a 32-byte
									' reply gives a 64-character string. Any exception is
									' swallowed and leaves the string as far as it got.
									sProductionDataHexString &= Format(byArrProductionData(iCntBytes), "X2")
								Next
							End If
						Catch ex As Exception
						End Try

#If PRODUCTION_DATA_LAYOUT Then
						' the LIN XCP production-data layout is held by no file of the repo
						sProductionData = clsCBIDData.parseProductionDataToSerialNumberLINXCP(byArrProductionData, False, True)
#End If
					Else
						' Fallback path: reads the data as a hex string through readProductionData
						' and converts it back to bytes for parsing.
						If (bReadProductionDataFromImage) Then
							Dim sProdDataFromImage As String = ""
							Dim iErr As enCommunicationErrors = readProductionData(oConnectedControlboxInfo, sProdDataFromImage, bReadProductionDataFromImage)
							If (iErr = enCommunicationErrors.OK) Then
								byArrProductionData = clsConvert.convertHexStringToBytes(sProdDataFromImage)
								sProductionDataHexString = sProdDataFromImage
#If PRODUCTION_DATA_LAYOUT Then
								' the LIN XCP production-data layout is held by no file of the repo
								sProductionData = clsCBIDData.parseProductionDataToSerialNumberLINXCP(byArrProductionData, False, True)
#End If
							End If
						End If
					End If
				Else
					' The same image fallback is used when the low-level read itself fails.
					If (bReadProductionDataFromImage) Then
						Dim sProdDataFromImage As String = ""
						Dim iErr As enCommunicationErrors = readProductionData(oConnectedControlboxInfo, sProdDataFromImage, bReadProductionDataFromImage)
						If (iErr = enCommunicationErrors.OK) Then
							byArrProductionData = clsConvert.convertHexStringToBytes(sProdDataFromImage)
							sProductionDataHexString = sProdDataFromImage
#If PRODUCTION_DATA_LAYOUT Then
							' the LIN XCP production-data layout is held by no file of the repo
							sProductionData = clsCBIDData.parseProductionDataToSerialNumberLINXCP(byArrProductionData, False, True)
#End If
						End If
					End If
				End If

				' LIN XCP boxes never report a type plate serial, so it is always cleared here.
				sTypePlateSerial = ""
			Else
				byArrProductionData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PRODUCTION_INFORMATION, oConnectedControlboxInfo.Controlbox.DeviceType)
				Dim enErr As EXCPErrorPacketCode = EXCPErrorPacketCode.InvalidDataReceived
				oCBCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PRODUCTION_INFORMATION, byArrProductionData, iBytesRead, enErr)

				If ((Not oCBCommError.IsError) AndAlso iBytesRead >= 0) Then
					' Loads the raw bytes into the PRODUCTION_INFORMATION element so that its
					' FormattedValue gives the display string.
					Dim oCBIDDataElement As New clsCBIDData(oConnectedControlboxInfo)
					Dim oControlboxIDDataElement As clsCBIDDataElement = oCBIDDataElement.getControlboxIDDataElement(ECBIDData.PRODUCTION_INFORMATION)

					oControlboxIDDataElement.RawData = byArrProductionData

					sProductionData = oControlboxIDDataElement.FormattedValue

					Try
						'String erzeugen
						sProductionDataHexString = ""
						If (byArrProductionData IsNot Nothing) Then
							For iCntBytes As Integer = 0 To byArrProductionData.Length - 1
								sProductionDataHexString &= Format(byArrProductionData(iCntBytes), "X2")
							Next
						End If
					Catch ex As Exception
					End Try

					' Type plate serial is derived only on this non-LIN path. When the read fails,
					' sTypePlateSerial and the hex string keep the values the caller passed in.
					sTypePlateSerial = clsCBIDData.parseProductionDataToSerialNumberUARTXCP(byArrProductionData, True)
				End If
			End If


			Return sProductionData

		End Function
		''' <summary>
		''' Returns True only when every box's version was read. Each box gets a dictionary entry
		''' even on failure, holding either 0.0.0 or the default Version if decoding threw.
		''' </summary>
		Protected Function readIDFWVersionAllConnectedControlboxList(ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
			If (lstConnectedControlboxInfo Is Nothing) Then
				lstConnectedControlboxInfo = ConnectedControlboxInfoList
			End If

			Dim commError As Boolean = True
			dictVersionInfo = New Dictionary(Of clsConnectedControlboxInfo, Version)
			lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
			For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
				Dim oVersion As New Version

				Dim bTmpCommError As Boolean = readIDFWVersion(oConnectedControlboxInfo, oVersion)

				If (bTmpCommError = False) Then
					commError = bTmpCommError
					lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
				End If

				dictVersionInfo.Add(oConnectedControlboxInfo, oVersion)
			Next

			Return commError
		End Function
		''' <summary>
		''' Decodes APP_VERSION as major = byte 0, minor = byte 1, build = byte 3 * 256 + byte 2.
		''' For example, the bytes 1, 2, &amp;H34, &amp;H12 give version 1.2.4660.
		''' </summary>
		Protected Function readIDFWVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oFWVersion As Version) As Boolean
			Dim oSCommError As New SCommunicationError()

			Dim bVersionRead As Boolean = False

			Dim iBytesRead As Integer = 0
			Dim byArr As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.APP_VERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
			' Zeroes the request buffer before the read so that only bytes delivered by the device
			' are decoded.
			Array.Clear(byArr, 0, byArr.Length)

			oSCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.APP_VERSION, byArr, iBytesRead, EXCPErrorPacketCode.InvalidDataReceived)
			Try
				'FW-Type: Byte 0
				'HW-Type: Byte 1
				'SW-Revision: Byte 2 und 3

				If (Not oSCommError.IsError) AndAlso iBytesRead >= 0 Then
					' If the buffer holds fewer than four bytes, the indexing throws. The catch
					' then returns False and leaves oFWVersion as the caller passed it.
					oFWVersion = New Version(CInt(byArr(0)), CInt(byArr(1)), (CInt(byArr(3)) << 8) + byArr(2))
					bVersionRead = True
				Else
					oFWVersion = New Version(0, 0, 0)
					bVersionRead = False
				End If
			Catch ex As Exception
				bVersionRead = False
			End Try

			Return bVersionRead
		End Function

		''' <summary>
		''' Liest den Branding Code und aktualisiert den Wert im ControlBoxObjekt.
		''' </summary>
		''' <param name="oConnectedControlboxInfo">Das Controlbox Objekt.</param>
		''' <returns>True = Erfolg, False = kein Erfolg</returns>
		''' <remarks>Wenn die Kommunikation fehlschlägt wird im Branding Feld brUnknown hinterlegt</remarks>
		Private Function readAndSetBranding(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
			' The -1 cast is a sentinel outside the named branding values. On success
			' readIDBrandingParsed replaces it, and on failure the branding is set to Unknown.
			Dim oTmpBranding As enBranding = CType(-1, enBranding)

			'Kommunikation
			Dim bResult As Boolean = readIDBrandingParsed(oConnectedControlboxInfo, oTmpBranding)
			If bResult Then
				'Branding im Controlbox Objekt aktualisieren
				oConnectedControlboxInfo.Branding = oTmpBranding

				Return bResult
			Else
				oConnectedControlboxInfo.Branding = enBranding.Unknown
				Return bResult
			End If
		End Function
		''' <summary>
		''' Liest den Branding Code.
		''' </summary>
		''' <param name="oConnectedControlboxInfo">Das Controlbox Objekt.</param>
		''' <param name="oBrandingEn">Das ausgelesene Branding. Wenn die Kommunikation fehlschlägt wird -1 geliefert.</param>
		''' <returns>True = Erfolg, False = kein Erfolg</returns>
		Private Function readIDBrandingParsed(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBrandingEn As enBranding) As Boolean
			'Kommunikation
			Dim oSCommError As New SCommunicationError()
			' Reads EE_IMAGE_CUSTOMER_ID and interprets the whole reply as one integer branding
			' code. An uninitialized box fails at once with -1.
			Dim iBytesRead As Integer = 0
			Dim byArr As Byte()

			If (oConnectedControlboxInfo.IsControlboxInitialized = False) Then
				oBrandingEn = CType(-1, enBranding)
				Return False
			End If

			byArr = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.EE_IMAGE_CUSTOMER_ID, oConnectedControlboxInfo.Controlbox.DeviceType)
			Array.Clear(byArr, 0, byArr.Length)
			oSCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.EE_IMAGE_CUSTOMER_ID, byArr, iBytesRead, EXCPErrorPacketCode.InvalidDataReceived)

			If ((Not oSCommError.IsError) AndAlso iBytesRead >= 0) Then
				' The whole buffer is converted, so the reply length fixes how many bytes form the
				' code.
				oBrandingEn = CType(clsConvert.convertByteArray2Int32(byArr, 0, byArr.Length, False), enBranding)
			Else
				'In Bootloader haftet die Sitzung potentiell nicht mehr, daher muss die ControlBox erneut initialisiert werden!
				If (checkCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.NONE) = True) Then
					' The loop runs from 0 to iMaxTries inclusive, so the value 2 gives three
					' attempts.
					Dim iMaxTries As Integer = 2 'Kurzbeschreibung der gewählten Wert: 3 Versuche sind ausreichend.

					For iTries As Integer = 0 To iMaxTries
						' Resets the count before each attempt so a value left over from a failed
						' try is not reused.
						iBytesRead = 0
						oSCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.EE_IMAGE_CUSTOMER_ID, byArr, iBytesRead, EXCPErrorPacketCode.InvalidDataReceived)
						If (Not oSCommError.IsError) AndAlso iBytesRead >= 0 Then
							Exit For
						End If
						' Waits 2 ms between attempts, including after the last one.
						Thread.Sleep(2)
					Next

					' The condition is checked again after the loop, because the loop also ends
					' when all three attempts fail.
					If (Not oSCommError.IsError) AndAlso iBytesRead >= 0 Then
						oBrandingEn = CType(clsConvert.convertByteArray2Int32(byArr, 0, byArr.Length, False), enBranding)
					Else
						oBrandingEn = CType(-1, enBranding)
						Return False
					End If
				Else
					oBrandingEn = CType(-1, enBranding)
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' Asks the shared CommunicationHelper.CBCommunicationObject, not this instance, to map the
		''' name and product info to a device. Any exception from it yields EDevice.None.
		''' </summary>
		Public Function getDeviceTypeFromProductInfo(sDeviceName As String, sProductInfo As String) As EDevice
			Dim enDevice As EDevice
			Try
				enDevice = CommunicationHelper.CBCommunicationObject.GetDeviceType(sDeviceName, sProductInfo)
			Catch ex As Exception
				enDevice = EDevice.None
			End Try

			Return enDevice
		End Function
		''' <summary>
		''' Reads SInternal Product Info for all Connected ControlBoxes in ConnectedControlboxList.
		''' </summary>
		''' <param name="lstConnectedControlboxInfo"> If nothing ConnectedControlboxList is used</param>
		Protected Function readInternalProductInfoAllConnectedControlboxList(ByRef oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
			' oInternalProductInfo is overwritten for every box. It ends up holding the last box's
			' info, or an empty SInternalProductInfo if that last read failed.
			If (lstConnectedControlboxInfo Is Nothing) Then
				lstConnectedControlboxInfo = ConnectedControlboxInfoList
			End If

			Dim commError As enCommunicationErrors = enCommunicationErrors.OK
			dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
			For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
				Dim iTmpCommError As enCommunicationErrors = readInternalProductInfo(oConnectedControlboxInfo, oInternalProductInfo)

				If (iTmpCommError <> enCommunicationErrors.OK) Then
					commError = iTmpCommError
					dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iTmpCommError)
				End If
			Next

			Return commError
		End Function
		''' <summary>
		''' Delegates to the overload that takes a string and a flag, and builds the structure from
		''' that string only on OK. On an error the caller gets an empty SInternalProductInfo.
		''' </summary>
		Protected Function readInternalProductInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
			Dim sProductInfo As String = ""
			oInternalProductInfo = New SInternalProductInfo()
			Dim enErr As enCommunicationErrors = readInternalProductInfo(oConnectedControlboxInfo, sProductInfo, False)
			If (enErr = enCommunicationErrors.OK) Then
				oInternalProductInfo = New SInternalProductInfo(sProductInfo)
			End If

			Return enErr
		End Function

	End Class
End Namespace
