using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes.Parameter
{
    /// <summary>
    /// Base of the PC-side factory parameter sets (one per device and version, e.g.
    /// COMAPCTneo_FactoryPCParameter_V100): change notification for the editor and the validation hooks
    /// the sets override.
    /// </summary>
    public abstract class FactoryPCParameterDefinition : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string sPropertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(sPropertyName));
        }

        /// <summary>Checks the whole set; the list names each fault.</summary>
        public virtual bool Validate(out List<string> errors)
        {
            errors = new List<string>();
            return true;
        }

        /// <summary>Message for one property (IDataErrorInfo), null when it is valid.</summary>
        public virtual string this[string columnName] => null;

        /// <summary>Message for the whole object (IDataErrorInfo).</summary>
        public virtual string Error => string.Empty;
    }
}
