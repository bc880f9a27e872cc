/*
 * Base for port wrappers that gives each one an identification string made of its name and a hash
 * value. For example, name "COM3" with hash 42 gives "COM3/42", and a null or empty name gives
 * "N/A/42". ToString returns that string.
 */
using System;
using System.Management;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Wrapper.Base
{
    public abstract class PortIdentifier : IPortIdentifier
    {
        public abstract String PortName { get; set; }
        public abstract EPortType PortType { get; }

        /// <summary>
        /// Uses GetHashCode unless overridden, so two instances with the same name can still get
        /// different identifications.
        /// </summary>
        public virtual int HashID
        {
            get { return GetHashCode(); }
        }

        public virtual String Identification
        {
            get
            {
                if (!String.IsNullOrEmpty(PortName))
                {
                    return String.Format("{0}/{1}", PortName, HashID);
                }
                else
                {
                    return String.Format("N/A/{0}", HashID);
                }
            }
        }

        public override String ToString()
        {
            return Identification.ToString();
        }
    }
}
