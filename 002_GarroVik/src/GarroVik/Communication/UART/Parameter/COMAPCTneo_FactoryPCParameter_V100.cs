/*
 * Holds the PC-side, GUI-bindable form of the COMPACTneo V1.00 factory parameters. Each attributed
 * setter stores its value and then raises PropertyChanged with the property's own name.
 * FactoryParameterCOMPACTneo_V100 listens for that event and passes the name to the PC-to-firmware
 * converter, which maps only Mode and Voltage into the image. Validate collects every error into a
 * list, while the indexer answers for one property at a time for IDataErrorInfo bindings.
 */
using GarroVik.Communication.UART.DataTypes.Parameter;
using System.Collections.Generic;

namespace GarroVik.Communication.UART.Parameter
{
    /// <summary>
    /// Factory parameter definition COMPACTneo V1.00
    /// </summary>
    public class COMAPCTneo_FactoryPCParameter_V100 : FactoryPCParameterDefinition, System.ComponentModel.IDataErrorInfo
    {
        double _voltage;

        /// <summary>
        /// Voltage
        /// </summary>
        [PcParameter(ID = EFactoryPCParameterID.PC17000_DUMMY1, DisplayName = "Spannung", Unit = "V", Decimals = 2)]
        [GUIGroup(Group = "Main", Position = 1)]
        public double Voltage
        {
            get { return _voltage; }
            // The event is raised after the store because the listener reads the new value back
            // from this object while handling it.
            set { _voltage = value; OnPropertyChanged(nameof(Voltage)); }
        }

        EDeviceMode _mode;

        /// <summary>
        /// Pin Mode
        /// </summary>
        [PcParameter(ID = EFactoryPCParameterID.PC17001_DUMMY2, DisplayName = "Modus", EnumType = typeof(EDeviceMode))]
        [GUIGroup(Group = "Main", Position = 2)]
        public EDeviceMode Mode
        {
            get { return _mode; }
            set { _mode = value; OnPropertyChanged(nameof(Mode)); }
        }

        bool _setting1;

        /// <summary>
        /// TestSetting
        /// </summary>
        [PcParameter(ID = EFactoryPCParameterID.PC17002_DUMMY3, DisplayName = "Set")]
        [GUIGroup(Group = "Settings", Position = 1)]
        public bool Setting1
        {
            get { return _setting1; }
            set { _setting1 = value; OnPropertyChanged(nameof(Setting1)); }
        }

        /// <summary>
        /// ModeBits, Gain and Setting1 have no case in the converter's switch, so setting them
        /// raises PropertyChanged but changes nothing in the firmware image.
        /// </summary>
        byte _modeBits;
        /// <summary>
        /// Modebits
        /// </summary>
        [PcParameter(ID = EFactoryPCParameterID.PC17032_DUMMY4, DisplayName = "ModeBits")]
        [GUIGroup(Group = "Settings", Position = 2)]
        public byte ModeBits
        {
            get { return _modeBits; }
            set { _modeBits = value; OnPropertyChanged(nameof(ModeBits)); }
        }

        byte _gain;

        /// <summary>
        /// Gain
        /// </summary>
        [PcParameter(ID = EFactoryPCParameterID.PC17004_DUMMY5, DisplayName = "Gain")]
        [GUIGroup(Group = "Settings", Position = 3)]
        public byte Gain
        {
            get { return _gain; }
            set { _gain = value; OnPropertyChanged(nameof(Gain)); }
        }

        /// <summary>
        /// Comment
        /// </summary>
        public string Comment { get; set; }


        /// <summary>
        /// Returns a new list on each call. A negative Voltage adds two entries and zero adds one,
        /// while a positive value leaves the list empty and returns true.
        /// </summary>
        public override bool Validate(out List<string> errors)
        {
            errors = new List<string>();
            if (Voltage < 0) errors.Add("Offset darf nicht negativ sein");
            if (Voltage <= 0) errors.Add("Size muss größer als 0 sein");
            return errors.Count == 0;
        }

        /// <summary>
        /// Only Voltage is checked. Any other column name, or a positive Voltage, gives null, which
        /// IDataErrorInfo reads as no error.
        /// </summary>
        public override string this[string columnName]
        {
            get
            {
                switch (columnName)
                {
                    case nameof(Voltage):
                        if (Voltage <= 0) return "Size muss größer als Offset sein";
                        break;
                }

                return null;
            }
        }

        public override string Error => string.Empty;
    }
}
