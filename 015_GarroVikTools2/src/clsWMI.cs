using System;
using System.Collections.Generic;
using System.Management;
using System.Reflection;

namespace GarroVik.Tools2
{
    /// <summary>
    /// Reads all instances of a WMI class into structures whose public fields carry the names of
    /// the WMI properties (e.g. clsSysInfo.SHotFix for Win32_QuickFixEngineering).
    /// </summary>
    public static class clsWMI
    {
        /// <summary>
        /// Returns one element per instance of the WMI class, sorted by the element's own
        /// comparison. Fields without a matching property keep their default value.
        /// </summary>
        public static T[] GetWMIElementList<T>(string strWMIClass) where T : new()
        {
            var lstElements = new List<T>();
            var oSearcher = new ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM " + strWMIClass);
            foreach (ManagementObject oObject in oSearcher.Get())
            {
                object oElement = new T();
                foreach (FieldInfo oField in typeof(T).GetFields(BindingFlags.Public | BindingFlags.Instance))
                {
                    object oValue;
                    try
                    {
                        oValue = oObject[oField.Name];
                    }
                    catch (ManagementException)
                    {
                        continue;
                    }
                    if (oValue == null)
                        continue;
                    if (oField.FieldType == typeof(string))
                        oField.SetValue(oElement, oValue.ToString());
                    else if (oField.FieldType.IsInstanceOfType(oValue))
                        oField.SetValue(oElement, oValue);
                    else
                        oField.SetValue(oElement, Convert.ChangeType(oValue, oField.FieldType));
                }
                lstElements.Add((T)oElement);
            }
            lstElements.Sort();
            return lstElements.ToArray();
        }
    }
}
