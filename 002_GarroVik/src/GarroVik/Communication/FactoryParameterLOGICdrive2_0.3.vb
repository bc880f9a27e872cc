' Builds and checks the factory-parameter EEPROM image for this drive family.
' GetPayloadDataInternal looks up the parameter definitions for a normalized config version and
' chooses each value from the caller's PC, firmware-merge and payload dictionaries or from
' conversion functions. It packs each value into a bit field and collects the byte blocks; complex
' parameters recurse to pack their bit elements into one shared container. Calculated base values
' live in Static locals, so the recursive complex call reuses what the outer call computed, and
' the outer call must run first. GetMFTHeaderConfigVersion reads a finished image back and accepts
' its config version only when the magic number and header CRC match; GetHardwareInfo and
' GetEEPROMImageElements supply the layout settings for building the header.
Imports GarroVik.Communication.EpromImage
Imports GarroVik.Communication.EpromImage.clsHardwareInfo
Imports GarroVik.Communication
Imports GarroVik.Communication.EpromImage.IHeader
Imports System.ComponentModel

Namespace GarroVik.Communication
Partial Public Class FactoryParameterLOGICdrive2_0
    Implements IFactoryParameter

#Region "Fields"

    ''' <summary>
    ''' Fixed factory image size in bytes. GetHardwareInfo reports it as the maximum EEPROM image
    ''' size for every device type, and it matches the 256 default of the image-size parameters
    ''' below.
    ''' </summary>
    Private Const C_FACTORY_IMAGE_SIZE As Int32 = 256

#End Region

#Region "Constructors"

#End Region

#Region "EEPROMImage"

#Region "Methods"

#Region "Get Image"

#Region "Generic"

    ''' <summary>
    ''' Produces the payload bytes for one config version and returns True on success. On failure it
    ''' returns False with an empty payload and the reasons appended to lstErrors. Called with no
    ''' complex arguments it builds the whole top-level image; called with a complex definition and
    ''' its element list, it packs only those elements into one block.
    ''' </summary>
    Private Function GetPayloadDataInternal(oConfigVersion As Version,
                                            dictPayload As Dictionary(Of Int32, Int64),
                                            dictMergePCParameter As Dictionary(Of Int32, Decimal),
                                            dictMergeFWParameter As Dictionary(Of Int32, Int64),
                                            ByRef payload() As Byte,
                                            ByRef lstErrors As List(Of String),
                                            Optional ByVal oComplexParameter As SParameterDefinition = Nothing,
                                            Optional ByVal slComplexParameterElements As SortedList(Of Int32, SParameterDefinition) = Nothing) As Boolean

        ' One byte block per top-level parameter, or a single block in the complex case. They are
        ' combined into the payload at the end, in the order added.
        Dim lstPayloadBlocks As New List(Of Byte())

        ' Static, so the definitions loaded by the outer call stay available on this instance when
        ' the recursive complex call skips the lookup block.
        Static slDefPara As New SortedList(Of Int32, SParameterDefinition)
        ' Static for the same reason: the recursive complex call converts its bit elements against
        ' the base values the outer call calculated. The dictionary is only replaced inside the
        ' lookup block.
        Static dictCalculatedParameter As New Dictionary(Of Int32, Decimal)

        ' Callers may pass Nothing; the list is created here so every later error can be appended
        ' without a null check.
        If lstErrors Is Nothing Then
            lstErrors = New List(Of String)
        End If

        DebugSleep()

        Try
            ' Both outputs are cleared first, so an early Return False or a caught exception never
            ' leaves bytes from an earlier call.
            btarProductionData = New Byte() {}
            payload = New Byte() {}

            oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

            ' OrElse: the base values are recalculated unless both complex arguments are present.
            ' The recursive complex call from this method supplies both, so it skips this block
            ' and keeps the Static values.
            If oComplexParameter.ParameterID <= 0 OrElse slComplexParameterElements Is Nothing Then
                dictCalculatedParameter = New Dictionary(Of Int32, Decimal)
                If ParameterSetDefinitions.ContainsKey(oConfigVersion) Then
                    slDefPara = ParameterSetDefinitions(oConfigVersion)
                    If ParameterBaseFWCalculation.ContainsKey(oConfigVersion) Then
                        ' Precomputes every base value listed for this version. A PC merge value
                        ' is taken as is. Otherwise a firmware value (FW merge first, then
                        ' payload, else 0) is converted to PC form. A duplicate ID in the list
                        ' makes Add throw, which ends in the Catch and a False result.
                        For Each iParamID As Int32 In ParameterBaseFWCalculation(oConfigVersion)
                            ShowVerboseDebugMessage("GetPayloadData: Iterate " & CStr(iParamID), 2, False)
                            DebugSleep()
                            If dictMergePCParameter IsNot Nothing AndAlso dictMergePCParameter.ContainsKey(iParamID) Then
                                dictCalculatedParameter.Add(iParamID, dictMergePCParameter(iParamID))
                            Else
                                If ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) AndAlso ParameterSetDefinitionsDict(oConfigVersion).ContainsKey(iParamID) Then
                                    Dim oParameter As SParameterDefinition = ParameterSetDefinitionsDict(oConfigVersion)(iParamID)

                                    Dim lngCurrentFW As Int64 = 0

                                    If dictMergeFWParameter IsNot Nothing AndAlso dictMergeFWParameter.ContainsKey(iParamID) Then
                                        lngCurrentFW = dictMergeFWParameter(iParamID)
                                    ElseIf dictPayload IsNot Nothing AndAlso dictPayload.ContainsKey(iParamID) Then
                                        lngCurrentFW = dictPayload(iParamID)
                                    End If

                                    ' Without a converter the raw firmware number becomes the PC
                                    ' value, e.g. 1500 stays 1500D.
                                    If oParameter.ConvertFunctionToPC Is Nothing Then
                                        dictCalculatedParameter.Add(iParamID, CDec(lngCurrentFW))
                                    Else
                                        ' With a converter but an empty or missing payload, no
                                        ' base value is stored for this ID, and later lookups
                                        ' treat it as absent.
                                        If dictPayload IsNot Nothing AndAlso dictPayload.Count > 0 Then
                                            ' The converter sees the full payload with FW merge
                                            ' values overlaid, e.g. payload {5:10, 6:20} plus
                                            ' merge {6:25} gives {5:10, 6:25}. This lets a
                                            ' conversion depend on other raw parameters.
                                            Dim dictTempParameter As New Dictionary(Of Int32, Int64)
                                            For Each kvpP As KeyValuePair(Of Int32, Int64) In dictPayload
                                                If dictMergeFWParameter IsNot Nothing AndAlso dictMergeFWParameter.ContainsKey(kvpP.Key) Then
                                                    dictTempParameter.Add(kvpP.Key, dictMergeFWParameter(kvpP.Key))
                                                Else
                                                    dictTempParameter.Add(kvpP.Key, kvpP.Value)
                                                End If
                                            Next
                                            dictCalculatedParameter.Add(iParamID, CDec(oParameter.ConvertFunctionToPC(oParameter, dictTempParameter)))
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Else
                    ' An unknown version stops here with False; no definitions mean no image can
                    ' be laid out.
                    lstErrors.Add("Config version unknown " + oConfigVersion.ToString)
                    Return False
                End If
            End If

            ' AndAlso: only a call with neither complex argument builds the top-level image. A
            ' definition with ParameterID > 0 or a non-null element list takes the complex branch.
            If oComplexParameter.ParameterID <= 0 AndAlso slComplexParameterElements Is Nothing Then

                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
                ShowVerboseDebugMessage("Factory Parameter Image (Build)", 0, False)
                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)

                ' Definitions are visited in SortedList key order, so block order in the payload
                ' follows the keys, not the order of insertion.
                For Each ParaListEntry As KeyValuePair(Of Int32, SParameterDefinition) In slDefPara

                    Dim oParameter As SParameterDefinition = ParaListEntry.Value
                    Dim oParameterValuePC As Decimal = CDec(0)
                    Dim oParameterValueFW As Int64 = 0

                    DebugSleep()
                    ' A complex parameter recurses with itself and its element list. The block it
                    ' returns goes into this list at its key position. A failed recursion has
                    ' already logged its reasons.
                    If oParameter.ParameterTypeEn = EnumFWParameterType.COMPLEX Then
                        Dim btarPayload() As Byte = New Byte() {}
                        If GetPayloadData(oConfigVersion, dictPayload, dictMergePCParameter, dictMergeFWParameter, btarPayload, lstErrors, oParameter, oParameter.ParameterList) Then
                            lstPayloadBlocks.Add(btarPayload)
                        Else
                            Return False
                        End If

                    ElseIf oParameter.ParameterTypeEn = EnumFWParameterType.PARAMETER Then
                        'Parameter Typs Complex wird Excludiert


                        'Hole den FW Wert aus dem Payload Dictitionary
                        ' Working Copy vom Dictionary, angehoben Factory, verwenden für BaseFWCalculation
                        If (dictMergePCParameter IsNot Nothing AndAlso dictMergePCParameter.ContainsKey(oParameter.ParameterID)) OrElse (dictCalculatedParameter IsNot Nothing AndAlso dictCalculatedParameter.ContainsKey(oParameter.ParameterID)) Then

                            'Hole ach den PC Wert (der kann auch fehlen, hier gestattet, später bein ausgelesen z. B. aus Monitor brauchts ihn)
                            'Beachte Priorisierung der Datenhaltung, vorhandene Daten können ggf. bei FW PC Differenzen überschrieben werden
                            If dictMergePCParameter IsNot Nothing AndAlso dictMergePCParameter.ContainsKey(oParameter.ParameterID) Then
                                ' Value priority for a plain parameter: PC merge, then calculated
                                ' base value, then FW merge, then payload, then a fallback. The
                                ' first two are PC units and go through ConvertFunctionToFW; the
                                ' next two are already firmware values.
                                oParameterValuePC = (dictMergePCParameter(oParameter.ParameterID))
                            ElseIf dictCalculatedParameter.ContainsKey(oParameter.ParameterID) Then
                                oParameterValuePC = (dictCalculatedParameter(oParameter.ParameterID))
                            End If
                            If oParameter.ConvertFunctionToFW Is Nothing Then
                                ' CLng rounds the decimal with banker's rounding, e.g. 2.5 gives 2
                                ' and 3.5 gives 4.
                                oParameterValueFW = CLng(oParameterValuePC)
                            Else
                                oParameterValueFW = CLng(oParameter.ConvertFunctionToFW(oParameter, oParameterValuePC, dictCalculatedParameter))
                            End If
                            ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " S: " & oParameter.Scaling & " M: " & oParameter.Multiplier & " S/B/O/P: " & oParameter.SignedEn.ToString & "/" & oParameter.Bitcount & "/" & oParameter.Bitoffset & "/" & oParameter.NumericPrecision & ") PCValue: " & oParameterValuePC & " -> " & oParameterValueFW.ToString & " = 0x" & Hex(oParameterValueFW), 0, False)

                        ElseIf dictMergeFWParameter IsNot Nothing AndAlso dictMergeFWParameter.ContainsKey(oParameter.ParameterID) Then
                            'Hole ach den FW Wert , falls Existent
                            oParameterValueFW = dictMergeFWParameter(oParameter.ParameterID)
                            ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " S: " & oParameter.Scaling & " M: " & oParameter.Multiplier & " S/B/O/P: " & oParameter.SignedEn.ToString & "/" & oParameter.Bitcount & "/" & oParameter.Bitoffset & "/" & oParameter.NumericPrecision & ") Merge FWValue:  -> " & oParameterValueFW.ToString & " = 0x" & Hex(oParameterValueFW), 0, False)

                        ElseIf dictPayload IsNot Nothing AndAlso dictPayload.ContainsKey(oParameter.ParameterID) Then
                            'Hole ach den FW Wert , falls Existent
                            oParameterValueFW = dictPayload(oParameter.ParameterID)
                            ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " S: " & oParameter.Scaling & " M: " & oParameter.Multiplier & " S/B/O/P: " & oParameter.SignedEn.ToString & "/" & oParameter.Bitcount & "/" & oParameter.Bitoffset & "/" & oParameter.NumericPrecision & ") Payload FWValue:  -> " & oParameterValueFW.ToString & " = 0x" & Hex(oParameterValueFW), 0, False)

                        Else
                            ' No stored value at all: only FW_PARAMETER-classified definitions are
                            ' computed, with a PC value of 0 passed to the converter. Every other
                            ' classification is written as 0.
                            If oParameter.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER Then
                                'Merge und Payload Value nicht Existent

                                ' Berechnungsfunktion ist hier vorhanden und soll ausgeführt werden
                                If oParameter.ConvertFunctionToFW Is Nothing Then
                                    oParameterValueFW = CLng(oParameterValuePC)
                                    ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " - no formula detected - ", 0, False)

                                Else
                                    ' --- Calculation
                                    Dim oResult As Object = oParameter.ConvertFunctionToFW(oParameter, oParameterValuePC, dictCalculatedParameter)
                                    ' In this fallback the converter gets dictCalculatedParameter,
                                    ' which holds the precalculated base values.
                                    oParameterValueFW = CLng(oResult)
                                End If
                                ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " S: " & oParameter.Scaling & " M: " & oParameter.Multiplier & " S/B/O/P: " & oParameter.SignedEn.ToString & "/" & oParameter.Bitcount & "/" & oParameter.Bitoffset & "/" & oParameter.NumericPrecision & ") Calculated FWValue:  -> " & oParameterValueFW.ToString & " = 0x" & Hex(oParameterValueFW), 0, False)

                            Else
                                oParameterValueFW = 0
                                ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " S: " & oParameter.Scaling & " M: " & oParameter.Multiplier & " S/B/O/P: " & oParameter.SignedEn.ToString & "/" & oParameter.Bitcount & "/" & oParameter.Bitoffset & "/" & oParameter.NumericPrecision & ") Something wrong:  -> " & oParameterValueFW.ToString & " = 0x" & Hex(oParameterValueFW), -1, False)

                            End If

                        End If

                        ' The bit field is exactly Bitcount bits wide. Its bytes become this
                        ' parameter's block, so a 12-bit parameter takes 2 bytes.
                        Dim baRawData As New System.Collections.BitArray(oParameter.Bitcount)
                        Dim btarRawData() As Byte

                        Dim u32TryNew As UInt32 = 0

                        ' A negative value for an UNSIGNED parameter is reinterpreted as a 32-bit
                        ' unsigned number before the range check, e.g. -1 becomes 4294967295.
                        If oParameterValueFW < 0 AndAlso oParameter.SignedEn = EnumSigned.UNSIGNED Then
                            u32TryNew = convertInt32ToUInt32(CInt(oParameterValueFW And &HFFFFFFFF))
                        End If
                        ' Only widths up to 32 bits are packed. Wider parameters, and values that
                        ' fail the IsValueFittingBitcount check, fall through to the error below.
                        If oParameter.Bitcount <= 32 Then
                            Dim lngOut, lngOutU As Int32
                            If (oParameter.SignedEn = EnumSigned.SIGNED AndAlso IsValueFittingBitcount(oParameterValueFW, oParameter.Bitcount, oParameter.SignedEn, lngOut, lngOutU)) OrElse (oParameter.SignedEn = EnumSigned.UNSIGNED AndAlso IsValueFittingBitcount(If(oParameterValueFW < 0, u32TryNew, oParameterValueFW), oParameter.Bitcount, oParameter.SignedEn, lngOutU, lngOut)) Then
                                Dim baValue As System.Collections.BitArray
                                ' The value's low Bitcount bits are copied LSB first, so negative
                                ' values keep their two's-complement pattern, e.g. -2 in 4 bits is
                                ' 1110.
                                baValue = InsertIntValueIntoBitArray(oParameterValueFW, baRawData)
                                btarRawData = ConvertBitArray2ByteArray(baValue)
                                lstPayloadBlocks.Add(btarRawData)
                                Continue For
                            End If
                        End If

                        ' The exception is caught by this method's own Catch. That adds a second
                        ' "Internal Exception" entry and returns False with an empty payload, so
                        ' one misfit aborts the whole image.
                        lstErrors.Add("Parameter value not fitting for PID: " + oParameter.ParameterID.ToString + " FW value = " + CStr(oParameterValueFW))
                        Throw New Exception("Parameter value not fitting for PID: " + oParameter.ParameterID.ToString)

                    Else
                        lstErrors.Add("Wrong parameter type: " + oParameter.ParameterTypeEn.ToString() + " for PID: " + oParameter.ParameterID.ToString)
                        Throw New Exception("Wrong parameter type: " + oParameter.ParameterTypeEn.ToString() + " for PID: " + oParameter.ParameterID.ToString)
                    End If
                Next
                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
            Else ' etwas complex

                ' All bit elements share one container sized to the complex parameter's Bitcount.
                ' The container becomes a single block.
                Dim baContainer As New System.Collections.BitArray(oComplexParameter.Bitcount)

                For Each ParaListEntry As KeyValuePair(Of Int32, SParameterDefinition) In slComplexParameterElements
                    Dim oParameter As SParameterDefinition = ParaListEntry.Value
                    Dim baRawData As New System.Collections.BitArray(ParaListEntry.Value.Bitcount)
                    Dim oParameterValuePC As Decimal = CDec(0)
                    Dim oParameterValueFW As Int64 = 0

                    DebugSleep()

                    ' Only BITELEMENT entries are allowed inside a complex parameter. They use the
                    ' same value priority as plain parameters, but their values are not
                    ' range-checked: bits above the element width are dropped.
                    If oParameter.ParameterTypeEn = EnumFWParameterType.BITELEMENT Then
                        Dim btarRawData() As Byte

                        If (dictMergePCParameter IsNot Nothing AndAlso dictMergePCParameter.ContainsKey(oParameter.ParameterID)) OrElse (dictCalculatedParameter IsNot Nothing AndAlso dictCalculatedParameter.ContainsKey(oParameter.ParameterID)) Then

                            If dictMergePCParameter IsNot Nothing AndAlso dictMergePCParameter.ContainsKey(oParameter.ParameterID) Then
                                oParameterValuePC = (dictMergePCParameter(oParameter.ParameterID))
                            ElseIf dictCalculatedParameter.ContainsKey(oParameter.ParameterID) Then
                                oParameterValuePC = (dictCalculatedParameter(oParameter.ParameterID))
                            End If

                            If oParameter.ConvertFunctionToFW Is Nothing Then
                                oParameterValueFW = CLng(oParameterValuePC)
                            Else
                                oParameterValueFW = CLng(oParameter.ConvertFunctionToFW(oParameter, oParameterValuePC, dictCalculatedParameter))
                            End If

                        ElseIf dictMergeFWParameter IsNot Nothing AndAlso dictMergeFWParameter.ContainsKey(oParameter.ParameterID) Then
                            oParameterValueFW = dictMergeFWParameter(oParameter.ParameterID)
                        ElseIf dictPayload IsNot Nothing AndAlso dictPayload.ContainsKey(oParameter.ParameterID) Then
                            oParameterValueFW = dictPayload(oParameter.ParameterID)
                        Else
                            If oParameter.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER Then
                                If oParameter.ConvertFunctionToFW Is Nothing Then
                                    oParameterValueFW = CLng(oParameterValuePC)
                                    ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " - not formula detected - ", -1, False)
                                Else
                                    Dim oResult As Object = oParameter.ConvertFunctionToFW(oParameter, oParameterValuePC, dictCalculatedParameter)
                                    oParameterValueFW = CLng(oResult)
                                End If
                            Else
                                oParameterValueFW = 0
                            End If
                        End If

                        ShowVerboseDebugMessage("Factory Parameter: " & oParameter.TextEnglish & " | " & oParameter.Description & " (ID: " & oParameter.ParameterID & " S: " & oParameter.Scaling & " M: " & oParameter.Multiplier & " S/B/O/P: " & oParameter.SignedEn.ToString & "/" & oParameter.Bitcount & "/" & oParameter.Bitoffset & "/" & oParameter.NumericPrecision & ") PCValue: " & oParameterValuePC & " -> " & oParameterValueFW.ToString & " = 0x" & Hex(oParameterValueFW), 0, False)

                    Else
                        lstErrors.Add("Wrong parameter type: " + oParameter.ParameterTypeEn.ToString() + " for PID: " + oParameter.ParameterID.ToString)
                        Throw New Exception("Wrong parameter type: " + oParameter.ParameterTypeEn.ToString() + " for PID: " + oParameter.ParameterID.ToString)
                    End If
                    Dim baValue As System.Collections.BitArray
                    ' InsertIntValueIntoBitArray fills and returns the same BitArray it is given.
                    ' baRawData therefore already holds the value when it is copied into the
                    ' container.
                    baValue = InsertIntValueIntoBitArray(oParameterValueFW, baRawData)

                    ' The element lands at bit positions Bitoffset to Bitoffset+Bitcount-1 of the
                    ' container, e.g. offset 4 and width 3 use bits 4 to 6. An element that
                    ' reaches past the container makes Set throw, which ends in the Catch.
                    InsertBitArrayIntoContainer(baContainer, baRawData, ParaListEntry.Value.Bitoffset)
                Next
                lstPayloadBlocks.Add(ConvertBitArray2ByteArray(baContainer))


            End If

            ' Turns the collected blocks, in the order they were added, into the final payload.
            payload = LOGICdrive2_0MFTHeader.ConvertListOfByteArraysToByteArray(lstPayloadBlocks)

        Catch ex As Exception
            lstErrors.Add("Internal Exception: " & ex.ToString)
            payload = New Byte() {}
            Return False
        End Try
        Return True
    End Function

#End Region

#Region "MetaData"

    ''' <summary>
    ''' Normalizes a dotted version string to intCount parts, clamped to 2 to 4. Missing or
    ''' non-numeric parts become 0, e.g. ("1.2.x.4", 3) gives 1.2.0 and ("5", 3) gives 5.0.0. Any
    ''' other failure yields 0.0.0.0.
    ''' </summary>
    Public Shared Function GetParsedVersion(strVersion As String, intCount As Integer) As Version
        Try

            Dim arrHelp As String() = strVersion.Split(New Char() {"."c})
            If intCount <= 1 Then intCount = 2
            If intCount > 4 Then intCount = 4
            Dim arrRes(intCount - 1) As String

            For intCnt As Integer = 0 To intCount - 1
                If arrHelp.Length - 1 >= intCnt Then
                    Try
                        Dim intValue As Integer
                        ' Used only to test that the part parses as an integer; the original text
                        ' of the part is kept.
                        intValue = CInt(arrHelp(intCnt))
                        arrRes(intCnt) = arrHelp(intCnt)
                    Catch myEx As Exception
                        arrRes(intCnt) = CStr(0)
                    End Try

                Else
                    arrRes(intCnt) = CStr(0)
                End If
            Next

            Return New Version(String.Join(".", arrRes))

        Catch ex As Exception
            Return New Version(0, 0, 0, 0)

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Versions Informationen der ingeladenen EEPROM DAten, abgezogen von der MainFunctionTable
    ''' </summary>
    Public Function GetMFTHeaderConfigVersion(ByVal btEEPROM() As Byte, ByRef oConfigRev As Version) As Boolean Implements IFactoryParameter.GetMFTHeaderConfigVersion
        ' oConfigRev is set to 0.0.0 up front, so callers see that version whenever the method
        ' returns False.
        Dim bRes As Boolean = False
        oConfigRev = New Version(0, 0, 0)
        Try

            ' The first two image bytes must equal the expected magic number before any header
            ' parsing is attempted.
            Dim u16Magicnumber As UInt16 = ConvertByteArray2UInt16(btEEPROM, 0, 2)
            Dim oHIF As clsHardwareInfo = GetHardwareInfo()

            If u16Magicnumber = oHIF.MagicNumber Then
                Dim oElements As SEEPROMImageParsedElements
                oElements = LOGICdrive2_0MFTHeader.ParseMFTElements(btEEPROM)

                Dim i32PointerToMasterImageCrc As Int32 = oElements.PointerToMftCRC

                ' The two CRC bytes must lie inside the image; e.g. for a 256-byte image the
                ' pointer may be at most 254.
                If CheckByteLimits(btEEPROM, i32PointerToMasterImageCrc, 2) Then

                    Dim CRC_Image_FW As Int32 = ConvertByteArray2Int32(btEEPROM, i32PointerToMasterImageCrc, 2)
                    ' The CRC is computed by CalculateCRC16CCITT1021 from offset 0, with the CRC
                    ' pointer passed as the third argument. A mismatch with the stored value
                    ' rejects the image.
                    Dim CRC_Image_PC = ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, 0, i32PointerToMasterImageCrc)

                    If CRC_Image_PC = CRC_Image_FW Then
                        oConfigRev = oElements.ConfigVersion
                        bRes = True
                    Else
                        bRes = False
                    End If

                Else
                    bRes = False
                End If
            Else
                bRes = False
            End If

        Catch ex As Exception
            bRes = False
        End Try
        Return bRes
    End Function

    ''' <summary>
    ''' Das gesamte Factory Header Objekt
    ''' </summary>
    Private Function GetFactoryParameterMFTHeader(ByVal oConfigVersion As Version, Optional ByVal iEEPROMImageSize As Int32 = 256) As Byte()
        Dim iCount As Int32 = 0
        ' Normalized here as well, so the header always stores a three-part version.
        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        ' iCount is filled by BuildMFT but not used afterwards.
        Dim MFT() As Byte = LOGICdrive2_0MFTHeader.BuildMFT(GetHardwareInfo(), GetEEPROMImageElements(oConfigVersion, iEEPROMImageSize), iCount)

        Return MFT

    End Function

    ''' <summary>
    ''' Header settings for a factory image. The overall CRC occupies the last two bytes (offset 254
    ''' for 256 bytes), and the payload starts at offset 28. Config build, password and metadata
    ''' start are 0, and branding is 0xFF.
    ''' </summary>
    Private Function GetEEPROMImageElements(ByVal oConfigVersion As Version, Optional ByVal iEEPROMImageSize As Int32 = 256) As EpromImage.SEEPROMImageBuildElements

        oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

        Dim oElements As New EpromImage.SEEPROMImageBuildElements
        oElements.ImageType = clsHardwareInfo.enFWParameterGroupType.FACTORY
        oElements.PointerToOverAllCRC = iEEPROMImageSize - 2

        oElements.ConfigVersion = oConfigVersion
        oElements.ConfigBuild = 0
        oElements.Password = 0
        oElements.Branding = &HFF

        oElements.PointerToPayloadDataStart = 32 - 4         ' inkl 2Bytes für übergorformatdefinierung // Reserved 2 Bytes
        oElements.PointerToMetadataStart = 0

        Return oElements
    End Function

#Region "GetHHWInfo"

    ''' <summary>
    ''' Overridable so a derived class can report another device. This class defaults to
    ''' Dynamic_Motion.
    ''' </summary>
    Public Overridable Function GetHardwareInfo() As EpromImage.clsHardwareInfo
        Return GetHardwareInfo(EnumDevice.Dynamic_Motion)
    End Function

    ''' <summary>
    ''' Describes the image layout for the header builder: standard magic number, linear alignment
    ''' with limit 2, little-endian, 2-byte pointers and a fixed image size. Each device type,
    ''' listed or not, currently gets C_FACTORY_IMAGE_SIZE.
    ''' </summary>
    Public Shared Function GetHardwareInfo(ByVal deviceType As EnumDevice) As EpromImage.clsHardwareInfo

        Dim oHWInfo As clsHardwareInfo

        oHWInfo = New clsHardwareInfo()
        oHWInfo.DeviceType = deviceType
        oHWInfo.MagicNumber = clsHardwareInfo.enMagicNumber.STANDARD
        oHWInfo.UseAlignment = True
        oHWInfo.AlignmentModel = clsHardwareInfo.enAlignmentModel.LINEAR
        oHWInfo.AlignmentLimit = 2
        oHWInfo.Endian = IControlBox.EnumEndian.LittleEndian

        Dim i32FactoryImageSize As Int32 = C_FACTORY_IMAGE_SIZE

        Select Case deviceType

            Case EnumDevice.Dynamic_Motion, EnumDevice.DMDinline
                i32FactoryImageSize = C_FACTORY_IMAGE_SIZE
            Case Else

        End Select

        oHWInfo.MaxEpromImageSize = i32FactoryImageSize

        oHWInfo.UseFixedEpromImageSize = True
        oHWInfo.PointerLength = 2

        Return oHWInfo

    End Function

#End Region

#End Region

#Region "Support Methods"

#Region "DataConversion"

#Region "General Conersion & Extraction"

    ''' <summary>
    ''' True when iLength bytes starting at iStart fit in the array, e.g. length 256, start 254 and
    ''' count 2 passes because 254+2 = 256.
    ''' </summary>
    Private Function CheckByteLimits(ByVal bValue As Byte(), ByVal iStart As Int32, ByVal iLength As Int32) As Boolean
        If bValue.Length >= iStart + iLength Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies up to four bytes into a zeroed buffer and reads it with BitConverter's machine byte
    ''' order, e.g. {0x34, 0x12} at index 0 with length 2 gives 0x1234 on a little-endian host.
    ''' Unused high bytes stay 0, so the result is never sign-extended.
    ''' </summary>
    Private Function ConvertByteArray2Int32(ByVal bValue As Byte(), ByVal iStart As Int32, ByVal iLength As Int32, Optional ByVal bInvertEndian As Boolean = False) As Int32
        Dim bTemp(3) As Byte

        For i = 0 To iLength - 1
            If bInvertEndian Then
                bTemp(bTemp.Length - 1 - i) = bValue(iStart + i)
            Else
                bTemp(i) = bValue(iStart + i)
            End If
        Next

        Return System.BitConverter.ToInt32(bTemp, 0)
    End Function

    ''' <summary>
    ''' Same copy as ConvertByteArray2Int32, but only the first two buffer bytes are read, e.g.
    ''' {0xCD, 0xAB} gives 0xABCD on a little-endian host.
    ''' </summary>
    Private Function ConvertByteArray2UInt16(ByVal bValue As Byte(), ByVal iStart As Int32, ByVal iLength As Int32, Optional ByVal bInvertEndian As Boolean = False) As UInt16
        Dim bTemp(3) As Byte

        For i = 0 To iLength - 1
            If bInvertEndian Then
                bTemp(bTemp.Length - 1 - i) = bValue(iStart + i)
            Else
                bTemp(i) = bValue(iStart + i)
            End If
        Next

        Return System.BitConverter.ToUInt16(bTemp, 0)
    End Function

    ''' <summary>
    ''' Reads iBitcount bits starting at iOffset (bytes unless bOffsetAsBitOffset). Bits are
    ''' numbered LSB first within each byte. A signed field adds the lower bits and subtracts the
    ''' weight of the top bit, e.g. 4-bit 1110 gives 6 - 8 = -2.
    ''' </summary>
    Private Function ExtractedFirmwareValue64(bValue() As Byte, oSigned As EnumSigned, iOffset As Int32, iBitcount As Int32, bOffsetAsBitOffset As Boolean) As Int64
        Dim bitArray1 As New System.Collections.BitArray(bValue)

        Dim i As Int32 = iBitcount
        Dim bitTemp As Boolean = False
        Dim iRes As Int64 = 0
        Dim bitAHelper As Boolean = False
        Dim bitArrayIncome As New System.Collections.BitArray(i)

        If bOffsetAsBitOffset = False Then iOffset = iOffset * 8

        If oSigned = EnumSigned.SIGNED Then bitAHelper = CBool(bitArray1(iOffset + i - 1))

        For j = 0 To i - 1
            bitTemp = CBool(bitArray1(iOffset + j))
            bitArrayIncome.Set(j, bitTemp)
            If (bitAHelper = False) OrElse (j < (i - 1)) Then
                iRes += CLng(IIf(bitTemp = True, 1L << j, 0))
            End If
        Next
        If bitAHelper Then iRes += ((1L << (i - 1)) * -1)

        Return iRes
    End Function

    ''' <summary>
    ''' 32-bit counterpart of ExtractedFirmwareValue64, with the same bit order and two's-complement
    ''' handling.
    ''' </summary>
    Private Function ExtractedFirmwareValue32(bValue() As Byte, oSigned As EnumSigned, iOffset As Int32, iBitcount As Int32, bOffsetAsBitOffset As Boolean) As Int32
        Dim bitArray1 As New System.Collections.BitArray(bValue)

        Dim i As Int32 = iBitcount
        Dim bitTemp As Boolean = False
        Dim iRes As Int32 = 0
        Dim bitAHelper As Boolean = False
        Dim bitArrayIncome As New System.Collections.BitArray(i)

        If bOffsetAsBitOffset = False Then iOffset = iOffset * 8

        If oSigned = EnumSigned.SIGNED Then bitAHelper = CBool(bitArray1(iOffset + i - 1))


        For j = 0 To i - 1
            bitTemp = CBool(bitArray1(iOffset + j))
            bitArrayIncome.Set(j, bitTemp)
            If bitAHelper = False OrElse (j < (i - 1)) Then
                iRes += CInt(IIf(bitTemp = True, 1L << j, 0))
            End If
        Next
        If bitAHelper Then iRes += CInt(((1L << (i - 1)) * -1))

        Return iRes
    End Function

    ''' <summary>
    ''' Copies each bit of oBitArray into the container starting at iOffset. The container must hold
    ''' iOffset plus the copied length, or Set throws.
    ''' </summary>
    Private Overloads Sub InsertBitArrayIntoContainer(ByRef oContainerBitArray As BitArray, oBitArray As System.Collections.BitArray, iOffset As Int32)
        Dim iCount As Int32 = 0

        iCount = iOffset

        For Each bValue As Boolean In oBitArray
            oContainerBitArray.Set(iCount, bValue)
            iCount += 1
        Next

    End Sub
    ''' <summary>
    ''' Writes the low bits of the Int64 into the array, LSB first, using BitConverter's byte order.
    ''' </summary>
    Private Overloads Function InsertIntValueIntoBitArray(ByVal iFirmwareValue As Int64, ByVal oBitArray As System.Collections.BitArray) As System.Collections.BitArray
        Return InsertByteIntoBitArray(System.BitConverter.GetBytes(iFirmwareValue), oBitArray)
    End Function

    ''' <summary>
    ''' Adds 2^32 and takes the remainder, so -1 becomes 4294967295 and a non-negative value is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function convertInt32ToUInt32(ByVal i As Int32) As UInt32
        Return CUInt(((i + &H100000000L) Mod &H100000000L))
    End Function

    ''' <summary>
    ''' Fills every bit of oBitArray from the bytes' bits, LSB first. Positions beyond the supplied
    ''' bytes become False, and source bits beyond the array length are ignored, which truncates the
    ''' value to the field width.
    ''' </summary>
    Private Overloads Function InsertByteIntoBitArray(ByVal oByteArray() As Byte, ByVal oBitArray As System.Collections.BitArray) As System.Collections.BitArray
        Dim bitTemp As Boolean = Nothing
        Dim iCount As Int32 = oBitArray.Length

        Dim iMaxByteCount, iBCount As Int32
        iBCount = 0

        iMaxByteCount = CInt(oBitArray.Length / 8)
        If oBitArray.Length Mod 8 > 0 Then iMaxByteCount += 1

        Dim bitAIncome As New System.Collections.BitArray(oByteArray)

        For i As Int32 = 0 To iCount - 1

            If i <= bitAIncome.Length - 1 Then
                bitTemp = bitAIncome(i)
            Else
                bitTemp = False
            End If
            oBitArray.Set(i, bitTemp)
        Next
        Return oBitArray
    End Function

    ''' <summary>
    ''' Packs bits LSB first into ceil(count/8) bytes, e.g. 12 bits give 2 bytes, with the last 4
    ''' bits in the low half of byte 1. Any failure is rethrown as ArgumentException.
    ''' </summary>
    Private Function ConvertBitArray2ByteArray(ByVal btarSource As System.Collections.BitArray) As Byte()
        Try
            Dim btarResult() As Byte

            If btarSource.Count Mod 8 = 0 Then
                ReDim btarResult((btarSource.Count >> 3) - 1)
            Else
                ReDim btarResult((btarSource.Count >> 3))
            End If

            Dim u16ByteCnt As Int32 = 0
            Dim u16BitCnt As Int32 = 0
            For Each bitValue As Boolean In btarSource
                btarResult(u16ByteCnt) += CByte(IIf(bitValue, 1 << u16BitCnt, 0))
                If u16BitCnt = 7 Then
                    u16BitCnt = 0
                    u16ByteCnt += 1
                Else
                    u16BitCnt += 1
                End If
            Next

            Return btarResult
        Catch ex As Exception
            Throw New ArgumentException(ex.Message)
        End Try

    End Function

#End Region

#Region "Firmware Value Handling"


#End Region

#End Region

#End Region

#End Region

#End Region

#Region "Hide"

#End Region


End Class
End Namespace
