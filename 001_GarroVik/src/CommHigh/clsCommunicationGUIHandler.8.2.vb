Option Explicit On
Option Infer Off


Imports System.IO
Imports Garrovik.Communication.LogicLink

Imports Garrovik.Communication
Imports Garrovik.DeviceUtils
Imports Garrovik.ObjectData
Imports Garrovik.SRG
Imports Garrovik.Tools

Namespace CommHigh
Partial Public Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

#Region "download functions, which can be called in an individual DoThreadWork step of different page handlers"

#Region "HSTouch"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public downloadAndVerifyHSTouchParameter
    ''' 
    ''' download and verify HSTouchParameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="sHSTouchParameter">
    ''' HSTouchParameter</param>
    ''' <returns>
    ''' In a byte-encoded value the parameter download/verify errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function downloadAndVerifyHSTouchParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sHSTouchParameter As String) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        ' Every wrapper here pauses the CC thread before it takes the lock and resumes it only
        ' after releasing the lock. This keeps the background connection thread off the line for
        ' the whole device exchange, including any wait for another caller.
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' This binds to the overload without the thread-handling argument, which does the
            ' actual transfer. If that overload's parameter list came to match this wrapper's, the
            ' call would bind to this wrapper and recurse.
            iErrors = downloadAndVerifyHSTouchParameter(sHSTouchParameter)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public downloadAndVerifyHSTouchParameterAllConnectedControlboxList
    ''' 
    ''' download and verify HSTouchParameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="sHSTouchParameter">
    ''' HSTouchParameter</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the parameter download/verify errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function downloadAndVerifyHSTouchParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The error dictionary is ByRef through both layers. If the inner call assigns a new
            ' dictionary, the caller's variable receives it. When the argument is omitted, there
            ' is no caller variable to receive it.
            iErrors = downloadAndVerifyHSTouchParameterAllConnectedControlboxList(sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public downloadAndVerifyHSTouchParameter
    ''' 
    ''' download and verify HSTouchParameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfos.</param>
    ''' <param name="sHSTouchParameter">
    ''' HSTouchParameter.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the parameter download/verify errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function downloadAndVerifyHSTouchParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = downloadAndVerifyHSTouchParameter(lstConnectedControlboxInfo, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public verifyHSTouchParameter
    ''' 
    ''' verify HSTouchParameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="sHSTouchParameter">
    ''' HSTouchParameter</param>
    ''' <returns>
    ''' In a byte-encoded value the verify errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function verifyHSTouchParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sHSTouchParameter As String) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = verifyHSTouchParameter(sHSTouchParameter)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public verifyHSTouchParameterAllConnectedControlboxList
    ''' 
    ''' verify HSTouchParameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="sHSTouchParameter">
    ''' HSTouchParameter</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the verify errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function verifyHSTouchParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = verifyHSTouchParameterAllConnectedControlboxList(sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public verifyHSTouchParameter
    ''' 
    ''' verify HSTouchParameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfos.</param>
    ''' <param name="sHSTouchParameter">
    ''' HSTouchParameter</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the verify errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function verifyHSTouchParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = verifyHSTouchParameter(lstConnectedControlboxInfo, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

#End Region

#Region "LOGIClink"

#Region "Parameter"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public uploadLOGIClinkParameter
    ''' 
    ''' upload LOGIClink parameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstParameterList">
    ''' List of parameter, whilch will be uploaded.</param>
    ''' <param name="lstSingleParameterList">
    ''' List of KeyValuePair for each parameter element, the key (int) represents the parameter element number
    ''' and the value(byte[]) the parameter value.</param>
    ''' <returns>
    ''' In a byte-encoded value the upload parameter error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 17.02.2011)--
    Public Function uploadLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EnumParameterLayer, ByVal lstParameterList As List(Of Integer), ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' lstSingleParameterList is ByRef, so the inner call can replace the caller's list,
            ' not only add to the one passed in.
            iErrors = uploadLOGIClinkParameter(oParameterType, lstParameterList, lstSingleParameterList)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public verifyLOGIClinkParameter
    ''' 
    ''' verify LOGIClink parameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstSingleParameterList">
    ''' List of KeyValuePair for each parameter element, the key (int) represents the parameter element number
    ''' and the value(byte[]) the parameter value.</param>
    ''' <param name="bCommit">
    ''' optional: if True: commit parameters after download and verify (default = False).</param>
    ''' <param name="bFirstDeviceAccess">
    ''' optional: </param>
    ''' <returns>
    ''' In a byte-encoded value the verify parameter error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 18.02.2011)--
    Public Function verifyLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EnumParameterLayer, ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' bCommit defaults to False and bFirstDeviceAccess to True, so a call with only the
            ' list verifies without committing.
            iErrors = verifyLOGIClinkParameter(oParameterType, lstSingleParameterList, bCommit, bFirstDeviceAccess)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public downloadLOGIClinkParameter
    ''' 
    ''' download LOGIClink parameter.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstSingleParameterParameterization">
    ''' List of KeyValuePair for each parameter element, the key (int) represents the parameter element number
    ''' and the value(byte[]) the parameter value.</param>
    ''' <param name="bCommit">
    ''' if True: commit parameters after download and verify.</param>
    ''' <param name="bVerify">
    ''' if True: perform a verification of uploaded parameters. The uploaded values will not be used for verifying configuration parameters.</param>
    ''' <returns>
    ''' In a byte-encoded value the download/verify parameter error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 07.02.2014)--
    Public Function downloadLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EnumParameterLayer, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal bVerify As Boolean) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Unlike in verifyLOGIClinkParameter, bCommit and bVerify have no defaults here, so
            ' every caller must choose both.
            iErrors = downloadLOGIClinkParameter(oParameterType, lstSingleParameterParameterization, bCommit, bVerify)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

#End Region

#End Region

#Region "PowerSupply"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public uploadPowerSupplyParameter
    ''' 
    ''' upload PowerSupply parameter. The PowerSupply parameter will be read from the boot loader.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' Defines the CCThread handling.</param>
    ''' <param name="sPowerSupplyParameter">
    ''' Contains the PowerSupply parameter.</param>
    ''' <returns>
    ''' In a byte-encoded value the upload PowerSupply parameter error.
    ''' </returns>
    ''' -----------------------------------------------------------------------------------(10.02.2011)--
    Public Function uploadPowerSupplyParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByRef sPowerSupplyParameter As String) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The uploaded text reaches the caller through the ByRef sPowerSupplyParameter; the
            ' return value carries only the error code.
            iErrors = uploadPowerSupplyParameter(sPowerSupplyParameter)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public downloadPowerSupplyParameter
    ''' 
    ''' download PowerSupply parameter. The PowerSupply parameter will be downloaded in the boot loader
    ''' and the according bootfile will be selected.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' Defines the CCThread handling.</param>
    ''' <param name="sPowerSupplyParameter">
    ''' Contains the PowerSupply parameter.</param>
    ''' <returns>
    ''' In a byte-encoded value the download PowerSupply parameter error.
    ''' </returns>
    ''' -----------------------------------------------------------------------------------(11.02.2011)--
    Public Function downloadPowerSupplyParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sPowerSupplyParameter As String, ByVal oVersion As System.Version) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The same oVersion goes to both download and verify, so a caller that verifies after
            ' downloading should pass the same version to both.
            iErrors = downloadPowerSupplyParameter(sPowerSupplyParameter, oVersion)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public verifyPowerSupplyParameter
    ''' 
    ''' verify PowerSupply parameter. The PowerSupply parameter will be verifyed using the current loaded boot file, 
    ''' if isDebugVersion is used, the boot file will be not changed.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' Defines the CCThread handling.</param>
    ''' <param name="sPowerSupplyParameter">
    ''' Contains the PowerSupply parameter.</param>
    ''' <returns>
    ''' In a byte-encoded value the verify PowerSupply parameter error.
    ''' </returns>
    ''' -----------------------------------------------------------------------------------(11.02.2011)--
    Public Function verifyPowerSupplyParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sPowerSupplyParameter As String, ByVal oVersion As System.Version) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = verifyPowerSupplyParameter(sPowerSupplyParameter, oVersion)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

#End Region

#End Region

#Region "Flash functions, which can be called in an individual DoThreadWork step of different page handlers"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public flashFirmware
    ''' 
    ''' do erase firmware, download new firmware, verify new firmware and start firmware in
    ''' flash mode.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling..</param>
    ''' <param name="bReconnectAfterFlash">
    ''' optional: if True Controlbox will be reconnected after flashing firmware.</param>
    ''' <returns>
    ''' In a byte-encoded value the download Image errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------------------(15.03.2010)--
    Public Function flashFirmware(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByVal bReconnectAfterFlash As Boolean = False) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        ' Only PAUSE and PAUSEANDRESUME reach pauseCCThreadIfNecessary here. Any other handling
        ' value skips both pause and resume. The other wrappers always hand the value through.
        If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            Call pauseCCThreadIfNecessary(oCCThreadHandling)
        End If
        SyncLock padlock
            ' True and FlashImageDeviceAutoDetect are fixed here; callers of this wrapper choose
            ' only bReconnectAfterFlash.
            iErrors = flashFirmware(bReconnectAfterFlash, True, FlashImageDeviceAutoDetect)
        End SyncLock
        If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            ' After flashing, the thread resumes into GotoDisconnect, not the Check4Alive used by
            ' the download, verify and read wrappers.
            Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        End If

        Return iErrors

    End Function

    ''' <summary>
    ''' initialize long term communication and start reconnect after flash
    ''' </summary>
    ''' <returns>
    ''' long value error code
    ''' </returns>
    ''' ''' -------------------------------------------------------------------------------------------------
    ''' <history>
    ''' 	[XXX]	17.09.2015	created
    ''' </history>
    Public Overloads Function reconnectAfterFlashing() As Long
        ' Long-term communication is set before the base reconnect and released afterwards into
        ' Check4Alive, so the whole reconnect runs in that mode.
        Call setLongTermCommunication()
        ' MyBase is required here. A plain reconnectAfterFlashing() call would bind to this
        ' parameterless method and recurse.
        Dim iErrors As Long = MyBase.reconnectAfterFlashing()
        Call releaseLongTermCommunication(enConnectionState.Check4Alive)
        Return iErrors
    End Function

#Region "clear functions"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Clears all loaded drive statistics.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' Defines the CCThread handling.</param>
    ''' <returns>
    ''' In a byte-encoded value the clear drive statistics error.
    ''' </returns>
    ''' -----------------------------------------------------------------------------------(15.11.2010)--
    Public Function clearDriveStatistics(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The name on the left is this function's return variable. The call on the right, with
            ' an empty argument list, binds to the parameterless overload, not back into this one.
            clearDriveStatistics = clearDriveStatistics()
        End SyncLock
        ' All clear wrappers resume into GotoDisconnect, unlike the download, verify and read
        ' wrappers, which resume into Check4Alive.
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public clearDriveStatisticsAllConnectedControlboxList
    ''' 
    ''' clear drive statistics of all connected controlboxes.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value all clear drive statistics errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 17.02.2011)--
    Public Function clearDriveStatisticsAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearDriveStatisticsAllConnectedControlboxList = clearDriveStatisticsAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public clearDriveStatistics
    ''' 
    ''' clear drive statistics for Connected Controlbox List.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfos.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the clear drive statistics error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function clearDriveStatistics(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearDriveStatistics = clearDriveStatistics(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
    End Function


    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Clears all error memories.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <returns>
    ''' In a byte-encoded value the clear error memories errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 26.04.2012)--
    Public Function clearFaultMemory(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearFaultMemory = clearFaultMemory()
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public clearFaultMemoryAllConnectedControlboxList
    ''' 
    ''' clear drive fault memory of all connected controlboxes.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value all clear fault memory errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 17.02.2011)--
    Public Function clearFaultMemoryAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearFaultMemoryAllConnectedControlboxList = clearFaultMemoryAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public ClearFaultMemory
    ''' 
    ''' clear drive fault memory for Connected Controlbox List.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfos.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the clear fault memory error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function clearFaultMemory(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearFaultMemory = clearFaultMemory(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
    End Function


    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public clearLoggedCurrents
    ''' 
    ''' clear logged currents.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <returns>
    ''' In a byte-encoded value all clear logged currents errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 17.02.2011)--
    Public Function clearLoggedCurrents(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearLoggedCurrents = clearLoggedCurrents()
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public clearLoggedCurrentsAllConnectedControlboxList
    ''' 
    ''' clear logged currents of all connected controlboxes.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value all clear logged currents errors.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 17.02.2011)--
    Public Function clearLoggedCurrentsAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearLoggedCurrentsAllConnectedControlboxList = clearLoggedCurrentsAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public clearLoggedCurrents
    ''' 
    ''' clear logged currents for Connected Controlbox List.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfos.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the clear logged currents error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function clearLoggedCurrents(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            clearLoggedCurrents = clearLoggedCurrents(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
    End Function

#End Region

#End Region

#Region "CB Brand Communication functions, which can be called in an individual DoThreadWork step of different page handlers"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public isCBCommunicationAllowedOfBranding
    ''' 
    ''' check if brand can be achieved.
    ''' </summary>
    ''' <returns>
    ''' True, if brand could be achieved.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XX 04.08.2014)--
    Public Function isCBCommunicationAllowedOfBranding(ByVal oCCThreadHandling As enCCThreadHandling) As Boolean
        ' Despite its name, iErrors holds the allowed result here: True means communication is
        ' allowed. It is always overwritten inside the lock.
        Dim iErrors As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = isCBCommunicationAllowedOfBranding()
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public isCBCommunicationAllowedOfBrandingAllConnectedControlboxList
    ''' 
    ''' check brand, if for any connected controlboxes no brand communication is allowed, isCBCommunicationAllowedOfBranding returns <c>False</c>.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstAllowedConnectedControlboxInfo">
    ''' optional: All ConnectedControlboxInfo's even older versions, or newer version with last implemented brand download.</param>
    ''' <param name="lstNotAllowedConnectedControlboxInfo">
    ''' optional: All ConnectedControlboxInfo's for which brand communication is not allowed.</param>
    ''' <returns>
    ''' True, if brand communication is allowed for all ConnectedControlbox's
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 02.07.2015)--  
    Public Function isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim iErrors As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Both lists are ByRef, so lists the inner call assigns reach the caller. When an
            ' argument is omitted, nothing comes back for it.
            iErrors = isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors
    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public isCBCommunicationAllowedOfBranding
    ''' 
    ''' check brand, if for any connected controlboxes no brand communication is allowed, isCBCommunicationAllowedOfBranding returns <c>False</c>.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfos.</param>
    ''' <param name="lstAllowedConnectedControlboxInfo">
    ''' optional: All ConnectedControlboxInfo's even older versions, or newer version with last implemented brand download.</param>
    ''' <param name="lstNotAllowedConnectedControlboxInfo">
    ''' optional: All ConnectedControlboxInfo's for which brand communication is not allowed.</param>
    ''' <returns>
    ''' True, if brand communication is allowed for all ConnectedControlbox's
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 02.07.2015)--  
    Public Function isCBCommunicationAllowedOfBranding(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim iErrors As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' As in the wrapper above, the allowed and not-allowed lists come back through ByRef
            ' only when the caller passes variables.
            iErrors = isCBCommunicationAllowedOfBranding(lstConnectedControlboxInfo, lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors
    End Function


#End Region

#Region "metadata"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public readMetadata
    ''' 
    ''' read metadata from CB for specified Controlbox.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="oConnectedControlboxInfo">
    ''' ConnectedControlboxInfo, indicating the Controlbox to be used to upload.</param>
    ''' <param name="lstMetadata">
    ''' by ref parameter, platform independent list of all metadata.</param>
    ''' <returns>
    ''' In a byte-encoded value the read metadata for specified Controlbox error.
    ''' </returns>
    ''' -----------------------------------------------------------------------------------(09.02.2011)--
    Protected Function readMetadata(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' This method is Protected, so only this class and derived classes read metadata for
            ' one chosen box through it. Public callers use the first-box, all-boxes or list
            ' variants.
            iErrors = uploadMetadataFromCB(oConnectedControlboxInfo, lstMetadata)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public readMetadataFirstConnectedControlbox
    ''' 
    ''' read metadata from CB for first Controlbox.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstMetadata">
    ''' by ref parameter, platform independent list of all metadata.</param>
    ''' <returns>
    ''' In a byte-encoded value the read metadata error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 16.02.2011)--
    Public Function readMetadataFirstConnectedControlbox(ByVal oCCThreadHandling As enCCThreadHandling, ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            iErrors = uploadMetadataFromCB(lstMetadata)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public readMetadataAllConnectedControlboxList
    ''' 
    ''' read metadata from CB for all Controlbox's.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="dictMetadata">
    ''' dictionary with ConnectedControlbox and corresponding list metadata.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the read metadata for all Controlbox error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 17.02.2011)--
    Public Function readMetadataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement)), Optional ByVal dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Here dictConnectedControlboxInfoWithErrors is ByVal, unlike in the download, verify
            ' and clear wrappers. The inner call can fill a dictionary the caller passes in, but
            ' if it assigns a new one, the caller never sees it. Callers who want per-box errors
            ' must pass an instance.
            iErrors = uploadMetadataFromCBAllConnectedControlboxList(dictMetadata, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public readMetadata
    ''' 
    ''' read metadata from CB for Connected Controlbox List.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="lstConnectedControlboxInfo">
    ''' List of ConnectedControlboxInfo's.</param>
    ''' <param name="dictMetadata">
    ''' dictionary with ConnectedControlbox and corresponding list of metadata.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">
    ''' optional: individual error messages for the different controlboxes.</param>
    ''' <returns>
    ''' In a byte-encoded value the read metadata error.
    ''' </returns>
    ''' -----------------------------------------------------------------------(XXX 14.02.2011)--
    Public Function readMetadata(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement)), Optional ByVal dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim iErrors As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' As in readMetadataAllConnectedControlboxList, the error dictionary is ByVal. Only
            ' entries added to a dictionary the caller supplies come back.
            iErrors = uploadMetadataFromCB(lstConnectedControlboxInfo, dictMetadata, dictConnectedControlboxInfoWithErrors)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iErrors

    End Function

#End Region

#Region "CC Sub-Control Box Variant Name on CB"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    ''' Public readDisplayedControlboxName
    ''' 
    ''' connect CB, read displayed ControlboxName from one Slave, disconnect CB and return true if name is read.
    ''' </summary>
    ''' <param name="oCCThreadHandling">
    ''' parameter, which defines the CCThread handling.</param>
    ''' <param name="strCustomControlboxName">
    ''' by ref parameter, use displayed Controlbox name.</param>
    ''' <returns>
    ''' True, if name is read.
    ''' </returns>
    ''' -----------------------------------------------------------------------(13.03.2012)--
    Public Function readDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strCustomControlboxName As String) As Boolean

        Dim bSuccess As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The name comes back through the ByRef strCustomControlboxName. The Boolean only
            ' reports whether it was read.
            bSuccess = readDisplayedControlboxName(strCustomControlboxName)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bSuccess

    End Function

#End Region

End Class
End Namespace
