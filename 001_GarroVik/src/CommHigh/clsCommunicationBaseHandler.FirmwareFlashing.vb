' Loads firmware images into flasher objects held in CommunicationHelper.Flasher and drives each
' flasher to program the connected device. The load functions pick a parser (Intel hex,
' LOGIClinkHexFileParser, or SolleDex for zipped image XML) and parse every input. The list-based
' loaders publish the new flasher list only when every file succeeds, while the single-input
' variants replace the list before parsing. The public flashFirmware reorders the list, wakes the
' device for each flasher, flashes in order, translates flasher error codes into
' enCommunicationErrors and reinitialises the connection. Query members and saveFlashImageToHDD
' read the list afterwards, several of them only at index 0, so loading must come before flashing
' or querying.
Option Explicit On
Option Strict On

Imports System.IO

Imports GarroVik.Communication
Imports GarroVik.Communication.Accessory.Base
Imports GarroVik.Communication.Accessory.LOGIClink
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.UnInterRuptTrafficHandler
Imports GarroVik.Communication.Wrapper
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.FlashTool
Imports GarroVik.FlashTool.DataTypes
Imports GarroVik.FlashTool.Parser
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Tools
Imports GarroVik.Tools.Serial
Imports GarroVik.Tools.SystemOperations
Imports GarroVik.Tools.Utilities

Namespace CommHigh

	Partial Public MustInherit Class clsCommunicationBaseHandler
		Implements IDisposable

#Region "Functions-Public"
#Region "flashFirmwareMethods"
		''' <summary>
		''' Reorders the flasher list so flashers whose LOGIClinkHexFileParser header reports a USB
		''' device interface come first, followed by all other flashers in their original relative
		''' order. The loop only runs when the first flasher has a loaded image; otherwise the list
		''' is replaced by an empty one, so callers invoke this only after that check. Example:
		''' [Intel, USB bin, serial bin] becomes [USB bin, Intel, serial bin].
		''' </summary>
		Private Sub sortFlasher()
			Dim lstSortedFlasher As New List(Of IFlasher)
			Dim lstControlbox As New List(Of IFlasher)
			Dim iCount As Int32

			If Me.IsFlashImageFileLoaded Then
				iCount = 0
				For Each oFlasher As IFlasher In Me.CommunicationHelper.Flasher
					' Other parser types (Intel hex, SolleDex) are not inspected for an interface,
					' so they always go to the second group.
					If TypeOf oFlasher.FlashImageParser Is LOGIClinkHexFileParser Then
						If (DirectCast(oFlasher.FlashImageParser, LOGIClinkHexFileParser).LOGIClinkAppHeader.DeviceInterface = EInterface.USB) Then
							lstSortedFlasher.Add(oFlasher)
						Else
							lstControlbox.Add(oFlasher)
						End If
					Else
						lstControlbox.Add(oFlasher)
					End If
					iCount += 1
				Next
			End If
			' Concatenation keeps each group's order stable, and CommunicationHelper.Flasher is
			' replaced with the new list rather than sorted in place.
			lstSortedFlasher.AddRange(lstControlbox)
			CommunicationHelper.Flasher = lstSortedFlasher
		End Sub

		''' <summary>
		''' Flashes the loaded firmware for every connected device
		''' </summary>
		Protected Function flashFirmware(Optional ByVal bReconnectAfterFlash As Boolean = False, Optional ByVal bDetectAndWakeUpDevice As Boolean = True,
									   Optional bFlashImageDeviceAutoDetect As Boolean = False, Optional bBootloaderFlashing As Boolean = False) As enCommunicationErrors

			' Zero is the success value; when no image is loaded the loop is skipped and zero is
			' returned.
			Dim iComError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim intFlasherListIDX As Int32 = 0

			If Me.IsFlashImageFileLoaded Then
				' Sorting replaces the list before the For Each starts, so the loop enumerates the
				' sorted list and intFlasherListIDX matches each flasher's position in it.
				Call sortFlasher()

				For Each oFlasher As IFlasher In Me.CommunicationHelper.Flasher

					Dim enControledDeviceClass As EDeviceClasses = CType(0, EDeviceClasses)

					' When bDetectAndWakeUpDevice is False, no initControlbox call is made and a
					' zero device class is passed on to the private flashFirmware.
					If bDetectAndWakeUpDevice Then

						' Auto-detect lets the loaded image declare which device classes it
						' targets; otherwise the class comes from the port type, e.g. a serial
						' port yields LOGIClink while USB, Bluetooth and dongle ports yield a
						' combined flag of three classes.
						If bFlashImageDeviceAutoDetect AndAlso Me.IsFlashImageFileLoaded Then
							enControledDeviceClass = Me.CommunicationHelper.Flasher(intFlasherListIDX).FlashImageParser.getSupportedDeviceClasses()
						Else
							Select Case Me.PortType
								Case EPortType._SerialPort
									enControledDeviceClass = EDeviceClasses.LOGIClink

								Case EPortType._USB, EPortType._Bluetooth, EPortType._Dongle, EPortType.Wireless_Dongle
									enControledDeviceClass = CType(EDeviceClasses.CBRegelung Or EDeviceClasses.LOGItrace Or EDeviceClasses.LOGIWheel, EDeviceClasses)

								Case EPortType._TCPClient
									enControledDeviceClass = EDeviceClasses.Sensotec
								Case EPortType._Bluetooth_BLE
									enControledDeviceClass = DirectCast((EDeviceClasses.CBRegelung), EDeviceClasses)
								Case Else
									enControledDeviceClass = DirectCast((EDeviceClasses.CBRegelung), EDeviceClasses)
							End Select
						End If

						' Initialisation runs before each flasher, not once for the whole run,
						' using the class chosen for that flasher.
						initControlbox(False, enControledDeviceClass, False)
					End If

					' Every flasher uses FirstConnectedControlboxInfo, so all of them target the
					' same connection record; the first nonzero result aborts the remaining
					' flashers and is returned.
					iComError = flashFirmware(Me.FirstConnectedControlboxInfo, intFlasherListIDX, bReconnectAfterFlash,
															   enControledDeviceClass, bFlashImageDeviceAutoDetect, bBootloaderFlashing)
					If iComError <> CType(0, enCommunicationErrors) Then
						Return iComError
					End If

					intFlasherListIDX += 1
				Next
			End If
			Return iComError
		End Function
		''' <summary>
		''' Flashes a device
		''' </summary>
		Private Function flashFirmware(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, iIndex As Int32, Optional ByVal bReconnectAfterFlash As Boolean = False, Optional ByVal oDeviceClass As EDeviceClasses = CType(0, EDeviceClasses),
									   Optional bFlashImageDeviceAutoDetect As Boolean = False, Optional bBootloaderFlashing As Boolean = False) As enCommunicationErrors
			' Flashes the flasher at iIndex and returns an enCommunicationErrors value; the
			' flasher receives the bootloader flag and the current CBCommunicationObject before
			' any check is made.
			Dim iComError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim iInternComError As ECommunicationError


			' IsFlashImageFileLoaded(iIndex) guarantees a non-null parser inside this block, so
			' the null-conditional image-type checks below always evaluate.
			If IsFlashImageFileLoaded(iIndex) Then
				Me.CommunicationHelper.Flasher(iIndex).BootloaderUpdater = bBootloaderFlashing
				Me.CommunicationHelper.Flasher(iIndex).CBCommunicationObject = CBCommunicationObject

				'Check if parser supports assigned device
				If (Me.CommunicationHelper.Flasher(iIndex).FlashImageParser?.getAvailableFlashImageTypes = SolleDex.EFlashImageType.Unknown) Then
					'This is a valid case where the JOS file is cut off by customers manually because it is too big for their codecheck tools
					'If a parser is a SolleDex and imagetype is none
				ElseIf (bBootloaderFlashing AndAlso (Me.CommunicationHelper.Flasher(iIndex).FlashImageParser?.getAvailableFlashImageTypes.HasFlag(SolleDex.EFlashImageType.Bootloader) = False)) Then
					' A bootloader flash needs the Bootloader flag among the image types and an
					' application flash needs the APPLICATION flag; either mismatch returns -184
					' without touching the device.
					Return CType(-184L, enCommunicationErrors)
				ElseIf Not bBootloaderFlashing AndAlso (Me.CommunicationHelper.Flasher(iIndex).FlashImageParser?.getAvailableFlashImageTypes.HasFlag(SolleDex.EFlashImageType.APPLICATION) = False) Then
					Return CType(-184L, enCommunicationErrors)
				End If

				' If no communication object exists yet, the port is opened with a zero device
				' class and the new object is handed to this flasher, replacing the Nothing
				' assigned above.
				If CBCommunicationObject Is Nothing Then
					Call Me.initControlboxOpenPort(False, CType(0, EDeviceClasses), False)
					Me.CommunicationHelper.Flasher(iIndex).CBCommunicationObject = CBCommunicationObject
				End If

				' The liveness check runs whether or not the controlbox is initialised, and its
				' Boolean result is ignored here.
				If oConnectedControlboxInfo.IsControlboxInitialized Then
					Call Me.checkCBIsAlive(oConnectedControlboxInfo, False, CType(0, EDeviceClasses))
				Else
					Call Me.checkCBIsAlive(oConnectedControlboxInfo, False, CType(0, EDeviceClasses))
				End If


				' The setting is reread for each flasher rather than cached.
				Me.CommunicationHelper.Flasher(iIndex).CheckHexFileControlboxIdentifier = clsSettings.getConfigBoolean(My.Settings, "AppSettings_FlashToolCBHexFileCheck", False, False)

				iInternComError = CType(0, ECommunicationError)
				' With bReconnectAfterFlash the FlashFirmware overload taking the auto-detect
				' Boolean is called; otherwise the device class chosen by the caller is passed.
				If bReconnectAfterFlash Then
					iInternComError = Me.CommunicationHelper.Flasher(iIndex).FlashFirmware(bFlashImageDeviceAutoDetect)
				Else
					iInternComError = Me.CommunicationHelper.Flasher(iIndex).FlashFirmware(oDeviceClass)
				End If

				' Translates the flasher's ECommunicationError into this layer's
				' enCommunicationErrors: zero stays zero, several codes share one result (the four
				' codes listed first all give -79, -22793 and -22792 both give -211, -20225 and
				' -19974 both give -181), and any code not listed becomes -42. A new flasher code
				' must be added here or it surfaces as -42.
				Select Case iInternComError
					Case CType(0, ECommunicationError)
						iComError = CType(0, enCommunicationErrors)
					Case CType(-32768, ECommunicationError)
						iComError = CType(-255L, enCommunicationErrors)
					Case CType(-28455, ECommunicationError),
						 CType(-28452, ECommunicationError),
						 CType(-28438, ECommunicationError),
						 CType(-24326, ECommunicationError)
						iComError = CType(-79L, enCommunicationErrors)
					Case CType(-28448, ECommunicationError)
						iComError = CType(-32L, enCommunicationErrors)
					Case CType(-24324, ECommunicationError)
						iComError = CType(-74L, enCommunicationErrors)
					Case CType(-24323, ECommunicationError)
						iComError = CType(-41L, enCommunicationErrors)
					Case CType(-24077, ECommunicationError)
						iComError = CType(-78L, enCommunicationErrors)
					Case CType(-24066, ECommunicationError)
						iComError = CType(-77L, enCommunicationErrors)
					Case CType(-23054, ECommunicationError)
						iComError = CType(-39L, enCommunicationErrors)
					Case CType(-23053, ECommunicationError)
						iComError = CType(-38L, enCommunicationErrors)
					Case CType(-23052, ECommunicationError)
						iComError = CType(-36L, enCommunicationErrors)
					Case CType(-23051, ECommunicationError)
						iComError = CType(-37L, enCommunicationErrors)
					Case CType(-23050, ECommunicationError)
						iComError = CType(-34L, enCommunicationErrors)
					Case CType(-23049, ECommunicationError)
						iComError = CType(-33L, enCommunicationErrors)
					Case CType(-23048, ECommunicationError)
						iComError = CType(-31L, enCommunicationErrors)
					Case CType(-23045, ECommunicationError)
						iComError = CType(-40L, enCommunicationErrors)
					Case CType(-23044, ECommunicationError)
						iComError = CType(-35L, enCommunicationErrors)
					Case CType(-23041, ECommunicationError)
						iComError = CType(-17L, enCommunicationErrors)
					Case CType(-22793, ECommunicationError)
						iComError = CType(-211L, enCommunicationErrors)
					Case CType(-22792, ECommunicationError)
						iComError = CType(-211L, enCommunicationErrors)
					Case CType(-22791, ECommunicationError)
						iComError = CType(-212L, enCommunicationErrors)
					Case CType(-22785, ECommunicationError)
						iComError = CType(-213L, enCommunicationErrors)
					Case CType(-20240, ECommunicationError)
						iComError = CType(-114L, enCommunicationErrors)
					Case CType(-20239, ECommunicationError)
						iComError = CType(-113L, enCommunicationErrors)
					Case CType(-20238, ECommunicationError)
						iComError = CType(-112L, enCommunicationErrors)
					Case CType(-20237, ECommunicationError)
						iComError = CType(-111L, enCommunicationErrors)
					Case CType(-20236, ECommunicationError)
						iComError = CType(-110L, enCommunicationErrors)
					Case CType(-20230, ECommunicationError)
						iComError = CType(-105L, enCommunicationErrors)
					Case CType(-20227, ECommunicationError)
						iComError = CType(-101L, enCommunicationErrors)
					Case CType(-20226, ECommunicationError)
						iComError = CType(-100L, enCommunicationErrors)
					Case CType(-20225, ECommunicationError)
						iComError = CType(-181L, enCommunicationErrors)
					Case CType(-19977, ECommunicationError)
						iComError = CType(-102L, enCommunicationErrors)
					Case CType(-19976, ECommunicationError)
						iComError = CType(-184L, enCommunicationErrors)
					Case CType(-19974, ECommunicationError)
						iComError = CType(-181L, enCommunicationErrors)
					Case CType(-19972, ECommunicationError)
						iComError = CType(-182L, enCommunicationErrors)
					Case CType(-19971, ECommunicationError)
						iComError = CType(-183L, enCommunicationErrors)
					Case CType(-19970, ECommunicationError)
						iComError = CType(-185L, enCommunicationErrors)
					Case CType(-19969, ECommunicationError)
						iComError = CType(-180L, enCommunicationErrors)
					Case Else
						iComError = CType(-42L, enCommunicationErrors)
				End Select

			Else
				' A missing image at iIndex yields this error, but the wait and reinitialisation
				' below still run.
				iComError = enCommunicationErrors._UpdateFirmwareNoFirmwareHexFileLoaded
			End If

			' Runs after success or failure alike: the optional wait uses the controlbox's minimum
			' reconnect time in milliseconds, then the connection is reinitialised; any exception
			' is caught and discarded so iComError is returned unchanged.
			Try
				If bReconnectAfterFlash Then
					System.Threading.Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
				End If

				Call Me.reinitCB()
			Catch ex As Exception

			End Try

			Return iComError
		End Function

		''' <summary>
		''' Reconnects with the COntrolbox}
		''' </summary>
		''' <returns>Time which was needed to reconnect
		''' -1 in case of timeout</returns>
		Public Function reconnectAfterFlashing() As Long
			' Polls checkCBIsAlive every 150 ms until the controlbox answers. The returned time
			' counts the minimum timeout as already spent: for Controlbox and Controlbox_Wireless
			' that wait really happens first, for other device types it is only added. Example:
			' Min 2000, Max 10000, alive after 600 ms of polling returns 2600; still not alive
			' once 8000 ms have elapsed returns -1.
			Dim oConnectedControlboxInfo As clsConnectedControlboxInfo
			Dim lTicksStart As Long
			Dim lReconnectTime As Long
			Dim iSleepTime As Int32 = 150

			oConnectedControlboxInfo = Me.FirstConnectedControlboxInfo

			' Only the two controlbox device types get the fixed wait and a reinitialisation
			' before polling starts.
			If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.Controlbox_Wireless Or oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.Controlbox Then
				System.Threading.Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
				Call Me.reinitCB()
			End If

			lTicksStart = Now.Ticks
			While Not Me.checkCBIsAlive(oConnectedControlboxInfo, False, CType(0, EDeviceClasses))
				If iSleepTime >= 0 Then
					System.Threading.Thread.Sleep(iSleepTime)
				End If
				' The test adds Min to the elapsed polling milliseconds, so the effective polling
				' window is Max minus Min; if Max is not above Min, the first failed check times
				' out.
				If ((Now.Ticks - lTicksStart) \ TimeSpan.TicksPerMillisecond) + oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin >= oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMax Then
					Return -1
				End If
			End While

			' Same formula as the timeout test, reported in milliseconds.
			lReconnectTime = ((Now.Ticks - lTicksStart) \ TimeSpan.TicksPerMillisecond) + oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin

			Return lReconnectTime
		End Function

		''' <summary>
		''' Builds one Intel-hex flasher per tuple, where Item1 is the file path and Item2 is passed
		''' to ReadFlashImageString along with the text. Processing stops at the first failure and
		''' CommunicationHelper.Flasher is replaced only if every file loaded; an empty input list
		''' returns zero and installs an empty flasher list.
		''' </summary>
		Public Function loadAndParseHexFiles_AutoFlasherFormat(ByVal lstFilePath As List(Of Tuple(Of String, Boolean))) As enCommunicationErrors
			Dim iCommError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim lstFlashers As New List(Of IFlasher)


			Dim iCount As Int32 = 0
			For Each item As Tuple(Of String, Boolean) In lstFilePath
				If (My.Computer.FileSystem.FileExists(item.Item1)) Then
					Dim strHexFileData As String = ""
					Dim oFlasher As IFlasher = New clsFlasher(New IntelHexFileParser())

					' The file contents are read through XmlZipFileHandler into strHexFileData;
					' its error is returned as is, without the -181 normalisation applied to
					' parser results.
					iCommError = Me.XmlZipFileHandler.loadHexDataFile(item.Item1, strHexFileData)

					If iCommError = CType(0L, enCommunicationErrors) Then
						iCommError = CType(oFlasher.ReadFlashImageString(strHexFileData, item.Item2), enCommunicationErrors)
						If iCommError = CType(0L, enCommunicationErrors) Then
							lstFlashers.Add(oFlasher)
						ElseIf iCommError <> CType(-102L, enCommunicationErrors) AndAlso iCommError <> CType(-182L, enCommunicationErrors) AndAlso iCommError <> CType(0L, enCommunicationErrors) Then
							iCommError = CType(-181L, enCommunicationErrors)
						End If
					End If


				Else
					' A missing file is reported as -182, the same code that is passed through
					' from parsers.
					iCommError = CType(-182L, enCommunicationErrors)
				End If

				If iCommError <> CType(0L, enCommunicationErrors) Then
					Exit For
				End If

				iCount += 1
			Next

			If iCommError = CType(0L, enCommunicationErrors) Then
				Me.CommunicationHelper.Flasher = lstFlashers
			End If

			Return iCommError
		End Function
		''' <summary>
		''' Same flow as the hex variant, but each file is parsed straight from disk by a
		''' LOGIClinkHexFileParser through ReadFlashImageFile.
		''' </summary>
		Public Function loadAndParseBinFiles_AutoFlasherFormat(ByVal lstFilePath As List(Of Tuple(Of String, Boolean))) As enCommunicationErrors
			Dim iCommError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim lstFlashers As New List(Of IFlasher)


			Dim iCount As Int32 = 0
			For Each item As Tuple(Of String, Boolean) In lstFilePath
				If (My.Computer.FileSystem.FileExists(item.Item1)) Then
					Dim oFlasher As IFlasher = New clsFlasher(New LOGIClinkHexFileParser())
					iCommError = CType(oFlasher.ReadFlashImageFile(item.Item1), enCommunicationErrors)
					If iCommError = CType(0L, enCommunicationErrors) Then
						lstFlashers.Add(oFlasher)
					ElseIf iCommError <> CType(-102L, enCommunicationErrors) AndAlso iCommError <> CType(-182L, enCommunicationErrors) AndAlso iCommError <> CType(0L, enCommunicationErrors) Then
						iCommError = CType(-181L, enCommunicationErrors)
					End If
				Else
					iCommError = CType(-182L, enCommunicationErrors)
				End If

				If iCommError <> CType(0L, enCommunicationErrors) Then
					Exit For
				End If

				iCount += 1
			Next

			If iCommError = CType(0L, enCommunicationErrors) Then
				Me.CommunicationHelper.Flasher = lstFlashers
			End If

			Return iCommError
		End Function


		''' <summary>
		''' Loads and parse a Flash image string
		''' </summary>
		''' <param name="strHexData"></param>
		Public Function parseFlashImageString(ByVal strHexData As String) As enCommunicationErrors
			' Replaces the flasher list with a single Intel-hex flasher before parsing, so after a
			' failed parse the list holds that flasher even though a nonzero code is returned; an
			' empty string returns -182 and leaves the list untouched.
			Dim iError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim oHexFileParser As IHexFileParser

			If strHexData <> "" Then
				oHexFileParser = New IntelHexFileParser()
				Me.CommunicationHelper.Flasher = New List(Of IFlasher) From {New clsFlasher(oHexFileParser)}
				iError = CType(Me.CommunicationHelper.Flasher(0).ReadFlashImageString(strHexData), enCommunicationErrors)
				If iError <> CType(-102L, enCommunicationErrors) AndAlso iError <> CType(-182L, enCommunicationErrors) AndAlso iError <> CType(0L, enCommunicationErrors) Then
					iError = CType(-181L, enCommunicationErrors)
				End If

			Else
				iError = CType(-182L, enCommunicationErrors)
			End If

			If iError <> CType(0L, enCommunicationErrors) Then
				oHexFileParser = Nothing
			End If

			Return iError
		End Function

		''' <summary>
		''' Loads and parses Flash image files
		''' </summary>
		''' <param name="lstFilePath"></param>
		Public Function loadAndParseFlashHexFile(ByVal lstFilePath As List(Of String)) As enCommunicationErrors
			' Picks a parser per file by extension and parses all files in order. The list is
			' published only when every file succeeded; the first failure stops the loop and
			' leaves the previous CommunicationHelper.Flasher in place. Mixed extensions produce
			' mixed parser types in one list.
			Dim iError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim oHexFileParser As IHexFileParser
			Dim lstFlasher As New List(Of IFlasher)
			Dim bIsJosFileLoaded As Boolean = False

			For Each item As String In lstFilePath
				bIsJosFileLoaded = False

				If My.Computer.FileSystem.FileExists(item) Then
					'just check file extension for parser type

					If Path.GetExtension(item).Replace(".", "").ToLower = "bin" Then
						oHexFileParser = New LOGIClinkHexFileParser(item)
					ElseIf Path.GetExtension(item).Replace(".", "").ToLower = "jos" Then
						oHexFileParser = New SolleDex()
						bIsJosFileLoaded = True
					Else
						oHexFileParser = New IntelHexFileParser()
					End If


					' The flasher joins the local list before parsing; on failure that local list
					' is discarded, so a partly parsed flasher is never published.
					Dim oFlasher As IFlasher = New clsFlasher(oHexFileParser)
					lstFlasher.Add(oFlasher)
					' For a .jos file the "Images.xml" entry of the archive is read into a string
					' with loadZipFileToString in EnumEncr.LOGIClinkEncrMode and parsed as text;
					' FilePath is assigned afterwards because the string parse receives no path.
					If bIsJosFileLoaded Then
						Dim xmlimagestring As String = String.Empty
						iError = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.LOGIClinkEncrMode, xmlimagestring, item, "Images.xml")
						If iError = enCommunicationErrors.OK Then


							iError = CType(oFlasher.ReadFlashImageString(xmlimagestring), enCommunicationErrors)
							oFlasher.FlashImageParser.FilePath = item
						End If
					Else
						iError = CType(oFlasher.ReadFlashImageFile(item), enCommunicationErrors)
					End If

					' Also applies to errors from loadZipFileToString, which become -181 like
					' parser errors unless they are -102 or -182.
					If iError <> CType(-102L, enCommunicationErrors) AndAlso iError <> CType(-182L, enCommunicationErrors) AndAlso iError <> enCommunicationErrors.OK Then
						iError = CType(-181L, enCommunicationErrors)
					End If
				Else
					iError = CType(-182L, enCommunicationErrors)
				End If


				If iError <> enCommunicationErrors.OK Then
					oHexFileParser = Nothing
					Exit For
				End If
			Next
			If iError = enCommunicationErrors.OK Then
				Me.CommunicationHelper.Flasher = lstFlasher
			End If
			Return iError
		End Function

		''' <summary>
		''' Single-file variant with the same extension rules, but it replaces
		''' CommunicationHelper.Flasher before parsing, so on failure the list contains this one
		''' flasher rather than the previous images.
		''' </summary>
		Public Function loadAndParseFlashHexFile(ByVal strPath As String) As enCommunicationErrors
			Dim iError As enCommunicationErrors = CType(0, enCommunicationErrors)
			Dim oHexFileParser As IHexFileParser
			Dim bIsJosFileLoaded As Boolean = False
			If My.Computer.FileSystem.FileExists(strPath) Then
				'just check file extension for parser type
				If Path.GetExtension(strPath).Replace(".", "").ToLower = "bin" Then
					oHexFileParser = New LOGIClinkHexFileParser(strPath)
				ElseIf Path.GetExtension(strPath).Replace(".", "").ToLower = "jos" Then
					oHexFileParser = New SolleDex()
					bIsJosFileLoaded = True
				Else
					oHexFileParser = New IntelHexFileParser()
				End If
				Me.CommunicationHelper.Flasher = New List(Of IFlasher) From {New clsFlasher(oHexFileParser)}
				If bIsJosFileLoaded Then
					Dim xmlimagestring As String = String.Empty
					iError = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.LOGIClinkEncrMode, xmlimagestring, strPath, "Images.xml")
					If iError = enCommunicationErrors.OK Then

						iError = CType(Me.CommunicationHelper.Flasher(0).ReadFlashImageString(xmlimagestring), enCommunicationErrors)
						Me.CommunicationHelper.Flasher(0).FlashImageParser.FilePath = strPath
					End If
				Else
					iError = CType(Me.CommunicationHelper.Flasher(0).ReadFlashImageFile(strPath), enCommunicationErrors)
				End If

				If iError <> CType(-102L, enCommunicationErrors) AndAlso iError <> CType(-182L, enCommunicationErrors) AndAlso iError <> enCommunicationErrors.OK Then
					iError = CType(-181L, enCommunicationErrors)
				End If
			Else
				iError = CType(-182L, enCommunicationErrors)
			End If

			If iError <> enCommunicationErrors.OK Then
				oHexFileParser = Nothing
			End If
			Return iError
		End Function


#End Region


		''' <summary>
		''' Returns True if any flasher's image header names one of the two listed target platforms.
		''' A missing parser or header gives a Nothing platform; comparing Nothing yields Nothing,
		''' which If treats as False, so such flashers are skipped. Any exception, including one
		''' from a Nothing list, returns False.
		''' </summary>
		Public Function isLegacyDeviceFlashImageLoaded() As Boolean
			Dim iTargetPlatfomType As Int32?

			Try
				For Each ioFlasher As IFlasher In Me.CommunicationHelper.Flasher
					iTargetPlatfomType = CType(ioFlasher.FlashImageParser?.AppInfoHeader?.TargetPlatform, Int32?)
					If (iTargetPlatfomType = CType(ETargetPlatformType.LCK01_TS11, Int32)) Then
						Return True
					End If

					If (iTargetPlatfomType = CType(ETargetPlatformType.CTFamily, Int32)) Then
						Return True
					End If
				Next
				Return False
			Catch ex As Exception
				Return False
			End Try

		End Function

		''' <summary>
		''' Describes only the first flasher's header; the default text is returned when no image is
		''' loaded or it has no header.
		''' </summary>
		Public Function getAppHeader() As String
			Dim strAppHeader As String = "No Flash image file Loaded or Flash image doesn't contain an AppHeader"

			If Me.IsFlashImageFileLoaded AndAlso Not CType(Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader, Global.GarroVik.FlashTool.IAppInfoHeader) Is Nothing Then
				strAppHeader = Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.ToString
			End If

			Return strAppHeader
		End Function
		''' <summary>
		''' VB gives AndAlso higher precedence than Or, so this is True for _0040_ARM_Kinetis
		''' regardless of build type, or for _0002_ARM_Kinetis only with build type 1; all header
		''' fields come from the first flasher.
		''' </summary>
		Public Function isFlashImageNotReFlashableWithCT() As Boolean
			If Me.IsFlashImageFileLoaded AndAlso Not CType(Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader, Global.GarroVik.FlashTool.IAppInfoHeader) Is Nothing Then
				Return Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.MCUType = EMCUFamilyType._0040_ARM_Kinetis Or Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.MCUType = EMCUFamilyType._0002_ARM_Kinetis AndAlso Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.BuildType = CType(1, EBuildType)
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Shorthand for index 0, so it reports True when the first flasher has parsed data,
		''' regardless of later flashers.
		''' </summary>
		Public ReadOnly Property IsFlashImageFileLoaded As Boolean
			Get
				Return Me.IsFlashImageFileLoaded(0)
			End Get
		End Property
		''' <summary>
		''' True only when the first flasher's parser is a SolleDex reporting BootloaderOnly; other
		''' parser types give False.
		''' </summary>
		Public ReadOnly Property IsFlashImageBootloaderOnlyLoaded As Boolean
			Get
				Dim oFlasher As SolleDex

				If Me.IsFlashImageFileLoaded Then
					oFlasher = TryCast(Me.CommunicationHelper.Flasher(0).FlashImageParser, SolleDex)
					If Not oFlasher Is Nothing Then
						Return oFlasher.BootloaderOnly
					Else
						Return False
					End If
				Else
					Return False
				End If

			End Get
		End Property
		''' <summary>
		''' Returns the zero value of EProductLine when nothing is loaded or the first image has no
		''' header.
		''' </summary>
		Public Function getFlashImageProductLine() As EProductLine
			If Me.IsFlashImageFileLoaded AndAlso Not Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader Is Nothing Then
				Return Me.CommunicationHelper.Flasher(0).FlashImageParser.AppInfoHeader.ProductLine
			Else
				Return CType(0, EProductLine)
			End If
		End Function

		''' <summary>
		''' Requires a non-null list longer than iIndex, a parser and non-null FlashData; a negative
		''' iIndex passes the Count test and then throws on the indexer.
		''' </summary>
		Public ReadOnly Property IsFlashImageFileLoaded(ByVal iIndex As Int32) As Boolean
			Get
				Return Not Me.CommunicationHelper.Flasher Is Nothing AndAlso Me.CommunicationHelper.Flasher.Count > iIndex AndAlso (Not Me.CommunicationHelper.Flasher(iIndex).FlashImageParser Is Nothing AndAlso Not Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.FlashData Is Nothing)
			End Get
		End Property

#End Region

#Region "Functions-Svd"

		''' <summary>
		''' Saves the first flasher's image.
		''' </summary>
		Public Function saveFlashImageToHDD(ByVal strPath As String) As enCommunicationErrors
			Return Me.saveFlashImageToHDD(strPath, 0)
		End Function
		''' <summary>
		''' Writes the FlashImageData of the selected flasher's parsed image, so FlashData must
		''' convert to FlashImageStructure or the CType throws. Returns the save-failed error when
		''' saveBinaryToHDD reports False, and the no-image error when nothing is loaded at iIndex.
		''' </summary>
		Public Function saveFlashImageToHDD(ByVal strPath As String, ByVal iIndex As Int32) As enCommunicationErrors

			If (Me.IsFlashImageFileLoaded(iIndex) = True) Then

				If Not clsFileTypes.saveBinaryToHDD(strPath, CType(Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.FlashData, FlashImageStructure).FlashImageData, True) Then
					Return enCommunicationErrors._AddFirmwareImageFileSaveFailed
				End If

			Else
				Return enCommunicationErrors._UpdateFirmwareNoFirmwareHexFileLoaded
			End If

			Return enCommunicationErrors.OK
		End Function

		''' <summary>
		''' Reads the firmware revision of the first flasher through the indexed overload.
		''' </summary>
		Public Function getFlashImageFWRev() As Version
			Return Me.getFlashImageFWRev(0)
		End Function
#End Region

	End Class

End Namespace
