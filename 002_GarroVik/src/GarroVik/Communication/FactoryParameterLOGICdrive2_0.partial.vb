' Builds factory EEPROM images for a drive configuration from parameter values given in PC units,
' in firmware units or as raw firmware bytes, and looks up parameter definitions by configuration
' version. Each public Build normalises the version to three parts and turns its inputs into a
' payload byte array through GetPayloadData. It then passes that array to the private Build, whose
' BuildInternal joins header, payload, optional fill and a CRC16. Both the payload step and the
' image step run either directly or, when UseThreading is set, on a below-normal background thread
' while the caller keeps pumping Windows Forms messages. The class shares the oPayload dictionary,
' oFactoryConfigVersion and the production data buffer with the rest of the partial class.
' CalculateFWValues separately converts chosen PC values into firmware integers and byte buffers.
Option Strict Off
Option Explicit On
Imports GarroVik.Communication.EpromImage
Namespace GarroVik.Communication
Partial Public Class FactoryParameterLOGICdrive2_0
    Implements IFactoryParameter

#Region "Attributes"

#End Region

#Region "Interface Methods"


    ''' <summary>
    ''' Merges both PC-unit and firmware-unit values into the current Payload to produce the payload
    ''' bytes, then builds the image from them; it returns False as soon as payload generation
    ''' fails, leaving the messages in lstErrors.
    ''' </summary>
    Public Function Build(ByVal oConfigVersion As Version,
                          ByRef btEEPROMImage() As Byte,
                          ByVal dictMergePCParameter As Dictionary(Of Integer, Decimal),
                          ByVal dictMergeFWParameter As Dictionary(Of Integer, Long),
                          ByRef lstErrors As List(Of String)) As Boolean Implements IFactoryParameter.Build

        'Lesen der Config Version --> Dadurch ist die Länge des Payload bekannt
        'Parameterwerte aus der Eprom auslesen

        Dim btaPayLoadFromFW(-1) As Byte


        ' The version is normalised to three components so the payload step and the image step
        ' both look up the same key form; because the parameter is ByVal, the caller's own
        ' variable is not reassigned.
        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        ' GetPayloadData fills btaPayLoadFromFW through its ByRef argument; on False no image is
        ' built and btEEPROMImage keeps its previous value.
        If Not GetPayloadData(oConfigVersion,
                              Payload,
                              dictMergePCParameter,
                              dictMergeFWParameter,
                              btaPayLoadFromFW, lstErrors) Then
            Return False
        End If

        Return Build(oConfigVersion,
                     btEEPROMImage,
                     btaPayLoadFromFW, lstErrors)

    End Function

    ''' <summary>
    ''' Firmware-unit variant: an empty PC dictionary is passed, so no PC value takes part in the
    ''' merge.
    ''' </summary>
    Public Function Build(ByVal oConfigVersion As Version,
                          ByRef btEEPROMImage() As Byte,
                          ByVal dictMergeFWParameter As Dictionary(Of Integer, Long),
                          ByRef lstErrors As List(Of String)) As Boolean Implements IFactoryParameter.Build
        'Lesen der Config Version --> Dadurch ist die Länge des Payload bekannt
        'Parameterwerte aus der Eprom auslesen

        Dim btaPayLoadFromFW(-1) As Byte

        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        If Not GetPayloadData(oConfigVersion,
                              Payload,
                              New Dictionary(Of Integer, Decimal),
                              dictMergeFWParameter,
                              btaPayLoadFromFW, lstErrors) Then
            Return False
        End If

        Return Build(oConfigVersion,
                     btEEPROMImage,
                     btaPayLoadFromFW, lstErrors)

    End Function

    ''' <summary>
    ''' Returns the array held in btarProductionData itself, so a caller that writes into it changes
    ''' the stored production data.
    ''' </summary>
    Public ReadOnly Property PData As Byte() Implements IFactoryParameter.PData
        Get
            Return btarProductionData
        End Get
    End Property

    ''' <summary>
    ''' Returns a 32-byte production data block copied from btEEPROM at Ioffset, but only when the
    ''' version's definitions include parameter 7107; otherwise the block stays zero-filled. The
    ''' version is used as given, so callers must pass one already normalised with GetParsedVersion
    ''' or the lookup misses.
    ''' </summary>
    Private Function getProductionDataFromByte(oConfigVersion As Version, btEEPROM() As Byte, Ioffset As Integer) As Byte()


        Dim btProductionData(31) As Byte

        ' If Ioffset plus 32 runs past the end of btEEPROM, Array.Copy throws before copying; the
        ' exception is swallowed and the zero-filled block is returned, so a failed read looks the
        ' same as zeroed data.
        Try
            If ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) Then
                If ParameterSetDefinitionsDict.Item(oConfigVersion).ContainsKey(7107) Then
                    'dieser Parameter enthält die Produktionsdaten

                    Array.Copy(btEEPROM, Ioffset, btProductionData, 0, btProductionData.Length)
                End If
            End If
        Catch ex As Exception

        End Try

        Return btProductionData


    End Function

    ''' <summary>
    ''' Raw-byte variant: each byte array is decoded to a Long using its definition and then merged
    ''' like the Long overload. An unknown version or an ID that neither a definition nor a struct
    ''' element knows adds a message and returns False without building.
    ''' </summary>
    Public Function Build(ByVal oConfigVersion As Version,
                          ByRef btEEPROMImage() As Byte,
                          ByVal dictMergeFWParameter As Dictionary(Of Integer, Byte()),
                          ByRef lstErrors As List(Of String)) As Boolean Implements IFactoryParameter.Build

        'Lesen der Config Version --> Dadurch ist die Länge des Payload bekannt
        'Parameterwerte aus der Eprom auslesen

        Dim dictMergeFWParam As New Dictionary(Of Integer, Long)

        Dim btaPayLoadFromFW(-1) As Byte


        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        ' Unlike the first two overloads, this one creates the error list when the caller passed
        ' Nothing, because it may add messages itself.
        If lstErrors Is Nothing Then lstErrors = New List(Of String)

        ' The version is checked before decoding; an unknown version reports a message and returns
        ' False without touching the payload.
        If ParameterSetDefinitions.ContainsKey(oConfigVersion) Then
            Dim slDefinitions = ParameterSetDefinitions.Item(oConfigVersion)


            ' Each value is read from its byte array in dictMergeFWParameter with the
            ' definition's sign and bit count.
            For Each mergeParam In dictMergeFWParameter
                ' Top-level definitions are tried first; only IDs not found there are searched for
                ' among the elements of complex definitions.
                If slDefinitions.ContainsKey(mergeParam.Key) Then

                    Dim FWParamDef = slDefinitions.Item(mergeParam.Key)

                    dictMergeFWParam.Add(mergeParam.Key, ExtractedFirmwareValue64(mergeParam.Value, _
                                                                    FWParamDef.SignedEn, _
                                                                    0, _
                                                                    FWParamDef.Bitcount, False))
                Else
                    'Parameter darf nicht in der Parameterdefinition sein und kann trotzdem per img migrieren
                    For Each keyvaluePair In slDefinitions
                        'bei Strukt dürfen einzelne elemente drin sein

                        If keyvaluePair.Value.ParameterList IsNot Nothing Then
                            Dim elements = keyvaluePair.Value.ParameterList

                            If elements.ContainsKey(mergeParam.Key) Then
                                Dim FWParamDef = elements.Item(mergeParam.Key)
                                dictMergeFWParam.Add(mergeParam.Key, ExtractedFirmwareValue64(mergeParam.Value, _
                                                                                FWParamDef.SignedEn, _
                                                                                0, _
                                                                                FWParamDef.Bitcount, False))
                            ElseIf Not slDefinitions.Values.Any(Function(d) d.ParameterList IsNot Nothing AndAlso d.ParameterList.ContainsKey(mergeParam.Key)) Then
                                lstErrors.Add("Parameter ID is unknown: " & mergeParam.Key)
                                Return False
                            End If
                        End If
                    Next

                End If
            Next

            ' The decoded values take the firmware-unit path with an empty PC dictionary, exactly
            ' as in the overload that receives Long values.
            If Not GetPayloadData(oConfigVersion,
                                  Payload,
                                  New Dictionary(Of Integer, Decimal),
                                  dictMergeFWParam,
                                  btaPayLoadFromFW, lstErrors) Then
                Return False
            End If
        Else
            lstErrors.Add("Config version unknown: " & oConfigVersion.ToString)
            Return False
        End If


        Return Build(oConfigVersion,
                     btEEPROMImage,
                     btaPayLoadFromFW, lstErrors)

    End Function

    ''' <summary>
    ''' PC-unit variant. When bMergeUploadedImage is False, the shared oPayload is first replaced
    ''' with an empty dictionary and the PC values must match the version's structure exactly; when
    ''' True, oPayload is left as it is and no structure check is made.
    ''' </summary>
    Public Function Build(ByVal oConfigVersion As Version,
                          ByRef btEEPROMImage() As Byte,
                          ByVal dictMergePCParameter As Dictionary(Of Integer, Decimal),
                          ByRef lstErrors As List(Of String),
                          Optional bMergeUploadedImage As Boolean = False
                          ) As Boolean Implements IFactoryParameter.Build

        Dim btaPayLoadFromFW(-1) As Byte
        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        If Not bMergeUploadedImage Then
            oPayload = New Dictionary(Of Integer, Long)

            If Not CheckParameterStructure(oConfigVersion, dictMergePCParameter, lstErrors) Then
                Return False
            End If
        End If


        ' An empty firmware dictionary is passed, so only the PC values are merged here.
        If Not GetPayloadData(oConfigVersion,
                              Payload,
                              dictMergePCParameter,
                              New Dictionary(Of Integer, Long),
                              btaPayLoadFromFW, lstErrors) Then
            Return False
        End If


        Return Build(oConfigVersion,
                     btEEPROMImage,
                     btaPayLoadFromFW, lstErrors)
    End Function

    ''' <summary>
    ''' Looks up the definition for iID under the normalised version; an unknown version or ID
    ''' yields a new definition whose ParameterID is -1, which callers can test for.
    ''' </summary>
    Public Function GetParameterDefinition(ByVal oConfigVersion As Version,
                                                 ByVal iID As Integer) As SParameterDefinition Implements IFactoryParameter.GetParameterDefinition
        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        If ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) AndAlso ParameterSetDefinitionsDict.Item(oConfigVersion).ContainsKey(iID) Then
            Return ParameterSetDefinitionsDict.Item(oConfigVersion).Item(iID)
        Else
            Return New SParameterDefinition With {.ParameterID = -1}
        End If


    End Function

    ''' <summary>
    ''' Flattens a sorted definition list into a dictionary keyed by ParameterID: simple entries are
    ''' kept, while each COMPLEX entry is replaced by its elements, flattened recursively, and the
    ''' container itself is not added. For example {10 simple, 20 COMPLEX with elements 21 and 22}
    ''' gives keys 10, 21 and 22. An ID that appears twice makes Dictionary.Add throw.
    ''' </summary>
    Protected Function GetFlatParameterStructure(ByVal slSortedParameterList As SortedList(Of Integer, SParameterDefinition), oVersion As Version) As Dictionary(Of Integer, SParameterDefinition)
        Dim dictFlatParameterList As New Dictionary(Of Integer, SParameterDefinition)

        ' oVersion also acts as a logging switch: the recursive call passes Nothing, so the header
        ' lines and the plain-parameter lines are written only at the outer level, while struct
        ' element lines come from the outer loop.
        If oVersion IsNot Nothing Then
            ShowVerboseDebugMessage("---------------------------------------------" _
                                , iDefaultDebugLevel, False)

            ShowVerboseDebugMessage("Parameter Structure for: " & oVersion.ToString _
                                    , iDefaultDebugLevel, False)

            ShowVerboseDebugMessage("---------------------------------------------" _
                                , iDefaultDebugLevel, False)
        End If

        For Each parameterDef In slSortedParameterList

            If parameterDef.Value.ParameterTypeEn = EnumFWParameterType.COMPLEX Then
                ShowVerboseDebugMessage(" STRUCT: " & parameterDef.Value.ParameterID.ToString & " " & parameterDef.Value.Description.ToString _
                                    , iDefaultDebugLevel, False)

                'Ausgabe der Parameterdefinitionen
                For Each ComplexParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In GetFlatParameterStructure(parameterDef.Value.ParameterList, Nothing)
                    ' Each element line shows ID, description, sign and bit count, with the
                    ' scaling appended only when it is non-zero.
                    ShowVerboseDebugMessage("   Parameter: " & ComplexParameterDefinition.Value.ParameterID.ToString & " " & ComplexParameterDefinition.Value.Description.ToString & " " & ComplexParameterDefinition.Value.SignedEn.ToString & "_" & ComplexParameterDefinition.Value.Bitcount.ToString & IIf(ComplexParameterDefinition.Value.Scaling <> 0, " Scaling: " & ComplexParameterDefinition.Value.Scaling.ToString, "").ToString _
                                            , iDefaultDebugLevel, False)

                    dictFlatParameterList.Add(ComplexParameterDefinition.Value.ParameterID, ComplexParameterDefinition.Value)
                Next

            Else
                If oVersion IsNot Nothing Then
                    ShowVerboseDebugMessage("Parameter: " & parameterDef.Value.ParameterID.ToString & " " & parameterDef.Value.Description.ToString & " " & parameterDef.Value.SignedEn.ToString & "_" & parameterDef.Value.Bitcount.ToString & IIf(parameterDef.Value.Scaling <> 0, " Scaling: " & parameterDef.Value.Scaling.ToString, "").ToString _
                                                                , iDefaultDebugLevel, False)
                End If
                dictFlatParameterList.Add(parameterDef.Value.ParameterID, parameterDef.Value)
            End If

        Next

        If oVersion IsNot Nothing Then
            ShowVerboseDebugMessage("---------------------------------------------" _
                            , iDefaultDebugLevel, False)
        End If


        Return dictFlatParameterList
    End Function
#End Region

#Region "Build Factory Payload"

    ''' <summary>
    ''' Runs BuildInternal on a background thread at below-normal priority while this thread keeps
    ''' pumping Windows Forms messages. The image and errors are collected in locals and copied into
    ''' the ByRef arguments only after the worker has ended.
    ''' </summary>
    Private Function BuildThreading(ByVal oConfigVersion As Version,
                                    ByRef btEEPROMImage() As Byte,
                                    ByVal btPayload() As Byte,
                                    ByRef lstErrors As List(Of String)) As Boolean

        Dim bResult As Boolean = False
        Dim bThreadFinished As Boolean = False
        Dim btaReturnImage() As Byte = {}
        Dim lstThreadErrors As New List(Of String)

        If lstErrors Is Nothing Then lstErrors = New List(Of String)

        Dim thread = New Threading.Thread(Sub()
                                              bResult = BuildInternal(oConfigVersion, btaReturnImage, btPayload, lstThreadErrors)
                                              bThreadFinished = True
                                          End Sub)
        thread.IsBackground = True
        thread.Priority = Threading.ThreadPriority.BelowNormal
        thread.Start()

        ' Polls the completion flag every 10 ms and calls DoEvents each time, so UI events,
        ' including re-entrant ones, can run during the wait; Join afterwards makes sure the
        ' worker has fully ended before its results are read.
        While Not bThreadFinished
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While

        thread.Join()

        btEEPROMImage = btaReturnImage
        ' Worker errors go to a separate list, so the caller's list is only changed on this
        ' thread.
        lstErrors.AddRange(lstThreadErrors)

        Return bResult

    End Function

    ''' <summary>
    ''' Chooses the threaded or the direct path with UseThreading; both hand the same payload bytes
    ''' to BuildInternal.
    ''' </summary>
    Private Function Build(ByVal oConfigVersion As Version,
                           ByRef btEEPROMImage() As Byte,
                           ByVal btPayload() As Byte,
                           ByRef lstErrors As List(Of String)) As Boolean

        If UseThreading Then
            Return BuildThreading(oConfigVersion, btEEPROMImage, btPayload, lstErrors)
        Else
            Return BuildInternal(oConfigVersion, btEEPROMImage, btPayload, lstErrors)
        End If

    End Function

    ''' <summary>
    ''' Assembles the image as header, payload, zero fill when a fixed image size is required, and a
    ''' two-byte CRC. Any exception, including the size checks below, makes it return False without
    ''' adding a message to lstErrors; an unknown version also returns False silently.
    ''' </summary>
    Private Function BuildInternal(ByVal oConfigVersion As Version,
                                   ByRef btEEPROMImage() As Byte,
                                   ByVal btPayload() As Byte,
                                   ByRef lstErrors As List(Of String)) As Boolean

        Dim lstImageParts As New List(Of Byte())
        Dim iImageLength As Integer = 0

        Try
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

            If Not ParameterSetDefinitions.ContainsKey(oConfigVersion) Then
                Return False
            End If

            Dim oHardwareInfo As clsHardwareInfo = Me.GetHardwareInfo()

            ' The field is set before the image is assembled, so it changes even when the build
            ' later returns False.
            oFactoryConfigVersion = oConfigVersion

            DebugSleep()

            Dim btaHeader() As Byte = GetFactoryParameterMFTHeader(oConfigVersion, C_FACTORY_IMAGE_SIZE)

            lstImageParts.Add(btaHeader)
            lstImageParts.Add(btPayload)

            If oHardwareInfo.UseFixedEpromImageSize Then
                lstImageParts.ForEach(Sub(btaPart) iImageLength += btaPart.Length)

                ' The fill leaves room for the two CRC bytes: if the image size were 512 with a
                ' 16-byte header and a 400-byte payload, 512 - 416 - 2 = 94 zero bytes are added
                ' and the image ends at exactly 512. A negative result adds nothing and the
                ' fixed-size check below then fails.
                Dim iFillBytes As Integer = C_FACTORY_IMAGE_SIZE - iImageLength - 2

                If iFillBytes > 0 Then
                    lstImageParts.Add(New Byte(iFillBytes - 1) {})
                    iImageLength += iFillBytes
                End If
            End If

            iImageLength += 2

            Dim btaCRC(1) As Byte
            ' A zeroed two-byte placeholder reserves the CRC slot so the concatenated image
            ' already has its final length.
            lstImageParts.Add(btaCRC)

            btEEPROMImage = LOGICdrive2_0MFTHeader.ConvertListOfByteArraysToByteArray(lstImageParts)

            ' The CRC covers only what lies between header and CRC slot, that is the payload plus
            ' any fill: the first part (header) and the last part (placeholder) are removed from a
            ' copy of the parts list.
            Dim lstCRCData As List(Of Byte()) = lstImageParts.Select(Function(btaPart) DirectCast(btaPart.Clone(), Byte())).ToList()
            lstCRCData.RemoveAt(0)
            lstCRCData.RemoveAt(lstCRCData.Count - 1)

            ' BitConverter returns bytes in the machine's byte order, so the first two bytes
            ' written into the last two image positions put the low CRC byte first on
            ' little-endian hosts.
            Dim btaCRCValue() As Byte = BitConverter.GetBytes(ControlBoxXCP.CalculateCRC16CCITT1021(lstCRCData))

            btEEPROMImage(btEEPROMImage.Length - 2) = btaCRCValue(0)
            btEEPROMImage(btEEPROMImage.Length - 1) = btaCRCValue(1)

            ' A MaxEpromImageSize of zero or less turns this capacity check off.
            If oHardwareInfo.MaxEpromImageSize > 0 AndAlso btEEPROMImage.Length > oHardwareInfo.MaxEpromImageSize Then
                Throw New Exception("There is not enough space in the eprom for factory parameterset" & vbCrLf & "clsFactoryLOGICdrive2_0 - buildFactoryEEPROM")
            End If

            ' With a fixed size the finished image must equal C_FACTORY_IMAGE_SIZE, which rejects
            ' images whose header and payload left no room for fill.
            If oHardwareInfo.UseFixedEpromImageSize And Not (btEEPROMImage.Length = C_FACTORY_IMAGE_SIZE) Then
                Throw New Exception("Invalid eprom size for factory parameterset" & vbCrLf & "clsFactoryLOGICdrive2_0 - buildFactoryEEPROM")
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

#Region "Payload Generation with Threading"
    ''' <summary>
    ''' Checks, if all required parameters are available for the given config version
    ''' </summary>
    ''' <param name="oConfigVersion">they config version to be checked</param>
    ''' <param name="dictPCParameter">the parameter to be checked against the defitinition</param>
    Public Function CheckParameterStructure(ByVal oConfigVersion As Version,
                                            ByVal dictPCParameter As Dictionary(Of Integer, Decimal),
                                            ByRef lstErrors As List(Of String)) As Boolean Implements IFactoryParameter.CheckParameterStructure
        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        If lstErrors Is Nothing Then lstErrors = New List(Of String)


        ' An unknown version is reported with its normalised form, not the form the caller passed.
        If Not ParameterSetDefinitions.ContainsKey(oConfigVersion) Then
            lstErrors.Add("Config version unknown: " & oConfigVersion.ToString)
            Return False
        End If


        ' The expected IDs are all definitions of the version except those classified
        ' FW_PARAMETER, which the PC side does not supply.
        Dim dictNewParameterDefinition As New Dictionary(Of Integer, SParameterDefinition)

        'Prüfen, ob alle vom FW geforderten Parameter vorhanden sind
        For Each oKVP In ParameterSetDefinitionsDict.Item(oConfigVersion)

            If oKVP.Value.ParamClassificationEn <> EnumParameterClassification.FW_PARAMETER Then
                dictNewParameterDefinition.Add(oKVP.Key, oKVP.Value)
            End If

        Next

        ' Requiring an equal count and every expected ID present means the PC values must hold
        ' exactly the expected IDs. For example, five definitions of which two are FW_PARAMETER
        ' require exactly the other three IDs. Only the first missing ID is reported.
        If dictNewParameterDefinition Is Nothing OrElse dictNewParameterDefinition.Count <> dictPCParameter.Count Then
            lstErrors.Add("Parameter structure not available or invalid parameter count")
            Return False
        Else
            For Each kvp In dictNewParameterDefinition
                If Not dictPCParameter.ContainsKey(kvp.Key) Then
                    lstErrors.Add("Parameter ID is not available " & kvp.Key.ToString)
                    Return False
                End If
            Next
        End If


        Return True

    End Function

    ''' <summary>
    ''' Returns only the byte buffers; the firmware integers are computed into a throwaway
    ''' dictionary.
    ''' </summary>
    Public Function CalculateFWValues(ByVal oConfigVersion As Version, ByVal dictAllPCParameter As Dictionary(Of Integer, Decimal), ByVal lstChosenParameter As List(Of Integer), ByRef dictFWParameter As Dictionary(Of Integer, Byte())) As Integer
        Return CalculateFWValues(oConfigVersion, dictAllPCParameter, lstChosenParameter, New Dictionary(Of Integer, Long), dictFWParameter)
    End Function

    ''' <summary>
    ''' Returns only the firmware integers; the byte buffers are computed into a throwaway
    ''' dictionary.
    ''' </summary>
    Public Function CalculateFWValues(ByVal oConfigVersion As Version, ByVal dictAllPCParameter As Dictionary(Of Integer, Decimal), ByVal lstChosenParameter As List(Of Integer), ByRef dictFWParameter As Dictionary(Of Integer, Long)) As Integer
        Return CalculateFWValues(oConfigVersion, dictAllPCParameter, lstChosenParameter, dictFWParameter, New Dictionary(Of Integer, Byte()))
    End Function
    ''' <summary>
    ''' Converts each ID in lstChosenParameter from its PC value to a firmware integer and a byte
    ''' buffer sized from the definition's bit count. It returns the number converted, -10 if any
    ''' chosen ID lacked a definition or PC value, -1 for an unknown version and -99 on any
    ''' exception. Both output dictionaries are replaced at the start, so after a failure they hold
    ''' whatever was converted before it.
    ''' </summary>
    Private Function CalculateFWValues(ByVal oConfigVersion As Version, ByVal dictAllPCParameter As Dictionary(Of Integer, Decimal), ByVal lstChosenParameter As List(Of Integer), ByRef dictFWParameter As Dictionary(Of Integer, Long), ByRef dictFWParameterData As Dictionary(Of Integer, Byte())) As Integer

        Dim iCount = 0

        dictFWParameter = New Dictionary(Of Integer, Long)
        dictFWParameterData = New Dictionary(Of Integer, Byte())

        Try
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

            If ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) Then

                'Lesen der Parameterdefinition
                Dim dictParameterDefinition As Dictionary(Of Integer, SParameterDefinition) = ParameterSetDefinitionsDict.Item(oConfigVersion)

                For Each iParameterID In lstChosenParameter

                    DebugSleep()
                    If dictParameterDefinition.ContainsKey(iParameterID) AndAlso dictAllPCParameter.ContainsKey(iParameterID) Then

                        Dim oParamDef = dictParameterDefinition.Item(iParameterID)
                        Dim decValue = dictAllPCParameter.Item(iParameterID)
                        Dim lFWValue As Long = 0

                        ' Without a conversion function the value is rounded by CLng, which takes
                        ' halves to the nearest even number (2.5 gives 2, 3.5 gives 4). A
                        ' conversion function also receives all PC values, so its result may
                        ' depend on other parameters.
                        If oParamDef.ConvertFunctionToFW Is Nothing Then
                            lFWValue = CLng(decValue)
                        Else
                            lFWValue = oParamDef.ConvertFunctionToFW.Invoke(oParamDef, decValue, dictAllPCParameter)
                        End If


                        dictFWParameter.Add(iParameterID, lFWValue)

                        ' The byte count is the bit count rounded up to whole bytes: 12 bits gives
                        ' 12 \ 8 = 1 plus 1 for the remainder, so 2 bytes, while 16 bits gives
                        ' exactly 2.
                        Dim iByteCount As Integer = oParamDef.Bitcount \ 8 + CInt(IIf((oParamDef.Bitcount Mod 8) > 0, 1, 0))

                        Dim dataBuffer(iByteCount - 1) As Byte


                        ' Copying from index 0 of BitConverter's eight bytes takes the least
                        ' significant bytes on little-endian hosts. A bit count above 64 asks for
                        ' more than eight bytes, makes Array.Copy throw and ends in -99, and a
                        ' chosen ID listed twice also throws, on Add.
                        Array.Copy(BitConverter.GetBytes(lFWValue), 0, dataBuffer, 0, iByteCount)
                        dictFWParameterData.Add(iParameterID, dataBuffer)


                        If iCount >= 0 Then iCount += 1
                    Else
                        ' A chosen ID missing from the definition or from the PC values sets -10,
                        ' which later successful IDs leave in place.
                        iCount = -10
                    End If


                Next


            Else
                'ParameterSetDefinitionen immer vorhanden
                iCount = -1
            End If

        Catch ex As Exception
            iCount = -99
        End Try

        Return iCount


    End Function

#End Region

#Region "Factory Parameter Set - LogicDrive_1_4"

#Region "Threading"
    ''' <summary>
    ''' Calculates the payload for all available parameter. If no expliciet parameter structure is available, then the sorted parameter list will be used (complex parameters)
    ''' </summary>
    ''' <param name="oConfigVersion">the config version to be used</param>
    ''' <param name="dictPayload">the payload is returned here</param>
    ''' <param name="dictMergePCParameter">parameter are asigned here</param>
    ''' <returns>false in core parameter available otherwise true</returns>
    Private Function GetPayloadDataThreading(ByVal oConfigVersion As Version,
                                ByVal dictPayload As Dictionary(Of Integer, Long),
                                ByVal dictMergePCParameter As Dictionary(Of Integer, Decimal),
                                ByVal dictMergeFWParameter As Dictionary(Of Integer, Long),
                                ByRef payload As Byte(),
                                ByRef lstErrors As List(Of String),
                                Optional ByVal oComplexParameter As SParameterDefinition = Nothing,
                                Optional ByVal slComplexParameterElements As SortedList(Of Integer, SParameterDefinition) = Nothing) As Boolean


        ' Same worker pattern as BuildThreading: GetPayloadDataInternal runs on a below-normal
        ' background thread while messages are pumped, and the payload bytes and errors are copied
        ' into the ByRef arguments only after Join.
        Dim bResult As Boolean = False
        Dim bThreadFinished As Boolean = False
        Dim arrReturnPayload() As Byte = {}
        Dim lstThreadErrors As New List(Of String)

        If lstErrors Is Nothing Then lstErrors = New List(Of String)

        Dim thread = New Threading.Thread(Sub()
                                              bResult = GetPayloadDataInternal(oConfigVersion, dictPayload, dictMergePCParameter,
                                                                               dictMergeFWParameter, arrReturnPayload, lstThreadErrors,
                                                                               oComplexParameter, slComplexParameterElements)
                                              bThreadFinished = True
                                          End Sub)
        thread.IsBackground = True
        thread.Priority = Threading.ThreadPriority.BelowNormal
        thread.Start()

        While Not bThreadFinished
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While

        thread.Join()

        payload = arrReturnPayload
        lstErrors.AddRange(lstThreadErrors)

        Return bResult


    End Function
    ''' <summary>
    ''' Calculates the payload for all available parameter. If no expliciet parameter structure is available, then the sorted parameter list will be used (complex parameters)
    ''' </summary>
    ''' <param name="oConfigVersion">the config version to be used</param>
    ''' <param name="dictPayload">the payload is returned here</param>
    ''' <param name="dictMergePCParameter">parameter are asigned here</param>
    ''' <returns>false in core parameter available otherwise true</returns>
    Private Function GetPayloadData(ByVal oConfigVersion As Version,
                                    ByVal dictPayload As Dictionary(Of Integer, Long),
                                ByVal dictMergePCParameter As Dictionary(Of Integer, Decimal),
                                ByVal dictMergeFWParameter As Dictionary(Of Integer, Long),
                                ByRef payload As Byte(),
                                ByRef lstErrors As List(Of String),
                                Optional ByVal oComplexParameter As SParameterDefinition = Nothing,
                                Optional ByVal slComplexParameterElements As SortedList(Of Integer, SParameterDefinition) = Nothing) As Boolean

        ' Dispatches on UseThreading; the optional complex-parameter arguments reach either path
        ' unchanged.
        If UseThreading Then
            Return GetPayloadDataThreading(oConfigVersion, dictPayload, dictMergePCParameter,
                                                dictMergeFWParameter, payload, lstErrors,
                                                oComplexParameter, slComplexParameterElements)
        Else
            Return GetPayloadDataInternal(oConfigVersion, dictPayload, dictMergePCParameter,
                                                  dictMergeFWParameter, payload, lstErrors,
                                                  oComplexParameter, slComplexParameterElements)
        End If


    End Function
#End Region

#End Region
#End Region

End Class
End Namespace
