' Exposes control box reads, writes and clears (branding, product info, IU characteristic,
' hardware calibration, displayed name, diagnosis data, parametrization info and CBID data) as
' high-level calls that return a CommTaskFlow. Each method follows the same pattern: it resets any
' ByRef result list, picks the matching oCommBase operation with AddressOf, and passes it with a
' new CommTaskControl and its inputs to an ExecuteTaskFlow_* helper. The helper name shows the
' delegate's shape: None, T or TU for the inputs and None or VList for the output. Each optional
' ByRef flow lets a caller nest this execution in a parent flow. MethodImplOptions.Synchronized
' locks on the instance, so these calls on one object run one at a time.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Threading
Imports System.Runtime.CompilerServices
Imports GarroVik.CommHigh
Imports GarroVik.Communication
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.ComTypes
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.CBCommunicationPackets
Imports GarroVik.Module

Namespace CommHigh

    Partial Public MustInherit Class CommAbstract(Of X)
        Implements IDisposable

#Region "Private attributes"

#End Region ' "Private attributes"

#Region "High level functions"

        ' Branding

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadBranding(ByRef data As List(Of (clsConnectedControlboxInfo, ObjectData.enBranding)),
                                  Optional setToCB As Boolean = False,
                                  Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The caller's variable is replaced before the task runs, because the parameter is
            ' ByRef. Results from an earlier call are never mixed in, and the caller already holds
            ' the new empty list if the helper throws. Every read method below does the same.
            data = New List(Of (clsConnectedControlboxInfo, ObjectData.enBranding))
            ' The T argument is setToCB, and results go into data. The CommTaskControl's
            ' SendConnect is NONE here, as in every method except UploadAndGenerateDiagnosisData.
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadBranding, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, setToCB, data, flow)
        End Function

        ' Internal Product Info 

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadInternalProductInfo(ByRef data As List(Of (clsConnectedControlboxInfo, SInternalProductInfo)),
                                                           Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            data = New List(Of (clsConnectedControlboxInfo, SInternalProductInfo))
            ' The ByRef list's element type picks this overload, which gives a structured
            ' SInternalProductInfo per control box. AddressOf resolves to the oCommBase overload
            ' that matches the helper's delegate signature.
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.ReadInternalProductInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)
        End Function

        ''' <summary>
        ''' This overload returns each control box's product info as a string. bIncludeCRC is its
        ''' only input, and it defaults to False.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadInternalProductInfo(ByRef data As List(Of (clsConnectedControlboxInfo, String)),
                                                Optional bIncludeCRC As Boolean = False,
                                                Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            data = New List(Of (clsConnectedControlboxInfo, String))
            ' bIncludeCRC is the single T input and is forwarded unchanged. It is the only thing
            ' that separates this call from the structured overload's shape.
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadInternalProductInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, bIncludeCRC, data, flow)
        End Function

        ''' <summary>
        ''' Takes the product info as a string. The overload below takes the same data as raw bytes.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteInternalProductInfo(ByVal strIUCharacteristicString As String,
                                    Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' A T_None helper takes one input and produces no result list, so the returned flow is
            ' the only outcome.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteInternalProductInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, strIUCharacteristicString, flow)
        End Function

        ''' <summary>
        ''' The byte-array variant makes AddressOf bind to the oCommBase overload that accepts
        ''' Byte().
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteInternalProductInfo(ByVal aIUCharacteristic As Byte(), Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteInternalProductInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, aIUCharacteristic, flow)
        End Function

        ' Clear drive statistics

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ClearDriveStatistics(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Takes no input and produces no output. The same None_None shape is used by the other
            ' two clear operations and by WriteParametrizationInfo.
            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.ClearDriveStatistics, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        ' Clear fault memory

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ClearFaultMemory(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Same shape as ClearDriveStatistics, with only the oCommBase target changed.
            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.ClearFaultMemory, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        ' Clear logged currents

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ClearLoggedCurrents(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Same shape again. Adding a new parameterless operation means copying this line and
            ' changing the delegate target.
            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.ClearLoggedCurrents, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        ' IU Characteristic

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadIUCharacteristic(ByRef data As List(Of (clsConnectedControlboxInfo, String)),
                                             Optional bIncludeCRC As Boolean = False,
                                             Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The IU characteristic is returned as a string per control box. bIncludeCRC is
            ' forwarded as the T input.
            data = New List(Of (clsConnectedControlboxInfo, String))
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadIUCharacteristic, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, bIncludeCRC, data, flow)

        End Function

        ''' <summary>
        ''' The string and Byte() overloads of WriteIUCharacteristic differ only in the parameter
        ''' type that picks the oCommBase delegate.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteIUCharacteristic(ByVal strIUCharacteristicString As String,
                                              Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Forwards the string as the sole T input, with no result list.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteIUCharacteristic, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, strIUCharacteristicString, flow)

        End Function

        ''' <summary>
        ''' The Byte() form of WriteIUCharacteristic.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteIUCharacteristic(ByVal aIUCharacteristic As Byte(),
                                              Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' AddressOf resolves to the Byte() overload of oCommBase.WriteIUCharacteristic.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteIUCharacteristic, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, aIUCharacteristic, flow)

        End Function

        ' EEPROM Expert Hardware Data

        ''' <summary>
        ''' Hardware calibration data for EEPROM expert
        ''' </summary>
        ''' <param name="bIncludeCRC">If reading CRCs needed?</param>
        ''' <returns>3byte[ s16CurrentOffset | u8CurrentSlope | u8CurrentOffsetTemperature
        '''                                                    u16VoltageSlope[ 2368 / u16VoltageSlope + 0,5 ] = 1 / K_Us -> Us = K_Us * u16VoltageSlope - 1184
        '''                                    u16VoltageOffset] | crc (optional)</returns>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadHWCalibrationData(ByRef data As List(Of (clsConnectedControlboxInfo, String)),
                                              Optional bIncludeCRC As Boolean = False,
                                              Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The calibration data arrives as one string per control box. The layout is the one
            ' given in the summary above.
            data = New List(Of (clsConnectedControlboxInfo, String))
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadHWCalibrationData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, bIncludeCRC, data, flow)

        End Function

        ''' <summary>
        ''' Writes calibration data given as a string. A raw-byte overload follows.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteHWCalibrationData(ByVal strHWCalibDataString As String,
                                               Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Forwards the string as the T input. No result is collected.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteHWCalibrationData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, strHWCalibDataString, flow)

        End Function

        ''' <summary>
        ''' Byte() counterpart of the string write above.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteHWCalibrationData(ByVal aHWCalibData As Byte(),
                                               Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Binds to the Byte() overload of oCommBase.WriteHWCalibrationData.
            Return ExecuteTaskFlow_T_None(AddressOf oCommBase.WriteHWCalibrationData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, aHWCalibData, flow)

        End Function

        ''' <summary>
        ''' Passes both the data string and a merge pattern to
        ''' oCommBase.MergeWriteHWCalibrationData.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function MergeWriteHWCalibrationData(strHWCalibDataString As String, strHWCalibDataMergePattern As String,
                                               Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' In this call the two strings come before the CommTaskControl, while the call in
            ' WriteDisplayedControlboxName puts the control first. Keep each call's argument order
            ' as it is when editing.
            Return ExecuteTaskFlow_TU_None(AddressOf oCommBase.MergeWriteHWCalibrationData, strHWCalibDataString, strHWCalibDataMergePattern, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
        End Function

        'DisplayedControlboxName (former CB Name)

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadDisplayedControlboxName(ByRef data As List(Of (clsConnectedControlboxInfo, String)),
                                                     Optional setToCB As Boolean = False,
                                                     Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The T input is setToCB. The names come back as one string per control box.
            data = New List(Of (clsConnectedControlboxInfo, String))
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.ReadDisplayedControlboxName, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, setToCB, data, flow)

        End Function


        ''' <summary>
        ''' Has no Synchronized attribute. It only reads DisplayedControlboxName from oPSC, which
        ''' throws NullReferenceException if oPSC is Nothing. The lock is then taken by the string
        ''' overload it calls. verify defaults to True here, unlike the False defaults of the read
        ''' flags.
        ''' </summary>
        Public Function WriteDisplayedControlboxName(ByVal oPSC As ObjectData.clsParameterSetCollection,
                                                Optional verify As Boolean = True,
                                               Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Passes the existing flow reference on, so a parent flow given by the caller is used
            ' unchanged.
            Return WriteDisplayedControlboxName(oPSC.DisplayedControlboxName, verify, flow)
        End Function

        ''' <summary>
        ''' Overload that takes the name directly. The parameter-set overload above routes to this
        ''' one.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteDisplayedControlboxName(ByVal strDisplayedControlboxName As String,
                                                Optional verify As Boolean = True,
                                               Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            ' verify is passed as the T argument and the name as U, which is the reverse of their
            ' order in the parameter list. The order must match
            ' oCommBase.WriteDisplayedControlboxName.
            Return ExecuteTaskFlow_TU_None(AddressOf oCommBase.WriteDisplayedControlboxName, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, verify, strDisplayedControlboxName, flow)

        End Function

        ' DiagnosisData

        ''' <summary>
        ''' Execute taskflow uploading and generating diagnosis data
        ''' </summary>
        ''' <param name="lstDiagnosisData">List of uploaded and generated diagnosis data file objects with relation to cb info</param>
        ''' <param name="flow">Controlflow to add flow execution to a parent flow which treat several sub-flows</param>
        ''' <returns>Flow execution of current task and included tasks</returns>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadAndGenerateDiagnosisData(ByRef lstDiagnosisData As List(Of (clsConnectedControlboxInfo, ObjectData.clsDiagnosisDataFile)),
                                                           Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Fresh list, so only this run's diagnosis files are returned.
            lstDiagnosisData = New List(Of (clsConnectedControlboxInfo, ObjectData.clsDiagnosisDataFile))
            ' This is the only method in the class whose SendConnect is CONNECT instead of NONE.
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.UploadAndGenerateDiagnosisData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, lstDiagnosisData, flow)
        End Function

        ' ParametrizationInfo

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadParametrizationInfoDelegate(ByRef data As List(Of (clsConnectedControlboxInfo, String)),
                                                        Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' Results are strings paired with their control box info.
            data = New List(Of (clsConnectedControlboxInfo, String))
            ' The public name ends in Delegate, but it calls oCommBase.ReadParametrizationInfo.
            Return ExecuteTaskFlow_None_VList(AddressOf oCommBase.ReadParametrizationInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, data, flow)

        End Function

        ''' <summary>
        ''' Has no input and no result list. It matches ReadParametrizationInfoDelegate only by
        ''' name.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteParametrizationInfo(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The None_None shape, the same as the clear operations.
            Return ExecuteTaskFlow_None_None(AddressOf oCommBase.WriteParametrizationInfo, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)

        End Function

        ' CBID

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetCBIDData(bReadOut As Boolean,
                                     ByRef lstCBIDData As List(Of (clsConnectedControlboxInfo, List(Of IDataElement))),
                                     Optional bIgnoreSecurity As Boolean = False,
                                     Optional lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                     Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            ' Fresh list of element lists per control box. A Nothing filter is passed on as is.
            lstCBIDData = New List(Of (clsConnectedControlboxInfo, List(Of IDataElement)))
            ' The tuple is the single argument handed to the delegate. It carries the read-out
            ' and security flags and the filter, and this result type has no per-error-code detail.
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.GetCBIDData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, (bReadOut, bIgnoreSecurity, lstCBIDFilter), lstCBIDData, flow)
        End Function

        ''' <summary>
        ''' Same inputs as the overload above. The type of the caller's list picks this one, which
        ''' also pairs each control box's elements with a map from EXCPErrorPacketCode to the CBID
        ''' items that failed with it.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetCBIDData(bReadOut As Boolean,
                                     ByRef lstCBIDData As List(Of (clsConnectedControlboxInfo, (List(Of IDataElement), Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))))),
                                     Optional bIgnoreSecurity As Boolean = False,
                                     Optional lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                     Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            ' Nested tuple list, created fresh for the same reason as in the other reads.
            lstCBIDData = New List(Of (clsConnectedControlboxInfo, (List(Of IDataElement), Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)))))
            ' Same tuple input as the simpler overload. Only the delegate target changes, chosen
            ' by the VList element type.
            Return ExecuteTaskFlow_T_VList(AddressOf oCommBase.GetCBIDData, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.NONE}, (bReadOut, bIgnoreSecurity, lstCBIDFilter), lstCBIDData, flow)
        End Function

        ''' <summary>
        ''' Adapts a dictionary-based overload of the same name to the list form the other CBID
        ''' calls use.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetCBIDDataSingleCastRetry(bReadOut As Boolean,
                                                     ByRef lstCBIDData As List(Of (clsConnectedControlboxInfo, List(Of IDataElement))),
                                                     Optional bIgnoreSecurity As Boolean = False,
                                                     Optional lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                                     Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            ' The dictionary is keyed by clsConnectedControlboxInfo, so each control box appears
            ' at most once in the result.
            Dim dicCBIDData As New Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement))
            Try
                ' The Dictionary argument selects a different overload, so there is no recursion.
                ' The Synchronized lock is re-entrant because Monitor allows the same thread to
                ' enter again, so the nested synchronized call does not deadlock.
                Return GetCBIDDataSingleCastRetry(bReadOut, dicCBIDData, bIgnoreSecurity, lstCBIDFilter, flow)
            Finally
                ' Runs in Finally after the Return value has been computed. The caller therefore
                ' gets whatever entries the dictionary holds, even when the call throws. Entries
                ' keep the dictionary's enumeration order.
                lstCBIDData = dicCBIDData.Select(Function(kvp) (kvp.Key, kvp.Value)).ToList()
            End Try
        End Function

#End Region ' "High level functions"

    End Class

End Namespace
