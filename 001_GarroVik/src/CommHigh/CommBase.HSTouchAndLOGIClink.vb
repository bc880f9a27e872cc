' Implements the HSTouch and LOGIClink operations of CommBase: reading a connected controlbox's
' version info, reading, writing and verifying the raw HSTouch parameter image, and thin wrappers
' that hand LOGIClink layer and parameter requests to the generic single-parameter routines. Every
' public method here is marked Synchronized, so calls on one CommBase instance run one at a time.
' Nested calls, such as Download calling Verify calling Upload, re-enter the same lock on the same
' thread. HSTouch writes and verifies first pass CommTouchDeviceCheck, which matches the
' parameter's device family and structure version to the attached device. Verification reads the
' device image back, converts it to hex and compares it with the stored hex string, and every
' method reports an (errorNumber, info) tuple.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Runtime.CompilerServices
Imports GarroVik.Communication
Imports GarroVik.Communication.Base

Namespace CommHigh

    Partial Public Class CommBase
        Implements IDisposable

#Region "HSTouch BL"
        ''' <summary>
        ''' Rereads version info until the display string looks usable, then returns the revision
        ''' text and the comparable config revision through the ByRef tuple. On any failure data is
        ''' reset to a pair of empty strings.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ReadAndGetConnectedControlboxVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef data As (sVersionInfo As String, ComparableFormattedConfigRevision As String)) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' FeatureResult stays OK unless a refresh runs; after the loop it holds the result of
            ' the last UpdateGetVersionInfo call, which decides the first error branch below.
            Dim FeatureResult As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError) = (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
            Dim sRevision As String = ""
            Dim sDisplayText As String = ""

            ' The caller's ComparableFormattedConfigRevision is the value handed to
            ' getConnectedControlboxVersionInfo, and whatever this local holds afterwards is
            ' returned in data on success.
            Dim sComparableFormattedConfigRevision As String = data.ComparableFormattedConfigRevision

            ' Both calls run before the display string is read, and any values they return are
            ' discarded.
            Call ReadDisplayedControlboxName(oConnectedControlboxInfo, True, "")
            Call ReadBranding(oConnectedControlboxInfo, True, Nothing)

            ' Makes at most two refresh attempts: a blank display string or one containing "?"
            ' triggers UpdateGetVersionInfo, and the loop leaves as soon as a pass finds a usable
            ' string. Example: the string is blank, a refresh runs, the second pass still finds it
            ' blank and refreshes again, and the loop ends without a third check.
            For i = 0 To 1
                sDisplayText = oConnectedControlboxInfo.CBShortInfoDisplayString
                If (sDisplayText.Trim() = "" Or sDisplayText.Contains("?")) Then
                    FeatureResult = UpdateGetVersionInfo(oConnectedControlboxInfo)
                Else
                    Exit For
                End If
            Next

            ' Read after the loop whatever the refresh outcome; an empty result is treated below
            ' as a device that is not connected.
            sRevision = oConnectedControlboxInfo.getConnectedControlboxVersionInfo(sComparableFormattedConfigRevision, False)

            ' An error from the refresh takes precedence over an empty revision. Both paths clear
            ' data to empty strings, so callers never keep earlier values.
            If FeatureResult.info.IsError Then
                data = ("", "")
                Return FeatureResult
            ElseIf sRevision = "" Then
                data = ("", "")
                Return (enCommunicationErrors.eConnectedControlboxNotConnected, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eConnectedControlboxNotConnected))
            Else
                data = (sRevision, sComparableFormattedConfigRevision)
                Return (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
            End If

        End Function

        ''' <summary>
        ''' Reads the raw parameter image from an HSTouch device and returns it hex-encoded in
        ''' oTouchParameter, tagged with device family and the device's config version.
        ''' oTouchParameter is reset to an empty instance first, so it is empty on every failure
        ''' path.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            Dim FeatureResult As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError) = (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
            ' Defaults are the TOUCH family and 256 bytes; a device type matching neither branch
            ' below keeps them.
            Dim iMaxTouchParameterSize As Integer = 256
            Dim enParameterFamily As SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily = SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH
            Dim sDeviceParameter As String = ""
            Dim sParameterStructureVersion As String = ""

            oTouchParameter = New SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter(True)

            ' Family and buffer size follow the device type: HSTOUCH reads 256 bytes of the TOUCH
            ' family, while HSTOUCH_UI and eHSTouchL read 512 bytes of the TOUCH_UI family.
            If oConnectedControlboxInfo?.Controlbox.DeviceType = DataTypes.EDevice.HSTOUCH Then
                enParameterFamily = SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH
                iMaxTouchParameterSize = 256
            ElseIf oConnectedControlboxInfo?.Controlbox.DeviceType = DataTypes.EDevice.HSTOUCH_UI OrElse
                   oConnectedControlboxInfo?.Controlbox.DeviceType = DataTypes.EDevice.eHSTouchL Then
                enParameterFamily = SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH_UI
                iMaxTouchParameterSize = 512
            End If

            If (iMaxTouchParameterSize > 0) Then
                ' VB array bounds are upper indices, so size minus one gives exactly 256 or 512
                ' elements.
                Dim bData(iMaxTouchParameterSize - 1) As Byte

                ' Requests the whole buffer from offset 0, even when the device uses only part of
                ' it.
                Dim infoRead = oConnectedControlboxInfo.Controlbox.Read(bData, 0, bData.Length)

                ' A read failure returns the device's own error info under
                ' eConnectedControlboxNotConnected, leaving oTouchParameter empty.
                If infoRead.IsError Then
                    sDeviceParameter = ""
                    Return (enCommunicationErrors.eConnectedControlboxNotConnected, infoRead)
                Else
                    ' For HSTOUCH only the used part of the image counts, as computed by
                    ' GetParameterImageSizeUsed; the other types take the full buffer. Example: an
                    ' HSTOUCH_UI read keeps all 512 bytes, while an HSTOUCH image with a used size
                    ' of 100 keeps only the first 100 of 256.
                    Dim iParameterImageSize As Integer = 0
                    'calc size in data
                    If oConnectedControlboxInfo?.Controlbox.DeviceType = DataTypes.EDevice.HSTOUCH Then
                        iParameterImageSize = UART.Accessory.HSTOUCH.GetParameterImageSizeUsed(bData)
                    ElseIf bData Is Nothing Then
                        iParameterImageSize = 0
                    Else
                        iParameterImageSize = bData.Length
                    End If

                    ' A used size of zero is reported as not connected, and oTouchParameter is set
                    ' back to an empty instance.
                    If iParameterImageSize > 0 Then
                        Dim bWriteData(iParameterImageSize - 1) As Byte
                        System.Array.Copy(bData, bWriteData, iParameterImageSize)
                        ' Only the trimmed copy is hex-encoded, so the stored text covers just the
                        ' used bytes; VerifyHSTouchParameter relies on this when it compares
                        ' prefixes.
                        sDeviceParameter = Tools.Utilities.clsConvert.convertBytesToHexString(bWriteData)
                        ' The structure version comes from the device's ConfigVersion at read
                        ' time, and CommTouchDeviceCheck later compares it for TOUCH_UI
                        ' parameters.
                        sParameterStructureVersion = oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.ConfigVersion.ToString
                        oTouchParameter = New SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter(enParameterFamily, sParameterStructureVersion, sDeviceParameter)
                    Else
                        FeatureResult = (enCommunicationErrors.eConnectedControlboxNotConnected, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eConnectedControlboxNotConnected))
                        oTouchParameter = New SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter(True)
                    End If
                End If
            Else
                FeatureResult = (enCommunicationErrors.eConnectedControlboxNotConnected, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eConnectedControlboxNotConnected))
                oTouchParameter = New SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter(True)
            End If
            Return FeatureResult
        End Function

        ''' <summary>
        ''' Checks a stored parameter set against the device: family and structure version first,
        ''' then a fresh upload compared as hex text.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            Dim FeatureResult As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError) = (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
            Dim sDeviceParameter As String = ""
            Dim oDeviceParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter = Nothing

            ' Returns the check's error early if device type or version does not fit, without
            ' reading the device.
            FeatureResult = CommTouchDeviceCheck(oConnectedControlboxInfo, oTouchParameter.DeviceFamily, oTouchParameter.ParameterStructureVersionAsVersion)

            If (Not FeatureResult.info.IsError) Then
                ' Reads into a new instance through the ByRef argument; the Synchronized lock is
                ' re-entered on the same thread, so this nested call does not block.
                FeatureResult = UploadHSTouchParameter(oConnectedControlboxInfo, oDeviceParameter)
                If (Not FeatureResult.info.IsError) Then
                    sDeviceParameter = oDeviceParameter.Parameter
                    ' An empty device string skips the comparison and returns the Upload result
                    ' unchanged.
                    If (sDeviceParameter.Length > 0) Then
                        ' Compares only as many characters as the shorter string has, so a longer
                        ' device image matches when its start equals the stored text. Example: for
                        ' a stored string of 400 characters and a device string of 512, the first
                        ' 400 device characters are compared. If the stored string is the longer
                        ' one, the device text keeps its full length and the comparison reports a
                        ' mismatch.
                        Dim icompSize As Integer = Math.Min(oTouchParameter.Parameter.Length, sDeviceParameter.Length)
                        sDeviceParameter = sDeviceParameter.Substring(0, icompSize)
                        ' Two-argument String.Compare is case-sensitive, so hex text that differs
                        ' only in letter case counts as a mismatch.
                        If String.Compare(oTouchParameter.Parameter, sDeviceParameter) = 0 Then
                            Return (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
                        Else
                            Return (enCommunicationErrors.eCommParameterMismatch, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eCommParameterMismatch))
                        End If
                    End If
                End If
            End If
            Return FeatureResult
        End Function

        ''' <summary>
        ''' Writes a stored HSTouch parameter image to the device and, when parameter.verify is set,
        ''' reads it back for comparison.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (Parameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter, verify As Boolean)) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            Dim FeatureResult As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError) = (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))

            ' The device check must pass before anything is written; on failure its result is
            ' returned unchanged.
            FeatureResult = CommTouchDeviceCheck(oConnectedControlboxInfo, parameter.Parameter.DeviceFamily, parameter.Parameter.ParameterStructureVersionAsVersion)

            If (Not FeatureResult.info.IsError) Then
                ' The hex text is converted back to bytes and written from offset 0, and its
                ' length decides how many bytes are written, so a trimmed HSTOUCH image writes
                ' only its used part.
                Dim hstparameters As Byte() = Tools.Utilities.clsConvert.convertHexStringToBytes(parameter.Parameter.Parameter)
                Dim infoWrite = oConnectedControlboxInfo.Controlbox.Write(hstparameters, 0, hstparameters.Length)
                If infoWrite.IsError Then
                    ' A write error maps to eCommParameterError and carries the device's error
                    ' info.
                    Return (enCommunicationErrors.eCommParameterError, infoWrite)
                End If
                If parameter.verify Then
                    ' With verify set, the result is whatever VerifyHSTouchParameter returns; it
                    ' repeats the device check and reads the whole image back.
                    Return VerifyHSTouchParameter(oConnectedControlboxInfo, parameter.Parameter)
                End If
            End If
            ' Without verify, a successful write returns the OK result from the device check.
            Return FeatureResult
        End Function
#End Region

#Region "LOGIClink BL"

#Region "private functions"
        ''' <summary>
        ''' Returns eCommNoValidControlbox when there is no Controlbox, and eWrongDeviceType when
        ''' the family does not fit the device. For TOUCH_UI it also returns
        ''' eWrongParameterStructureVersion when the versions differ. It is called here from
        ''' synchronized public methods and carries no lock of its own.
        ''' </summary>
        Private Function CommTouchDeviceCheck(oConnectedControlboxInfo As clsConnectedControlboxInfo, deviceType As SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily, structureVersion As Version) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            Dim FeatureResult As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError) = (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))

            If (oConnectedControlboxInfo.Controlbox IsNot Nothing) Then
                ' TOUCH_UI accepts eHSTouchL and HSTOUCH_UI, and also requires the device
                ' ConfigVersion to equal the parameter's structure version exactly. Example:
                ' device 2.1 against parameter 2.1 passes, but 2.1 against 2.1.0 fails, because
                ' System.Version ranks a missing build part below zero. A Nothing structure
                ' version also counts as different.
                If deviceType = GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH_UI Then
                    If oConnectedControlboxInfo.Controlbox.DeviceType <> GarroVik.Communication.Base.DataTypes.EDevice.eHSTouchL AndAlso oConnectedControlboxInfo.Controlbox.DeviceType <> GarroVik.Communication.Base.DataTypes.EDevice.HSTOUCH_UI Then
                        Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongDeviceType))
                    Else
                        If (deviceType = GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH_UI) Then
                            If (oConnectedControlboxInfo.Controlbox.DeviceType = GarroVik.Communication.Base.DataTypes.EDevice.eHSTouchL OrElse oConnectedControlboxInfo.Controlbox.DeviceType = GarroVik.Communication.Base.DataTypes.EDevice.HSTOUCH_UI) Then
                                If oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.ConfigVersion.CompareTo(structureVersion) <> 0 Then
                                    Return (enCommunicationErrors.eWrongParameterStructureVersion, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongParameterStructureVersion))
                                End If
                            End If
                        End If
                    End If
                End If

                ' TOUCH requires an HSTOUCH device but checks no structure version; any other
                ' family passes through with OK.
                If deviceType = GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH Then
                    If (oConnectedControlboxInfo.Controlbox.DeviceType <> GarroVik.Communication.Base.DataTypes.EDevice.HSTOUCH) Then
                        Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongDeviceType))
                    End If
                End If
            Else
                Return (enCommunicationErrors.eCommNoValidControlbox, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eCommNoValidControlbox))
            End If
            Return FeatureResult
        End Function

#End Region

        ''' <summary>
        ''' Clears all LOGIClink layers in the GUI world. If bAllLayersAbove is set it will remove the active profile and all layers above till the layer relevant for oParameterType.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">connected controlbox info object</param>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ClearLayers(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As Accessory.LOGIClink.EParameterLayers, ByVal bAllLayerAbove As Boolean, ByVal bClearActiveLayer As Boolean) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' Only a LOGIClink is accepted. Other device types get eWrongDeviceType without any
            ' device access.
            If oConnectedControlboxInfo.Controlbox.DeviceType = DataTypes.EDevice.LOGIClink Then
                ' The cast to the LOGIClink accessory type relies on the device-type check just
                ' above.
                Dim info = CType(oConnectedControlboxInfo.Controlbox, Accessory.LOGIClink).ClearLayers(oParameterType, bAllLayerAbove, bClearActiveLayer)
                If info.IsError Then
                    ' Device errors keep their own info but are reported under
                    ' eCommLOGIClinkError.
                    Return (enCommunicationErrors.eCommLOGIClinkError, info)
                Else
                    Return (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
                End If
            Else
                Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongDeviceType))
            End If
        End Function


        ''' <param name="oConnectedControlboxInfo">connected controlbox info object</param>
        ''' <param name="oLOGIClinkLLParameterDefinition">device ll-parameter description, including name, description, datatype etc.</param>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CheckLOGIClinkImageVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oLOGIClinkLLParameterDefinition As ObjectData.LOGIClinkLLParameterDefinition) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)

            ' The checks run in the order device type, product variant, then structure version,
            ' and the first failure is returned.
            If oLOGIClinkLLParameterDefinition Is Nothing Then
                Return (enCommunicationErrors.eInvalidFunctionArguments, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eInvalidFunctionArguments))
            End If

            ' An exception in any check, such as from missing Controlbox or version data, is
            ' returned as eWrongDeviceType with eLOGIClink2Device info holding the exception, so
            ' it does not propagate.
            Try
                If oLOGIClinkLLParameterDefinition.DeviceTypeEn <> oConnectedControlboxInfo.Controlbox.DeviceType Then
                    Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongDeviceType))
                End If
            Catch ex As Exception
                Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eLOGIClink2Device, ex))
            End Try

            Try
                If oLOGIClinkLLParameterDefinition.InternalProductVariant <> oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.ProductVariant Then
                    Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongDeviceType))
                End If
            Catch ex As Exception
                Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eLOGIClink2Device, ex))
            End Try

            Try
                If Not (String.Equals(oLOGIClinkLLParameterDefinition.Version.ToString(), oConnectedControlboxInfo.ComparableFormattedConfigRevision)) Then
                    Return (enCommunicationErrors.eWrongParameterStructureVersion, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eWrongParameterStructureVersion))
                End If
            Catch ex As Exception
                Return (enCommunicationErrors.eWrongDeviceType, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.eLOGIClink2Device, ex))
            End Try

            Return (enCommunicationErrors.OK, New DataTypes.SCommunicationError(DataTypes.ECommunicationError.None))
        End Function


        ''' <summary>
        ''' Updates the given layer of the given LOGIClink with the active values. Updates from the device immediately to the active values
        ''' </summary>
        ''' <remarks>if more than one parameter should be changed this method will execute faster than changing each parameter separately because the image will be written on device only once</remarks>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function UploadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                 ByVal oParameterType As Accessory.LOGIClink.EParameterLayers,
                                                 ByVal lstParameterList As List(Of Integer),
                                                 ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())),
                                                 ByRef oErrorPacketInfo As DataTypes.SPacketInfo) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' result starts as an empty list with Nothing packet info. The Finally copies whatever
            ' it holds after the call into the ByRef outputs, so they are assigned even when
            ' UploadSingleParameter throws.
            Dim result As (List(Of KeyValuePair(Of Integer, Byte())), DataTypes.SPacketInfo) = (New List(Of KeyValuePair(Of Integer, Byte())), Nothing)
            Try
                ' CType converts the layer enum by its underlying numeric value, and that number
                ' is what the generic routine receives as parameter type.
                Return UploadSingleParameter(oConnectedControlboxInfo, (lstParameterList, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes)), result)
            Finally
                lstSingleParameterList = result.Item1
                oErrorPacketInfo = result.Item2
            End Try
        End Function

        ''' <summary>
        ''' Updates the given layer of the given LOGIClink with the active values. Updates from the device immediately to the active values
        ''' </summary>
        ''' <remarks>If this method is used several times in a sequence the bFirstDeviceAccess-parameter has to be set corresponding to the method call sequence</remarks>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function UploadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                 ByVal oParameterType As Accessory.LOGIClink.EParameterLayers,
                                                 ByVal iParameterID As Integer,
                                                 ByVal bFirstDeviceAccess As Boolean,
                                                 ByRef aSingleParameter As Byte(),
                                                 ByRef oErrorPacketInfo As DataTypes.SPacketInfo) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' Same pattern for a single parameter: an empty array and Nothing packet info are the
            ' outputs if the call fills in nothing.
            Dim result As (aData As Byte(), oErrorPacketInfo As DataTypes.SPacketInfo) = (New Byte() {}, Nothing)
            Try
                ' bFirstDeviceAccess travels inside the tuple; per the remarks, it must follow the
                ' call sequence when this overload is used repeatedly.
                Return UploadSingleParameter(oConnectedControlboxInfo, (iParameterID, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), bFirstDeviceAccess), result)
            Finally
                aSingleParameter = result.aData
                oErrorPacketInfo = result.oErrorPacketInfo
            End Try
        End Function


        ''' <summary>
        ''' Verifies the list of parameters with the given parameters. If the commit marker is set the active values on the device will be committed and the device will be reset. 
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">connected controlbox info object</param>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function VerifyLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As Accessory.LOGIClink.EParameterLayers, ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' The arguments are packed in the order list, commit, first access, parameter type.
            Return VerifySingleParameter(oConnectedControlboxInfo, (lstSingleParameterList, bCommit, bFirstDeviceAccess, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes)))
        End Function

        ''' <summary>
        ''' Downloads the given parameters, commits the parameters and reset the device if the bCommit flag is set and verify this parameter if verification marker is set.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">connected controlbox info object</param>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function DownloadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                   ByVal oParameterType As Accessory.LOGIClink.EParameterLayers,
                                                   ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                                   ByVal bCommit As Boolean,
                                                   ByVal bVerify As Boolean,
                                                   ByRef oErrorPacketInfo As DataTypes.SPacketInfo) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' The list form passes bCommit, bVerify and a constant True, and oErrorPacketInfo is
            ' forwarded ByRef.
            Return DownloadSingleParameter(oConnectedControlboxInfo, (lstSingleParameterParameterization, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), bCommit, bVerify, True), oErrorPacketInfo)
        End Function


        ''' <summary>
        ''' Downloads the given parameters, commits the parameters and reset the device if the bCommit flag is set and verify this parameter if verification marker is set.
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">connected controlbox info object</param>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function DownloadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                   ByVal oParameterType As Accessory.LOGIClink.EParameterLayers,
                                                   ByVal kvpSingleParameter As KeyValuePair(Of Integer, Byte()),
                                                   ByVal bCommit As Boolean,
                                                   ByVal bFirstAccess As Boolean,
                                                   ByRef oErrorPacketInfo As DataTypes.SPacketInfo) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' The single-pair form builds a four-element tuple with bFirstAccess last and no
            ' verify flag, so it reaches a different DownloadSingleParameter signature than the
            ' list form.
            Return DownloadSingleParameter(oConnectedControlboxInfo, (kvpSingleParameter, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), bCommit, bFirstAccess), oErrorPacketInfo)
        End Function

        ''' <summary>
        ''' Commit active values and reset device on a LOGIClink
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">connected controlbox info object</param>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function CommitLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As Accessory.LOGIClink.EParameterLayers) As (errorNumber As enCommunicationErrors, info As DataTypes.SCommunicationError)
            ' Only the converted layer is passed on; the commit and reset in the summary happen
            ' inside CommitSingleParameter.
            Return CommitSingleParameter(oConnectedControlboxInfo, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes))
        End Function


#End Region

    End Class
End Namespace
