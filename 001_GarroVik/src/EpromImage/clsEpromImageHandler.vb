' Picks a firmware-family-specific control box image, fills it by parsing EEPROM or LCL byte
' images, or uses it to build an EEPROM image from parameter sets. It is a single shared instance,
' and every parse or build call for a supported family replaces the one oControlboxImage field.
' ControlboxImage and getFWGroupLengths then read whatever image the latest call left there. The
' buildEEPROMImage overloads all funnel into the list-based one, which retries with growing
' metadata reduction and can finally delete metadata.
Imports System.Windows.Forms
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.DataTypes.HardwareInfo
Imports GarroVik.EpromImage
Imports GarroVik.Logging
Imports GarroVik.ObjectData
Imports GarroVik.Tools
Imports GarroVik.Tools.Logging

Namespace EpromImage

    ''' <summary>
    ''' NotInheritable with a private constructor, so GetInstance is the only way to obtain an
    ''' object.
    ''' </summary>
    Public NotInheritable Class clsEpromImageHandler

        ''' <summary>
        ''' Holds the image made by the most recent parse or build call, and is Nothing until the
        ''' first such call for a supported family.
        ''' </summary>
        Private oControlboxImage As EpromImage.clsControlboxImage
        ''' <summary>
        ''' ExecutionAndPublication makes the constructor run exactly once, even when the first
        ''' GetInstance calls race on several threads.
        ''' </summary>
        Private Shared ReadOnly oEpromImageHandler As New Lazy(Of clsEpromImageHandler)(Function() New clsEpromImageHandler, System.Threading.LazyThreadSafetyMode.ExecutionAndPublication)

        Private Sub New()
        End Sub
        Public Shared ReadOnly Property GetInstance() As clsEpromImageHandler
            Get
                Return oEpromImageHandler.Value
            End Get
        End Property

        ''' <summary>
        ''' Gets the ControlboxImage that was parsed.
        ''' 
        ''' The ControlboxImage contains all the necessary information obtained from the eeprom image that was parsed.
        ''' </summary>
        Public ReadOnly Property ControlboxImage As clsControlboxImage
            Get
                ' Returns Nothing if no supported parse or build has run yet.
                Return oControlboxImage
            End Get
        End Property

#Region "E2Image"
        ''' <summary>
        ''' Parses the eeprom image.
        ''' 
        ''' Different control families have different image layouts.
        ''' </summary>
        Public Function parseEpromImage(ByVal oController As ObjectData.IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal btarEpromImage As Byte(), ByVal oParameterSetCollection As clsParameterSetCollection, Optional ByVal bIgnoreCRCErrors As Boolean = False) As enCommunicationErrors
            ' Each family has its own image layout, so the concrete image class is chosen by the
            ' platform value.
            Select Case oFWPlatform
                Case EFirmwareFamily.BasicSFamily
                    oControlboxImage = New clsBasicSFamily(oController, oParameterSetCollection.Firmware)
                Case EFirmwareFamily.LOGICdriveFamily
                    oControlboxImage = New clsLOGICdriveFamily(oController, oParameterSetCollection.Firmware)
                Case EFirmwareFamily.LOGICdrive2_0Family
                    oControlboxImage = New clsLOGICdrive2_0Family(oController, oParameterSetCollection.Firmware)
                ' Returning here leaves oControlboxImage untouched, so ControlboxImage still
                ' returns the image from any earlier call.
                Case Else
                    Return enCommunicationErrors.PC_UnsupportedDevice
            End Select


            ' The flag is set on the new image before parse runs.
            oControlboxImage.IgnoreCRCErrors = bIgnoreCRCErrors
            ' An EEPROM image is parsed as the GLOBAL parameter group against the given
            ' collection.
            Return oControlboxImage.parse(EFWParameterGroupType.GLOBAL, btarEpromImage, oParameterSetCollection)
        End Function

        ''' <summary>
        ''' LCL images are supported only for BasicS and LOGICdrive 2.0. IgnoreCRCErrors is not set
        ''' here, so the new image keeps its own default.
        ''' </summary>
        Public Function parseLCLImage(ByVal oController As ObjectData.IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oFirmware As clsFirmware, ByVal btarLCLImage As Byte()) As enCommunicationErrors
            Select Case oFWPlatform
                Case EFirmwareFamily.BasicSFamily
                    oControlboxImage = New clsBasicSFamily(oController, oFirmware)
                Case EFirmwareFamily.LOGICdriveFamily
                    Return enCommunicationErrors.PC_UnsupportedDevice
                Case EFirmwareFamily.LOGICdrive2_0Family
                    oControlboxImage = New clsLOGICdrive2_0Family(oController, oFirmware)
                Case Else
                    Return enCommunicationErrors.PC_UnsupportedDevice
            End Select


            ' Parses into the firmware's active parameter set collection as the LCL group.
            Return oControlboxImage.parse(EFWParameterGroupType.LCL, btarLCLImage, oFirmware.ActiveParameterSetCollection)
        End Function

        ''' <summary>
        ''' Shared and stateless: the call is passed straight to clsControlboxImage and does not
        ''' touch the singleton's image.
        ''' </summary>
        Public Shared Function parseMetdata(ByVal oParameterStructureType As enParameterStructureType, ByVal oMetadataScope As enMetadataScope, ByVal btarMetaData As Byte()) As List(Of clsMetadataElement)
            Return clsControlboxImage.parseMetdata(oParameterStructureType, oMetadataScope, btarMetaData)
        End Function

        Public Function buildEEPROMImage(ByVal oController As IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oFirmware As clsFirmware, ByRef btImage() As Byte, Optional bReduceMetadataIfNecessary As Boolean = True, Optional bDeleteMetadataIfNecessary As Boolean = False, Optional ByRef intFreeSpace As Integer = 0) As Boolean
            ' Builds from the firmware's active parameter set collection.
            Return buildEEPROMImage(oController, oFWPlatform, oFirmware.ActiveParameterSetCollection, btImage, bReduceMetadataIfNecessary, bDeleteMetadataIfNecessary, intFreeSpace)
        End Function
        Public Function buildEEPROMImage(ByVal oController As IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oPSC As clsParameterSetCollection, ByRef btImage() As Byte, Optional bReduceMetadataIfNecessary As Boolean = True, Optional bDeleteMetadataIfNecessary As Boolean = False, Optional ByRef intFreeSpace As Integer = 0) As Boolean
            ' Includes every parameter set in the collection.
            Return buildEEPROMImage(oController, oFWPlatform, oPSC, oPSC.ParameterSetList, btImage, bReduceMetadataIfNecessary, bDeleteMetadataIfNecessary, intFreeSpace)
        End Function

        Public Function buildEEPROMImage(ByVal oController As IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oPSC As clsParameterSetCollection, ByVal oParameterSet As clsParameterSet, ByRef btImage() As Byte, Optional bReduceMetadataIfNecessary As Boolean = True, Optional bDeleteMetadataIfNecessary As Boolean = False, Optional ByRef intFreeSpace As Integer = 0) As Boolean
            ' Wraps the single set so that only that set is built, while the collection still
            ' supplies the firmware context.
            Dim lstParameterSets As New List(Of clsParameterSet) From {
                oParameterSet
            }

            Return buildEEPROMImage(oController, oFWPlatform, oPSC, lstParameterSets, btImage, bReduceMetadataIfNecessary, bDeleteMetadataIfNecessary, intFreeSpace)
        End Function

        Public Function buildEEPROMImage(ByVal oController As IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oPSC As clsParameterSetCollection, ByVal lstPSList As List(Of clsParameterSet), ByRef btImage() As Byte, Optional bReduceMetadataIfNecessary As Boolean = True, Optional bDeleteMetadataIfNecessary As Boolean = False, Optional ByRef intFreeSpace As Integer = 0) As Boolean
            Dim bResult As Boolean = False
            ' Enum.GetValues returns the values sorted by their underlying number, so reduction
            ' levels are tried from the lowest value upward.
            Dim enMetadataReductionOptions As enMetadataSizeReduction() = CType([Enum].GetValues(GetType(enMetadataSizeReduction)), enMetadataSizeReduction())
            Try
                ' A fresh image object is made for each attempt, so no state from a failed build
                ' carries over.
                For Each enMetadataReduction As enMetadataSizeReduction In enMetadataReductionOptions
                    Select Case oFWPlatform
                        Case EFirmwareFamily.BasicSFamily
                            oControlboxImage = New clsBasicSFamily(oController, oPSC.Firmware)
                        Case EFirmwareFamily.LOGICdriveFamily
                            oControlboxImage = New clsLOGICdriveFamily(oController, oPSC.Firmware)
                        Case EFirmwareFamily.LOGICdrive2_0Family
                            oControlboxImage = New clsLOGICdrive2_0Family(oController, oPSC.Firmware)
                        Case Else
                            ' This exits before any attempt, leaving btImage and intFreeSpace
                            ' unchanged.
                            Return False
                    End Select
                    ' This changes the collection itself, and the level from the last attempt
                    ' stays set after the method returns.
                    oPSC.setMetadataSizeReductionLevel(enMetadataReduction)
                    bResult = oControlboxImage.build(EFWParameterGroupType.GLOBAL, oPSC, lstPSList, btImage, intFreeSpace)
                    ' With reduction disabled, only the first enum value is tried. Otherwise the
                    ' loop stops at the first level that builds successfully.
                    If Not bReduceMetadataIfNecessary OrElse bResult Then
                        Exit For
                    End If
                Next

                ' This is a last resort after every reduction level has failed. It deletes all
                ' metadata from oPSC permanently, then rebuilds with the image left by the final
                ' loop pass.
                If bDeleteMetadataIfNecessary And Not bResult Then
                    oPSC.deleteAllMetadata(False)
                    bResult = oControlboxImage.build(EFWParameterGroupType.GLOBAL, oPSC, lstPSList, btImage, intFreeSpace)
                End If

            Catch ex As Exception
                ' Any exception from building or metadata handling is logged through the
                ' handled-exception reporter instead of propagating.
                clsHandledExceptionReport.logLog(Of clsLog)(New clsLog("CT", enLogType.Exception, enLogStatus.FAILURE, "Build EEPROM Image", "Build error: " & ex.Message, True), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "")
                ' Resets free space so callers do not read a stale value after a failure.
                intFreeSpace = 0
                bResult = False
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Routine used to get the group lengths.
        ''' 
        ''' Used to set the bytes that HEX files will use. It is always better to send an already stitched array, as some of these functions can't retrieve the NonPsets lengths
        ''' </summary>
        Public Function getFWGroupLengths(ByVal oController As IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oFW As clsFirmware, ByRef btImage() As Byte, Optional oFWGroupType As EFWParameterGroupType = EFWParameterGroupType.GLOBAL, Optional ByRef slGroupLengthList As SortedList(Of Integer, Integer) = Nothing) As Integer
            ' Uses the firmware's active parameter set collection.
            Return getFWGroupLengths(oController, oFWPlatform, oFW.ActiveParameterSetCollection, btImage, oFWGroupType, slGroupLengthList)
        End Function


        Public Function getFWGroupLengths(ByVal oController As IPSCreator, ByVal oFWPlatform As EFirmwareFamily, ByVal oPSC As clsParameterSetCollection, ByRef btImage() As Byte, Optional oFWGroupType As EFWParameterGroupType = EFWParameterGroupType.GLOBAL, Optional ByRef slGroupLengthList As SortedList(Of Integer, Integer) = Nothing) As Integer
            ' A missing collection yields a total length of 0 and leaves slGroupLengthList
            ' unchanged.
            If oPSC Is Nothing Then Return 0
            'Sets the controlBoxImage.
            If Not buildEEPROMImage(oController, oFWPlatform, oPSC, btImage, True, True) Then Return 0
            ' The build just above, with reduction and deletion enabled, replaced
            ' oControlboxImage, and the lengths are read from that new image. A failed build has
            ' already returned 0, and the build may have stripped metadata from oPSC.
            Dim slGroupLengths As SortedList(Of Integer, Integer) = oControlboxImage.getFWGroupLengths(oFWGroupType)
            ' Hands the per-group lengths back through the ByRef argument so callers can see each
            ' group's size as well as the total.
            slGroupLengthList = slGroupLengths

            ' The result is the sum of all group lengths, for example groups of 120 and 40 bytes
            ' give 160.
            Dim intTotalLength As Integer = 0
            For Each intGroupLength As Integer In slGroupLengths.Values
                intTotalLength += intGroupLength
            Next

            Return intTotalLength
        End Function
#End Region


    End Class



End Namespace
