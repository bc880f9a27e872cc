' Forwards LOGIClink parameter, power supply, programming dongle and XCP bootloader image
' operations from this generic layer to oCommBase, and reports each outcome as a CommTaskFlow(Of
' X). Most methods follow one of two patterns. In the direct pattern, oCommBase is called for
' FirstConnectedControlboxInfo only, and the returned pair is stored as a device entry and as
' OverallResult in a new flow seeded from a clone of the caller's flow. In the helper pattern, an
' AddressOf delegate, a CommTaskControl carrying the SendConnect mode, any arguments and a
' per-device output list go to an ExecuteTaskFlow_* routine. Every flow-returning method both
' returns the new flow and writes it back through the ByRef flow parameter, so passing the same
' variable chains successive calls.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports Tools

Namespace CommHigh
    Partial Public MustInherit Class CommAbstract(Of X)
        Implements IDisposable

#Region "Attributes"
#End Region

#Region "Private logic conditions LOGIClink"
#Region "communication tasks"
        ''' <summary>
        ''' MethodImplOptions.Synchronized on an instance method locks the CommAbstract object, so
        ''' only one synchronized method runs on a given instance at a time. Here bCommit defaults
        ''' to False and bFirstDeviceAccess to True, and both are forwarded unchanged.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyLOGIClinkParameter(oParameterType As Communication.Accessory.LOGIClink.EParameterLayers, lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional bCommit As Boolean = False, Optional bFirstDeviceAccess As Boolean = True, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' flow?.Clone() yields Nothing when the caller passed no flow; otherwise the new flow
            ' is seeded from a clone rather than the caller's own object.
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            ' The call targets only the first connected controlbox; result is a tuple whose two
            ' items are consumed below.
            Dim result = oCommBase.VerifyLOGIClinkParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType, lstSingleParameterList, bCommit, bFirstDeviceAccess)
            ' Records the tuple's two items as the entry for that same controlbox; the fourth
            ' argument is left as Nothing.
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            ' The whole tuple also becomes the flow's overall result, since only one device took
            ' part.
            rFlow.OverallResult = result
            ' Overwriting the ByRef parameter lets a caller that passed a variable receive the new
            ' flow without using the return value.
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' List overload: the whole parameter list goes to oCommBase in one call, and
        ''' oErrorPacketInfo is filled in by that call through ByRef.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadLOGIClinkParameter(oParameterType As Communication.Accessory.LOGIClink.EParameterLayers, lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), bCommit As Boolean, bVerify As Boolean, ByRef oErrorPacketInfo As SPacketInfo, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.DownloadLOGIClinkParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType, lstSingleParameterParameterization, bCommit, bVerify, oErrorPacketInfo)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function
        ''' <summary>
        ''' Single-parameter overload: takes one KeyValuePair, and its fourth flag is bFirstAccess
        ''' where the list overload has bVerify.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadLOGIClinkParameter(oParameterType As Communication.Accessory.LOGIClink.EParameterLayers, kvpSingleParameter As KeyValuePair(Of Integer, Byte()), bCommit As Boolean, bFirstAccess As Boolean, ByRef oErrorPacketInfo As SPacketInfo, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.DownloadLOGIClinkParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType, kvpSingleParameter, bCommit, bFirstAccess, oErrorPacketInfo)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' Commits one parameter layer as its own step, sending no parameter values.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CommitLOGIClinkParameter(oParameterType As Communication.Accessory.LOGIClink.EParameterLayers, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.CommitLOGIClinkParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' Unsets one parameter by ID; bFirstWrite and bCommit are forwarded in that order.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UnsetParameter(oParameterType As Communication.Accessory.LOGIClink.EParameterLayers, iParameterID As Integer, bFirstWrite As Boolean, bCommit As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.UnsetParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType, iParameterID, bFirstWrite, bCommit)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

#End Region
#End Region

#Region "Private logic conditions Powersupply"
#Region "tasks"
        ''' <summary>
        ''' sPowerSupplyParameter is passed ByRef into oCommBase, so whatever that call leaves in it
        ''' reaches the caller.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadPowerSupplyParameter(ByRef sPowerSupplyParameter As String, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.UploadPowerSupplyParameter(oCommBase.FirstConnectedControlboxInfo, sPowerSupplyParameter)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyPowerSupplyParameter(sPowerSupplyParameter As String, oVersion As Version, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            ' Parameter text and version are packed into one tuple argument for oCommBase.
            Dim result = oCommBase.VerifyPowerSupplyParameter(oCommBase.FirstConnectedControlboxInfo, (sPowerSupplyParameter, oVersion))
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadPowerSupplyParameter(sPowerSupplyParameter As String, oVersion As Version, verify As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            ' Same packing as the verify call, with the verify flag added as the tuple's third
            ' element.
            Dim result = oCommBase.DownloadPowerSupplyParameter(oCommBase.FirstConnectedControlboxInfo, (sPowerSupplyParameter, oVersion, verify))
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

#End Region
#End Region

#Region "Condition Base"
#Region "Tasks"
        ''' <summary>
        ''' Uses the helper pattern with SendConnect set to ISALIVE; each list entry pairs a
        ''' controlbox with an integer.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadBuildNr(ByRef data As List(Of (clsConnectedControlboxInfo, Integer)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Any list the caller passed is replaced by a fresh one, so entries from an earlier
            ' call are not carried over.
            data = New List(Of (clsConnectedControlboxInfo, Integer))
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.ReadBuildNr, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, data, flow)
        End Function

#End Region
#End Region

#Region "Private Function Programming Dongle HW V1.0 (with external power supply)"
#Region "Communication-Tasks"

        ''' <summary>
        ''' bFastMode is forwarded as is; the outcome is available only through the returned flow.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CheckIsDongleConnected(bFastMode As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.CheckIsDongleConnected(oCommBase.FirstConnectedControlboxInfo, bFastMode)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' All four flags and iVerifyImageSize, which defaults to -1, go to oCommBase unchanged and
        ''' in declaration order.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ParametrizeDongle(bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean, bUseImageFile As Boolean, Optional iVerifyImageSize As Integer = -1, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.ParametrizeDongle(oCommBase.FirstConnectedControlboxInfo, bCommit, bVerifyDongleData, bVerifyEpromImage, bUseImageFile, iVerifyImageSize)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' No data comes back to the caller here; only the status pair is recorded in the flow.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadDongle(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.UploadDongle(oCommBase.FirstConnectedControlboxInfo)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' strConfigVersion is filled by oCommBase through ByRef.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadAndGetConnectedDongleVersionInfo(ByRef strConfigVersion As String, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.ReadAndGetConnectedDongleVersionInfo(oCommBase.FirstConnectedControlboxInfo, strConfigVersion)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' This overload only reports the status; the overload below also hands back the parsed
        ''' dongle data.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadDongleDataImage(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.ReadDongleDataImage(oCommBase.FirstConnectedControlboxInfo)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' oParsedDongleData is passed ByRef, so the parsed SDongleData written by oCommBase
        ''' reaches the caller.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadDongleDataImage(ByRef oParsedDongleData As clsCommunicationBaseHandler.SDongleData, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.ReadDongleDataImage(oCommBase.FirstConnectedControlboxInfo, oParsedDongleData)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function
        ''' <summary>
        ''' Unlike the task methods, this is not synchronized and builds no flow; the Boolean from
        ''' oCommBase is returned directly.
        ''' </summary>
        Public Function BuildDongleData(iDongleRev As Integer, bUseImageFile As Boolean) As Boolean
            Return oCommBase.BuildDongleData(oCommBase.FirstConnectedControlboxInfo, iDongleRev, bUseImageFile)
        End Function
        ''' <summary>
        ''' Overload that also returns the built binary image and dongle data through ByRef; it is
        ''' likewise not synchronized.
        ''' </summary>
        Public Function BuildDongleData(iDongleRev As Integer, bUseImageFile As Boolean, ByRef btBinaryImage As Byte(), ByRef oDongleData As clsCommunicationBaseHandler.SDongleData) As Boolean
            Return oCommBase.BuildDongleData(oCommBase.FirstConnectedControlboxInfo, iDongleRev, bUseImageFile, btBinaryImage, oDongleData)
        End Function
        ''' <summary>
        ''' Returns the SCommunicationError from oCommBase directly instead of wrapping it in a
        ''' flow.
        ''' </summary>
        Public Function ParseDongleData(ByRef oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As SCommunicationError
            Return oCommBase.ParseDongleData(oCommBase.FirstConnectedControlboxInfo, oParsedDongleData)
        End Function
        ''' <summary>
        ''' Forwards the format request for the first connected controlbox and records its status
        ''' pair.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function FormatDongle(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.FormatDongle(oCommBase.FirstConnectedControlboxInfo)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

        ''' <summary>
        ''' bCommit defaults to False and iVerifyImageSize to -1; both are forwarded with
        ''' bUseImageFileInfo unchanged.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyDongleParameterFileAndDongleData(bUseImageFileInfo As Boolean, Optional bCommit As Boolean = False, Optional iVerifyImageSize As Integer = -1, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Dim rFlow As New CommTaskFlow(Of X)(Self, DirectCast(flow?.Clone(), CommTaskFlow(Of X)))
            Dim result = oCommBase.VerifyDongleParameterFileAndDongleData(oCommBase.FirstConnectedControlboxInfo, bUseImageFileInfo, bCommit, iVerifyImageSize)
            rFlow.AddDevice(result.Item1, result.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            rFlow.OverallResult = result
            flow = rFlow
            Return flow
        End Function

#End Region

#End Region

#Region "Bootloader LPC_XCP"
#Region "Inits"
        ''' <summary>
        ''' Initialise first compatible Xcp Bootloader
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function InitBootloader(oLimitedDetectedDeviceEnumClass As EBootloaderClasses, Optional oDeviceClassification As EDeviceClassifications = EDeviceClassifications.Screens) As Boolean
            ' Calls the full overload with bDoNotAddToConnectedDeviceList False and a new empty
            ' list, so the caller never sees which bootloaders were found.
            Return InitBootloader(oLimitedDetectedDeviceEnumClass, False, New List(Of clsConnectedControlboxInfo), oDeviceClassification)
        End Function
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function InitBootloader(oLimitedDetectedDeviceEnumClass As EBootloaderClasses, bDoNotAddToConnectedDeviceList As Boolean, ByRef lstConnectedBootloader As List(Of clsConnectedControlboxInfo), Optional oDeviceClassification As EDeviceClassifications = EDeviceClassifications.Screens) As Boolean
            ' Detection is left entirely to oCommBase; its Boolean result is returned as is, with
            ' no flow.
            Return oCommBase.InitBootloader(oLimitedDetectedDeviceEnumClass, bDoNotAddToConnectedDeviceList, lstConnectedBootloader, oDeviceClassification)
        End Function

#End Region

#Region "Communication-Tasks"
        ''' <summary>
        ''' Helper pattern with no input and no output list; SendConnect is NONE for this and the
        ''' two version queries below.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function IsBootloaderAlive(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.IsBootloaderAlive, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetBootloaderVersionInfo(ByRef data As List(Of (clsConnectedControlboxInfo, (String, String))), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Unlike the methods that create a fresh list first, data is handed on to the helper
            ' as the caller supplied it.
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.GetBootloaderVersionInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadBootloaderVersion(ByRef data As List(Of (clsConnectedControlboxInfo, Version)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Each entry pairs a controlbox with its bootloader Version; data is handed on as
            ' supplied, like the call above.
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.ReadBootloaderVersion, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)
        End Function

#Region "Bootloader - ApplicationData Image Tasks"
#Region "DownloadImage"
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadAdaptiveImage(aDataWrite As Byte(), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Shorthand overload: the named tuple sets both bCommit and bBeginParameterDownload to
            ' True.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.DownloadAdaptiveImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (aDataWrite, bCommit:=True, bBeginParameterDownload:=True), flow)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadAdaptiveImage(aDataWrite As Byte(), bCommit As Boolean, bBeginParameterDownload As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Both DownloadAdaptiveImage overloads pass AddressOf oCommBase.DownloadAdaptiveImage;
            ' the language resolves it to the oCommBase overload matching the helper's delegate
            ' type.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.DownloadAdaptiveImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (aDataWrite, bCommit, bBeginParameterDownload), flow)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadAdaptiveImageAndVerify(aDataWrite As Byte(), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The byte array is passed on its own rather than inside a tuple, because no extra
            ' flags are forwarded.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.DownloadAdaptiveImageAndVerify, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, aDataWrite, flow)
        End Function

#End Region
#Region "WriteOnlyImage"
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteAdaptiveDataImage(aDataWrite As Byte(), bBeginParameterDownload As Boolean, ByRef data As List(Of (clsConnectedControlboxInfo, Integer)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' A fresh result list is created before the helper runs, dropping any entries the
            ' caller's list held.
            data = New List(Of (clsConnectedControlboxInfo, Integer))
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.WriteAdaptiveDataImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (aDataWrite, bBeginParameterDownload), data, flow)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CommitWrittenAdaptiveDataImage(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Commit is a separate call with SendConnect CONNECT; nothing here ties it to a
            ' preceding WriteAdaptiveDataImage.
            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.CommitWrittenAdaptiveDataImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, flow)
        End Function

#End Region
#Region "UploadImage"
#Region "CRC method"
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadAdaptiveImage(iEPROMImageSize As Integer, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Uses ExecuteTaskFlow_T_None, so no per-device image data is returned; AddressOf
            ' resolves to the oCommBase overload fitting that helper.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.UploadAdaptiveImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, iEPROMImageSize, flow)
        End Function
#End Region
#Region "Binary method"
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadAdaptiveImage(iEPROMImageSize As Integer, ByRef data As List(Of (clsConnectedControlboxInfo, Byte())), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            ' Same oCommBase name as the CRC overload, but through ExecuteTaskFlow_T_VList, so a
            ' per-device byte array list is filled.
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.UploadAdaptiveImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, iEPROMImageSize, data, flow)
        End Function
#End Region


        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadAdaptiveDataImage(ByRef data As List(Of (clsConnectedControlboxInfo, Byte())), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Reads with no input argument; the fresh list collects a byte array per controlbox.
            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.ReadAdaptiveDataImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, data, flow)
        End Function

#End Region
#Region "VerifyImage"
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyAdaptiveImage(aDataVerify As Byte(), bCommit As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Verify data and bCommit are passed together as one tuple argument.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.VerifyAdaptiveImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (aDataVerify, bCommit), flow)
        End Function

#End Region
#Region "FactoryImage"
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadFactoryImage(aDataWrite As Byte(), ByRef data As List(Of (clsConnectedControlboxInfo, ControlBoxXCP.EXCPCommitErrors)), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The fresh list receives one EXCPCommitErrors value per controlbox.
            data = New List(Of (clsConnectedControlboxInfo, ControlBoxXCP.EXCPCommitErrors))
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.DownloadFactoryImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, aDataWrite, data, flow)
        End Function

#End Region
#End Region 'of image tasks

#End Region
#End Region

    End Class
End Namespace
