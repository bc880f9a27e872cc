' Turns raw byte blocks read from a device into readable multi-line text: BLE advertising
' parameters, an external device list, handset menu levels, memory erase counters, a network node
' ID, an application info block header, and a 16-byte production record rendered as a serial
' number. Each parser reads fields at fixed offsets, usually after checking a leading header-size
' or version field and the array length. When the layout does not fit, most parsers return a hex
' dump of the bytes. Any exception inside a parser is caught and turned into a full hex dump, so
' callers always get a string back. The parsers share no state.
Option Strict On
Option Explicit On
Option Infer Off

Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.BL.DataTypes
Imports GarroVik.Communication.CBBuiltInDiagnostocs.DataTypes
Imports GarroVik.Communication.UART.Accessory.DataTypes
Imports GarroVik.Communication.UART.XCP.DataTypes
Imports GarroVik.FlashTool.DataTypes
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities

Namespace CBCommunicationDataElement
Partial Public Class clsCBIDData
	Inherits clsCBIDDataAbstract

	''' <summary>
	''' Layout: byte 0 is the header size and must be at least 4, byte 1 is the version (only 0 is
	''' decoded), and bytes 2 and 3 are advertisement counts. Fixed 18-byte parameter sets follow
	''' from offset 4.
	''' </summary>
	Public Shared Function parseBLEParameterInfo(ByVal btar() As Byte) As String
		Dim str As String = ""
		Try
			Dim methodExecuted As Boolean = False

			'' parse version
			If clsConvert.convertByteArray2Int(btar, 0, 1, False) >= 4 Then
				If btar.Length >= (4) Then
					Dim iVersion As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 1, 1, False))
					If iVersion = 0 Then
						Dim iNumberOfAdvertisement As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 2, 1, False))
						Dim iNumberOfActiveAdvertisement As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 3, 1, False))
						' Any tail shorter than 18 bytes is dropped. For example, a 41-byte array
						' gives (41 - 4) \ 18 = 2 sets, starting at offsets 4 and 22.
						Dim iNumberOfParameterSets As Integer = (btar.Length - 4) \ 18
						str = str & "Version: " & iVersion.ToString
						For i As Integer = 0 To iNumberOfParameterSets - 1

							''Parse Parameters V0
							Dim iStartIndex As Integer = 4 + (i * 18)
							If btar.Length >= (iStartIndex + 18) Then
								Dim strAdvName As String = ""
								' Bytes 0 to 11 of the set each become one character by code
								' point. Padding or zero bytes are kept in the name as they are.
								For j As Integer = 0 To 11
									strAdvName &= System.Convert.ToChar(btar(iStartIndex + j)).ToString
								Next
								str &= vbCrLf & "Advertising Name: " & strAdvName

								Dim strPairKey As String = ""
								' Bytes 12 to 14 of the set hold the pairing key, converted one
								' character per byte the same way as the name.
								For j As Integer = 0 To 2
									strPairKey &= System.Convert.ToChar(btar(iStartIndex + 12 + j)).ToString
								Next
								str &= vbCrLf & "Pairing Key: " & strPairKey

								' Bytes 15, 16 and 17 of the set are single-byte step counts. They
								' are printed raw, and the labels give the step unit rather than
								' scaling the value.
								Dim iActiveAdvDuration As Integer = CInt(clsConvert.convertByteArray2UInt(btar, iStartIndex + 12 + 3, 1, False))
								Dim iFastAdvInterval As Integer = CInt(clsConvert.convertByteArray2UInt(btar, iStartIndex + 12 + 3 + 1, 1, False))
								Dim iSlowAdvInterval As Integer = CInt(clsConvert.convertByteArray2UInt(btar, iStartIndex + 12 + 3 + 1 + 1, 1, False))

								str &= vbCrLf & "Fast Adv. Duration steps 10s: " & iActiveAdvDuration.ToString
								str &= vbCrLf & "Fast Adv. Interval steps 10ms: " & iFastAdvInterval.ToString
								str &= vbCrLf & "Slow Adv. Interval steps 40ms: " & iSlowAdvInterval.ToString

							Else
								str &= "- something went wrong -" & vbCrLf
								For z As Integer = 0 To btar.Length - 1
									str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
								Next
							End If

						Next

						' Set once the version 0 path has run, even when zero parameter sets fit.
						' In that case the output is only the version line.
						methodExecuted = True
					End If
				End If
			End If


			' Reached when the header size is below 4, the array is shorter than 4 bytes, or the
			' version is not 0. The dump starts at index 2, skipping the header size and version.
			' Because z starts at 2, every byte gets a leading space.
			If methodExecuted = False Then
				str = String.Format(vbNewLine & "- NOT SUPPORTED STRUCTURE -" & vbCrLf)
				For z As Integer = 2 To btar.Length - 1
					str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
				Next
			End If
		Catch ex As Exception
			' The Catch discards any partial text and dumps the whole array from index 0.
			str = "HEX: "
			For z As Integer = 0 To btar.Length - 1
				str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
			Next
		End Try

		Return str
	End Function
	''' <summary>
	''' Layout: byte 0 is the header size (at least 2), byte 1 is the device count, then 12 bytes
	''' per device from offset 2. The array length is not compared with the count. A short array
	''' makes a byte index throw, and the Catch then returns the hex dump.
	''' </summary>
	Private Function parseExternalDeviceList(ByVal btar() As Byte) As String
		Dim str As String = ""
		Try
			Dim methodExecuted As Boolean = False

			'' parse version
			If clsConvert.convertByteArray2Int(btar, 0, 1, False) >= 2 Then
				If btar.Length >= (2) Then
					Dim iNumberOfExtDevices As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 1, 1, False))
					' A count of 0 gives an empty array and skips the loop. The result is then an
					' empty string with methodExecuted set.
					Dim arr_sExtDeviceItem(iNumberOfExtDevices - 1) As SExtDeviceItem
					For i As Integer = 0 To iNumberOfExtDevices - 1
						''parse device item
						str &= "Device No." & i.ToString
						' Device i starts at 2 + i * 12. For example, device 1 occupies bytes 14
						' to 25.
						Dim indexstart As Integer = 2 + i * 12
						Dim ProductType As EProductType = CType(clsConvert.convertByteArray2Int(btar, indexstart, 2, False), EProductType)
						' Major and minor come from single bytes at +2 and +3. Build and revision
						' are 16-bit values assembled low byte first. For example, 0x34 at +4 and
						' 0x12 at +5 give build 0x1234 = 4660.
						Dim HWinfo As New Version(btar(indexstart + 2), btar(indexstart + 3), (CInt(btar(indexstart + 5)) << 8) + btar(indexstart + 4), (CInt(btar(indexstart + 7)) << 8) + btar(indexstart + 6))
						' The software version has three parts: major at +8, minor at +9, and
						' build from +10 (low byte) and +11 (high byte).
						Dim SWinfo As New Version(btar(indexstart + 8), btar(indexstart + 9), (CInt(btar(indexstart + 11)) << 8) + btar(indexstart + 10))

						arr_sExtDeviceItem(i) = New SExtDeviceItem(ProductType, HWinfo, SWinfo)
						str &= vbNewLine & arr_sExtDeviceItem(i).ToString
					Next
					methodExecuted = True
				End If
			End If


			If methodExecuted = False Then
				str = String.Format(vbNewLine & "- NOT SUPPORTED STRUCTURE -" & vbCrLf)
				For z As Integer = 2 To btar.Length - 1
					str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
				Next
			End If
		Catch ex As Exception
			str = "HEX: "
			For z As Integer = 0 To btar.Length - 1
				str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
			Next
		End Try

		Return str
	End Function
	''' <summary>
	''' Layout: byte 0 is the header size, byte 1 is the number of menu levels, and byte 2 is the
	''' characters per line. Each level then takes (characters + 7) \ 8 bytes, starting at offset 3.
	''' </summary>
	Private Function parseHandsetMenuConfiguration(ByVal btar() As Byte) As String
		Dim str As String = ""
		Try
			Dim methodExecuted As Boolean = False

			'' parse version
			Dim headerSize As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 0, 1, False))
			If headerSize >= 3 AndAlso btar.Length >= 3 Then
				Dim iMenuLevelAmount As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 1, 1, False))
				Dim iCharPerLine As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 2, 1, False))
				' The \ operator is integer division, so each level takes whole bytes.
				Dim iNumberOfMenuItems As Integer = CInt(iMenuLevelAmount * ((iCharPerLine + 7) \ 8))

				' With 0 levels this is an empty array. The loop below does nothing, leaving only
				' the "Menu Levels: 0" line.
				Dim arr_sMenuItems(iMenuLevelAmount - 1) As SMenuItems

				' Both the header size and the real length must cover every level. For example, 3
				' levels at 20 characters need 3 * 3 = 9 bytes, so both must be at least 12.
				If headerSize >= 3 + iNumberOfMenuItems AndAlso btar.Length >= 3 + iNumberOfMenuItems Then
					str = "Menu Levels: " & iMenuLevelAmount & vbCrLf
					For i As Integer = 0 To iMenuLevelAmount - 1
						''parse menu item
						arr_sMenuItems(i) = New SMenuItems(btar.Skip(3 + i * ((iCharPerLine + 7) \ 8)).Take((iCharPerLine + 7) \ 8).ToArray)
						str &= "Level " & i + 1 & ":" & vbCrLf & arr_sMenuItems(i).ToString
						' A line break goes between levels but not after the last one.
						If i < iMenuLevelAmount - 1 Then
							str &= vbCrLf
						End If
					Next
					methodExecuted = True
				End If
			End If


			If methodExecuted = False Then
				str = String.Format(vbNewLine & "- NOT SUPPORTED STRUCTURE -" & vbCrLf)
				For z As Integer = 2 To btar.Length - 1
					str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
				Next
			End If
		Catch ex As Exception
			str = "HEX: "
			For z As Integer = 0 To btar.Length - 1
				str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
			Next
		End Try

		Return str
	End Function
	''' <summary>
	''' Bytes 0 and 1 give the structure length and bytes 2 and 3 the version. The version selects
	''' the counter layout, and both the length field and the real array length must reach the
	''' layout's size.
	''' </summary>
	Private Function parseMemoryDiagnosticsNonVolatile(ByVal btar() As Byte) As String
		Dim str As String = ""
		Try
			'' parse version
			Dim length As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 0, 2, False)) 'first two Bytes are structure length
			Dim version As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 2, 2, False)) 'next two Bytes are version number (index 0 then 1)

			str &= "Version: " & version.ToString

			If version = 0 Then
				If length >= 8 AndAlso btar.Length >= 8 Then
					'there are 2 byte value in structure
					'next two Bytes are EEPROM Emulation Erase Counter
					Dim iEEPROMEmulationEraseCounter As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 4, 2, False))
					str &= String.Format(vbCrLf & "EEPROM Emulation Erase Counter: " & Space(1) & iEEPROMEmulationEraseCounter.ToString)
					'next two Bytes are Factory/Application Data Erase Counter (calibration data, see: CalService)
					Dim iFactoryAppDataEraseCounter As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 6, 2, False))
					str &= String.Format(vbCrLf & "Factory/Application Data Erase Counter: " & Space(1) & iFactoryAppDataEraseCounter.ToString)
				Else
					' For a short version 0 block, the hex text is appended right after the
					' "Version: n" line, with no line break in between.
					str &= "HEX: "
					For z As Integer = 0 To btar.Length - 1
						str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
					Next
				End If

			ElseIf version = 1 Then
				If length >= 20 AndAlso btar.Length >= 20 Then
					''structure changed DCMP-6059
					''actual Length = 20 Bytes (old+new)
					For i As Integer = 1 To 2
						' The two factory counters are 16-bit values at offsets 4 and 6.
						Dim iFactParamImageEraseCounter As Integer = CInt(clsConvert.convertByteArray2UInt(btar, (4 + ((i - 1) * 2)), 2, False))
						str &= String.Format(vbCrLf & "Fact Param Image Erase Counter (P:" & i.ToString & "): " & Space(1) & iFactParamImageEraseCounter.ToString)
					Next
					For i As Integer = 1 To 5
						' The five user counters sit at offsets 8, 10, 12, 14 and 16, so the last
						' one ends at byte 17.
						Dim iUserParamImageEraseCounter As Integer = CInt(clsConvert.convertByteArray2UInt(btar, (8 + ((i - 1) * 2)), 2, False))
						str &= String.Format(vbCrLf & "User Param Image Erase Counter (P:" & i.ToString & "): " & Space(1) & iUserParamImageEraseCounter.ToString)
					Next
					' Bytes 18 and 19 complete the 20 bytes required by the length check above.
					Dim iNACNADErase1TEraseCounter As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 18, 2, False))
					str &= String.Format(vbCrLf & "NAC/NAD/1T Erase Counter: " & Space(1) & iNACNADErase1TEraseCounter.ToString)
					' This reads 4 bytes at offset 20, so it is shown only when the array has 24 bytes.
					If btar.Length >= 24 Then
						Dim iDataFlashEraseCounter As UInteger = clsConvert.convertByteArray2UInt32(btar, 20, 4, False)
						str &= String.Format(vbCrLf & "Data Flash Erase Counter (Wear Leveling): " & Space(1) & iDataFlashEraseCounter.ToString)
					End If
				Else
					str &= "HEX: "
					For z As Integer = 0 To btar.Length - 1
						str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
					Next
				End If
			Else
				' An unknown version replaces the "Version" text built so far. The dump starts at
				' index 4, after the length and version fields.
				str = String.Format(vbNewLine & "- NOT SUPPORTED VERSION -" & vbCrLf)
				str &= "Version: " & version.ToString & vbCrLf
				For z As Integer = 4 To btar.Length - 1
					str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
				Next
			End If
		Catch ex As Exception
			str = "HEX: "
			For z As Integer = 0 To btar.Length - 1
				str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
			Next
		End Try

		Return str
	End Function
	''' <summary>
	''' Layout: bytes 0 and 1 are the header size, bytes 2 and 3 are the unique ID length in bits,
	''' bytes 4 to 7 are the serial, bytes 8 to 11 are the hash, byte 12 is the serial type, and the
	''' unique ID starts at byte 16. The serial is read before any length check, so an array shorter
	''' than 8 bytes ends in the Catch.
	''' </summary>
	Private Function parseNetworkNodeID(ByVal btar() As Byte) As String
		Dim str As String = ""
		Try
			'' parse version
			Dim headerSize As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 0, 2, False))
			Dim iUniqueIDLength As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 2, 2, False))
			Dim iNetworkSerial As UInteger = clsConvert.convertByteArray2UInt(btar, 4, 4, False)
			str = String.Format("Network Serial: " & Space(10) & iNetworkSerial.ToString)
			Dim iNetworkSerialType As Integer = 0
			' The type line is appended before the hash line, even though its byte comes after the
			' hash in the block.
			If headerSize >= 13 AndAlso btar.Length >= 13 Then
				iNetworkSerialType = CInt(btar(12))
				str &= String.Format(vbCrLf & "Network Serial Type: " & Space(1) & CType(iNetworkSerialType, ENetworkNumberTypes).ToString)
			End If
			Dim iUniqueIDHash As UInteger = 0
			If headerSize >= 12 AndAlso btar.Length >= 12 Then
				iUniqueIDHash = clsConvert.convertByteArray2UInt(btar, 8, 4, False)
				str &= String.Format(vbCrLf & "Unique ID Hash: " & Space(8) & iUniqueIDHash.ToString)
			End If

			' The ID length is rounded up to whole bytes. For example, 50 bits give Ceiling(6.25)
			' = 7, so both the header size and the array length must be at least 23.
			If headerSize >= 16 + Math.Ceiling(iUniqueIDLength / 8) AndAlso btar.Length >= 16 + Math.Ceiling(iUniqueIDLength / 8) Then

				' The buffer covers every byte after offset 16, with a minimum of 8. For example,
				' a 23-byte array gives 7 bytes, raised to 8, and the last one stays 0.
				Dim btarUniqueID(Math.Max(btar.Length - 16, 8) - 1) As Byte
				For j As Integer = 16 To btar.Length - 1
					Dim pos As Integer = j - 16
					' k is the number of ID bits that fall in this byte, clamped to 0 to 8. With
					' 50 bits, positions 0 to 5 get 8, position 6 gets 50 - 48 = 2, and later
					' positions get 0 because the remainder is negative.
					Dim k As Integer = CInt(IIf(iUniqueIDLength - (pos * 8) > 8, 8, IIf(iUniqueIDLength - (pos * 8) >= 0, iUniqueIDLength - (pos * 8), 0)))
					If k = 0 Then
						btarUniqueID(pos) = 0
					ElseIf k = 8 Then
						btarUniqueID(pos) = btar(j)
					Else
						' The mask keeps the low k bits. For example, k = 2 masks with 2^2 - 1 =
						' 3.
						btarUniqueID(pos) = CByte(btar(j) And CLng(Math.Pow(2, k) - 1))
					End If
				Next

				Dim strUniqueID As String = "Unique ID: " & Space(17)
				Dim strUniqueIDHex As String = ""
				' IDs longer than 64 bits are shown as hex. For example, 72 bits print Ceiling(9)
				' = 9 bytes.
				If iUniqueIDLength <= 64 Then
					' An ID of 64 bits or fewer is read as 8 bytes; the buffer holds at least 8
					' bytes, and those beyond the input stay 0.
					Dim iUniqueID_Number As ULong = clsConvert.convertByteArray2UInt64(btarUniqueID, 0, 8, False)
					strUniqueID &= iUniqueID_Number.ToString
				Else
					For i As Integer = 0 To CInt(Math.Ceiling(iUniqueIDLength / 8)) - 1
						strUniqueIDHex &= CStr(IIf(i > 0, " ", "")) & Format(btarUniqueID(i), "X2")
					Next
					strUniqueID &= strUniqueIDHex
				End If
				str &= String.Format(vbCrLf & strUniqueID)

			End If
		Catch ex As Exception
			str = "HEX: "
			For z As Integer = 0 To btar.Length - 1
				str &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
			Next
		End Try

		Return String.Format(str)
	End Function
	''' <summary>
	''' Needs at least 9 bytes; shorter input returns the hex dump at once. Only bytes 2, 3 and 5 to
	''' 9 are read, so bytes 0, 1 and 4 do not affect the output.
	''' </summary>
	Private Function parseAppInfoBlockHintID(ByVal btar() As Byte) As String
		Dim result As String = ""
		Dim strResult As String = ""
		Dim endianness As String = ""
		Try
			''at least 9 bytes expected
			If btar.Length < 9 Then
				strResult = "HEX: "
				For z As Integer = 0 To btar.Length - 1
					strResult &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
				Next
				result = strResult
				Return result
			End If

			Dim ch As String = String.Format("AppHeaderRev: " & Space(2) & btar(2).ToString)

			Dim strTemp As String = ""
			' Byte 3 is a flag byte: bit 0 marks the magic number as valid, and bit 1 set means
			' little-endian. For example, 0x03 gives True and LE, while 0x01 gives True and BE.
			Dim MagicNumValid As Boolean = CBool((btar(3) And 1) <> 0)
			If (btar(3) And 2) <> 0 Then
				endianness = "LE"
			Else
				endianness = "BE"
			End If
			strTemp &= String.Format(vbCrLf & "MagicNum valid: " & Space(1) & MagicNumValid.ToString) &
				String.Format(vbCrLf & "Endianness: " & Space(9) & endianness.ToString)

			Dim iMCUType As Integer = btar(5)
			Dim vMCUType As EMCUFamilyType = CType(iMCUType, EMCUFamilyType)
			Dim strMCUFamilyType As String = "NOT DEFINED: " & iMCUType.ToString
			' Codes outside the enum are shown as "NOT DEFINED: n" instead of the bare number that
			' a plain ToString would give.
			If System.Enum.IsDefined(GetType(EMCUFamilyType), iMCUType) Then
				strMCUFamilyType = vMCUType.ToString
			End If

			' The group is a 16-bit value with its low byte at 6. For example, 0x01 at 6 and 0x02
			' at 7 give 0x0201 = 513.
			Dim iMCUGroup As Integer = (CInt(btar(7)) << 8) + btar(6)
			Dim vMCUGroup As EMCUGroup = CType(iMCUGroup, EMCUGroup)
			Dim strMCUGroup As String = "NOT DEFINED: " & iMCUGroup.ToString
			If System.Enum.IsDefined(GetType(EMCUGroup), iMCUGroup) Then
				strMCUGroup = vMCUGroup.ToString
			End If

			' The model is read the same way from bytes 8 (low) and 9 (high).
			Dim iMCUModel As Integer = (CInt(btar(9)) << 8) + btar(8)
			Dim vMCUModel As EMCUModel = CType(iMCUModel, EMCUModel)
			Dim strMCUModel As String = "NOT DEFINED: " & iMCUModel.ToString
			If System.Enum.IsDefined(GetType(EMCUModel), iMCUModel) Then
				strMCUModel = vMCUModel.ToString
			End If
			Dim strMCUType As String = String.Format(vbCrLf & "MCUType: " & Space(11) & strMCUFamilyType)
			Dim strMCUGroupLine As String = String.Format(vbCrLf & "MCUGroup: " & Space(10) & strMCUGroup)
			Dim strMCUModelLine As String = String.Format(vbCrLf & "MCUModel: " & Space(10) & strMCUModel)

			result = ch & strTemp & strMCUType & strMCUGroupLine & strMCUModelLine
		Catch ex As Exception
			result = "HEX: "

			For z As Integer = 0 To btar.Length - 1
				result &= CStr(IIf(z > 0, " ", "")) & Format(btar(z), "X2")
			Next
		End Try

		Return result
	End Function

	''' <summary>
	''' Builds a fixed-width serial number string from a 16-byte production record. The hex text is
	''' built up front, one leading space per byte, so every rejected input can return it when
	''' bHexFallback is True. It returns an empty string when bHexFallback is False.
	''' </summary>
	Protected Friend Overloads Shared Function parseProductionDataToSerialNumberUARTXCP(ByVal btar() As Byte, Optional ByVal bHexFallback As Boolean = True) As String
		Dim result As String = ""
		Dim strHex As String = ""

		For z As Integer = 0 To btar.Length - 1
			strHex &= " " & Format(btar(z), "X2")
		Next


#Region "parse version"
		' Any length other than exactly 16 is rejected before the version byte is read.
		If btar.Length <> 16 Then
			If bHexFallback Then
				result = strHex
			End If
			Return result
		End If

#If PRODUCTION_DATA_LAYOUT Then
		' Byte 15, the last byte, selects the layout. This block is compiled only when
		' PRODUCTION_DATA_LAYOUT is defined.
		Dim iVersion As enProductionDataStructureVersion = CType(btar(15), enProductionDataStructureVersion)

		Select Case iVersion
			Case enProductionDataStructureVersion.NEW_EEPROM_STRUCTURE, enProductionDataStructureVersion.OLD_EEPROM_STRUCTURE
				Dim iDay As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 0, 2, False))
				Dim iSerial As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 2, 3, False))
				Dim iCustomerCode As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 5, 1, False))
				Dim iSupplier As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 6, 3, False))
				Dim iYear As Integer = CInt(btar(9))
				Dim iProductionRev As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 10, 2, False))
				Dim iProductionDay As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 12, 2, False))
				Dim iProductionLine As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 14, 2, False))

				' The byte at offset 9 chooses a five-character prefix. Any value not listed keeps
				' "XXXXX".
				Dim strCompany As String = "XXXXX"
				Select Case iYear
					Case 14 : strCompany = "36947"
					Case 24 : strCompany = "46947"
					Case 12 : strCompany = "36832"
					Case 22 : strCompany = "46832"
				End Select

				Dim prodLine As String = "XX"

				Dim productionDay As String = "XX"

				Dim strYear As String = "X"

				' Each field is cut to its last n characters and then left-padded with zeros,
				' giving 5 + 2 + 2 + 1 + 6 = 16 characters. For example, serial 1234 becomes
				' "001234", and a 7-digit serial keeps only its last 6 digits.
				result = String.Format("{0}{1}{2}{3}{4}", _
										Microsoft.VisualBasic.Right(strCompany.Trim, 5).PadLeft(5, CChar("0")), _
										Microsoft.VisualBasic.Right(prodLine.Trim, 2).PadLeft(2, CChar("0")), _
										Microsoft.VisualBasic.Right(productionDay.Trim, 2).PadLeft(2, CChar("0")), _
										Microsoft.VisualBasic.Right(strYear.Trim, 1).PadLeft(1, CChar("0")), _
										Microsoft.VisualBasic.Right(iSerial.ToString.Trim, 6).PadLeft(6, CChar("0")))


			Case enProductionDataStructureVersion.EMS_STRUCTURE_V1, enProductionDataStructureVersion.EMS_STRUCTURE_V2
				Dim EMSNumber As enProductionDataEMSNumber = CType(btar(0), enProductionDataEMSNumber)
				Dim iPesProcessProtocol As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 1, 2, False))
				Dim iProductionLine As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 3, 3, False))
				Dim iProductionDay As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 6, 1, False))
				Dim iSupplier As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 7, 1, False))
				Dim iYear As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 8, 1, False))
				Dim iProductionModule As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 9, 2, False))

				Dim iCustomerCode As Integer = CInt(clsConvert.convertByteArray2UInt(btar, 14, 1, False))

				Dim productionDayLen As Integer = CInt(IIf(iVersion = enProductionDataStructureVersion.NEW_EEPROM_STRUCTURE, 1, 2))

				result = String.Format("{0}{1}{2}{3}{4}{5}", _
										Microsoft.VisualBasic.Right(CInt(EMSNumber).ToString.Trim, 2).PadLeft(2, CChar("0")), _
										Microsoft.VisualBasic.Right(iProductionLine.ToString.Trim, 5).PadLeft(5, CChar("0")), _
										Microsoft.VisualBasic.Right(iProductionDay.ToString.Trim, productionDayLen), _
										Microsoft.VisualBasic.Right(iSupplier.ToString.Trim, 2).PadLeft(2, CChar("0")), _
										Microsoft.VisualBasic.Right(iYear.ToString.Trim, 1), _
										Microsoft.VisualBasic.Right(iProductionModule.ToString.Trim, 5).PadLeft(5, CChar("0")))

			' An unrecognised version byte is handled like a wrong length: it returns the hex text
			' or an empty string.
			Case Else
				If bHexFallback Then
					result = strHex
				End If
				Return result
		End Select
#Else
		' The codes of the structure versions (byte 15) and EMS numbers are held by no file of the repo,
		' so every block takes the path of an unknown version.
		If bHexFallback Then
			result = strHex
		End If
		Return result
#End If
#End Region

		' Reached only after one of the two decoded layouts has filled in result.
		Return result
	End Function
End Class
End Namespace
