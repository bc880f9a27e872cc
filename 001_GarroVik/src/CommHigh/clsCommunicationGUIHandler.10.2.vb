Imports Garrovik.Communication
Imports Garrovik.ObjectData

Namespace CommHigh
Partial Public Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

#Region "Product info handling"

#Region "Read"

    ''' <summary>
    ''' Read InternalProductInfo (incl. ProductInfo) from ControlBox
    ''' </summary>
    ''' <param name="oCCThreadHandling">Enum for handling CCThread stop/start</param>
    ''' <param name="oInternalProductInfo">SInternalProductInfo structure filled with InfoParts</param>
    ''' <returns>Enum with CommErrors if failed</returns>
    Public Function readInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                            ByRef oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors

        ' Zero is treated as success, as compareUploadIUCharacteristicTable shows by testing
        ' ceResult = 0; this start value is always replaced by the locked call's result.
        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        ' The check thread is paused before waiting on padlock, so it is already held when the
        ' locked call starts; whether anything is paused depends on oCCThreadHandling.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Every wrapper in this file takes this same padlock around its base call, so two GUI
        ' calls on the same handler never run their box operations at the same time. SyncLock also
        ' releases padlock if the base call throws.
        SyncLock padlock
            ' With no thread-handling argument this call matches the base-class overload, not this
            ' wrapper, so it does not recurse; the same holds for every unqualified call inside
            ' the locks below.
            ceReturn = readInternalProductInfo(oInternalProductInfo)
        End SyncLock

        ' Resume runs after the lock is released and always requests Check4Alive, whatever
        ' connection state held before the pause.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        ' The base call's code goes back unchanged, with no mapping, sound or retry. Of the
        ' methods in this file, only writeIUCharacteristicTable and
        ' compareUploadIUCharacteristicTable do anything more with a result.
        Return ceReturn
    End Function

    ''' <summary>
    ''' Same pause, lock and resume sequence for all connected boxes. The error dictionary is passed
    ''' ByRef to the base call, so any dictionary it assigns reaches the caller; leaving it Nothing
    ''' is allowed.
    ''' </summary>
    Public Function readInternalProductInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                      ByRef oInternalProductInfo As SInternalProductInfo,
                                                                      Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        ' The same oCCThreadHandling value is handed to the resume call below, so the caller's
        ' choice governs both ends of the pause.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' dictConnectedControlboxInfoWithErrors is forwarded ByRef, so the base call works on
            ' the caller's own variable. When the caller omits it, VB passes a temporary holding
            ' Nothing, and anything the base call stores there is dropped on return.
            ceReturn = readInternalProductInfoAllConnectedControlboxList(oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        ' Resume comes after End SyncLock, so another wrapper already waiting on padlock may start
        ' its own base call before this check-thread resume runs.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        ' As in every wrapper here, the value assigned inside the lock is the only one that can
        ' reach the caller.
        Return ceReturn
    End Function

    ''' <summary>
    ''' Limited to the boxes in lstConnectedControlboxInfo; the list and error dictionary go to the
    ''' base call unchanged.
    ''' </summary>
    Public Function readInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                            ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                            ByRef oInternalProductInfo As SInternalProductInfo,
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        ' lstConnectedControlboxInfo is not examined before pausing or locking, so an empty list
        ' or Nothing reaches the base call unchanged, and any handling of those cases is the base
        ' call's.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The list is a reference passed ByVal. The base call works on the caller's List
            ' object, but it cannot make the caller's variable point at a different list.
            ceReturn = readInternalProductInfo(lstConnectedControlboxInfo, oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        ' By the time resume runs, oInternalProductInfo and the error dictionary already hold what
        ' the base call assigned, because both parameters alias the caller's variables.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        ' Any error code for a single box surfaces here only as the one combined value from the
        ' base call. Per-box detail exists only in the dictionary.
        Return ceReturn
    End Function

    ''' <summary>
    ''' Text variant of the single-box read. Product info comes back in strInternalProductInfo
    ''' instead of the structure, with the same pause, lock and resume order as the structure form.
    ''' </summary>
    Public Function readInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strInternalProductInfo As String) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Product info is always read without CRC through this overload; the caller cannot ask
            ' for it.
            ceReturn = readInternalProductInfo(strInternalProductInfo, False)
        End SyncLock

        ' strInternalProductInfo was assigned through ByRef inside the lock, so the caller's
        ' string is already updated when the check thread is resumed here.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Multi-box text read. One ByRef string is filled by the base call for all connected boxes,
    ''' while the optional dictionary, keyed by box, can carry per-box error codes back.
    ''' </summary>
    Public Function readInternalProductInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                      ByRef strInternalProductInfo As String,
                                                                      Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Multi-box string read never includes CRC.
            ceReturn = readInternalProductInfoAllConnectedControlboxList(strInternalProductInfo, False, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        ' Resume does not depend on how many boxes answered or failed. It runs once after the
        ' single locked base call.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function


    ''' <summary>
    ''' Same text read limited to the boxes in lstConnectedControlboxInfo. The base call takes its
    ''' arguments in a different order: list, string, CRC flag, then error dictionary.
    ''' </summary>
    Public Function readInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                            ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                            ByRef strInternalProductInfo As String,
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' CRC is fixed to False here as in the other product-info text reads. None of the
            ' product-info wrappers in this file lets a caller request the CRC.
            ceReturn = readInternalProductInfo(lstConnectedControlboxInfo, strInternalProductInfo, False, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        ' The ByRef string and error dictionary have both been set by the base call before this
        ' resume is reached.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

#End Region

#Region "Write"

    ''' <summary>
    ''' Write InternalProductInfo (incl. ProductInfo) with filled SInternalProductInfo to ControlBox
    ''' </summary>
    ''' <param name="oCCThreadHandling">Enum for handling CCThread stop/start</param>
    ''' <param name="oInternalProductInfo">SInternalProductInfo structure filled with InfoParts</param>
    ''' <returns>Enum with CommErrors if failed</returns>
    Public Function writeInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                             ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        ' Writes pause the check thread exactly as reads do. Whether anything is paused depends
        ' only on oCCThreadHandling, not on the data being written.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' With MyBase, the base class's implementation runs even if this class overrides
        ' writeInternalProductInfo with the same signature.
        SyncLock padlock
            ' MyBase is explicit here; the other wrappers reach the base overload through their
            ' argument list alone.
            ceReturn = MyBase.writeInternalProductInfo(oInternalProductInfo)
        End SyncLock

        ' Resume follows the write whatever code it returned, so a failed write still passes
        ' through resume.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        ' A nonzero code here is the base call's. This wrapper adds no comparison or verification
        ' after writing.
        Return ceReturn

    End Function

    ''' <summary>
    ''' Multi-box structure write. oInternalProductInfo is ByVal, so unlike the read forms the base
    ''' call cannot reassign the caller's variable. Only the error dictionary is ByRef.
    ''' </summary>
    Public Function writeInternalProductInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                       ByVal oInternalProductInfo As SInternalProductInfo,
                                                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The same oInternalProductInfo goes to the base call for all connected boxes. Per-box
            ' outcomes return only through the error dictionary, and only when the caller supplied
            ' a variable for it.
            ceReturn = writeInternalProductInfoAllConnectedControlboxList(oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Selected-box structure write. The caller's list goes to the base call as is and decides
    ''' which boxes are addressed.
    ''' </summary>
    Public Function writeInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                             ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                             ByVal oInternalProductInfo As SInternalProductInfo,
                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Argument order for the base call drops oCCThreadHandling and keeps the rest in
            ' place: list, structure, error dictionary.
            ceReturn = writeInternalProductInfo(lstConnectedControlboxInfo, oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Write InternalProductInfo (incl. ProductInfo) with ready Product-Info-String to ControlBox
    ''' </summary>
    ''' <param name="oCCThreadHandling">Enum for handling CCThread stop/start</param>
    ''' <param name="strProdInfo">ProductInfo-String</param>
    ''' <returns>Enum with CommErrors if failed</returns>
    Public Function writeInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                             ByVal strProdInfo As String) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' strProdInfo is not checked for Nothing or empty text before the lock is taken, so any
        ' such validation belongs to the base call.
        SyncLock padlock
            ' MyBase is used for the string write too, so the base string overload runs regardless
            ' of overloads or overrides this class adds.
            ceReturn = MyBase.writeInternalProductInfo(strProdInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Multi-box string write. The same strProdInfo is handed to the base call for all connected
    ''' boxes in one locked call.
    ''' </summary>
    Public Function writeInternalProductInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                       ByVal strProdInfo As String,
                                                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The error dictionary reaches the caller only if the caller passed a variable. An
            ' omitted argument leaves nothing to read afterwards.
            ceReturn = writeInternalProductInfoAllConnectedControlboxList(strProdInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Selected-box string write with the same pause, lock and resume order. The list and text go
    ''' through unchanged.
    ''' </summary>
    Public Function writeInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling,
                                             ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                             ByVal strProdInfo As String,
                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ceReturn = writeInternalProductInfo(lstConnectedControlboxInfo, strProdInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        ' Resume runs after a write to several boxes exactly as after a single-box write, with one
        ' resume per call.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

#End Region

#End Region

#Region "IU characteristic"

#Region "Write"

    ''' <summary>
    ''' Always pauses and resumes the check thread, then hands the result to playSound on success
    ''' and failure alike before returning it.
    ''' </summary>
    Public Function writeIUCharacteristicTable(ByVal strIUCharacteristicTable As String) As enCommunicationErrors
        ' ceResult holds the one write result that both drives playSound and is returned, so the
        ' sound always matches the returned code.
        Dim ceResult As enCommunicationErrors

        ' Goes through the single-box string overload of writeIUCharacteristic below, which takes
        ' padlock itself. By the time it returns, the lock is free again.
        ceResult = writeIUCharacteristic(enCCThreadHandling.PAUSEANDRESUME, strIUCharacteristicTable)

        ' playSound runs after padlock is released and the check thread has passed through resume,
        ' so the time it takes does not hold up wrappers waiting on the lock.
        playSound(ceResult)

        Return ceResult
    End Function

#End Region

    ''' <summary>
    ''' Reads the table back from the box without CRC and compares it with the expected text
    ''' ignoring letter case, e.g. "0a1f" and "0A1F" count as equal. A failed read is returned
    ''' unchanged and no comparison happens; only a successful read with differing text yields
    ''' ErrorDuringComparingCharacteristicAndUploadedData.
    ''' </summary>
    Public Function compareUploadIUCharacteristicTable(ByVal strIUCharacteristicTable As String) As enCommunicationErrors
        Dim ceResult As enCommunicationErrors = 0
        Dim strUploadedIUCharacteristicTable As String = ""
        ' The read takes and releases padlock on its own, so reading and comparing are not one
        ' locked step. The comparison below runs after the check thread has been resumed.
        ceResult = readIUCharacteristic(enCCThreadHandling.PAUSEANDRESUME, strUploadedIUCharacteristicTable, False)
        ' AndAlso short-circuits, so the expected table is only touched after a successful read;
        ' strIUCharacteristicTable must not be Nothing once the read succeeds.
        If ceResult = 0 AndAlso strIUCharacteristicTable.ToUpper <> strUploadedIUCharacteristicTable.ToUpper Then
            ' For example, expected "0a1f" and uploaded "0A1E" become "0A1F" and "0A1E" after
            ' ToUpper, which differ, so a successful read is turned into this code. ToUpper
            ' follows the current culture's casing rules.
            ceResult = enCommunicationErrors.ErrorDuringComparingCharacteristicAndUploadedData
        End If
        ' The caller sees the read's error if the read failed, the comparison error if the texts
        ' differed, and zero otherwise.
        Return ceResult
    End Function

#Region "Read"

    ''' <summary>
    ''' Single-box read where the caller chooses bIncludeCRC; the multi-box variants below always
    ''' pass False.
    ''' </summary>
    Public Function readIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling,
                                         ByRef strIUCharacteristic As String,
                                         Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' bIncludeCRC is forwarded as given. compareUploadIUCharacteristicTable arrives here
            ' with False, so its expected text is compared against the read made without CRC.
            ceReturn = readIUCharacteristic(strIUCharacteristic, bIncludeCRC)
        End SyncLock

        ' The resume request is the same whether or not CRC was included in the read.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' dictIUCharacteristic is ByRef so a dictionary assigned in the base call reaches the caller.
    ''' </summary>
    Public Function readIUCharacteristicAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                   ByRef dictIUCharacteristic As Dictionary(Of clsConnectedControlboxInfo, String),
                                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The base call takes dictIUCharacteristic first, then the CRC flag fixed to False,
            ' then the error dictionary. The single-box overload above is the only characteristic
            ' read here that passes a caller's CRC choice.
            ceReturn = readIUCharacteristicAllConnectedControlboxList(dictIUCharacteristic, False, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Characteristic read for the boxes in lstConnectedControlboxInfo. Results come back in
    ''' dictIUCharacteristic keyed by clsConnectedControlboxInfo, and errors go in the second
    ''' dictionary under the same key type.
    ''' </summary>
    Public Function readIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling,
                                         ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                         ByRef dictIUCharacteristic As Dictionary(Of clsConnectedControlboxInfo, String),
                                         Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' As in the multi-box read, CRC is fixed to False, and both dictionaries are ByRef
            ' through to the base call.
            ceReturn = readIUCharacteristic(lstConnectedControlboxInfo, dictIUCharacteristic, False, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

#End Region

#Region "Write"

    ''' <summary>
    ''' String form of the single-box characteristic write. writeIUCharacteristicTable calls it with
    ''' PAUSEANDRESUME and adds playSound afterwards.
    ''' </summary>
    Public Function writeIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling,
                                          ByVal strIUCharacteristicString As String) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ceReturn = writeIUCharacteristic(strIUCharacteristicString)
        End SyncLock

        ' Resume is reached after the write whether it succeeded or not. Reacting to the code,
        ' such as by playing a sound, is left to callers.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Multi-box characteristic write. strIUCharacteristicString goes to the base call for all
    ''' connected boxes in one locked call.
    ''' </summary>
    Public Function writeIUCharacteristicAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                    ByVal strIUCharacteristicString As String,
                                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' With the thread-handling argument removed, the base call's order is text first, then
            ' the error dictionary.
            ceReturn = writeIUCharacteristicAllConnectedControlboxList(strIUCharacteristicString, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Selected-box characteristic write. The caller's list is forwarded by reference and is not
    ''' checked for emptiness or Nothing here.
    ''' </summary>
    Public Function writeIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling,
                                          ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                          ByVal strIUCharacteristicString As String,
                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ceReturn = writeIUCharacteristic(lstConnectedControlboxInfo, strIUCharacteristicString, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Which write overload runs, string or Byte(), is fixed at compile time by the argument type.
    ''' </summary>
    Public Function writeIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling,
                                          ByVal aIUCharacteristic As Byte()) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' aIUCharacteristic is an array reference passed ByVal. No copy is taken here, so the
            ' base call works on the caller's bytes.
            ceReturn = writeIUCharacteristic(aIUCharacteristic)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Byte() multi-box characteristic write. The same array goes to the base call for all
    ''' connected boxes.
    ''' </summary>
    Public Function writeIUCharacteristicAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                    ByVal aIUCharacteristic As Byte(),
                                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Per-box errors come back only through the optional dictionary when the caller
            ' supplies it. Otherwise only the combined code remains.
            ceReturn = writeIUCharacteristicAllConnectedControlboxList(aIUCharacteristic, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Byte() write restricted to the listed boxes. The list, array and error dictionary all pass
    ''' through unchanged.
    ''' </summary>
    Public Function writeIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling,
                                          ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                          ByVal aIUCharacteristic As Byte(),
                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ceReturn = writeIUCharacteristic(lstConnectedControlboxInfo, aIUCharacteristic, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

#End Region

#End Region

#Region "HW-Calibration"

#Region "Read"

    ''' <summary>
    ''' As with the characteristic read, only this single-box form lets the caller include CRC; the
    ''' multi-box forms always pass False.
    ''' </summary>
    Public Function readHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling,
                                    ByRef strHWCalibData As String,
                                    Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' bIncludeCRC is forwarded unchanged, as in the single-box characteristic read.
            ceReturn = readHWCalibData(strHWCalibData, bIncludeCRC)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Multi-box calibration read. dictHWCalibData is ByRef, so a dictionary assigned by the base
    ''' call replaces the caller's variable.
    ''' </summary>
    Public Function readHWCalibDataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                              ByRef dictHWCalibData As Dictionary(Of clsConnectedControlboxInfo, String),
                                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' CRC is fixed to False, with arguments in the same order as the multi-box
            ' characteristic read: data dictionary, flag, error dictionary.
            ceReturn = readHWCalibDataAllConnectedControlboxList(dictHWCalibData, False, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Calibration read limited to the boxes in lstConnectedControlboxInfo. Results and errors are
    ''' keyed by clsConnectedControlboxInfo.
    ''' </summary>
    Public Function readHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling,
                                    ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                    ByRef dictHWCalibData As Dictionary(Of clsConnectedControlboxInfo, String),
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Here too CRC is fixed to False. Only the single-box read above takes the caller's
            ' choice.
            ceReturn = readHWCalibData(lstConnectedControlboxInfo, dictHWCalibData, False, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

#End Region

#Region "Write"

    ''' <summary>
    ''' Calibration writes follow the same pause, lock and resume order; the string and Byte() forms
    ''' reach different base overloads.
    ''' </summary>
    Public Function writeHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling,
                                     ByVal strHWCalibDataString As String) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' A single string argument selects the base string overload. The Byte() form at the
            ' end of the file goes to a different base overload.
            ceReturn = writeHWCalibData(strHWCalibDataString)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Multi-box calibration write. The same text goes to the base call for all connected boxes,
    ''' with per-box errors in the optional dictionary.
    ''' </summary>
    Public Function writeHWCalibDataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                               ByVal strHWCalibDataString As String,
                                                               Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ceReturn = writeHWCalibDataAllConnectedControlboxList(strHWCalibDataString, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Selected-box calibration write. The list decides the addressed boxes and is forwarded
    ''' unchanged.
    ''' </summary>
    Public Function writeHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling,
                                     ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                     ByVal strHWCalibDataString As String,
                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ceReturn = writeHWCalibData(lstConnectedControlboxInfo, strHWCalibDataString, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return ceReturn

    End Function

    ''' <summary>
    ''' Byte() single-box calibration write. This file has no multi-box or selected-box Byte()
    ''' wrapper for calibration data.
    ''' </summary>
    Public Function writeHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling,
                                     ByVal aHWCalibData As Byte()) As enCommunicationErrors

        Dim ceReturn As enCommunicationErrors = CType(0, enCommunicationErrors)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The array is passed on without a length or Nothing check, so such cases are handled,
            ' if at all, by the base Byte() overload.
            ceReturn = writeHWCalibData(aHWCalibData)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        ' Like every other wrapper, this returns the base call's code only after the lock is
        ' released and resume has run.
        Return ceReturn

    End Function

#End Region

#End Region

End Class
End Namespace
