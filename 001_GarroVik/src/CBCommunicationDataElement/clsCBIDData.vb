Imports GarroVik.Communication.Base

Namespace CBCommunicationDataElement
    Partial Public Class clsCBIDData
        Inherits clsCBIDDataAbstract

        ''' <summary>
        ''' Read-only device class of the connected box; each of the three public constructors sets
        ''' it after the chained call and AddBoxIDs: from the connected controlbox, from a lookup on
        ''' the device type, or exactly as the caller passed it.
        ''' </summary>
        Private ReadOnly oConnDeviceClassType As GarroVik.Communication.Base.DataTypes.EDeviceClasses
        ''' <summary>
        ''' Read-only device type of the connected box, set by the same three constructors. Since it
        ''' is ReadOnly, it can only be assigned inside a constructor of this class.
        ''' </summary>
        Private ReadOnly oConnDeviceType As GarroVik.Communication.Base.DataTypes.EDevice

        ''' <summary>
        ''' The chained call must come first; the ReadOnly fields may still be assigned afterwards
        ''' inside a constructor.
        ''' </summary>
        Public Sub New(ByVal oConnectedControlboxInfo As GarroVik.CommHigh.clsConnectedControlboxInfo)
            ' The argument is read from oConnectedControlboxInfo before the chained constructor
            ' runs. If that argument is Nothing, the call throws a NullReferenceException before
            ' anything else in this class is set up.
            Me.New(oConnectedControlboxInfo.SessionData)
            ' AddBoxIDs only copies entries that already exist in dicControlboxIDDataElement, so
            ' it has to run after the chained constructor. Any item that has no entry at this
            ' point gets no number key. AddBoxIDs reads neither device field, so setting those
            ' fields afterwards does not change what it adds.
            AddBoxIDs()

            ' Both values come from the Controlbox of the connection info, so class and type
            ' describe the same box. No lookup is done, unlike in the device-type constructor.
            oConnDeviceClassType = oConnectedControlboxInfo.Controlbox.DeviceClassType
            ' The parameter is named oConnectedControlboxInfo, not oConnDeviceType, so this
            ' unqualified name refers to the field and needs no Me.
            oConnDeviceType = oConnectedControlboxInfo.Controlbox.DeviceType

        End Sub

        ''' <summary>
        ''' The device class is looked up from the device type rather than passed in.
        ''' </summary>
        Public Sub New(ByVal oConnDeviceType As GarroVik.Communication.Base.DataTypes.EDevice, ByVal oSessionData As GarroVik.ObjectData.ISessionData)
            ' The chained call passes only the session data; the device type is applied after
            ' AddBoxIDs has run.
            Me.New(oSessionData)
            ' This is the same step as in the other constructors. AddBoxIDs depends only on
            ' dicBoxIDs and the element dictionary, not on the device type given here.
            AddBoxIDs()

            ' Me. is required because the parameter shadows the field; without it the parameter is
            ' assigned to itself and the field keeps its default.
            Me.oConnDeviceType = oConnDeviceType
            ' No parameter in this constructor is named oConnDeviceClassType, so this unqualified
            ' name is the field. The argument, by contrast, is the shadowing parameter, which
            ' holds the same value just stored in Me.oConnDeviceType. The class therefore always
            ' follows from the type and cannot disagree with it, unlike in the three-argument
            ' constructor.
            oConnDeviceClassType = CB.ControlBox.GetDeviceTypeClassEnum(oConnDeviceType)

        End Sub

        ''' <summary>
        ''' Class and type are stored as given, with no check that they match.
        ''' </summary>
        Public Sub New(ByVal oConnDeviceClassType As GarroVik.Communication.Base.DataTypes.EDeviceClasses, ByVal oConnDeviceType As GarroVik.Communication.Base.DataTypes.EDevice, ByVal oSessionData As GarroVik.ObjectData.ISessionData)
            ' The chained call runs first with only the session data, as a constructor chain
            ' requires; the two device values are stored afterwards.
            Me.New(oSessionData)
            ' AddBoxIDs fills in the number keys here, in the same way and at the same point as in
            ' the other two constructors.
            AddBoxIDs()

            ' Me. is required because both parameters shadow fields of the same name. Without it,
            ' each parameter would be assigned to itself and the field would keep its default.
            Me.oConnDeviceClassType = oConnDeviceClassType
            ' A type that belongs to a different class than oConnDeviceClassType is stored as is.
            ' Code reading both fields may then see a class and type that do not match.
            Me.oConnDeviceType = oConnDeviceType

        End Sub

        ''' <summary>
        ''' The box answers the ID numbers of 002's ECBIDData. The item table names each of them as
        ''' CommHigh does, in the order of those numbers (DONGLE_SUPPORTED_HEADER_REVISION has no item):
        ''' number = item. Each item is also filed under its number, so the ID reads (all IDs, version,
        ''' name, branding) find its length and layout.
        ''' </summary>
        Private Shared ReadOnly dicBoxIDs As New Dictionary(Of DataTypes.ECBIDData, DataTypes.ECBIDData) From {
            {DataTypes.ECBIDData.APP_VERSION, DataTypes.ECBIDData.ControlboxSoftwareVersion},
            {DataTypes.ECBIDData.APP_VERSION_PATCHLEVEL, DataTypes.ECBIDData.ControlboxSoftwareCompiledVersion},
            {DataTypes.ECBIDData.OS_VERSION, DataTypes.ECBIDData.ControlboxCommandSpecificationVersion},
            {DataTypes.ECBIDData.BOOTLOADERVERSION, DataTypes.ECBIDData.ControlboxHardwareVersion},
            {DataTypes.ECBIDData.BOOTLOADER_CPU_INFO, DataTypes.ECBIDData.ControlboxConnDevIntSoftwareVersion},
            {DataTypes.ECBIDData.CONFIG_VERSION, DataTypes.ECBIDData.ControlboxConnDevIntSpecVersion},
            {DataTypes.ECBIDData.DIAG_VERSION, DataTypes.ECBIDData.ControlboxActuatorDatabaseVersion},
            {DataTypes.ECBIDData.BOOTLOADER_VERSION, DataTypes.ECBIDData.ControlboxHandsetFunctionsDatabase},
            {DataTypes.ECBIDData.GARROVIKPROTOCOL_VERSION, DataTypes.ECBIDData.ControlboxHandsetLanguagesDatabase},
            {DataTypes.ECBIDData.CAS_VERSION, DataTypes.ECBIDData.ControlboxGeoLimitsSecretLevel},
            {DataTypes.ECBIDData.APP_SECRET_PATCH_LEVEL, DataTypes.ECBIDData.ControlboxGeoLimitsSecretLevelMSAAsB},
            {DataTypes.ECBIDData.FACTORY_CONFIG_VERSION, DataTypes.ECBIDData.ControlboxGeoLimitsConfigurationDataStructure},
            {DataTypes.ECBIDData.ADAPTIVE_CONFIG_VERION, DataTypes.ECBIDData.ControlboxActuatorConfigurationDataStructure},
            {DataTypes.ECBIDData.PRODUCTION_INFORMATION, DataTypes.ECBIDData.ControlboxProductionData},
            {DataTypes.ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, DataTypes.ECBIDData.ControlboxCANTerminationEnabled},
            {DataTypes.ECBIDData.LENGTH_OF_LOCAL_PARAM, DataTypes.ECBIDData.ControlboxDaisyChainTerminationEnabled},
            {DataTypes.ECBIDData.EE_IMAGE_METADATA_OFFSET_AND_LENGTH, DataTypes.ECBIDData.ControlboxBootloaderVersion},
            {DataTypes.ECBIDData.EE_IMAGE_CONFIGBUILD, DataTypes.ECBIDData.ControlboxSyncPRHandshakeState},
            {DataTypes.ECBIDData.EE_IMAGE_NUMBER_OF_PST_ENTRIES, DataTypes.ECBIDData.ControlboxSyncPRrevCounterState},
            {DataTypes.ECBIDData.EE_IMAGE_CUSTOMER_ID, DataTypes.ECBIDData.ControlboxDaisyChainConnectorCalibrated},
            {DataTypes.ECBIDData.EE_ACTIVE_PARAMETERSET_NUMBER, DataTypes.ECBIDData.ControlboxConnectorShortCircuited},
            {DataTypes.ECBIDData.DISPLAYED_PRODUCT_NAME, DataTypes.ECBIDData.ControlboxArticlePartNumber},
            {DataTypes.ECBIDData.INTERNAL_PRODUCT_TYPE, DataTypes.ECBIDData.ControlboxSerialNumber},
            {DataTypes.ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE, DataTypes.ECBIDData.ControlboxVersionInfoBlock},
            {DataTypes.ECBIDData.IU_CHARACTERISTIC_BACKUP_TABLE, DataTypes.ECBIDData.ControlboxDeviceInfoBlock},
            {DataTypes.ECBIDData.PARAMETRIZATION_USER_INFO, DataTypes.ECBIDData.ControlboxPCBA},
            {DataTypes.ECBIDData.PARAMETRIZATION_DATE_INFO, DataTypes.ECBIDData.ControlboxPCBASerialNumber},
            {DataTypes.ECBIDData.PCB_HARDWARE_REVISION, DataTypes.ECBIDData.Actuator1CircuitMeasureDecisionHold},
            {DataTypes.ECBIDData.INTERNAL_PRODUCT_INFO, DataTypes.ECBIDData.Actuator1CircuitMeasureStatistics},
            {DataTypes.ECBIDData.CURRENTS_MOTOR_1, DataTypes.ECBIDData.HandsetCircuitMeasureStatistics},
            {DataTypes.ECBIDData.CURRENTS_MOTOR_2, DataTypes.ECBIDData.ControllerCircuitMeasureStatistics},
            {DataTypes.ECBIDData.CURRENTS_MOTOR_3, DataTypes.ECBIDData.ActuatorCircuitMeasureStatistics}, {DataTypes.ECBIDData.CURRENTS_REALTIME, DataTypes.ECBIDData.HandsetCurrentValue},
            {DataTypes.ECBIDData.CURRENTS_MOTOR, DataTypes.ECBIDData.HandsetCircuitMeasureStatisticsExt},
            {DataTypes.ECBIDData.CURRENTS_LIFETIME_MOTOR_1, DataTypes.ECBIDData.ControllerCircuitMeasureStatisticsLifeTime},
            {DataTypes.ECBIDData.CURRENTS_LIFETIME_MOTOR_2, DataTypes.ECBIDData.Actuator1CircuitMeasureStatisticsLifeTime},
            {DataTypes.ECBIDData.CURRENTS_LIFETIME_MOTOR_3, DataTypes.ECBIDData.ActuatorCircuitMeasureStatisticsLifeTime},
            {DataTypes.ECBIDData.CURRENTS_LIFETIME_MOTOR, DataTypes.ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeExt},
            {DataTypes.ECBIDData.SYSTEM_STATE, DataTypes.ECBIDData.ControlboxHandsetType},
            {DataTypes.ECBIDData.SYSTEM_NUMBER_OF_POWEROFFS, DataTypes.ECBIDData.HandsetInstalledSoftwareVersion},
            {DataTypes.ECBIDData.SYSTEM_NUMBER_OF_POWERFAIL_ERRORS, DataTypes.ECBIDData.HandsetCompiledSoftwareVersion1},
            {DataTypes.ECBIDData.FAULT_ENTRY_LENGTH, DataTypes.ECBIDData.Actuator1CompiledSoftwareVersion1},
            {DataTypes.ECBIDData.MAX_FAULT_LIST_ENTRIES, DataTypes.ECBIDData.ControlboxBootloaderNumberOfResets},
            {DataTypes.ECBIDData.CURRENT_NUMBER_OF_FAULTS, DataTypes.ECBIDData.ControlboxBootloaderWatchdogResets},
            {DataTypes.ECBIDData.TOTAL_FAULTS_SINCE_CLEAR, DataTypes.ECBIDData.ControlboxBootloaderNoOfActuatorFailures1},
            {DataTypes.ECBIDData.OPERATION_TIME, DataTypes.ECBIDData.ControlboxMainFirmwareReleaseDate},
            {DataTypes.ECBIDData.DRIVING_TIME, DataTypes.ECBIDData.ControlboxMainFirmwareLifetime},
            {DataTypes.ECBIDData.RECTIFIER_TEMPERATURE, DataTypes.ECBIDData.ControlboxMCUTemperature}, {DataTypes.ECBIDData.MOSFET_TEMP, DataTypes.ECBIDData.ControlboxCPUBoardTemperature},
            {DataTypes.ECBIDData.POWER_VOLTAGE, DataTypes.ECBIDData.Energy_selfsupply_5V}, {DataTypes.ECBIDData.NUM_OF_MOVES, DataTypes.ECBIDData.EnergyPowerOnDetection},
            {DataTypes.ECBIDData.NUM_OF_DRIVE_ALIGNMENTS, DataTypes.ECBIDData.EnergyRuntime}, {DataTypes.ECBIDData.LOW_TEMP_STATS, DataTypes.ECBIDData.ControlboxResetRecord_MEU},
            {DataTypes.ECBIDData.LAST_RESET_CAUSE, DataTypes.ECBIDData.Actuator1ConfiguratorType},
            {DataTypes.ECBIDData.DRIVING_TIME_TOTAL, DataTypes.ECBIDData.ControlboxBootloaderLifetimeSinceTotalReset},
            {DataTypes.ECBIDData.DRIVING_TIME_LASTRUN, DataTypes.ECBIDData.ControlboxBootloaderLifetimeSinceLastStart},
            {DataTypes.ECBIDData.MOSFET_TEMPERATURE, DataTypes.ECBIDData.ControllerCircuitTemperature},
            {DataTypes.ECBIDData.NUMBER_OF_MOVES, DataTypes.ECBIDData.Actuator1GroupCircuitMeasureCount},
            {DataTypes.ECBIDData.NUMBER_OF_DRIVE_ALIGNMENTS, DataTypes.ECBIDData.ControllerConfiguration},
            {DataTypes.ECBIDData.ACTUATOR_POSITION, DataTypes.ECBIDData.Actuator1GroupCurrentPosition}, {DataTypes.ECBIDData.ACTUATOR_SPEED, DataTypes.ECBIDData.Actuator1GroupCurrentSpeed},
            {DataTypes.ECBIDData.ENDSWITCH_LEVEL, DataTypes.ECBIDData.ActuatorEndSwitchLevels}, {DataTypes.ECBIDData.HALLSIGNAL_LEVEL, DataTypes.ECBIDData.ActuatorHallLevels},
            {DataTypes.ECBIDData.PLUGDETECTIONPIN_LEVEL, DataTypes.ECBIDData.ActuatorChannelLevels}, {DataTypes.ECBIDData.BATTERY_VOLTAGE, DataTypes.ECBIDData.EnergySupplyVoltage},
            {DataTypes.ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, DataTypes.ECBIDData.ControllerSelfTestResult},
            {DataTypes.ECBIDData.HWTESTING_DIGIODRV_VALLONG, DataTypes.ECBIDData.ActuatorStatusBits},
            {DataTypes.ECBIDData.HWTESTING_LC_DATA_ANALOG_INPUT_5V_REFERENCE, DataTypes.ECBIDData.ControllerVariables},
            {DataTypes.ECBIDData.INTERNAL_SYSTEM_ERRORS, DataTypes.ECBIDData.OvercurrentFlags}, {DataTypes.ECBIDData.EEPROM_TYPE, DataTypes.ECBIDData.ActuatorCableType},
            {DataTypes.ECBIDData.DAQ_EVENT_LIST_3_TIME, DataTypes.ECBIDData.DAQEventList3Time},
            {DataTypes.ECBIDData.DONGLE_CONNECTION_STATE, DataTypes.ECBIDData.ControlboxDongleConnectionState},
            {DataTypes.ECBIDData.DONGLE_HEADER_VERSION, DataTypes.ECBIDData.ControlboxHasSerialNumber},
            {DataTypes.ECBIDData.DONGLE_METADATABLOCK, DataTypes.ECBIDData.ControlboxSoftwareProgrammingState},
            {DataTypes.ECBIDData.CB_DONGLE_PROGRAMMED, DataTypes.ECBIDData.ControlboxBootloaderLifetimeSinceReset},
            {DataTypes.ECBIDData.CB_DONGLE_PROGRAMMING_TIME, DataTypes.ECBIDData.ControlboxBootloaderStartupFaultRecorderCode},
            {DataTypes.ECBIDData.LOWER_SW_LIMIT, DataTypes.ECBIDData.Actuator1GroupLowerLimit}, {DataTypes.ECBIDData.UPPER_SW_LIMIT, DataTypes.ECBIDData.Actuator1GroupUpperLimit},
            {DataTypes.ECBIDData.CONTAINER_SHELF_STOP, DataTypes.ECBIDData.Actuator1GroupStopPositions},
            {DataTypes.ECBIDData.MEMOPOS_MFGROUP1, DataTypes.ECBIDData.Actuator1GroupMemoryPosition1},
            {DataTypes.ECBIDData.MEMOPOS_MFGROUP2, DataTypes.ECBIDData.Actuator1GroupMemoryPosition2},
            {DataTypes.ECBIDData.MEMOPOS_MFGROUP3, DataTypes.ECBIDData.Actuator1GroupMemoryPosition3},
            {DataTypes.ECBIDData.MEMOPOS_MFGROUP4, DataTypes.ECBIDData.Actuator1GroupMemoryPosition4},
            {DataTypes.ECBIDData.MEMOPOS_MFGROUP5, DataTypes.ECBIDData.Actuator1GroupMemoryPosition5},
            {DataTypes.ECBIDData.HANDSET_TYPE, DataTypes.ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeSinceReset},
            {DataTypes.ECBIDData.DISPLAYED_POS_INFO, DataTypes.ECBIDData.Actuator1GroupPositionType},
            {DataTypes.ECBIDData.DISPLAYED_NUMBER_FORMAT, DataTypes.ECBIDData.Actuator1GroupYAxisSettings}, {DataTypes.ECBIDData.DISPLAYED_ERROR, DataTypes.ECBIDData.ControllerErrorCode},
            {DataTypes.ECBIDData.ISP_CHANNEL_INFO, DataTypes.ECBIDData.ControlboxSoftwareReleaseType},
            {DataTypes.ECBIDData.MOTGRP_ASSIGNMENT, DataTypes.ECBIDData.Actuator1GroupCurrentAssignment},
            {DataTypes.ECBIDData.OEM_INFORMATION, DataTypes.ECBIDData.ControllerBootloaderDocumentationState},
            {DataTypes.ECBIDData.DORTERIO_AND_LEGACY_HANDSET_SUPPORT, DataTypes.ECBIDData.HandsetDORTERIO1SpeedInMMPS},
            {DataTypes.ECBIDData.LAST_RELAY_CLICK_INFO, DataTypes.ECBIDData.ControllerSafetySwitchOffCounter},
            {DataTypes.ECBIDData.SMPS_TEMPERATURE_ADC, DataTypes.ECBIDData.HandsetCircuitTemperature},
            {DataTypes.ECBIDData.HW_CALIBRATION_DATA_TABLE, DataTypes.ECBIDData.ControlboxFieldbusSlaveDiagnosisData},
            {DataTypes.ECBIDData.PRODUCT_VARIANT, DataTypes.ECBIDData.ControlboxConnectionState}, {DataTypes.ECBIDData.RAW_ADC, DataTypes.ECBIDData.ActuatorTuningConfigurationUpDirection},
            {DataTypes.ECBIDData.GPIO_STATE, DataTypes.ECBIDData.ControlboxConfigApplicationsStatusBits},
            {DataTypes.ECBIDData.DRIVING_DATA, DataTypes.ECBIDData.Actuator1GroupCircuitModeStatus},
            {DataTypes.ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, DataTypes.ECBIDData.ControlboxNMTResetCounter},
            {DataTypes.ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM, DataTypes.ECBIDData.ControlboxBootLoaderFaultRecorderCode},
            {DataTypes.ECBIDData.NETWORK_NODE_ID, DataTypes.ECBIDData.ControlboxNetworkNodeID},
            {DataTypes.ECBIDData.APPLICATION_INFO_BLOCK_HINTS, DataTypes.ECBIDData.ControlboxAppInfoBlockHintID},
            {DataTypes.ECBIDData.FIRMWARE_IDENTITY, DataTypes.ECBIDData.ControlboxFirmwareIdentity},
            {DataTypes.ECBIDData.MEMORY_DIAGNOSTICS_NONVOLATILE, DataTypes.ECBIDData.ControlboxMemoryDiagnosticsNonVolatile},
            {DataTypes.ECBIDData.HANDSET_STATUS_INFO, DataTypes.ECBIDData.HandsetStatusInfo}, {DataTypes.ECBIDData.HANDSET_MENU_CONFIGURATION, DataTypes.ECBIDData.PanelSettings},
            {DataTypes.ECBIDData.EXTERNAL_DEVICE_LIST, DataTypes.ECBIDData.ConnectedDeviceList}, {DataTypes.ECBIDData.BLE_PARAM_INFO, DataTypes.ECBIDData.ActuatorParameterInfo},
            {DataTypes.ECBIDData.ACTUATOR_DIAG_TUNING, DataTypes.ECBIDData.ActuatorTuningHMS}, {DataTypes.ECBIDData.PROTECTION_STATUS, DataTypes.ECBIDData.ProtectionStatus},
            {DataTypes.ECBIDData.EXTENDED_BOOTLOADER_INFO, DataTypes.ECBIDData.ExtendedBootloaderInfo},
            {DataTypes.ECBIDData.ISP_COLLISION_STATISTICS, DataTypes.ECBIDData.ISPCollisionStatistics},
            {DataTypes.ECBIDData.ISP_COLLISION_DETECTION_CHANNEL_STATE, DataTypes.ECBIDData.ISPCollisionDetectionChannelState},
            {DataTypes.ECBIDData.ACTIVE_HOLDING_STATUS, DataTypes.ECBIDData.ActiveHoldingInfo}, {DataTypes.ECBIDData.HALL_DATA_STATISTICS, DataTypes.ECBIDData.HallDataStatistics},
            {DataTypes.ECBIDData.DRIVETEST_ACTIVE_ERROR, DataTypes.ECBIDData.ControlboxNVMBlock1_Cust_Boot},
            {DataTypes.ECBIDData.DRIVETEST_CURRENT, DataTypes.ECBIDData.ControlboxNVMBlock2_Cust_Diag},
            {DataTypes.ECBIDData.DRIVETEST_PWM, DataTypes.ECBIDData.ControlboxNVMBlock3_Cust_Censored},
            {DataTypes.ECBIDData.DRIVETEST_SPEED, DataTypes.ECBIDData.ControlboxNVMBlock4_Cust_Uncensored},
            {DataTypes.ECBIDData.DRIVETEST_POSITION, DataTypes.ECBIDData.ControlboxNVMBlock5_Sys_Boot},
            {DataTypes.ECBIDData.DRIVETEST_ISP_CH1_SIGNAL, DataTypes.ECBIDData.ControlboxNVMBlock6_Sys_Diag},
            {DataTypes.ECBIDData.DRIVETEST_ISP_CH1_BORDERMAX, DataTypes.ECBIDData.ControlboxNVMBlock7__Sys_Censored},
            {DataTypes.ECBIDData.DRIVETEST_ISP_CH1_BORDERMIN, DataTypes.ECBIDData.ControlboxNVMBlock8_Sys_Uncensored},
            {DataTypes.ECBIDData.DRIVETEST_ISP_CH2_SIGNAL, DataTypes.ECBIDData.ControlboxNVMBlock9_Calib},
            {DataTypes.ECBIDData.DRIVETEST_ISP_CH2_BORDERMAX, DataTypes.ECBIDData.ControlboxNVMBlock10_Walima},
            {DataTypes.ECBIDData.DRIVETEST_ISP_CH2_BORDERMIN, DataTypes.ECBIDData.ControlboxNVMBlock11_TechSup}
        }

        ''' <summary>
        ''' Adds, for each number in dicBoxIDs, the entry of its mapped item to
        ''' dicControlboxIDDataElement under that number, so that lookups by number find the item's
        ''' element. Example: for the pair APP_VERSION → ControlboxSoftwareVersion, if
        ''' ControlboxSoftwareVersion has an entry and APP_VERSION has none, APP_VERSION gets
        ''' ControlboxSoftwareVersion's entry. Items with no entry are skipped without error.
        ''' </summary>
        Private Sub AddBoxIDs()
            ' The table's keys are all distinct; a duplicate key in its From initializer would
            ' throw when the shared fields initialize, before any instance can be built. Two
            ' numbers that map to the same item would each receive that item's entry.
            For Each oPair As KeyValuePair(Of DataTypes.ECBIDData, DataTypes.ECBIDData) In dicBoxIDs
                ' The first test skips numbers whose item has no entry, so the indexer below
                ' cannot fail on a missing key. The second test leaves any entry already filed
                ' under the number untouched, so that entry wins over the table.
                If dicControlboxIDDataElement.ContainsKey(oPair.Value) AndAlso Not dicControlboxIDDataElement.ContainsKey(oPair.Key) Then
                    ' Without the second test this Add would throw an ArgumentException on a key
                    ' already present, for example if AddBoxIDs ran twice on the same instance.
                    ' With the test, a second run adds nothing.
                    dicControlboxIDDataElement.Add(oPair.Key, dicControlboxIDDataElement(oPair.Value))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Enthält die Session-Daten.
        ''' </summary>
        ''' <value>Enthält die Session-Daten.</value>
        ''' <returns>Enthält die Session-Daten.</returns>
        ''' <remarks>Enthält die Session-Daten.</remarks>
        Private Property SessionData() As GarroVik.ObjectData.ISessionData

        ''' <summary>
        ''' The name of the member of enum T whose value is iValue, or the number itself when T names
        ''' no such member (value-replace delegates of the ID elements).
        ''' </summary>
        Private Shared Function TranslateEnum(Of T As Structure)(ByVal iValue As UInteger) As String
            ' Enum.ToObject turns the UInteger into a boxed value of T, and ToString then gives
            ' the matching member name. For example, a value that equals a member of T gives that
            ' member's name, while 99 with no matching member gives "99". On a Flags enum, a
            ' combination of members gives their names joined by commas. The Structure constraint
            ' also admits types that are not enums, and for those ToObject throws an
            ' ArgumentException.
            Return [Enum].ToObject(GetType(T), iValue).ToString()
        End Function


    End Class
End Namespace
