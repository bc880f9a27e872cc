' Reads and writes identification data of a connected control box: production data, firmware
' version, branding (customer ID) and internal product info. Most readers size a buffer with
' CBIDInfoParser.createByteArrayForControlboxID and pass it to ReadIDDataLowLevel, which fills it
' in place. They then turn the bytes into a hex string, a Version or an enum value. Every method
' returns a tuple pairing an enCommunicationErrors code with the underlying SCommunicationError.
' All but one method are Synchronized, so calls on one CommBase instance run one at a time, and
' where the box is not initialized some methods use a temporary UnknownXCPOnUARTControlbox on the
' shared serial port.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows
Imports GarroVik.Communication
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.LIN.Base
Imports GarroVik.Communication.UART.Base
Imports GarroVik.Communication.Ethernet
Imports GarroVik.UserControls
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports GarroVik.Communication.Base
Imports System.Runtime.CompilerServices
Imports GarroVik.ObjectData
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.CommHigh
Imports GarroVik.AnalogDocument
Imports GarroVik.ObjectData.Document
Imports GarroVik.ObjectData.Project
Imports System.Windows.Documents.Serialization

Namespace CommHigh
	Partial Public Class CommBase : Implements IDisposable

#Region "Private / Dongle Constants"
#End Region
#Region "DataMemoryImageReading"

#Region "Dongle Data Reading (Dataflash IDs)"
		''' <summary>
		''' Reads production data as a string through the control box's own ReadProductionData,
		''' after calling Connect, whose result is ignored. Any read error is reported as
		''' ERR_ID_DATA_READ, with the detailed error kept in Item2.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadProductionData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bReadFromDMImage As Boolean, ByRef sProductionData As String) As (enCommunicationErrors, SCommunicationError)
			Dim oIControlBox As Base.CB.IControlBox
			Dim oError As SCommunicationError

			' Reset up front so the ByRef output starts empty on every call.
			sProductionData = ""

			If oConnectedControlboxInfo.IsControlboxInitialized = False Then

				oIControlBox = New UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
			Else
				oIControlBox = oConnectedControlboxInfo.Controlbox
			End If

			oIControlBox.Connect()
			' Only the LIN placeholder type takes the image-read flag; for other device classes
			' bReadFromDMImage has no effect here.
			If oIControlBox.DeviceClassType = EDeviceClasses.UnknownXCPOnLIN Then
				'only a temporary Controlbox, if the real type is not known
				If TypeOf oIControlBox Is UnknownXCPOnLINControlbox Then
					CType(oIControlBox, UnknownXCPOnLINControlbox).ReadProductionDataFromImage = bReadFromDMImage
				End If
			End If

			oError = oIControlBox.ReadProductionData(sProductionData)
			If oError.IsError = True Then
				Return (enCommunicationErrors.ERR_ID_DATA_READ, oError)
			Else
				Return (enCommunicationErrors.OK, oError)
			End If

		End Function

		''' <summary>
		''' Fills value with (formatted serial, UART-parsed serial, hex string of the raw bytes).
		''' The LIN placeholder path and the path for all other boxes differ. On the LIN path a
		''' failed low-level read is not returned itself; result only changes through the fallback
		''' ReadProductionData call, so without bReadFromDMImage the method returns OK with empty
		''' strings.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadProductionDataParsed(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bReadFromDMImage As Boolean, ByRef value As (String, String, String)) As (enCommunicationErrors, SCommunicationError)
			Dim oError As SCommunicationError
			Dim result As (enCommunicationErrors, SCommunicationError)

			oError = New SCommunicationError
			result = (enCommunicationErrors.OK, New SCommunicationError)
			Dim bProductionData() As Byte = New Byte() {}
			Dim iResultCodeLen As Integer = 0
			Dim serienNummerLINXCP As String = ""
			Dim sProductionDataUART As String = ""
			Dim sProductionDataString As String = ""
			' Defaults so callers get three empty strings when nothing is read.
			value = ("", "", "")

			' The image-read flag is set on the placeholder before the low-level read below.
			If oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.UnknownXCPOnLIN AndAlso TypeOf oConnectedControlboxInfo.Controlbox Is UnknownXCPOnLINControlbox Then    'only a temporary Controlbox, if the real type is not known
				CType(oConnectedControlboxInfo.Controlbox, UnknownXCPOnLINControlbox).ReadProductionDataFromImage = bReadFromDMImage

				bProductionData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PRODUCTION_INFORMATION, oConnectedControlboxInfo.Controlbox.DeviceType)
				' ReadIDDataLowLevel fills bProductionData in place and reports the result-code
				' length through iResultCodeLen. No error together with a non-negative length
				' counts as success here and in the other readers.
				oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PRODUCTION_INFORMATION, bProductionData, iResultCodeLen, 1, CType(255, EXCPErrorPacketCode))

				If oError.IsError = False AndAlso iResultCodeLen >= 0 Then
					' Only a 32-byte buffer is hex-formatted directly, giving a 64-character
					' string. Any other length goes to the string-based fallback, but only when
					' bReadFromDMImage is set.
					If Not bProductionData Is Nothing AndAlso bProductionData.Length = 32 Then
						sProductionDataString = ""
						Try
							If Not bProductionData Is Nothing Then
								For i As Integer = 0 To bProductionData.Length - 1
									' "X2" gives two uppercase hex digits per byte, e.g. bytes
									' &H0A, &HFF become "0AFF".
									sProductionDataString = sProductionDataString & Format(bProductionData(i), "X2")
								Next
							End If
						Catch ex As Exception

						End Try
#If PRODUCTION_DATA_LAYOUT Then
						' the LIN XCP production-data layout is held by no file of the repo
						serienNummerLINXCP = clsCBIDData.parseProductionDataToSerialNumberLINXCP(bProductionData, False, True)
#End If
					Else
						' Fallback reads production data as a hex string and converts it back to
						' bytes. Result takes this call's outcome, and that outcome is what the
						' method returns.
						If bReadFromDMImage = True Then
							Dim sAppProductionDataString As String = ""
							result = ReadProductionData(oConnectedControlboxInfo, bReadFromDMImage, sAppProductionDataString)

							If result.Item2.IsError = False Then
								bProductionData = clsConvert.convertHexStringToBytes(sAppProductionDataString)
								sProductionDataString = sAppProductionDataString
#If PRODUCTION_DATA_LAYOUT Then
								' the LIN XCP production-data layout is held by no file of the repo
								serienNummerLINXCP = clsCBIDData.parseProductionDataToSerialNumberLINXCP(bProductionData, False, True)
#End If
							End If

						End If
					End If
				Else
					' Same fallback when the low-level read itself failed.
					If bReadFromDMImage = True Then
						Dim sAppProductionDataString As String = ""
						result = ReadProductionData(oConnectedControlboxInfo, bReadFromDMImage, sAppProductionDataString)


						If result.Item2.IsError = False Then
							bProductionData = clsConvert.convertHexStringToBytes(sAppProductionDataString)
							sProductionDataString = sAppProductionDataString
#If PRODUCTION_DATA_LAYOUT Then
							' the LIN XCP production-data layout is held by no file of the repo
							serienNummerLINXCP = clsCBIDData.parseProductionDataToSerialNumberLINXCP(bProductionData, False, True)
#End If
						End If
					End If
				End If

				' The UART-style serial is left empty on the LIN placeholder path.
				sProductionDataUART = ""


			Else

				' All other boxes: a failed read returns ERR_ID_DATA_READ at once, leaving value
				' as three empty strings.
				bProductionData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PRODUCTION_INFORMATION, oConnectedControlboxInfo.Controlbox.DeviceType)
				oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PRODUCTION_INFORMATION, bProductionData, iResultCodeLen, 1, CType(255, EXCPErrorPacketCode))

				If oError.IsError = False AndAlso iResultCodeLen >= 0 Then
					Dim oCBIDData As CBCommunicationDataElement.clsCBIDDataElement
					' A new clsCBIDData supplies the PRODUCTION_INFORMATION element. RawData must
					' be assigned before FormattedValue is read, because the formatted value is
					' taken from those bytes.
					oCBIDData = (New CBCommunicationDataElement.clsCBIDData(oConnectedControlboxInfo)).getControlboxIDDataElement(ECBIDData.PRODUCTION_INFORMATION)
					oCBIDData.RawData = bProductionData
					serienNummerLINXCP = oCBIDData.FormattedValue

					sProductionDataString = ""
					Try
						If Not bProductionData Is Nothing Then
							For i As Integer = 0 To bProductionData.Length - 1
								sProductionDataString = sProductionDataString & Format(bProductionData(i), "X2")
							Next
						End If
					Catch ex As Exception

					End Try
					' The same bytes are parsed a second time for the UART-style serial number.
					sProductionDataUART = clsCBIDData.parseProductionDataToSerialNumberUARTXCP(bProductionData, True)

				Else
					Return (enCommunicationErrors.ERR_ID_DATA_READ, oError)
				End If

			End If
			' The tuple order (formatted serial, UART serial, hex string) is what callers index
			' into.
			value = (serienNummerLINXCP, sProductionDataUART, sProductionDataString)
			Return result
		End Function

		''' <summary>
		''' Writes production data through the box's own WriteProductionData, using a temporary UART
		''' box if the box is uninitialized, and maps the detailed error code to
		''' enCommunicationErrors. Checksum and write codes map to ERR_ID_DATA_READ as the code
		''' stands. No Connect call is made before the write.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteProductionData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sDataString As String) As (enCommunicationErrors, SCommunicationError)

			Dim oError As New SCommunicationError
			Dim oIControlBox As Base.CB.IControlBox

			If oConnectedControlboxInfo.IsControlboxInitialized = False Then
				oIControlBox = New UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
			Else
				oIControlBox = oConnectedControlboxInfo.Controlbox
			End If

			oError = oIControlBox.WriteProductionData(sDataString)
			If oError.IsError = True Then

				Select Case oError.ErrorCode
					Case ECommunicationError.ERR_CHECKSUM_MISSING, ECommunicationError.ERR_CHECKSUM_STATIC_VALUES_NOT_EQUAL,
						ECommunicationError.ERR_ID_DATA_WRITE, ECommunicationError.ERR_FPGA_CHECKSUM_ERROR, ECommunicationError.ERR_IMAGE_WRONG_CHECKSUM
						Return (enCommunicationErrors.ERR_ID_DATA_READ, oError)

					Case ECommunicationError.ERR_IO_EXCEPTION_OCCURED
						Return (enCommunicationErrors.ERR_DEVICE_IO, oError)

					Case ECommunicationError.ERR_DATA_TO_WRITE_NOT_SET
						Return (enCommunicationErrors.ERR_FILEIO_NO_DATA_TO_WRITE, oError)

					Case ECommunicationError.ERR_IMAGE_WRONG_DATASIZE, ECommunicationError.ERR_IMAGE_DATASIZE_TOO_BIG
						Return (enCommunicationErrors.ERR_FILEIO_INVALID_DATA_SIZE, oError)

					Case ECommunicationError.ERR_WRITE_NOT_ALLOWED, ECommunicationError.ERR_WRITE_PROTECTED, ECommunicationError.ERR_DATA_LOCKED
						Return (enCommunicationErrors.ERR_ID_DATA_WRITE_PROTECTED, oError)

				End Select

				' Reached for any error code not listed in the Select above.
				Return (enCommunicationErrors.ERR_COMM_NOT_POSSIBLE, oError)
			Else
				Return (enCommunicationErrors.OK, oError)
			End If

		End Function

		''' <summary>
		''' Reads APP_VERSION into a zeroed buffer: byte 0 is Major, byte 1 is Minor, and bytes 2
		''' and 3 form the Build, low byte first. On failure the output is 0.0.0 and the code is
		''' ERR_FW_VERSION_READ.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadIDFWVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oFWVersion As Version) As (enCommunicationErrors, SCommunicationError)

			Dim oError As New SCommunicationError
			Dim iResultCodeLen As Integer = 0
			Dim bVersion() As Byte
			bVersion = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.APP_VERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
			Array.Clear(bVersion, 0, bVersion.Length)

			oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.APP_VERSION, bVersion, iResultCodeLen, 1, CType(255, EXCPErrorPacketCode))
			Try
				If oError.IsError = False AndAlso iResultCodeLen >= 0 Then
					' CInt comes before the shift because shifting a Byte masks the count to 0..7,
					' which would turn << 8 into no shift. Example: bytes {2, 5, &H34, &H12} give
					' 2.5.4660 (&H1234). A buffer shorter than four bytes throws, which the Catch
					' turns into 0.0.0 and ERR_IO_EXCEPTION_OCCURED.
					oFWVersion = New Version(bVersion(0), bVersion(1), (CInt(bVersion(3)) << 8) + bVersion(2)) 'Major, Minor, Build
				Else
					oFWVersion = New Version(0, 0, 0)      'Major, Minor, Build
				End If
			Catch ex As Exception
				oFWVersion = New Version(0, 0, 0)      'Major, Minor, Build 
				oError = New SCommunicationError(ECommunicationError.ERR_IO_EXCEPTION_OCCURED, ex)
			End Try

			If oError.IsError = True Then
				Return (enCommunicationErrors.ERR_FW_VERSION_READ, oError)
			Else
				Return (enCommunicationErrors.OK, oError)
			End If

		End Function

		''' <summary>
		''' Reads EE_IMAGE_CUSTOMER_ID as an Int32 into oBrandingEn, and also into
		''' oConnectedControlboxInfo.Branding when setToCB is True. After a failed first read it
		''' checks that the box is alive and retries. Failures are returned as ERR_FW_VERSION_READ,
		''' with the low-level error nested inside.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadBranding(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal setToCB As Boolean, ByRef oBrandingEn As ObjectData.enBranding) As (enCommunicationErrors, SCommunicationError)

			Dim oError As New SCommunicationError
			Dim iResultCodeLen As Integer = 0
			Dim bReadByteArray() As Byte

			' -1 marks a branding that was not read; it is left in place when the box is not
			' initialized.
			oBrandingEn = -1
			If oConnectedControlboxInfo.IsControlboxInitialized = False Then
				Return (enCommunicationErrors.ERR_UNSPECIFIED_ERROR, New SCommunicationError(ECommunicationError.ERR_CONTROLBOX_NOT_CORRECTLY_DETECTED))
			End If

			bReadByteArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.EE_IMAGE_CUSTOMER_ID, oConnectedControlboxInfo.Controlbox.DeviceType)
			Array.Clear(bReadByteArray, 0, bReadByteArray.Length)


			oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.EE_IMAGE_CUSTOMER_ID, bReadByteArray, iResultCodeLen, 1, CType(255, EXCPErrorPacketCode))

			If oError.IsError = False AndAlso iResultCodeLen >= 0 Then
				' The whole buffer is converted into one Int32, which is stored as the enBranding
				' value.
				oBrandingEn = clsConvert.convertByteArray2Int32(bReadByteArray, 0, bReadByteArray.Length, False)
				If setToCB = True Then oConnectedControlboxInfo.Branding = oBrandingEn

			Else

				'Communication may be disturbed so try again
				Dim oError2 As (enCommunicationErrors, SCommunicationError) = Me.CheckCBIsAlive(oConnectedControlboxInfo, False, Nothing)
				' A retry is only attempted when CheckCBIsAlive succeeds; otherwise the result is
				' CONTROLBOX_DETECTION_FAILED and, with setToCB, Branding becomes Unknown.
				If oError2.Item2.IsError = False Then
					' Up to three attempts (i = 0 to 2) with a 2 ms pause after each failure.
					' iResultCodeLen is reset each time so a length from an earlier attempt is not
					' checked.
					For i As Integer = 0 To 2
						iResultCodeLen = 0
						oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.EE_IMAGE_CUSTOMER_ID, bReadByteArray, iResultCodeLen, 1, CType(255, EXCPErrorPacketCode))
						If oError.IsError = False AndAlso iResultCodeLen >= 0 Then
							Exit For
						Else
							Thread.Sleep(2)
						End If
					Next

					If oError.IsError = False AndAlso iResultCodeLen >= 0 Then
						oBrandingEn = clsConvert.convertByteArray2Int32(bReadByteArray, 0, bReadByteArray.Length, False)
						If setToCB = True Then oConnectedControlboxInfo.Branding = oBrandingEn
					Else
						oBrandingEn = -1
						If setToCB = True Then    'The register is only set on the cb if not loadBranding was tried
							oConnectedControlboxInfo.Branding = enBranding.Unknown
						End If
						' The last low-level error is nested inside a CONTROLBOX_NOT_ALIVE error.
						Return (enCommunicationErrors.ERR_FW_VERSION_READ, New SCommunicationError(ECommunicationError.ERR_CONTROLBOX_NOT_ALIVE, oError))
					End If

				Else
					oBrandingEn = -1
					If setToCB = True Then    'The register is only set on the cb if not loadBranding was tried
						oConnectedControlboxInfo.Branding = enBranding.Unknown
					End If
					Return (enCommunicationErrors.ERR_FW_VERSION_READ, New SCommunicationError(ECommunicationError.ERR_CONTROLBOX_DETECTION_FAILED, oError))
				End If
			End If



			Return (enCommunicationErrors.OK, oError)

		End Function

		''' <summary>
		''' Not Synchronized itself, but it calls the Synchronized string overload with bIncludeCRC
		''' False. It builds SInternalProductInfo from the hex string only on success; otherwise the
		''' output stays a default SInternalProductInfo.
		''' </summary>
		Public Function ReadInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oInternalProductInfo As Communication.Base.DataTypes.SInternalProductInfo) As (enCommunicationErrors, SCommunicationError)
			Dim result As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
			Dim strInternalProductInfo As String = ""
			oInternalProductInfo = New SInternalProductInfo
			result = ReadInternalProductInfo(oConnectedControlboxInfo, False, strInternalProductInfo)
			If Not result.Item2.IsError Then
				oInternalProductInfo = New SInternalProductInfo(strInternalProductInfo)
			End If
			Return result
		End Function


		''' <summary>
		''' Requires an initialized box. The read only succeeds when the reported result-code length
		''' equals exactly the parser's expected length for INTERNAL_PRODUCT_INFO; a clean read of
		''' any other length becomes ERR_IMAGE_WRONG_DATASIZE.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function ReadInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bIncludeCRC As Boolean, ByRef strInternalProductInfo As String) As (enCommunicationErrors, SCommunicationError)

			Dim oError As New SCommunicationError
			Dim bVersion() As Byte
			Dim iResultCodeLen As Integer = 0
			Dim iExpectedResultCodeLen As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.INTERNAL_PRODUCT_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)

			strInternalProductInfo = ""
			If Not oConnectedControlboxInfo.IsControlboxInitialized Then
				Return (enCommunicationErrors.ERR_UNSPECIFIED_ERROR, New SCommunicationError(ECommunicationError.ERR_CONTROLBOX_NOT_CORRECTLY_DETECTED))
			End If

			bVersion = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.INTERNAL_PRODUCT_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
			Array.Clear(bVersion, 0, bVersion.Length)

			oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.INTERNAL_PRODUCT_INFO, bVersion, iResultCodeLen, 1, CType(255, EXCPErrorPacketCode))
			If oError.IsError = False AndAlso iResultCodeLen = iExpectedResultCodeLen Then
				Try
					Dim iMaxLen As Integer = 0
					' iMaxLen is the last index included. With CRC every byte is used; without it
					' the last two bytes are dropped. For example, a 10-byte buffer gives indices
					' 0 to 7, which is 16 hex characters.
					If bIncludeCRC Then
						iMaxLen = bVersion.Length - 1
					Else
						iMaxLen = bVersion.Length - 3     'Without CRC + RecordCheck
					End If
					For i As Integer = 0 To iMaxLen
						strInternalProductInfo = strInternalProductInfo & Format(bVersion(i), "X2")
					Next
					strInternalProductInfo = strInternalProductInfo.ToUpper
				Catch ex As Exception
					strInternalProductInfo = ""
					oError = New SCommunicationError(ECommunicationError.ERR_IO_EXCEPTION_OCCURED, ex)
				End Try
			ElseIf oError.IsError = False Then
				oError = New SCommunicationError(ECommunicationError.ERR_IMAGE_WRONG_DATASIZE)
			End If

			If oError.IsError = True Then
				Return (enCommunicationErrors.ERR_ODX_PRODUCT_INFO_READ, oError)
			Else
				Return (enCommunicationErrors.OK, oError)
			End If

		End Function

		''' <summary>
		''' Accepts exactly 16 hex digits in any case, converts each pair to a byte and passes the 8
		''' bytes to the byte overload. Empty, wrongly sized or non-hex input returns
		''' ERR_ID_DATA_CHECKSUM_NOT_EQUAL without touching the device.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strInternalProductInfo As String) As (enCommunicationErrors, SCommunicationError)
			If strInternalProductInfo <> "" Then
				Dim bvalid As Boolean = False
				Dim bArray() As Byte
				If strInternalProductInfo.Length = 16 Then
					bvalid = True
					For i As Integer = 0 To strInternalProductInfo.Length - 1
						' Both the digit set and the character are uppercased, so "a" and "A" both
						' pass.
						If Not "0123456789ABCDEF".ToUpper.Contains(CStr(strInternalProductInfo(i)).ToUpper) Then
							bvalid = False
						End If
						If bvalid = False Then Exit For
					Next
				Else
					Return (enCommunicationErrors.ERR_ID_DATA_CHECKSUM_NOT_EQUAL, New SCommunicationError(ECommunicationError.ERR_CHECKSUM_NOT_EQUAL))
				End If

				If bvalid = False Then
					Return (enCommunicationErrors.ERR_ID_DATA_CHECKSUM_NOT_EQUAL, New SCommunicationError(ECommunicationError.ERR_CHECKSUM_NOT_EQUAL))
				Else
					ReDim bArray(7)
					For i As Integer = 0 To 7
						' Val("&H" & pair) parses two hex digits, e.g. "7F" gives 127, and the
						' Double result is narrowed to Byte; FF (255) is the largest pair and
						' still fits.
						bArray(i) = Val("&H" & strInternalProductInfo.Substring(i * 2, 2))
					Next
					Return Me.WriteInternalProductInfo(oConnectedControlboxInfo, bArray)
				End If

			End If

			Return (enCommunicationErrors.ERR_ID_DATA_CHECKSUM_NOT_EQUAL, New SCommunicationError(ECommunicationError.ERR_CHECKSUM_NOT_EQUAL))

		End Function

		''' <summary>
		''' Requires exactly 8 bytes and uses a temporary UART box if the box is uninitialized. If
		''' Connect fails, it polls CheckCBIsAlive with 50 ms pauses before writing.
		''' </summary>
		<MethodImpl(MethodImplOptions.Synchronized)>
		Public Function WriteInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aInternalProductInfo() As Byte) As (enCommunicationErrors, SCommunicationError)

			Dim oError As New SCommunicationError
			Dim oIControlbox As Base.CB.IControlBox
			If oConnectedControlboxInfo.IsControlboxInitialized = False Then
				oIControlbox = New UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
			Else
				oIControlbox = oConnectedControlboxInfo.Controlbox
			End If

			If aInternalProductInfo Is Nothing Then
				Return (enCommunicationErrors.ERR_ID_DATA_CHECKSUM_NOT_EQUAL, New SCommunicationError(ECommunicationError.ERR_CHECKSUM_NOT_EQUAL))
			End If

			If aInternalProductInfo.Length <> 8 Then
				Return (enCommunicationErrors.ERR_ID_DATA_CHECKSUM_NOT_EQUAL, New SCommunicationError(ECommunicationError.ERR_CHECKSUM_NOT_EQUAL))
			End If

			oError = oIControlbox.Connect()

			If oError.IsError = True Then
				Dim n As Integer = 0
				' And does not short-circuit, so CheckCBIsAlive is also evaluated on the pass
				' where n has reached 3, giving up to four checks.
				While (n < 3) And (Me.CheckCBIsAlive(oConnectedControlboxInfo, False, Nothing).Item2.IsError = True)
					Thread.Sleep(50)
					n = n + 1
				End While
			End If
			' The write is attempted whether or not Connect or the alive checks succeeded; only
			' its own error decides ERR_ID_DATA_WRITE.
			oError = oIControlbox.WriteInternalProductInfo(aInternalProductInfo)
			If oError.IsError = True Then
				Return (enCommunicationErrors.ERR_ID_DATA_WRITE, oError)
			Else
				Return (enCommunicationErrors.OK, oError)
			End If

		End Function

#End Region

#End Region

	End Class
End Namespace
