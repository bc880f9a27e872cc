' Exposes control-box sequence operations as public methods on the generic CommAbstract class:
' factory and global image download, upload, verify and commit, single commands, and raw reads and
' writes. This part is compiled only when CONFIG_SIL3_ACTIVE is not defined and USE_PMODULE equals
' 1. Most methods pack their inputs into one value or value tuple. They then pass the matching
' oCommBase method, a CommTaskControl with a SendConnect mode, and the caller's flow to one of
' four ExecuteTaskFlow helpers, chosen by whether there is an input (T or None) and whether a
' per-device result list is kept (VList or None). The three collision and broadcast commands skip
' the helpers and build their CommTaskFlow directly. Every public method carries
' MethodImplOptions.Synchronized, which locks on the instance, so on one object these calls run
' one after another.
#If Not CONFIG_SIL3_ACTIVE Then
#If USE_PMODULE = 1 Then

Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.MC.Neo.CB
Imports GarroVik.CommHigh.clsCbBase

Namespace CommHigh


    Partial Public MustInherit Class CommAbstract(Of X) : Implements System.IDisposable

#Region "Member"

        ''' <summary>
        ''' Shared by every method in this part: each delegate target and each direct command goes
        ''' through this object, so a Nothing value fails as soon as a method builds its delegate or
        ''' makes its call.
        ''' </summary>
        Protected oCommBase As CommBase
#End Region

#Region "Sequence Download Commands"

        ''' <summary>
        ''' Writes aDataWrite with commit and begin-parameter flags. The three inputs travel as one
        ''' (Byte(), Boolean, Boolean) tuple, and each result in data pairs a control box with an
        ''' EXCPCommitErrors value.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadFactoryImage(
                aDataWrite() As Byte,
                bCommit As Boolean,
                bBeginParameterDownload As Boolean,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            ' A new list replaces whatever the caller passed in, so the caller's old list object
            ' is not handed to the helper and data starts empty.
            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            ' AddressOf binds to the oCommBase.DownloadFactoryImage overload whose signature fits
            ' the tuple type given as T, so the tuple's element order and types must match that
            ' overload.
            Return ExecuteTaskFlow_T_VList(Of (Byte(), Boolean, Boolean), EXCPCommitErrors)(AddressOf oCommBase.DownloadFactoryImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (aDataWrite, bCommit, bBeginParameterDownload), data, flow)
        End Function

        ''' <summary>
        ''' Same pattern as DownloadFactoryImage, but with a bare Byte() as T because there is only
        ''' one input.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadFactoryImageAndVerify(
                aDataWrite() As Byte,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_T_VList(Of Byte(), EXCPCommitErrors)(AddressOf oCommBase.DownloadFactoryImageAndVerify, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, aDataWrite, data, flow)
        End Function

        ''' <summary>
        ''' The result type here is Integer, not the EXCPCommitErrors used by the other download
        ''' methods, so each entry in data pairs a control box with an Integer.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteFactoryDataImage(
            ByVal aDataWrite() As Byte,
            ByVal bBeginParameterDownload As Boolean,
            ByRef data As List(Of (clsConnectedControlboxInfo, Integer)),
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, Integer))
            Return ExecuteTaskFlow_T_VList(Of (Byte(), Boolean), Integer)(AddressOf oCommBase.WriteFactoryDataImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (aDataWrite, bBeginParameterDownload), data, flow)
        End Function

        ''' <summary>
        ''' Takes no input, so the None_VList helper is used. Each result pairs a control box with
        ''' an EXCPCommitErrors value.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CommitWrittenFactoryDataImage(
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_None_VList(Of EXCPCommitErrors)(AddressOf oCommBase.CommitWrittenFactoryDataImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, data, flow)
        End Function

        ''' <summary>
        ''' Each result pairs a control box with a Tuple of a Version and an Integer-to-Decimal
        ''' dictionary. parsedData is assigned before the helper runs, so it is set even if the
        ''' helper throws.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadFactoryImageConfigVersionIndependend(
                ByRef parsedData As List(Of (clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, Decimal)))),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            parsedData = New List(Of (clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, Decimal))))
            Return ExecuteTaskFlow_None_VList(Of Tuple(Of Version, Dictionary(Of Integer, Decimal)))(AddressOf oCommBase.UploadFactoryImageConfigVersionIndependend, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, parsedData, flow)
        End Function

        ''' <summary>
        ''' This overload keeps no per-device data. The overload below takes data and gets back one
        ''' byte array per control box.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadFactoryImage(
                ByVal iEPROMImageSize As Integer,
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_T_None(Of Integer)(AddressOf oCommBase.UploadFactoryImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, iEPROMImageSize, flow)
        End Function

        ''' <summary>
        ''' Shares its name with the overload above. The helper type arguments (Of Integer, Byte())
        ''' make AddressOf bind to the oCommBase overload that fits the list-returning delegate.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadFactoryImage(
                ByVal iEPROMImageSize As Integer,
                ByRef data As List(Of (clsConnectedControlboxInfo, Byte())),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            Return ExecuteTaskFlow_T_VList(Of Integer, Byte())(AddressOf oCommBase.UploadFactoryImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, iEPROMImageSize, data, flow)
        End Function

        ''' <summary>
        ''' Unlike the download and upload methods, this runs with SendConnect NONE.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadFactoryDataImage(
                ByRef data As List(Of (clsConnectedControlboxInfo, Byte())),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            Return ExecuteTaskFlow_None_VList(Of Byte())(AddressOf oCommBase.ReadFactoryDataImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)
        End Function

        ''' <summary>
        ''' Verify also uses SendConnect NONE. aDataVerify and bCommit are packed as one (Byte(),
        ''' Boolean) tuple.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyFactoryImage(
                aDataVerify() As Byte,
                bCommit As Boolean,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_T_VList(Of (Byte(), Boolean), EXCPCommitErrors)(AddressOf oCommBase.VerifyFactoryImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, (aDataVerify, bCommit), data, flow)
        End Function
#End Region

#Region "Base command (send)"

        ''' <summary>
        ''' Sends a single command with no input and no result list through
        ''' ExecuteTaskFlow_None_None with SendConnect NONE. SendRestartDeviceCMD and SendS0ResetCMD
        ''' below follow the same form.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Function SendIdentificationDriveCMD(
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.SendIdentificationDriveCMD, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Function SendRestartDeviceCMD(
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.SendRestartDeviceCMD, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Function SendS0ResetCMD(
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.SendS0ResetCMD, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        ''' <summary>
        ''' Calls oCommBase directly instead of using a helper, so the result is recorded only
        ''' against FirstConnectedControlboxInfo. SendResolveCollision below performs the same
        ''' steps.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Function ResolveBusCollision(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            ' The new flow wraps Me.Self and a clone of any incoming flow, not the incoming object
            ' itself. With no incoming flow, Nothing is passed.
            Dim oFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, CType(flow.Clone, CommTaskFlow(Of X))))
            ' The returned pair holds the error code and its detail. The same pair feeds both the
            ' single device entry and the overall result.
            Dim ret As (enCommunicationErrors, SCommunicationError) = oCommBase.SendResolveCollision()

            ' Only one entry is added, for the first connected control box. The last argument is
            ' passed as Nothing.
            oFlow.AddDevice(ret.Item1, ret.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            oFlow.OverallResult = ret

            ' Replaces the caller's ByRef flow with the new one, so a caller chaining calls
            ' through the same variable picks up this result.
            flow = oFlow
            Return flow
        End Function

        ''' <summary>
        ''' Builds its flow the same way as ResolveBusCollision and records the broadcast result
        ''' against the first connected control box only.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Function SendRestartBroadcast(
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Dim oFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, CType(flow.Clone, CommTaskFlow(Of X))))
            Dim ret As (enCommunicationErrors, SCommunicationError) = oCommBase.SendRestartBroadcast()

            oFlow.AddDevice(ret.Item1, ret.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            oFlow.OverallResult = ret

            flow = oFlow
            Return flow
        End Function

        ''' <summary>
        ''' Same steps as ResolveBusCollision, calling the same oCommBase.SendResolveCollision.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Public Function SendResolveCollision(
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Dim oFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, CType(flow.Clone, CommTaskFlow(Of X))))
            Dim ret As (enCommunicationErrors, SCommunicationError) = oCommBase.SendResolveCollision()

            oFlow.AddDevice(ret.Item1, ret.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
            oFlow.OverallResult = ret

            flow = oFlow
            Return flow
        End Function

#End Region

#Region "Sequence NEO global image"

        ''' <summary>
        ''' This overload keeps no result list. The two flags go as a (Boolean, Boolean) tuple to
        ''' ExecuteTaskFlow_T_None.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImage(
                bUseImageFileInfo As Boolean,
                bDongle As Boolean,
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_T_None(Of (Boolean, Boolean))(AddressOf oCommBase.DownloadGlobalImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (bUseImageFileInfo, bDongle), flow)
        End Function

        ''' <summary>
        ''' The five flags are packed in parameter order into one tuple. AddressOf binds to the
        ''' oCommBase.DownloadGlobalImage overload that takes this five-Boolean tuple and returns
        ''' EXCPCommitErrors results, not the two-flag one used above.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImage(
                bCommit As Boolean,
                bBeginParameterDownload As Boolean,
                bUseImageFileInfo As Boolean,
                bDongle As Boolean,
                bWriteDisplayedControlboxName As Boolean,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_T_VList(Of (Boolean, Boolean, Boolean, Boolean, Boolean), EXCPCommitErrors)(AddressOf oCommBase.DownloadGlobalImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (bCommit, bBeginParameterDownload, bUseImageFileInfo, bDongle, bWriteDisplayedControlboxName), data, flow)
        End Function

        ''' <summary>
        ''' iVerifyImageSize is the only non-Boolean input and stays last in the tuple, matching the
        ''' (Boolean, Boolean, Boolean, Boolean, Integer) type argument.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImageVerifyVersionCheck(
                bVerify As Boolean,
                bVersioncheck As Boolean,
                bUseImageFileInfo As Boolean,
                bDownwardCompatibilityOnly As Boolean,
                iVerifyImageSize As Integer,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_T_VList(Of (Boolean, Boolean, Boolean, Boolean, Integer), EXCPCommitErrors)(AddressOf oCommBase.DownloadGlobalImageVerifyVersionCheck, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, iVerifyImageSize), data, flow)
        End Function

        ''' <summary>
        ''' The four inputs go as a (Boolean, Boolean, Boolean, Integer) tuple. The image size again
        ''' comes last.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadGlobalImageAndVerify(
                bUseImageFileInfo As Boolean,
                bDongle As Boolean,
                bWriteDisplayedControlboxName As Boolean,
                iVerifyImageSize As Integer,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_T_VList(Of (Boolean, Boolean, Boolean, Integer), EXCPCommitErrors)(AddressOf oCommBase.DownloadGlobalImageAndVerify, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (bUseImageFileInfo, bDongle, bWriteDisplayedControlboxName, iVerifyImageSize), data, flow)
        End Function

        ''' <summary>
        ''' The two UploadGlobalImage overloads differ only in whether an EPROM image size is
        ''' passed. Neither keeps a result list.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadGlobalImage(
                bDongle As Boolean,
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_T_None(Of Boolean)(AddressOf oCommBase.UploadGlobalImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, bDongle, flow)
        End Function

        ''' <summary>
        ''' The size travels first in an (Integer, Boolean) tuple, which selects the sized
        ''' oCommBase.UploadGlobalImage overload.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadGlobalImage(
                intEPROMImageSize As Integer,
                bDongle As Boolean,
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_T_None(Of (Integer, Boolean))(AddressOf oCommBase.UploadGlobalImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (intEPROMImageSize, bDongle), flow)
        End Function

        ''' <summary>
        ''' The no-input overload goes through ExecuteTaskFlow_None_VList. The overload below passes
        ''' its inputs as one tuple.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyGlobalImage(
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            Return ExecuteTaskFlow_None_VList(Of EXCPCommitErrors)(AddressOf oCommBase.VerifyGlobalImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, data, flow)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyGlobalImage(
                bCommit As Boolean,
                bDongle As Boolean,
                iVerifyImageSize As Integer,
                ByRef data As List(Of (clsConnectedControlboxInfo, EXCPCommitErrors)),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, EXCPCommitErrors))
            ' Commit, dongle and size go in that order as (Boolean, Boolean, Integer).
            Return ExecuteTaskFlow_T_VList(Of (Boolean, Boolean, Integer), EXCPCommitErrors)(AddressOf oCommBase.VerifyGlobalImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (bCommit, bDongle, iVerifyImageSize), data, flow)
        End Function

#End Region

#Region "Sequence Upload Neo Global Image"

        ''' <summary>
        ''' Compares the image size obtained for oConnectedControlboxInfo with
        ''' oCommBase.GetEPROMImageSize and returns a result pair without building a flow. Unlike
        ''' the public methods, it is not marked synchronized.
        ''' </summary>
        Protected Function CheckEPROMSize(
            ByVal bReadEpromSizeFromCB As Boolean,
            ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) _
                As (enCommunicationErrors, SCommunicationError)

            Dim oCommunicationError As New SCommunicationError(0)
            ' Starts at 0, so if GetGlobalParameterImageSize leaves it unchanged, the check below
            ' fails.
            Dim iEpromSize As Integer = 0

            oCommBase.GetGlobalParameterImageSize(oConnectedControlboxInfo, bReadEpromSizeFromCB, iEpromSize)
            ' Both conditions are needed: a size of 0 never passes, even when GetEPROMImageSize
            ' also returns 0. For example, a read of 4096 against an expected 4096 gives OK. A
            ' read of 4096 against 8192, or a read of 0, gives COMM_ERR_CANCELLED with
            ' ERR_EPROM_SIZE.
            If iEpromSize > 0 AndAlso oCommBase.GetEPROMImageSize = iEpromSize Then
                Return (enCommunicationErrors.OK, New SCommunicationError(0))
            Else
                Return (enCommunicationErrors.COMM_ERR_CANCELLED, New SCommunicationError(ECommunicationError.ERR_EPROM_SIZE))
            End If
        End Function

        ''' <summary>
        ''' Runs with no input and no result list, using SendConnect CONNECT like the other image
        ''' sequences.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadLCLImage(
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.UploadLCLImage, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, flow)
        End Function

#End Region

#Region "interface to boot_FWUpgradeAtmelDebug"

        'NON BASE CB
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadData(
                ByRef data As List(Of (clsConnectedControlboxInfo, Byte())),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            ' The methods in this region use SendConnect ISALIVE rather than CONNECT or NONE. This
            ' overload takes no address or length.
            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            Return ExecuteTaskFlow_None_VList(Of Byte())(AddressOf oCommBase.ReadData, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, data, flow)
        End Function

        ''' <summary>
        ''' Address and length are packed as a (Long, Integer) tuple, which selects the matching
        ''' ReadData overload on oCommBase.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadData(
                ByVal lngAddress As Long,
                ByVal intLength As Integer,
                ByRef data As List(Of (clsConnectedControlboxInfo, Byte())),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            Return ExecuteTaskFlow_T_VList(Of (Long, Integer), Byte())(AddressOf oCommBase.ReadData, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (lngAddress, intLength), data, flow)
        End Function

        ''' <summary>
        ''' Adds an EDataLocation as the first tuple element. The three ReadData overloads differ
        ''' only in this tuple shape.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadData(
                oDataLocation As EDataLocation,
                lngAddress As Long,
                intLength As Integer,
                ByRef data As List(Of (clsConnectedControlboxInfo, Byte())),
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            data = New List(Of (clsConnectedControlboxInfo, Byte()))
            Return ExecuteTaskFlow_T_VList(Of (EDataLocation, Long, Integer), Byte())(AddressOf oCommBase.ReadData, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (oDataLocation, lngAddress, intLength), data, flow)
        End Function

        ''' <summary>
        ''' Writes one byte. The tuple order (location, byte, address) follows the parameter order,
        ''' so here the address comes last, while in ReadData it comes right after the location.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteData(
                oLocation As EDataLocation,
                btData As Byte,
                lngAddress As Long,
                Optional ByRef flow As CommTaskFlow(Of X) = Nothing
        ) As CommTaskFlow(Of X)

            Return ExecuteTaskFlow_T_None(Of (EDataLocation, Byte, Long))(AddressOf oCommBase.WriteData, New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.ISALIVE}, (oLocation, btData, lngAddress), flow)
        End Function

#End Region

    End Class
End Namespace

#End If
#End If
