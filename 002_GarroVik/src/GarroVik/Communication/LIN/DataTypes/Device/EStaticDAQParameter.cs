namespace GarroVik.Communication.LIN.DataTypes.Device
{
    /// <summary>
    /// Definition of available static DAQPackages and associated parameters
    /// Be aware: Descriptive labels are read from FW.
    ///           All given labels here are only supposed to be used as fallback when readout fails.
    ///           Operation may be compromised when number and order are not conform to HW-specification. 
    ///           In Form Session Analysis ignore "Basic" ContainerType for best usability. 
    /// </summary>
    public enum EStaticDAQParameter
    {
        /// <summary>
        /// Lockin Amplifier Raw Signal 
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        LockInAmpSignalRaw = 0x01,

        /// <summary>
        /// Lockin Amplifier Corrected Signal 
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        LockInAmpSignalCorrected = 0x02,

        /// <summary>
        /// HPF Signal from Lockin Amplifier
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        LockInAmpHPFSignalRAW = 0x03,

        /// <summary>
        /// ??? Lockin Amplifier
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        LockInAmpDeltaMinMaxSignalValue = 0x04,

        /// <summary>
        /// Value of Collision Detection Limit (ISP) due to Strain Gauge
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        CollisionDetectionISPStraingauge = 0x05,

        /// <summary>
        /// Value of Collision Detection Limit (ISP) due to Current
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        CollisionDetectionISPCurrent = 0x06,

        /// <summary>
        /// currently active Collision Detection Limit (if available for DM)
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(1, new string[] { "Current", "Straingauge", "ExtSensor" }, "1.0")]
        CollisionDetectionActive = 0x07,

        /// <summary>
        /// Actual position of DM or of Motor
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        ActualPosition = 0x08,

        /// <summary>
        /// Actual position of Master (in Case of D-Drive-Master)
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        MasterPosition = 0x09,

        /// <summary>
        /// Actual speed
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        Speed = 0x0A,

        /// <summary>
        /// Actual DC-Link Current
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        DCLinkCurrent = 0x0B,

        /// <summary>
        /// Actual DC-Link Voltage
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        DCLinkVoltage = 0x0C,

        /// <summary>
        /// Actual Position Error (to Target) of Actuator
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        PositionErrorActuator = 0x0D,

        /// <summary>
        /// Actual Position Error (to Target) overall considering also uncertainties of model
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        PositionErrorGlobal = 0x0E,

        /// <summary>
        /// Actual Calculation of Min Position Error as Reset Condition
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        MinPositionErrorAsResetCondition = 0x0F,

        /// <summary>
        /// Drivemode of Actuator
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(1, "1.0", "1.0")]
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, new string[] { "Controller Saturated", "DLDSC Active" }, "1.1")]
        DriveFlags = 0x10,

        /// <summary>
        /// Actual Calculation of Block current Limit
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        CurrentLimitAsResetCondition = 0x11,

        /// <summary>
        /// Actual Calculation of Stop on Block Limit due to Strain Gauge Sensor Up
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        ISPCollisionLimitUpStraingauge = 0x12,

        /// <summary>
        /// Actual Calculation of Stop on Block Limit due to Strain Gauge Sensor Down
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        ISPCollisionLimitDownStraingauge = 0x13,

        /// <summary>
        /// Actual Calculation of Stop on Block Limit due to Current Sensor Up
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        ISPCollisionLimitUpCurrent = 0x14,

        /// <summary>
        /// Actual Calculation of Stop on Block Limit due to Current Sensor Down
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        ISPCollisionLimitDownCurrent = 0x15,

        /// <summary>
        /// Available Drive Time
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        DutyCycleAvailableDriveTime = 0x16,

        /// <summary>
        /// Microcontroller Temperature
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        TemperatureMCU = 0x17,

        /// <summary>
        /// NTC Temperature
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        TemperatureNTC = 0x18,

        /// <summary>
        /// Actual value of External sensor 
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, new string[] { "ISPSensitivity", "Threshold" }, "1.0")]
        ExternalSensorData = 0x19,

        /// <summary>
        /// Actual value of Control Output
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        CurControlOutput = 0x1A,

        /// <summary>
        /// Actuator mode
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(1, "1.0")]
        ActuatorMode = 0x1B,

        /// <summary>
        /// Reset conditions met
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(1, "1.0")]
        ResetConditionsMet = 0x1C,

        /// <summary>
        /// Motor position angle value in steps (only for single hall devices)
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(2, "1.0")]
        MotorPositionAngle = 0x1D,

        /// <summary>
        /// Dummy Parameter for DEV Container used to decipher unknown new data
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        DevDummy1 = 0xFB,

        /// <summary>
        /// Dummy Parameter for DEV Container used to decipher unknown new data
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        DevDummy2 = 0xFC,

        /// <summary>
        /// Dummy Parameter for DEV Container used to decipher unknown new data
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        DevDummy3 = 0xFD,

        /// <summary>
        /// Dummy Parameter for DEV Container used to decipher unknown new data
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        DevDummy4 = 0xFE,

        /// <summary>
        /// Dummy Parameter for DEV Container used to decipher unknown new data
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.StaticDAQParameter(4, "1.0")]
        DevDummy5 = 0xFF,
    }
}
