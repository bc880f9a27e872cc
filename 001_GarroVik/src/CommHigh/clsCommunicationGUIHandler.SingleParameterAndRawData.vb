Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.ControlBoxParameterCRTWRP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base
Imports GarroVik.Communication
Imports GarroVik.ObjectData.TransferOBD
Imports GarroVik.Tools.DataFileFormats
Imports GarroVik.ObjectData
Imports GarroVik.UserControls

Namespace CommHigh

	Partial Public NotInheritable Class clsCommunicationGUIHandler
		Inherits clsCommunicationBaseHandler


		''' <summary>
		''' Oeffnet einen Verify-Mode, zuerst wird in normalem Sync-Mode ein openConnection2CB mit 2s Timeout gesendet, wartet bis zur Antwort
		''' </summary>
		''' <param name="bCommit">Ob der Verify-Download commited werden soll, also Image in Serial Flash gespeichert wird (erst ab v2.56)</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function verifyImageAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional bCommit As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			' Pattern shared by the long operations: pause the background check, take the lock,
			' and run the base worker on a pool thread with a 300000 ms (5 minute) limit. Then
			' resume the check. Inside Task.Run the call binds to the overload without
			' oCCThreadHandling, not back to this method.
			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			' The pause happens before the lock is taken, so a caller still waiting on padlock has
			' already paused the check thread.
			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' A fresh dictionary is needed because a lambda cannot capture a ByRef parameter.
				' The caller's dictionary is replaced below, never merged.
				Dim dictRunResults As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

				' If the worker throws, Wait rethrows the exception wrapped in an
				' AggregateException.
				Dim oVerifyTask As Task = Task.Run(Sub() oReturnError = verifyImageAllConnectedControlboxList(bCommit, bSendConnect, dictRunResults, lstConnectedControlboxInfo))
				If Not oVerifyTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					' Wait returns False after 5 minutes without stopping the worker. The caller
					' then gets ThreadTimeout instead of the worker's result.
					oVerifyTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

				' This assignment also runs after a timeout, but only once the worker has
				' finished, so the caller then gets all entries the worker added.
				dictConnectedControlboxInfoWithErrors = dictRunResults

			End SyncLock

			' The resume always requests Check4Alive, whatever state the check thread was in
			' before the pause.
			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Oeffnet einen Verify-Mode, zuerst wird in normalem Sync-Mode ein openConnection2CB mit 2s Timeout gesendet, wartet bis zur Antwort
		''' </summary>
		''' <param name="bCommit">Ob der Verify-Download commited werden soll, also Image in Serial Flash gespeichert wird (erst ab v2.56)</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function verifyImage(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bCommit As Boolean = False, Optional bDongle As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

			' This is the single-box form of the list verify. bDongle and iVerifyImageSize
			' (default -1) pass through to the worker unchanged.
			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				Dim oTask As Task = Task.Run(Sub() oReturnError = verifyImage(oConnectedControlboxInfo, bCommit, bDongle, iVerifyImageSize))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function downloadSingleParameter(oCCThreadHandling As enCCThreadHandling, lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), bCommit As Boolean, oParameterType As EParameterTypes, bVerify As Boolean) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' This one-box download goes through the same 5 minute limit as the list variant.
				Dim oTask As Task = Task.Run(Sub() oReturnError = downloadSingleParameter(FirstConnectedControlboxInfo, lstSingleParameterParameterization, oParameterType, bCommit, bVerify))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function downloadSingleParameterAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), bCommit As Boolean, oParameterType As EParameterTypes, bVerify As Boolean, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' This is a fresh result dictionary for the same reason as in the verify wrapper.
				' It replaces the caller's ByRef dictionary even on timeout.
				Dim dictRunResults As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

				Dim oTask As Task = Task.Run(Sub() oReturnError = downloadSingleParameterAllConnectedControlboxList(lstSingleParameterParameterization, bCommit, oParameterType, bVerify, bSendConnect, dictRunResults, lstConnectedControlboxInfo))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

				dictConnectedControlboxInfoWithErrors = dictRunResults

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function uploadSingleParameter(oCCThreadHandling As enCCThreadHandling, lstParameterList As List(Of Integer), oParameterType As EParameterTypes, ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), ByRef ErrorPacketInfo As SPacketInfo) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' These temporaries stand in for the ByRef outputs, which the lambda cannot
				' capture. They are copied out after the wait.
				Dim tmpErrorPacketInfo As SPacketInfo = Nothing
				' The list starts empty, so on timeout the caller gets a list, possibly empty,
				' rather than Nothing.
				Dim tmpSingleParameterList As New List(Of KeyValuePair(Of Integer, Byte()))

				Dim oTask As Task = Task.Run(Sub() oReturnError = uploadSingleParameter(tmpErrorPacketInfo, FirstConnectedControlboxInfo, lstParameterList, oParameterType, tmpSingleParameterList))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

				' Both ByRef outputs are overwritten on every path that reaches this point,
				' timeout included.
				ErrorPacketInfo = tmpErrorPacketInfo
				lstSingleParameterList = tmpSingleParameterList

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function uploadSingleParameterAllConnectedControlboxList(ByRef ErrorPacketInfo As SPacketInfo, oCCThreadHandling As enCCThreadHandling, lstParameterList As List(Of Integer), oParameterType As EParameterTypes, ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				Dim tmpErrorPacketInfo As SPacketInfo = Nothing
				' The dictionary starts empty for the same reason: after a timeout the caller
				' holds a dictionary, never Nothing.
				Dim tmpSingleParameterList As New Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte())))
				Dim dictRunResults As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

				' The worker takes the error packet as its last argument, unlike the first
				' position in this method's signature.
				Dim oTask As Task = Task.Run(Sub() oReturnError = uploadSingleParameterAllConnectedControlboxList(tmpErrorPacketInfo, lstParameterList, oParameterType, tmpSingleParameterList, bSendConnect, dictRunResults, lstConnectedControlboxInfo))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

				' All three outputs are handed back together, even when the run timed out.
				ErrorPacketInfo = tmpErrorPacketInfo
				dictSingleParameterList = tmpSingleParameterList
				dictConnectedControlboxInfoWithErrors = dictRunResults

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Versucht einen Parameter upzuloaden, muss weiters commited werden mit commitSingleParameter, damit es bei z.B. Powerloss erhalten bleibt
		''' </summary>
		''' <param name="lstSingleParameterList">Parameter in Plain; beim Upload werden einfach die lenCategory Categorys angefordert</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function verifySingleParameter(oCCThreadHandling As enCCThreadHandling, lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional bCommit As Boolean = False, Optional bFirstDeviceAccess As Boolean = True, Optional oParameterType As EParameterTypes = EParameterTypes.PARAMETER_GLOBAL) As enCommunicationErrors

			' oParameterType defaults to APP, and bFirstDeviceAccess defaults to True. Both are
			' forwarded unchanged.
			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				Dim oTask As Task = Task.Run(Sub() oReturnError = verifySingleParameter(FirstConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function verifySingleParameterAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional bCommit As Boolean = False, Optional bFirstDeviceAccess As Boolean = True, Optional oParameterType As EParameterTypes = EParameterTypes.PARAMETER_GLOBAL, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' A fresh dictionary is used here as well. The caller's ByRef dictionary is
				' replaced, not merged.
				Dim dictRunResults As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

				Dim oTask As Task = Task.Run(Sub() oReturnError = verifySingleParameterAllConnectedControlboxList(lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType, dictRunResults, lstConnectedControlboxInfo))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

				dictConnectedControlboxInfoWithErrors = dictRunResults

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Commitet alle zuvor mit der COMCmd=3 (one-way) uploadedeten Parameter; nur noetig bei RAM-Modus, im EEPROM-Modus teilweise faelschlicherweise auch noetig bei Tasteneingabe bis zum ersten Edit
		''' </summary>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function commitSingleParameter(oCCThreadHandling As enCCThreadHandling, oParameterType As EParameterTypes) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' The commit uses the same 5 minute limit as the long transfers.
				Dim oTask As Task = Task.Run(Sub() oReturnError = commitSingleParameter(FirstConnectedControlboxInfo, oParameterType))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function commitSingleParameterAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, oParameterType As EParameterTypes, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' The per-box results are collected in a new dictionary and handed back even after
				' a timeout.
				Dim dictRunResults As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

				Dim oTask As Task = Task.Run(Sub() oReturnError = commitSingleParameterAllConnectedControlboxList(oParameterType, bSendConnect, dictRunResults, lstConnectedControlboxInfo))
				If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
					oTask.Wait()
					oReturnError = enCommunicationErrors.ThreadTimeout
				End If

				dictConnectedControlboxInfoWithErrors = dictRunResults

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Liest maximal Limit ab Offset aus dem ControlBox in das Array aDataRead; kann auch lngBytesToRead groesser sein, als verfuegbar ist
		''' </summary>
		''' <param name="aDataRead">aDataRead-Array, das von dieser Funktion erzeugt und befuellt wird; enthält weniger Daten, falls Rest außerhalb der Block-Grenze liegt und einzeln gelesen werden muss</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function readDataFromCB(oCCThreadHandling As enCCThreadHandling, ByRef aDataRead() As Byte) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' Unlike the image and parameter calls, the memory and ID calls run on the calling
				' thread with no time limit. A box that does not answer keeps the caller waiting
				' and holds padlock. This overload always addresses FirstConnectedControlboxInfo.
				oReturnError = MyBase.readDataFromCB(FirstConnectedControlboxInfo, aDataRead)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Liest maximal Limit ab Offset aus dem ControlBox in das Array aDataRead; kann auch lngBytesToRead groesser sein, als verfuegbar ist
		''' </summary>
		''' <param name="lngAddress">Adresse ab der, in das aDataRead-Array geschrieben wird; wird auch als Adresse des CB-Speichers verwendet</param>
		''' <param name="intLength">Anzahl der zu lesenden Bytes</param>
		''' <param name="aDataRead">aDataRead-Array, das von dieser Funktion erzeugt und befuellt wird; enthält weniger Daten, falls Rest außerhalb der Block-Grenze liegt und einzeln gelesen werden muss</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function readDataFromCB(oCCThreadHandling As enCCThreadHandling, ByRef aDataRead() As Byte, lngAddress As Long, intLength As Integer) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' lngAddress and intLength are passed through unchanged to the base read for the
				' first box.
				oReturnError = MyBase.readDataFromCB(FirstConnectedControlboxInfo, aDataRead, lngAddress, intLength)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Liest maximal Limit ab Offset aus dem ControlBox in das Array aDataRead; kann auch lngBytesToRead groesser sein, als verfuegbar ist
		''' </summary>
		''' <param name="lngAddress">Adresse ab der, in das aDataRead-Array geschrieben wird; wird auch als Adresse des CB-Speichers verwendet</param>
		''' <param name="intLength">Anzahl der zu lesenden Bytes</param>
		''' <param name="aDataRead">aDataRead-Array, das von dieser Funktion erzeugt und befuellt wird; enthält weniger Daten, falls Rest außerhalb der Block-Grenze liegt und einzeln gelesen werden muss</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function readDataFromCB(oCCThreadHandling As enCCThreadHandling, EDataLocation As EDataLocation, ByRef aDataRead() As Byte, lngAddress As Long, intLength As Integer) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' The caller picks only the data location. The box is still
				' FirstConnectedControlboxInfo.
				oReturnError = MyBase.readDataFromCB(FirstConnectedControlboxInfo, EDataLocation, aDataRead, lngAddress, intLength)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Liest maximal Limit ab Offset aus dem ControlBox in das Array aDataRead; kann auch lngBytesToRead groesser sein, als verfuegbar ist
		''' </summary>
		''' <param name="lngAddress">Adresse ab der, in das aDataRead-Array geschrieben wird; wird auch als Adresse des CB-Speichers verwendet</param>
		''' <param name="intLength">Anzahl der zu lesenden Bytes</param>
		''' <param name="aDataRead">aDataRead-Array, das von dieser Funktion erzeugt und befuellt wird; enthält weniger Daten, falls Rest außerhalb der Block-Grenze liegt und einzeln gelesen werden muss</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function readDataFromCB(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, EDataLocation As EDataLocation, ByRef aDataRead() As Byte, lngAddress As Long, intLength As Integer) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' This is the only read overload that addresses a box the caller chooses.
				oReturnError = MyBase.readDataFromCB(oConnectedControlboxInfo, EDataLocation, aDataRead, lngAddress, intLength)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Schreibt das aDataWrite-Array mit allen Bytes in die Datenaddresse 0 der ControlBox auf Adresse 0
		''' </summary>
		''' <param name="aDataWrite">aDataRead-Array, das die Daten in den ControlBox enthält</param>
		''' <param name="bBeginParameterDownload">Offset des Downloads; v.a. wichtig, da der Download immer mit 0 beginnt; Normal immer mit 0 aufrufen; wenn trotzdem spaeter aufgerufen, dann muss nochmal mit 0 angefangen werden</param>
		''' <returns>Geschriebene Anzahl an Bytes</returns>
		Public Overloads Function writeDataToCB(oCCThreadHandling As enCCThreadHandling, ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True) As Integer

			' 0 is only a starting value. The result is the byte count returned by the base write.
			Dim intReturn As Integer = 0

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' bBeginParameterDownload defaults to True, so each call starts the download again
				' at offset 0 unless the caller passes False.
				intReturn = MyBase.writeDataToCB(FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return intReturn

		End Function

		Public Overloads Function writeDataToCBAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Integer

			' The result is the base call's return value. Per-box counts come back through
			' dictConnectedControlboxInfo.
			Dim intReturn As Integer = 0

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' There is no lambda here, so the ByRef dictionary is passed straight through and
				' filled by the base call itself.
				intReturn = writeDataToCBAllConnectedControlboxList(aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo, lstConnectedControlboxInfo)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return intReturn

		End Function

		''' <summary>
		''' Versucht, das ControlBox zu einem COMMIT zu bringen; siehe verifyImage
		''' </summary>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function commitWrittenDataToCB(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef oCommitError As EXCPCommitErrors = EXCPCommitErrors.XCP_COMMIT_OK, Optional bDongle As Boolean = False) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' oCommitError is passed ByRef directly, so its XCP_COMMIT_OK default is only the
				' starting value and the base call may overwrite it.
				oReturnError = commitWrittenDataToCB(oConnectedControlboxInfo, oCommitError, bDongle)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function commitWrittenDataToCB(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' This overload differs from the single-box commit only by its parameter list.
				' Without oConnectedControlboxInfo, the call binds to the list form.
				oReturnError = commitWrittenDataToCB(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Liest die Rohdaten; je kompletes ID, die damit verschieden dargestellt werden koennen
		''' </summary>
		''' <param name="btar">Verlangtes Byte()-Array</param>
		''' <returns>enCommunicationErrors.OK oder Fehlergrund</returns>
		Public Overloads Function readIDDataRaw(oCCThreadHandling As enCCThreadHandling, oEnCBID As ECBIDData, ByRef btar() As Byte) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' This always reads from FirstConnectedControlboxInfo. btar is passed ByRef and
				' receives the raw bytes.
				oReturnError = MyBase.readIDDataRaw(FirstConnectedControlboxInfo, oEnCBID, btar)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		Public Overloads Function readIDDataRawAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, oEnCBID As ECBIDData, ByRef dictIDRawData As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

			Dim oReturnError As enCommunicationErrors = enCommunicationErrors.OK

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				' Both ByRef dictionaries are passed through directly, since no lambda is
				' involved.
				oReturnError = readIDDataRawAllConnectedControlboxList(oEnCBID, dictIDRawData, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return oReturnError

		End Function

		''' <summary>
		''' Liest die ID-Daten, wie der Typ-Name, Hard- und Firmwareversion, Hardware-Daten.
		''' </summary>
		''' <param name="oEnCBID">Gibt die, zu lesende Info des CB an</param>
		''' <returns>Geparster CB-ID-Info string</returns>
		Public Overloads Function readIDDataParsed(oCCThreadHandling As enCCThreadHandling, oEnCBID As ECBIDData) As String

			' The empty string is only a starting value. The base call's result always replaces
			' it.
			Dim sReturn As String = ""

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				sReturn = MyBase.readIDDataParsed(FirstConnectedControlboxInfo, oEnCBID)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return sReturn

		End Function

		Public Overloads Function readIDDataParsedAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, oEnCBID As ECBIDData, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)

			' The dictionary created here is always replaced by the base call's result, so what
			' the caller receives is whatever that call returns.
			Dim dictReturn As New Dictionary(Of clsConnectedControlboxInfo, String)

			pauseCCThreadIfNecessary(oCCThreadHandling)

			SyncLock padlock

				dictReturn = MyBase.readIDDataParsedAllConnectedControlboxList(oEnCBID, lstConnectedControlboxInfo)

			End SyncLock

			resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

			Return dictReturn

		End Function

	End Class

End Namespace
