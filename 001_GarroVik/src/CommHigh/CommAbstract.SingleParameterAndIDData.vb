' Wraps each control-box operation of oCommBase in a task-flow call, so every result comes back as
' a CommTaskFlow(Of X) and, where there is data, as a ByRef list with one entry per
' clsConnectedControlboxInfo. Each public method is marked Synchronized, so calls on the same
' instance run one at a time. Each method builds a new result list, picks a connect mode through
' CommTaskControl.SendConnect (ISALIVE, NONE or CONNECT), and hands the oCommBase method, its
' packed arguments and the list to an ExecuteTaskFlow helper. When there are several arguments,
' they are packed into one tuple. FlashFirmware differs: it calls oCommBase itself and builds the
' flow from one returned state.
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData

Namespace CommHigh
Partial Public MustInherit Class CommAbstract(Of X)
    Implements IDisposable

#Region "Fields"

#End Region


    ''' <summary>
    ''' Writes Data to the ControlBox
    ''' </summary>
    ''' <param name="oLocation"></param>
    ''' <param name="btData"></param>
    ''' <param name="lngAddress"></param>
    ''' <param name="flow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteData(ByVal oLocation As EDataLocation, ByVal btData() As Byte, ByVal lngAddress As Long, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' Location, data and address travel as one tuple. There is no per-device output, so the
        ' T_None helper is used. ISALIVE is requested before the write.
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (oLocation, btData, lngAddress), flow)
    End Function

    ''' <summary>
    ''' Writes Data to the ControlBox
    ''' </summary>
    ''' <param name="btData"></param>
    ''' <param name="lngAddress"></param>
    ''' <param name="flow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteData(ByVal btData As Byte, ByVal lngAddress As Long, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The (Byte, Long) tuple is what tells this overload apart from the array form when
        ' AddressOf oCommBase.WriteData is bound to the helper's delegate.
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (btData, lngAddress), flow)
    End Function

    ''' <summary>
    ''' Writes Data to the ControlBox
    ''' </summary>
    ''' <param name="btData"></param>
    ''' <param name="lngAddress"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteData(ByVal btData() As Byte, ByVal lngAddress As Long, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' Same as the location overload, but without an EDataLocation. The tuple is (Byte(),
        ' Long).
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (btData, lngAddress), flow)
    End Function

    ''' <summary>
    ''' Parameterdownload
    ''' </summary>
    ''' <param name="aDataWrite"></param>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteData(ByVal aDataWrite() As Byte, ByVal bBeginParameterDownload As Boolean, ByRef data As List(Of (clsConnectedControlboxInfo, Integer)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The caller's list is thrown away and replaced before the call. Callers therefore always
        ' get a fresh list through the ByRef parameter, even when they passed one in.
        data = New List(Of (clsConnectedControlboxInfo, Integer))
        ' The tuple shape (Byte(), Boolean) selects the download form of oCommBase.WriteData. The
        ' per-device Integer results are added to data through the VList helper.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.WriteData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (aDataWrite, bBeginParameterDownload), data, flow)
    End Function

    ''' <summary>
    ''' ControlBox ins FLASH übertragen
    ''' </summary>
    ''' <param name="data">Fehlerbeschreibung (im Fehlerfall)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CommitGlobalParameter(ByRef data As List(Of (clsConnectedControlboxInfo, ControlBoxXCP.EXCPCommitErrors)), Optional bDongle As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' A fresh list receives one commit-error value per device.
        data = New List(Of (clsConnectedControlboxInfo, ControlBoxXCP.EXCPCommitErrors))
        ' NONE is used, so no ISALIVE check comes before the commit. A single argument such as
        ' bDongle is passed as it is, not wrapped in a tuple.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.CommitGlobalParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, bDongle, data, flow)
    End Function

    ''' <summary>
    ''' Parameterdownload (mit Paketdaten)
    ''' </summary>
    ''' <param name="kvpSingleParameter">Parameterdaten</param>
    ''' <param name="oParameterType">Einstelltyp</param>
    ''' <param name="bFirstDeviceAccess">Flag für Erstzugriff</param>
    ''' <returns>Antwortdaten</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadSingleParameter(ByVal kvpSingleParameter As KeyValuePair(Of Integer, Byte()), ByVal oParameterType As EParameterTypes, ByVal bCommit As Boolean, ByVal bFirstDeviceAccess As Boolean, ByRef result As List(Of (clsConnectedControlboxInfo, SPacketInfo)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list is reset, so earlier contents never mix with this call's per-device packet
        ' info.
        result = New List(Of (clsConnectedControlboxInfo, SPacketInfo))
        ' Key and value travel together as one KeyValuePair inside the four-item tuple. That tuple
        ' shape picks the single-pair overload of oCommBase.DownloadSingleParameter.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.DownloadSingleParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (kvpSingleParameter, oParameterType, bCommit, bFirstDeviceAccess), result, flow)
    End Function

    ''' <summary>
    ''' This overload takes a list of ID/byte pairs instead of one pair. It adds bVerify and
    ''' bBreakOnError and drops bFirstDeviceAccess, which gives a five-item tuple.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadSingleParameter(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal oParameterType As EParameterTypes, ByVal bCommit As Boolean, ByVal bVerify As Boolean, ByVal bBreakOnError As Boolean, ByRef result As List(Of (clsConnectedControlboxInfo, SPacketInfo)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' A new result list is created here for the same reason as in the single-pair overload.
        result = New List(Of (clsConnectedControlboxInfo, SPacketInfo))
        ' The five-item tuple is what binds this call to the list form of
        ' oCommBase.DownloadSingleParameter.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.DownloadSingleParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (lstSingleParameterParameterization, oParameterType, bCommit, bVerify, bBreakOnError), result, flow)
    End Function

    ''' <summary>
    ''' Parameterupload (mit Paketdaten)
    ''' </summary>
    ''' <param name="lstParameterList">Parameter</param>
    ''' <param name="oParameterType">Einstelltyp</param>
    ''' <returns>Antwortdaten</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadSingleParameter(ByVal lstParameterList As List(Of Integer), ByVal oParameterType As EParameterTypes, ByRef result As List(Of (clsConnectedControlboxInfo, (List(Of KeyValuePair(Of Integer, Byte())), SPacketInfo))), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' Each device entry pairs the uploaded ID/byte list with its packet info.
        result = New List(Of (clsConnectedControlboxInfo, (List(Of KeyValuePair(Of Integer, Byte())), SPacketInfo)))
        ' The tuple (List(Of Integer), EParameterTypes) selects the list upload.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.UploadSingleParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (lstParameterList, oParameterType), result, flow)
    End Function

    ''' <summary>
    ''' This is the single-ID form. Each device returns the raw bytes of one parameter instead of a
    ''' list of pairs.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadSingleParameter(ByVal iParameterID As Integer, ByVal oParameterType As EParameterTypes, ByVal bFirstDeviceAccess As Boolean, ByRef result As List(Of (clsConnectedControlboxInfo, (Byte(), SPacketInfo))), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' A new list is created, so a caller that reuses a variable never sees stale device
        ' entries.
        result = New List(Of (clsConnectedControlboxInfo, (Byte(), SPacketInfo)))
        ' The three-item tuple (Integer, EParameterTypes, Boolean) binds this to the single-ID
        ' upload.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.UploadSingleParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (iParameterID, oParameterType, bFirstDeviceAccess), result, flow)
    End Function

    ''' <summary>
    ''' Verifizieren eines einzelnen Parameters
    ''' </summary>
    ''' <param name="lstSingleParameterParameterization"></param>
    ''' <param name="bCommit"></param>
    ''' <param name="bFirstDeviceAccess"></param>
    ''' <param name="oParameterType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function VerifySingleParameter(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As EParameterTypes = EParameterTypes.PARAMETER_GLOBAL, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' With only the list given, the defaults send no commit, first device access True and
        ' PARAMETER_GLOBAL. There is no per-device result list, so any outcome is read from the
        ' returned flow.
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.VerifySingleParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (lstSingleParameterParameterization, bCommit, bFirstDeviceAccess, oParameterType), flow)
    End Function

    ''' <summary>
    ''' Commit für T40 Funktion
    ''' </summary>
    ''' <param name="oParameterType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CommitSingleParameter(ByVal oParameterType As EParameterTypes, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The parameter type is the only argument and is passed without a tuple.
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.CommitSingleParameter, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, oParameterType, flow)
    End Function

    ''' <summary>
    ''' ID-Data (ControlBoxInfo und ProductionData) lesen
    ''' </summary>
    ''' <param name="oEnCBID">CBID Data</param>
    ''' <param name="data">ID-Data (ControlBoxInfo und ProductionData)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadIDDataRawDelegate(ByVal oEnCBID As ECBIDData, ByRef data As List(Of (clsConnectedControlboxInfo, Byte())), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list gets one raw byte array per connected control box.
        data = New List(Of (clsConnectedControlboxInfo, Byte()))
        ' NONE means no connect or ISALIVE step comes before the read.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadIDDataRaw, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, oEnCBID, data, flow)
    End Function

    ''' <summary>
    ''' The TU helper takes its two arguments separately, before the CommTaskControl, not as one
    ''' tuple. The order is different from the T helpers, so keep it when editing.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteIDDataDelegate(ByVal oEnCBID As ECBIDData, ByVal data As Byte(), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' NONE is used, as for the reads. The byte array is handed on as given.
        Return ExecuteTaskFlow_TU_None(AddressOf oCommBase.WriteIDData, oEnCBID, data, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
    End Function

    ''' <summary>
    ''' ID-Data (ControlBoxInfo und ProductionData) lesen
    ''' </summary>
    ''' <param name="oEnCBID">CBID Data</param>
    ''' <param name="data">ID-Data (ControlBoxInfo und ProductionData)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadIDDataParsed(ByVal oEnCBID As ECBIDData, ByRef data As List(Of (clsConnectedControlboxInfo, String)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list gets one parsed string per device.
        data = New List(Of (clsConnectedControlboxInfo, String))
        ' This call has the same shape as ReadIDDataRawDelegate, but it binds
        ' oCommBase.ReadIDDataParsed.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadIDDataParsed, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, oEnCBID, data, flow)
    End Function

    ''' <summary>
    ''' The three flags are packed into one tuple. There is no per-device list, so the result is
    ''' available only through the flow.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CheckImageVersion(ByVal bDongle As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.CheckImageVersion, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, (bDongle, bUseImageFileInfo, bDownwardCompatibilityOnly), flow)
    End Function


    ''' <summary>
    ''' This is the only method here that skips the ExecuteTaskFlow helpers, so no SendConnect mode
    ''' applies.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlashFirmware(ByVal reconnectAfterFlash As Boolean, ByVal detectAndWakeUpDevice As Boolean, ByVal flashImageDeviceAutoDetect As Boolean, Optional ByVal bootloaderFlashing As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' If the caller supplied a flow, a clone of it is passed to the new flow instead of the
        ' caller's object. Otherwise Nothing is passed.
        Dim oFlow As New CommTaskFlow(Of X)(Self(), If(flow Is Nothing, Nothing, CType(flow.Clone(), CommTaskFlow(Of X))))
        ' The four flags go to oCommBase.FlashFirmware as one tuple. It returns a single error
        ' state, not a per-device list.
        Dim wFWState As (enCommunicationErrors, SCommunicationError) = oCommBase.FlashFirmware((reconnectAfterFlash, detectAndWakeUpDevice, flashImageDeviceAutoDetect, bootloaderFlashing))
        ' Exactly one device entry is recorded, for FirstConnectedControlboxInfo, with Nothing as
        ' its data, whatever number of boxes are connected.
        oFlow.AddDevice(wFWState.Item1, wFWState.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        ' The overall result is the same state tuple that was recorded for that one device.
        oFlow.OverallResult = wFWState
        ' The caller's ByRef flow is replaced by the new flow, which is also returned, so both
        ' point to the same object.
        flow = oFlow
        Return flow
    End Function

    ''' <summary>
    ''' The data parameter is optional, so callers that want only the combined verdict can leave it
    ''' out. It is still filled whenever it is passed.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function IsCBCommunicationAllowedOfBranding(ByRef allowed As Boolean, Optional ByRef data As List(Of (clsConnectedControlboxInfo, Boolean)) = Nothing, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list is created here, whether or not the caller passed one, so the All check below
        ' never runs on Nothing.
        data = New List(Of (clsConnectedControlboxInfo, Boolean))
        ' The Finally block sets allowed even when the helper throws. The exception still
        ' propagates after that.
        Try
            ' CONNECT mode is used, unlike the NONE and ISALIVE calls above.
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.IsCBCommunicationAllowedOfBranding, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, data, flow)
        Finally
            ' All is True only if every device reported True, and it is also True for an empty
            ' list. Example: (cb1, True), (cb2, False) gives False, and no entries gives True.
            allowed = data.All(Function(o) o.Item2)
        End Try
    End Function

    ''' <summary>
    ''' This overload returns the per-device verdicts themselves and does not combine them.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function IsCBCommunicationAllowedOfBranding(ByRef allowed As List(Of (clsConnectedControlboxInfo, Boolean)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The caller's list is replaced, so it holds only entries from this call.
        allowed = New List(Of (clsConnectedControlboxInfo, Boolean))
        Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.IsCBCommunicationAllowedOfBranding, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, allowed, flow)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CheckIfCBCommunicationIsAllowed(ByRef allowed As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' This stays unassigned if the helper throws. The Return below is then never reached,
        ' because the exception leaves through the Finally.
        Dim wResult As CommTaskFlow(Of X)
        ' A local list is used, so unlike IsCBCommunicationAllowedOfBranding, the per-device
        ' values are not given back to the caller.
        Dim wDataList As New List(Of (clsConnectedControlboxInfo, Boolean))
        Try
            ' CONNECT is requested, as in the branding check.
            wResult = ExecuteTaskFlow_None_VList(AddressOf oCommBase.CheckIfCBCommunicationIsAllowed, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, wDataList, flow)
        Finally
            ' This follows the same All rule: every device must report True, and an empty list
            ' counts as allowed.
            allowed = wDataList.All(Function(o) o.Item2)
        End Try
        Return wResult
    End Function

    ''' <summary>
    ''' This overload exposes the per-device list instead of a single Boolean.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CheckIfCBCommunicationIsAllowed(ByRef allowed As List(Of (clsConnectedControlboxInfo, Boolean)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list is reset before the helper adds entries.
        allowed = New List(Of (clsConnectedControlboxInfo, Boolean))
        Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.CheckIfCBCommunicationIsAllowed, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, allowed, flow)
    End Function

    ''' <summary>
    ''' Each device entry carries its own list of metadata elements.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadMetadataFromCB(ByRef data As List(Of (clsConnectedControlboxInfo, List(Of clsMetadataElement))), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' A fresh list is created, so results from an earlier call never remain.
        data = New List(Of (clsConnectedControlboxInfo, List(Of clsMetadataElement)))
        ' The None_VList helper takes no argument value, only the connect control, the list and
        ' the flow.
        Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.UploadMetadataFromCB, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)
    End Function

    ''' <summary>
    ''' Read Production data from Controlbox.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadProductionData(ByRef data As List(Of (clsConnectedControlboxInfo, String)), Optional ByVal bReadFromDMImage As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list is reset, then filled with one string per device.
        data = New List(Of (clsConnectedControlboxInfo, String))
        ' bReadFromDMImage is the single argument and is passed bare.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadProductionData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, bReadFromDMImage, data, flow)
    End Function

    ''' <summary>
    ''' Production-Data lesen und auswerten (Manufacture, HardwareversionDisplay und Capacity)
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns>Manufacture, HardwareversionDisplay und Capacity</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadProductionDataParsed(ByRef data As List(Of (clsConnectedControlboxInfo, (String, String, String))), Optional ByVal bReadFromDMImage As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' Each device entry holds three strings. Per the summary above, these are manufacturer,
        ' display hardware version and capacity.
        data = New List(Of (clsConnectedControlboxInfo, (String, String, String)))
        ' This has the same argument handling as ReadProductionData, but binds the parsing method.
        Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadProductionDataParsed, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, bReadFromDMImage, data, flow)
    End Function

    ''' <summary>
    ''' Production-Data schreiben
    ''' </summary>
    ''' <param name="sDataString">Daten zum Schreiben</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteProductionData(ByVal sDataString As String, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The string is passed as the single argument, and NONE means no connect step. Failures
        ' show only in the returned flow.
        Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteProductionData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, sDataString, flow)
    End Function

    ''' <summary>
    ''' ID-Data "Firmware Version" lesen
    ''' </summary>
    ''' <param name="data">Firmware-Version "IDF"</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadIDFWVersion(ByRef data As List(Of (clsConnectedControlboxInfo, Version)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' The list gets one Version per device.
        data = New List(Of (clsConnectedControlboxInfo, Version))
        ' No argument is sent. NONE means no connect step, as for the other ID reads.
        Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.ReadIDFWVersion, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)
    End Function

End Class
End Namespace
