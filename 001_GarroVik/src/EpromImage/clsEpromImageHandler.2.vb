' Singleton that turns raw EEPROM and electrical-latch images into parameter data and builds
' EEPROM images from parameter sets, picking an S-family or L-family image object by firmware
' platform on each call. Each supported parse or build replaces the shared oControlboxImage, which
' ControlboxImage exposes and getFWGroupLengths reads afterward, so results always reflect the
' latest call. The buildEEPROMImage overloads narrow firmware, collection or single set down to
' the list overload, which retries the build across metadata reduction levels and can delete
' metadata as a last resort. Callers reach the instance through getInstance.
Imports Garrovik.ObjectData
Imports Garrovik.Logging
Imports Garrovik.Tools.Logging

Namespace EpromImage

    Public Class clsEpromImageHandler

        ''' <summary>
        ''' Image object from the most recent supported parse or build; Nothing until the first one,
        ''' and left unchanged when a call rejects the platform.
        ''' </summary>
        Private oControlboxImage As clsControlboxImage

        Private Sub New()
            'Empty private constructor to prevent others from creating instances.
        End Sub

        ''' <summary>
        ''' Created lazily on the first getInstance call and guarded by padlock so concurrent first
        ''' calls share one instance.
        ''' </summary>
        Private Shared oEpromImageHandler As clsEpromImageHandler = Nothing
        Private Shared ReadOnly padlock As New Object()

        Public Shared Function getInstance() As clsEpromImageHandler
            ' Waits for the lock. Exit runs only when the lock was taken, because
            ' Monitor.Exit throws if the thread does not hold it.
            Dim bLockTaken As Boolean = False
            Try
                System.Threading.Monitor.Enter(padlock, bLockTaken)
                ' The check runs inside the lock, so a second thread that waited here sees the
                ' instance the first thread created instead of making another.
                If oEpromImageHandler Is Nothing Then
                    oEpromImageHandler = New clsEpromImageHandler
                End If
                Return oEpromImageHandler
            Finally
                If bLockTaken Then
                    System.Threading.Monitor.Exit(padlock)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Returns the image object of whichever parse or build ran last, which may belong to
        ''' another caller since the handler is shared.
        ''' </summary>
        Public ReadOnly Property ControlboxImage As clsControlboxImage
            Get
                Return oControlboxImage
            End Get
        End Property


        ''' <summary>
        ''' Parses an EEPROM image into oParameterSetCollection using the protocol of the given
        ''' platform and returns the parser's status unchanged.
        ''' </summary>
        Public Function parseEpromImage(oController As IPSCreator, oFWPlatform As enFirmwarePlatform, btarEpromImage() As Byte, oParameterSetCollection As clsParameterSetCollection, Optional bIgnoreCRCErrors As Boolean = False) As enCommunicationErrors
            Select Case oFWPlatform
                Case enFirmwarePlatform.S_FAMILY
                    'Protocol V1
                    oControlboxImage = New clsBasicSFamily(oController, oParameterSetCollection.Firmware)
                Case enFirmwarePlatform.L_FAMILY
                    'Protocol V2
                    oControlboxImage = New clsLogicDriveFamily(oController, oParameterSetCollection.Firmware)
                ' Unsupported platforms return before oControlboxImage is touched, so
                ' ControlboxImage still shows the previous image.
                Case Else
                    Return enCommunicationErrors.STATUS_NOT_AVAILABLE_FW_PLATTFORM
            End Select
            ' Set on the freshly created object each call, so the flag never carries over from an
            ' earlier parse.
            oControlboxImage.IgnoreCRCErrors = bIgnoreCRCErrors
            Return oControlboxImage.parse(enFWParameterGroupType.EEPROM, btarEpromImage, oParameterSetCollection)
        End Function

        ''' <summary>
        ''' Only S-family controllers take latch images; L-family returns the same not-available
        ''' status as an unknown platform.
        ''' </summary>
        Public Function parseLCLImage(oController As IPSCreator, oFWPlatform As enFirmwarePlatform, oFirmware As clsFirmware, btarLCLImage() As Byte) As enCommunicationErrors
            Select Case oFWPlatform
                Case enFirmwarePlatform.S_FAMILY
                    'Protocol V1
                    oControlboxImage = New clsBasicSFamily(oController, oFirmware)
                Case enFirmwarePlatform.L_FAMILY
                    'Protocol V2
                    Return enCommunicationErrors.STATUS_NOT_AVAILABLE_FW_PLATTFORM
                Case Else
                    Return enCommunicationErrors.STATUS_NOT_AVAILABLE_FW_PLATTFORM
            End Select
            ' Results go into the firmware's active parameter set collection.
            Return oControlboxImage.parse(enFWParameterGroupType.ELECTRICALLATCH, btarLCLImage, oFirmware.ActiveParameterSetCollection)
        End Function

        ''' <summary>
        ''' Shared and stateless: it needs no instance and leaves oControlboxImage alone.
        ''' </summary>
        Public Shared Function parseMetdata(oParameterStructureType As enParameterStructureType, oMetadataScope As enMetadataScope, btarMetaData() As Byte) As List(Of clsMetadataElement)
            Return clsControlboxImage.parseMetdata(oParameterStructureType, oMetadataScope, btarMetaData)
        End Function

        ''' <summary>
        ''' Builds from the firmware's active parameter set collection.
        ''' </summary>
        Public Function buildEEPROMImage(
                                        oController As IPSCreator,
                                        oFWPlatform As enFirmwarePlatform,
                                        oFirmware As clsFirmware,
                                        ByRef btImage() As Byte,
                                        Optional bReduceMetadataIfNecessary As Boolean = True,
                                        Optional bDeleteMetadataIfNecessary As Boolean = False,
                                        Optional ByRef intFreeSpace As Integer = 0) As Boolean

            Return buildEEPROMImage(
                                    oController,
                                    oFWPlatform,
                                    oFirmware.ActiveParameterSetCollection,
                                    btImage,
                                    bReduceMetadataIfNecessary,
                                    bDeleteMetadataIfNecessary,
                                    intFreeSpace)
        End Function


        ''' <summary>
        ''' Builds every parameter set in the collection.
        ''' </summary>
        Public Function buildEEPROMImage(
                                        oController As IPSCreator,
                                        oFWPlatform As enFirmwarePlatform,
                                        oPSC As clsParameterSetCollection,
                                        ByRef btImage() As Byte,
                                        Optional bReduceMetadataIfNecessary As Boolean = True,
                                        Optional bDeleteMetadataIfNecessary As Boolean = False,
                                        Optional ByRef intFreeSpace As Integer = 0) As Boolean

            Return buildEEPROMImage(
                                    oController,
                                    oFWPlatform,
                                    oPSC,
                                    oPSC.ParameterSetList,
                                    btImage,
                                    bReduceMetadataIfNecessary,
                                    bDeleteMetadataIfNecessary,
                                    intFreeSpace)
        End Function


        ''' <summary>
        ''' Wraps the single set in a one-element list so the build covers only that set while still
        ''' using the collection's settings.
        ''' </summary>
        Public Function buildEEPROMImage(
                                        oController As IPSCreator,
                                        oFWPlatform As enFirmwarePlatform,
                                        oPSC As clsParameterSetCollection,
                                        oParameterSet As clsParameterSet,
                                        ByRef btImage() As Byte,
                                        Optional bReduceMetadataIfNecessary As Boolean = True,
                                        Optional bDeleteMetadataIfNecessary As Boolean = False,
                                        Optional ByRef intFreeSpace As Integer = 0) As Boolean

            Dim lstPS As New List(Of clsParameterSet)
            lstPS.Add(oParameterSet)

            Return buildEEPROMImage(
                                    oController,
                                    oFWPlatform,
                                    oPSC,
                                    lstPS,
                                    btImage,
                                    bReduceMetadataIfNecessary,
                                    bDeleteMetadataIfNecessary,
                                    intFreeSpace)
        End Function

        Public Function buildEEPROMImage(
                                        oController As IPSCreator,
                                        oFWPlatform As enFirmwarePlatform,
                                        oPSC As clsParameterSetCollection,
                                        lstPSList As List(Of clsParameterSet),
                                        ByRef btImage() As Byte,
                                        Optional bReduceMetadataIfNecessary As Boolean = True,
                                        Optional bDeleteMetadataIfNecessary As Boolean = False,
                                        Optional ByRef intFreeSpace As Integer = 0) As Boolean

            Dim bSuccessful As Boolean = False
            ' Enum.GetValues returns the levels ordered by underlying value, so attempts run from
            ' the lowest-valued level upward.
            Dim oReductionSetting() As enMetadataSizeReduction = [Enum].GetValues(GetType(enMetadataSizeReduction))
            Try
                For Each oReduction As enMetadataSizeReduction In oReductionSetting
                    Select Case oFWPlatform
                        Case enFirmwarePlatform.S_FAMILY
                            'Protocol V1
                            oControlboxImage = New clsBasicSFamily(oController, oPSC.Firmware)
                        Case enFirmwarePlatform.L_FAMILY
                            'Protocol V2
                            oControlboxImage = New clsLogicDriveFamily(oController, oPSC.Firmware)
                        Case Else
                            ' Returns inside the Try before any build, leaving btImage and
                            ' intFreeSpace as the caller passed them.
                            Return False
                    End Select

                    ' The level is stored on the caller's collection and stays at the last level
                    ' tried after the method returns.
                    oPSC.setMetadataSizeReductionLevel(oReduction)
                    bSuccessful = oControlboxImage.build(enFWParameterGroupType.EEPROM, oPSC, lstPSList, btImage, intFreeSpace)

                    ' With reduction disabled only the first level is tried; otherwise the loop
                    ' stops at the first success. Example: levels A, B, C with A failing and B
                    ' succeeding means C is never tried.
                    If bReduceMetadataIfNecessary = False OrElse bSuccessful = True Then
                        Exit For
                    End If
                Next

                ' Reached only after every tried level failed; the rebuild reuses the last
                ' attempt's image object and reduction level, now without metadata.
                If bDeleteMetadataIfNecessary And bSuccessful = False Then
                    oPSC.deleteAllMetadata(False)
                    bSuccessful = oControlboxImage.build(enFWParameterGroupType.EEPROM, oPSC, lstPSList, btImage, intFreeSpace)
                End If

            Catch ex As Exception
                ' Any exception from creating, configuring or building is logged and reported
                ' instead of propagating to the caller.
                clsHandledExceptionReport.logLog(Of clsLog)(
                                New clsLog(
                                            "CT",
                                            enLogType.PROGRAMM_FLOW,
                                            enLogStatus.ERROR,
                                            "Build EEPROM Image",
                                            "Build error: " & ex.Message,
                                            True),
                                            "",
                                            "",
                                            "",
                                            "ConfigTool has encountered a problem",
                                            Nothing,
                                            False,
                                            False,
                                            System.Windows.Forms.MessageBoxButtons.OK,
                                            System.Windows.Forms.MessageBoxIcon.Exclamation,
                                            "")

                ' A thrown build reports failure and zero free space.
                intFreeSpace = 0
                bSuccessful = False
            End Try


            Return bSuccessful
        End Function

        ''' <summary>
        ''' Measures group lengths using the firmware's active parameter set collection.
        ''' </summary>
        Public Function getFWGroupLengths(oController As IPSCreator, oFWPlatform As enFirmwarePlatform, oFW As clsFirmware, ByRef btImage() As Byte, Optional oFWGroupType As enFWParameterGroupType = enFWParameterGroupType.EEPROM, Optional ByRef slGroupLengthList As SortedList(Of Integer, Integer) = Nothing) As Integer
            Return getFWGroupLengths(oController, oFWPlatform, oFW.ActiveParameterSetCollection, btImage, oFWGroupType, slGroupLengthList)
        End Function

        Public Function getFWGroupLengths(oController As IPSCreator, oFWPlatform As enFirmwarePlatform, oPSC As clsParameterSetCollection, ByRef btImage() As Byte, Optional oFWGroupType As enFWParameterGroupType = enFWParameterGroupType.EEPROM, Optional ByRef slGroupLengthList As SortedList(Of Integer, Integer) = Nothing) As Integer

            If oPSC Is Nothing Then
                Return 0
            End If

            ' Builds with reduction and deletion enabled, so this call can change oPSC's metadata
            ' and overwrites btImage. A failed build, such as one for an unsupported platform,
            ' returns 0.
            If Not buildEEPROMImage(oController, oFWPlatform, oPSC, btImage, True, True) Then Return 0

            ' Works only because the build above has just replaced oControlboxImage with an object
            ' for this collection.
            Dim slLoclGroupLengthList As SortedList(Of Integer, Integer) = oControlboxImage.getFWGroupLengths(oFWGroupType)
            ' The caller receives the same list whose values are summed below.
            slGroupLengthList = slLoclGroupLengthList

            Dim iLength As Integer = 0
            ' Only the values are summed; keys are ignored. Example: {0: 16, 1: 32} gives 48.
            For Each iFWGroupLength As Integer In slLoclGroupLengthList.Values
                iLength += iFWGroupLength
            Next

            Return iLength

        End Function

    End Class

End Namespace
