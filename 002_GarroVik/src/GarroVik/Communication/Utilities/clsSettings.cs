/*
 * Reads and writes typed settings (text, string collections, booleans, integers) through three
 * routes. The first is the indexer and Save of an ApplicationSettingsBase object. The second is
 * the appSettings collection of an opened Configuration. The third opens a .config file directly
 * and edits the applicationSettings or userSettings section group in it. File paths come from the
 * settings class's assembly or from the entry application's path. Getters catch their own
 * exceptions and fall back to the caller's default; string getters may instead return a formatted
 * message. Setters report success as a bool, and the deep-search getters fall back from the
 * in-memory settings object to the raw file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Configuration;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using System.Reflection;

namespace GarroVik.Communication.Utilities
{
    /// <summary>
    /// Stateless apart from the cached parent assembly, so every member is static and each call
    /// opens, reads or saves its own configuration object.
    /// </summary>
    public class clsSettings
    {
        #region Contants
        /// <summary>
        /// Prefix used in the returned error texts, so a missing key "Port" is reported as
        /// "ApplicationSettings/Port".
        /// </summary>
        private const string C_CLASSNAME = "ApplicationSettings";
        #endregion
        #region Enumerations
        /// <summary>
        /// Selects which section group of a config file is searched or written; Both means the
        /// application group first and the user group only if that attempt gives nothing usable.
        /// </summary>
        public enum ESettingsSectionGroup
        {
            ApplicationSettings = 0,
            UserSettings = 1,
            Both = 2
        }
        #endregion

        #region Variables
        //Parent Assembly
        private static System.Reflection.Assembly _objParentAssembly;
        /// <summary>
        /// Format text returned in place of a value when a key has no value and the caller gave no
        /// default; {0} receives the prefixed key.
        /// </summary>
        private const string _strKeyNotPresent = "The key <{0}> is not present in the application config";
        /// <summary>
        /// Format text returned when reading throws and no default was given; {0} is the exception
        /// message and {1} the prefixed key.
        /// </summary>
        private const string _strKeyError = "Error {0} retrieving key <{1}> from the application config";
        // Passed as the default of a file lookup, so a missing or unreadable value can be told apart from a stored one.
        private static readonly string _strNotFound = Guid.NewGuid().ToString();

        #endregion

        #region Methods
        /// <summary>
        /// Builds the entry application's path without the "config" extension; callers append
        /// "config" themselves. With bDot true, BaseDirectory "C:\Tools\" and FriendlyName
        /// "Tool.exe" give "C:\Tools\Tool.exe.", which becomes "C:\Tools\Tool.exe.config".
        /// </summary>
        private static string getApplicationPath(Boolean bDot)
        {
            string sReturn = "";
            if (bDot)
            {
                sReturn = ".";
            }

            // For an assembly loaded from an http code base, the whole code base string is turned
            // into a file name under c:\ by replacing each of / \ : * ? " < > | with an
            // underscore.
            if (getParentAssembly().CodeBase.StartsWith("http://"))
            {
                //Web Mode We Don't Get FriendlyName
                return ("c:\\" + Regex.Replace(getParentAssembly().CodeBase, @"[\/\\\:\*\?\""\<\>\|]", "_") + sReturn);
            }
            else
            {
                //FriendlyName is the ExecutableName
                return ((AppDomain.CurrentDomain.BaseDirectory + AppDomain.CurrentDomain.FriendlyName) + sReturn);
            }
        }

        /// <summary>
        /// Resolves the assembly whose location drives getApplicationPath.
        /// </summary>
        private static System.Reflection.Assembly getParentAssembly()
        {
            // The first call decides and stores the assembly in the static field; later calls
            // return that stored value without checking again.
            if (_objParentAssembly == null)
            {
                // The entry assembly can be null in some hosts, so the calling assembly is used
                // instead.
                if (Assembly.GetEntryAssembly() == null)
                {
                    _objParentAssembly = System.Reflection.Assembly.GetCallingAssembly();
                }
                else
                {
                    _objParentAssembly = Assembly.GetEntryAssembly();
                }
            }

            return _objParentAssembly;
        }
        #endregion

        #region Methods: ConfigurationFile Access
        /// <summary>
        /// Opens the configuration belonging to an executable or library path and returns null
        /// instead of throwing when it can't be opened.
        /// </summary>
        public static Configuration getConfigurationForFile(string strAppOrDLLPath)
        {
            Configuration config = null;
            try
            {
                // The appSettings collection is touched right after opening, inside the same try,
                // so a file whose settings can't be read also ends in a null result.
                config = ConfigurationManager.OpenExeConfiguration(strAppOrDLLPath);
                KeyValueConfigurationCollection settings = config.AppSettings.Settings;
            }
            catch (Exception ex)
            {
                string e = ex.Message;
                config = null;
            }
            return config;
        }

        /// <summary>
        /// Reads a text setting from the in-memory settings object. The result is one of three
        /// things: the stored value; strDefault; or, when strDefault is empty and
        /// bIgnoreValueNotSetError is false, the "not present" message. That message is returned as
        /// the value rather than thrown, so callers see it as ordinary text.
        /// </summary>
        public static string getConfigString(System.Configuration.ApplicationSettingsBase oSettings, String strKey, string strDefault, bool bDeepsearch, bool bIgnoreValueNotSetError)
        {
            string strReturn = string.Empty;
            try
            {
                // The indexer throws for a key the settings class doesn't define, which sends
                // control to the catch block below. A null value converts to an empty string.
                strReturn = System.Convert.ToString(oSettings[strKey]);

                if (bDeepsearch && string.IsNullOrEmpty(strReturn))
                {
                    // Deep search re-reads the raw file for both section groups of the entry
                    // application's config; a missing or unreadable value leaves the empty result.
                    strReturn = getConfigString(oSettings, ESettingsSectionGroup.Both, strKey, _strNotFound, true);
                    if (strReturn == _strNotFound) { strReturn = string.Empty; }
                }

                // Example: key "Port" with no value, default "" and bIgnoreValueNotSetError false
                // returns "The key <ApplicationSettings/Port> is not present in the application
                // config". With bIgnoreValueNotSetError true it returns "".
                if (string.IsNullOrEmpty(strReturn))
                {
                    if (string.IsNullOrEmpty(strDefault) && (!bIgnoreValueNotSetError))
                    {
                        return String.Format(_strKeyNotPresent, C_CLASSNAME + "/" + strKey);
                    }
                    else
                    {
                        return strDefault;
                    }
                }
                else
                {
                    return strReturn;
                }
            }
            catch (Exception ex)
            {
                if (bDeepsearch && string.IsNullOrEmpty(strReturn))
                {
                    strReturn = getConfigString(oSettings, ESettingsSectionGroup.Both, strKey, _strNotFound, true);

                    // A non-empty value found in the file is used as is.
                    if (string.IsNullOrEmpty(strReturn) == false && strReturn != _strNotFound)
                    {
                        return strReturn;
                    } 
                }  


                // When a read fails and nothing usable was found in the file, the error text
                // includes the exception message, unless a default was given or the error is to be
                // ignored.
                if (string.IsNullOrEmpty(strDefault) && (!bIgnoreValueNotSetError))
                {
                    return String.Format(_strKeyError, ex.Message, C_CLASSNAME + "/" + strKey);
                }
                else
                {
                    return strDefault;
                }
            }
        }

      
        /// <summary>
        /// Same result rules as the settings-object overload, but it reads the appSettings
        /// collection of an opened Configuration. A missing key gives a null element and so counts
        /// as empty.
        /// </summary>
        public static string getConfigString(Configuration oConfig, String strKey, string strDefault, bool bIgnoreValueNotSetError)
        {           
            try
            {
                // A null oConfig throws here, which leads to the catch path: the default, or the
                // error text.
                KeyValueConfigurationElement v = oConfig.AppSettings.Settings[strKey];                
                string strReturn = string.Empty;

                if (v != null)
                {
                    strReturn = System.Convert.ToString(v.Value);
                }

                // An element whose value is an empty string is handled exactly like a missing key.
                if (string.IsNullOrEmpty(strReturn))
                {
                    if (string.IsNullOrEmpty(strDefault) && (!bIgnoreValueNotSetError))
                    {
                        return String.Format(_strKeyNotPresent, C_CLASSNAME + "/" + strKey);
                    }
                    else
                    {
                        return strDefault;
                    }
                }
                else
                {
                    return strReturn;    
                }
            }
            catch (Exception ex)
            {
                if (string.IsNullOrEmpty(strDefault) && (!bIgnoreValueNotSetError))
                {
                    return String.Format(_strKeyError, ex.Message, C_CLASSNAME + "/" + strKey);
                }
                else
                {
                    return strDefault;
                }  
            }      
        }

        /// <summary>
        /// Assigns a value through the settings indexer and persists it. Returns false for an empty
        /// key or any exception.
        /// </summary>
        public static bool setConfigString(System.Configuration.ApplicationSettingsBase oSettings, String strKey, String strValue)
        {
            bool bReturn = false;
            // Only the empty string is stopped here; a null key reaches the try block, and
            // whatever that throws is turned into false.
            if (strKey == String.Empty)
            {
                return false;
            }
            try
            {
                // The value is set in memory before Save runs, so a failing Save returns false
                // while the new value stays in the settings object.
                oSettings[strKey] = strValue;
                bReturn = true;
                oSettings.Save();
            }
            catch (Exception) {
              
                bReturn = false; 
            }

            return bReturn;
        }

        /// <summary>
        /// Writes a key/value pair into appSettings of an opened Configuration and saves the whole
        /// configuration.
        /// </summary>
        public static bool setConfigString(Configuration oConfig, String strKey, String strValue)
        {          
            bool bReturn = false;
            if (strKey == String.Empty)
            {
                return false;
            }

            try
            {
                // The entry is removed first so that, after the Add, the key holds only strValue.
                oConfig.AppSettings.Settings.Remove(strKey);
                oConfig.AppSettings.Settings.Add(strKey, strValue);
                bReturn = true;
                oConfig.Save();
            }
            catch (Exception) { bReturn = false; }
            
            return bReturn;
        }

        /// <summary>
        /// Chooses the file before the section lookup. By default it is the config file next to the
        /// settings class's assembly. With bMainApp it is the entry application's config file.
        /// </summary>
        public static string getConfigString(ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, string sDefault, bool bMainApp)
        {
            // Example: a settings class in "C:\Tools\Lib.dll" reads "C:\Tools\Lib.dll.config".
            string sFile = oSettings.GetType().Assembly.Location + ".config";
            if (bMainApp)
            {
                sFile = getApplicationPath(true) + "config";
            }

            return (getConfigString(sFile, oSettings, oSectionGroup, strKey, sDefault));
        }

        /// <summary>
        /// Turns the settings class into a section name and dispatches on the section group.
        /// Example: a settings class in namespace "Acme.Net" is looked up in section
        /// "Acme.Net.Settings".
        /// </summary>
        public static string getConfigString(string sConfigFile, ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, string sDefault)
        {
            string sSectionGroup = "applicationSettings";
            //Default Namespace
            string sSection = System.Convert.ToString(oSettings.GetType().Namespace);
            if (sSection.ToLower().EndsWith("Settings") == false) { sSection += ".Settings"; }

            // Any enum value outside the three named ones falls through to the application group.
            switch (oSectionGroup)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionGroup = "applicationSettings";
                    return (getConfigString(sConfigFile, sSectionGroup, sSection, strKey, sDefault));
                case ESettingsSectionGroup.UserSettings:
                    sSectionGroup = "userSettings";
                    return (getConfigString(sConfigFile, sSectionGroup, sSection, strKey, sDefault));
                case ESettingsSectionGroup.Both:
                    sSectionGroup = "applicationSettings";
                    string sValue = getConfigString(sConfigFile, sSectionGroup, sSection, strKey, _strNotFound);

                    // The user section is tried only when the application section had no value
                    // for the key or could not be read.
                    if (sValue == _strNotFound)
                    {
                        sSectionGroup = "userSettings";
                        sValue = getConfigString(sConfigFile, sSectionGroup, sSection, strKey, sDefault);
                    }
                    return sValue;
                default:
                    sSectionGroup = "applicationSettings";
                    return (getConfigString(sConfigFile, sSectionGroup, sSection, strKey, sDefault));
            }          
        }

        /// <summary>
        /// Reads one setting straight from a file. The file is opened as a mapped configuration,
        /// the group and section are found, and the setting's XML text is returned. A key not in
        /// the section returns sDefault, even an empty one. A failure returns sDefault if it is
        /// non-empty, otherwise the error text.
        /// </summary>
        public static string getConfigString(string sConfigFile,string sSectionGroup, string sSection, String strKey, string sDefault)
        {
            string strValue = "";

            try
            {
                // Mapping the file as a machine configuration lets any path be opened, whatever
                // the running application's own config is.
                var map = new ConfigurationFileMap(sConfigFile);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(map);
                ConfigurationSectionGroup csg = config.GetSectionGroup(sSectionGroup);

                // A missing group or section leaves a null that throws on the next access, so it
                // takes the catch path and not the not-found path.
                ClientSettingsSection csgSection = (ClientSettingsSection)csg.Sections.Get(sSection);

                // Names are compared with Equals, so the match is case-sensitive; "port" doesn't
                // find a setting named "Port".
                foreach (SettingElement setting in csgSection.Settings)
                {
                    if (setting.Name.Equals(strKey))
                    {
                        // The raw inner text of the value XML is returned without trimming or type
                        // conversion.
                        return Convert.ToString((csgSection.Settings.Get(strKey).Value.ValueXml.InnerText));
                    }
                }                
            }
            catch (Exception ex)
            {
                // The Both lookup passes the non-empty not-found marker as default, so a failed
                // read of the application group returns that marker and triggers the user-group
                // attempt.
                if (string.IsNullOrEmpty(sDefault))
                {
                    return String.Format(_strKeyError, ex.Message, C_CLASSNAME + "/" + strKey);
                }
                else
                {
                    return sDefault;
                }
            }           

            return sDefault;      
        }

        /// <summary>
        /// Picks the file the same way as the string getter (assembly config by default,
        /// application config with bMainApp), then writes through the section-group overload.
        /// </summary>
        public static bool setConfigString(ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, String sValue, bool bMainApp)
        {
            string sFile = oSettings.GetType().Assembly.Location + ".config";

            if (bMainApp)
            {
                sFile = getApplicationPath(true) + "config";
            }

            return (setConfigString(sFile, oSettings, oSectionGroup, strKey, sValue));
        }

        /// <summary>
        /// Derives the section name from the settings class's namespace, just as the getter does,
        /// and routes the write to the chosen group.
        /// </summary>
        public static bool setConfigString(string sConfigFile,ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, String sValue)
        {
            string sSectionGroup = "applicationSettings";
            //Default Namespace
            string sSection = System.Convert.ToString(oSettings.GetType().Namespace);
            if (sSection.ToLower().EndsWith("Settings") == false) { sSection += ".Settings"; }

            switch (oSectionGroup)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionGroup = "applicationSettings";
                    return (setConfigString(sConfigFile, sSectionGroup, sSection, strKey, sValue));
                case ESettingsSectionGroup.UserSettings:
                    sSectionGroup = "userSettings";
                    return (setConfigString(sConfigFile, sSectionGroup, sSection, strKey, sValue));
                // The user group is written only when the application write returned false, which
                // covers a missing key as well as an error. A key present in both groups is
                // therefore changed only in the application group.
                case ESettingsSectionGroup.Both:
                    sSectionGroup = "applicationSettings";
                    bool bReturn = setConfigString(sConfigFile, sSectionGroup, sSection, strKey, sValue);
                    if (!bReturn)
                    {
                        sSectionGroup = "userSettings";
                        bReturn = setConfigString(sConfigFile, sSectionGroup, sSection, strKey, sValue);
                    }

                    return bReturn;
                default:
                    sSectionGroup = "applicationSettings";
                    return (setConfigString(sConfigFile, sSectionGroup, sSection, strKey, sValue));
            }             
        }

        /// <summary>
        /// Updates one existing setting in a file and saves the file. It never adds a setting, so a
        /// key absent from the section returns false and leaves the file unchanged.
        /// </summary>
        public static bool setConfigString(string sConfigFile,string sSectionGroup, string sSection, String strKey, string sValue)
        {
            bool bReturn = false;

            try
            {
                var map = new ConfigurationFileMap(sConfigFile);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(map);

                ConfigurationSectionGroup csg = config.GetSectionGroup(sSectionGroup);
                ClientSettingsSection csgSection = (ClientSettingsSection)csg.Sections.Get(sSection);

                // Only the first setting with a matching name is changed; the loop stops after
                // saving.
                foreach (SettingElement setting in csgSection.Settings)
                {
                    if (setting.Name.Equals(strKey))
                    {
                        // A null sValue throws on ToString, which the catch turns into false.
                        csgSection.Settings.Get(strKey).Value.ValueXml.InnerText = sValue.ToString();
                        config.Save(ConfigurationSaveMode.Modified);
                        bReturn = true;
                        break;
                    }
                } 
            }
            catch (System.Exception) { return false; }

            // False here means the group and section were read but held no setting with that name.
            return bReturn;     
        }

        /// <summary>
        /// Reads a string collection from the settings object. The caller always receives a
        /// collection: the stored one, the caller's default, or a new empty one.
        /// </summary>
        public static StringCollection getConfigStringCollection(ApplicationSettingsBase oSettings, String strKey, StringCollection scDefault)
        {
            try
            {
                // A stored value of another type makes the cast throw; an unknown key makes the
                // indexer throw. Both take the catch path.
                StringCollection scReturn = (StringCollection)oSettings[strKey];

                // When a default is supplied, that same instance is returned, not a copy, so
                // changes to it by the caller affect the caller's own object.
                if (scReturn == null)
                {
                    if (scDefault == null)
                    {
                        return new StringCollection();
                    }
                    else
                    {
                        return scDefault;
                    }
                }
                else
                {
                    return scReturn;
                }

            }
            catch (Exception)
            {
                if (scDefault == null)
                {
                    return new StringCollection();
                }
                else
                {
                    return scDefault;
                }
            }
        }

        /// <summary>
        /// Stores a collection through the settings indexer and saves. Unlike the other setters,
        /// there is no empty-key check; an invalid key fails inside the try and returns false.
        /// </summary>
        public static bool setConfigStringCollection(ApplicationSettingsBase oSettings, String strKey, StringCollection scValue)
        {           
            bool bReturn = false;
            try
            {
                oSettings[strKey] = scValue;
                bReturn = true;
                oSettings.Save();
            }
            catch (Exception) { bReturn = false; }
            
            return bReturn;
        }

        /// <summary>
        /// Reads a boolean from the settings object. A read or conversion failure either falls back
        /// to the file lookup (with bDeepsearch) or returns bDefault.
        /// </summary>
        public static bool getConfigBoolean(ApplicationSettingsBase oSettings, String strKey, bool bDefault, bool bDeepsearch)
        {
            string strReturn = string.Empty;
            bool bReturn;
            try
            {
                // A stored bool or a "True"/"False" string converts directly. A null converts to
                // false. Text such as "1" or "yes" throws and leads to the catch block.
                bReturn = System.Convert.ToBoolean(oSettings[strKey]);                
                strReturn = System.Convert.ToString(bReturn.ToString());

                if (bDeepsearch && string.IsNullOrEmpty(strReturn))
                {
                    strReturn = System.Convert.ToString(getConfigBoolean(oSettings, ESettingsSectionGroup.Both, strKey, bDefault, true));
                }               
            }
            catch (Exception)
            {
                // The deep search reads both groups of the entry application's config file. That
                // file path accepts "1" as well as "true".
                if (bDeepsearch && string.IsNullOrEmpty(strReturn))
                {
                    bReturn = getConfigBoolean(oSettings, ESettingsSectionGroup.Both, strKey, bDefault, true);
                }
                else
                {
                    bReturn = bDefault;
                }

                return bReturn;
            }

            // strReturn holds "True" or "False" from bool.ToString, so the lowercase comparison
            // below maps it back to the same bool.
            if (string.IsNullOrEmpty(strReturn)) { return bDefault; }

            string sValue = strReturn.ToLower();

            if ((sValue == "1") || (sValue == "true")) { return true; }

            return false;
        }

        /// <summary>
        /// Reads a boolean from appSettings of an opened Configuration. A missing key, or text that
        /// Convert.ToBoolean rejects, returns bDefault.
        /// </summary>
        public static bool getConfigBoolean(Configuration oConfig, String strKey, bool bDefault)
        {
            string strReturn = string.Empty;
            KeyValueConfigurationElement v;
            bool bReturn;
            try
            {
                // Only text that parses as a bool (any casing of "true"/"false") sets strReturn.
                // Anything else throws, leaves strReturn empty, and so yields bDefault below.
                v = oConfig.AppSettings.Settings[strKey];

                if (v != null)
                {
                    bReturn = System.Convert.ToBoolean(v.Value);                   
                    strReturn = System.Convert.ToString(bReturn.ToString());
                }
            }
            catch (Exception) { bReturn = bDefault; }

            if (string.IsNullOrEmpty(strReturn)) { return bDefault; }

            string sValue = strReturn.ToLower();

            if ((sValue == "1") || (sValue == "true")) { return true; }

            return false;
        }

        /// <summary>
        /// Stores a bool through the settings indexer and saves. Same empty-key check and failure
        /// handling as the string setter.
        /// </summary>
        public static bool setConfigBoolean(ApplicationSettingsBase oSettings, String strKey, bool bValue)
        {
            bool bReturn = false;
            if (strKey == String.Empty)
            {
                return false;
            }

            try
            {
                oSettings[strKey] = bValue;
                bReturn = true;
                oSettings.Save();
            }
            catch (System.Exception ex) {
                
                bReturn = false;
               
            }
            return bReturn;
        }

        /// <summary>
        /// Writes the bool into appSettings as "True" or "False", the form the Configuration getter
        /// can parse back.
        /// </summary>
        public static bool setConfigBoolean(Configuration oConfig, String strKey, bool bValue)
        {
            
            bool bReturn = false;
            if (strKey == String.Empty)
            {
                return false;
            }

            try
            {
                // The entry is removed first so that, after the Add, the key holds only the new
                // text.
                oConfig.AppSettings.Settings.Remove(strKey);
                oConfig.AppSettings.Settings.Add(strKey, bValue.ToString());
                bReturn = true;
                oConfig.Save();
            }
            catch (System.Exception) {

                bReturn = false;
            }
            return bReturn;
        }

        /// <summary>
        /// Same file choice as the other file-level getters, but bMainApp defaults to false here,
        /// so omitting it reads the assembly's own config file.
        /// </summary>
        public static bool getConfigBoolean(ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, bool bDefault, bool bMainApp = false)
        {
            string sFile = oSettings.GetType().Assembly.Location + ".config";

            if (bMainApp)
            {
                sFile = getApplicationPath(true) + "config";
            }
            return (getConfigBoolean(sFile, oSettings, oSectionGroup, strKey, bDefault));
        }

        /// <summary>
        /// Derives the section name from the settings class's namespace and dispatches on the
        /// section group, as the string version does.
        /// </summary>
        public static bool getConfigBoolean(string sConfigFile, ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, bool bDefault)
        {
            string sSectionGroup = "applicationSettings";
            //Default Namespace
            string sSection = System.Convert.ToString(oSettings.GetType().Namespace);
            if (sSection.ToLower().EndsWith("Settings") == false) { sSection += ".Settings"; }

            switch (oSectionGroup)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionGroup = "applicationSettings";
                    return (getConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bDefault));
                case ESettingsSectionGroup.UserSettings:
                    sSectionGroup = "userSettings";
                    return (getConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bDefault));
                // The user group is read whenever the application result equals bDefault. That
                // covers a missing key and an unreadable file, and also a stored value equal to
                // the default. Example: bDefault false and application value "false" still lead to
                // reading the user group.
                case ESettingsSectionGroup.Both:
                    sSectionGroup = "applicationSettings";
                    bool bReturn = getConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bDefault);
                    if (bReturn == bDefault)
                    {
                        sSectionGroup = "userSettings";
                        bReturn = getConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bDefault);
                    }
                    return bReturn;
                default:
                    sSectionGroup = "applicationSettings";
                    return (getConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bDefault));
            }              
        }

        /// <summary>
        /// Reads a boolean from one group and section of a file. Text is lowercased and then
        /// compared, so "TRUE" and "1" give true, any other non-empty text gives false, and empty
        /// text or any failure gives bDefault.
        /// </summary>
        public static bool getConfigBoolean(string sConfigFile,string sSectionGroup, string sSection, String strKey, bool bDefault)
        {
            string sValueIn = "";
            try
            {
                var map = new ConfigurationFileMap(sConfigFile);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(map);
                ConfigurationSectionGroup csg = config.GetSectionGroup(sSectionGroup);

                ClientSettingsSection csgSection = (ClientSettingsSection)csg.Sections.Get(sSection);

                foreach (SettingElement setting in csgSection.Settings)
                {
                    if (setting.Name.Equals(strKey))
                    {
                        sValueIn = System.Convert.ToString((csgSection.Settings.Get(strKey).Value.ValueXml.InnerText));
                        break;
                    }
                }
            }
            catch (System.Exception) { return bDefault; }

            // An empty setting and a missing setting both leave sValueIn empty, so both return
            // bDefault.
            if (string.IsNullOrEmpty(sValueIn)) { return bDefault; }

            string sValue = sValueIn.ToLower();
            
            if ((sValue == "1") || (sValue == "true")) { return true; }

            return false;     
        }

        /// <summary>
        /// Picks the file (assembly config, or application config with bMainApp) and writes the
        /// bool through the section-group overload.
        /// </summary>
        public static bool setConfigBoolean(ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, bool bValue, bool bMainApp)
        {
            string sFile = oSettings.GetType().Assembly.Location + ".config";

            if (bMainApp)
            {
                sFile = getApplicationPath(true) + "config";
            }

            return (setConfigBoolean(sFile, oSettings, oSectionGroup, strKey, bValue));
        }

        /// <summary>
        /// Derives the section name from the namespace and routes the boolean write to the chosen
        /// group.
        /// </summary>
        public static bool setConfigBoolean(string sConfigFile, ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, bool bValue)
        {
            string sSectionGroup = "applicationSettings";
            //Default Namespace
            string sSection = System.Convert.ToString(oSettings.GetType().Namespace);
            if (sSection.ToLower().EndsWith("Settings") == false) { sSection += ".Settings"; }

            switch (oSectionGroup)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionGroup = "applicationSettings";
                    return (setConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bValue));
                case ESettingsSectionGroup.UserSettings:
                    sSectionGroup = "userSettings";
                    return (setConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bValue));
                // Falls back to the user group only when writing to the application group returned
                // false.
                case ESettingsSectionGroup.Both:
                    sSectionGroup = "applicationSettings";
                    bool bReturn = setConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bValue);
                    if (bReturn == false)
                    {
                        sSectionGroup = "userSettings";
                        bReturn = setConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bValue);
                    }
                    return bReturn;
                default:
                    sSectionGroup = "applicationSettings";
                    return (setConfigBoolean(sConfigFile, sSectionGroup, sSection, strKey, bValue));
            }            
        }

        /// <summary>
        /// Updates one existing boolean setting in a file, storing "True" or "False", and saves
        /// only modified sections. A key not in the section returns false.
        /// </summary>
        public static bool setConfigBoolean(string sConfigFile,string sSectionGroup, string sSection, String strKey, bool bValue)
        {
            bool bReturn = false;

            try
            {
                var map = new ConfigurationFileMap(sConfigFile);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(map);

                ConfigurationSectionGroup csg = config.GetSectionGroup(sSectionGroup);
                ClientSettingsSection csgSection = (ClientSettingsSection)csg.Sections.Get(sSection);

                foreach (SettingElement setting in csgSection.Settings)
                {
                    if (setting.Name.Equals(strKey))
                    {
                        csgSection.Settings.Get(strKey).Value.ValueXml.InnerText = bValue.ToString();
                        config.Save(ConfigurationSaveMode.Modified);
                        bReturn = true;
                        break;
                    }
                }
            }
            catch (System.Exception) { return false; }

            return bReturn;
        }

        /// <summary>
        /// Reads an integer from the settings object. A failing conversion or unknown key leads
        /// either to the file lookup (with bDeepsearch) or to intDefault.
        /// </summary>
        public static int getConfigInteger(ApplicationSettingsBase oSettings, String strKey, int intDefault, bool bDeepsearch)
        {
            string sValue = string.Empty;
            int intReturn;
            try
            {
                // A null value converts to 0, which is then returned as the result. Non-numeric
                // text, or a number outside the Int32 range, throws.
                intReturn = System.Convert.ToInt32(oSettings[strKey]);
                sValue = System.Convert.ToString(intReturn.ToString());

                if (bDeepsearch && string.IsNullOrEmpty(sValue))
                {
                    sValue = System.Convert.ToString(getConfigInteger(oSettings, ESettingsSectionGroup.Both, strKey, intDefault, true));
                }
            }
            catch (Exception) 
            {
                // Unlike the boolean reader, this fallback runs whenever bDeepsearch is set, and
                // it reads both groups of the entry application's config file.
                if (bDeepsearch)
                {
                    intReturn = getConfigInteger(oSettings, ESettingsSectionGroup.Both, strKey, intDefault, true);
                }
                else
                {
                    intReturn = intDefault;
                }

                return intReturn;
            }

            // sValue is the decimal text of intReturn, so the parse below gives back the same
            // number.
            if (string.IsNullOrEmpty(sValue)) { return intDefault; }

            try
            {
                intReturn = System.Convert.ToInt32(sValue);
            }
            catch (System.Exception) { intReturn = intDefault; }

            return intReturn;
        }

        /// <summary>
        /// Reads an integer from appSettings of an opened Configuration. A missing key, non-numeric
        /// text or an out-of-range number returns intDefault.
        /// </summary>
        public static int getConfigInteger(Configuration oConfig, String strKey, int intDefault)
        {
            string sValue = string.Empty;
           
            KeyValueConfigurationElement v;
            int intReturn;
            try
            {
                v = oConfig.AppSettings.Settings[strKey];

                if (v != null)
                {
                    intReturn = System.Convert.ToInt32(v.Value);  
                    sValue = System.Convert.ToString(intReturn.ToString());
                }
            }
            catch (Exception) 
            {
                intReturn = intDefault ;
            }
           
            // A missing element or a failed conversion leaves sValue empty, so intDefault is
            // returned.
            if (string.IsNullOrEmpty(sValue)) { return intDefault; }

            try
            {
                intReturn = System.Convert.ToInt32(sValue);
            }
            catch (System.Exception) { intReturn = intDefault; }

            return intReturn;
        }

        /// <summary>
        /// Stores an int through the settings indexer and saves. Returns false for an empty key or
        /// any exception.
        /// </summary>
        public static bool setConfigInteger(ApplicationSettingsBase oSettings, String strKey, int intValue)
        {
            bool bReturn = false;
            if (strKey == String.Empty)
            {
                return false;
            }

            try
            {
                oSettings[strKey] = intValue;
                bReturn = true;
                oSettings.Save();
            }
            catch (System.Exception) { bReturn = false; }
            
            return bReturn;          
        }

        /// <summary>
        /// Replaces the appSettings entry with the decimal text of intValue and saves the
        /// configuration.
        /// </summary>
        public static bool setConfigInteger(Configuration oConfig, String strKey, int intValue)
        {
            bool bReturn = false;
            if (strKey == String.Empty)
            {
                return false;
            }

            try
            {
                oConfig.AppSettings.Settings.Remove(strKey);
                oConfig.AppSettings.Settings.Add(strKey, intValue.ToString());
                bReturn = true;
                oConfig.Save();
            }
            catch (System.Exception) { bReturn = false; }
            
            return bReturn;            
        }

         /// <summary>
         /// Picks the assembly config file, or with bMainApp the entry application's config file,
         /// and reads the integer from it.
         /// </summary>
         public static int getConfigInteger(ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, int iDefault, bool bMainApp)
        {
            string sFile = oSettings.GetType().Assembly.Location + ".config";

            if (bMainApp)
            {
                sFile = getApplicationPath(true) + "config";
            }
            return (getConfigInteger(sFile, oSettings, oSectionGroup, strKey, iDefault));
        }

        /// <summary>
        /// Derives the section name from the settings class's namespace and dispatches the integer
        /// read by section group.
        /// </summary>
        public static int getConfigInteger(string sConfigFile, ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, int iDefault)
        {
            string sSectionGroup = "applicationSettings";
            //Default Namespace
            string sSection = System.Convert.ToString(oSettings.GetType().Namespace);
            if (sSection.ToLower().EndsWith("Settings") == false) { sSection += ".Settings"; }

            switch (oSectionGroup)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionGroup = "applicationSettings";
                    return (getConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iDefault));
                case ESettingsSectionGroup.UserSettings:
                    sSectionGroup = "userSettings";
                    return (getConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iDefault));
                // As with booleans, a result equal to iDefault cannot be told from a missing key,
                // so the user group is then read. Example: iDefault 0 and a stored application
                // value of 0 also lead to the user lookup.
                case ESettingsSectionGroup.Both:
                    sSectionGroup = "applicationSettings";
                        int iReturn = getConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iDefault);
                    if (iReturn == iDefault)
                    {
                        sSectionGroup = "userSettings";
                        iReturn = getConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iDefault);
                    }
                    return iReturn;
                default:
                    sSectionGroup = "applicationSettings";
                    return (getConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iDefault));
            }        
        }

        /// <summary>
        /// Reads an integer setting from one group and section of a file. A missing group, section
        /// or key, or text that isn't a valid Int32, returns iDefault.
        /// </summary>
        public static int getConfigInteger(string sConfigFile,string sSectionGroup, string sSection, String strKey, int iDefault)
        {
            try
            {
                var map = new ConfigurationFileMap(sConfigFile);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(map);

                ConfigurationSectionGroup csg = config.GetSectionGroup(sSectionGroup);
                ClientSettingsSection csgSection = (ClientSettingsSection)csg.Sections.Get(sSection);

                foreach (SettingElement setting in csgSection.Settings)
                {
                    if (setting.Name.Equals(strKey))
                    {
                        // Empty or non-numeric text throws FormatException and a too-large number
                        // throws OverflowException; both are caught and give iDefault.
                        return Convert.ToInt32((csgSection.Settings.Get(strKey).Value.ValueXml.InnerText));
                    }
                }
            }
            catch (System.Exception) { return iDefault; }

            return iDefault;           
        }

        /// <summary>
        /// Picks the file the same way as the other setters and writes the integer through the
        /// section-group overload.
        /// </summary>
        public static bool setConfigInteger(ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, int iValue, bool bMainApp)
        {
            string sFile = oSettings.GetType().Assembly.Location + ".config";

            if (bMainApp)
            {
                sFile = getApplicationPath(true) + "config";
            }

            return (setConfigInteger(sFile, oSettings, oSectionGroup, strKey, iValue));
        }

        /// <summary>
        /// Derives the section name from the namespace and routes the integer write to the chosen
        /// group.
        /// </summary>
        public static bool setConfigInteger(string sConfigFile,ApplicationSettingsBase oSettings, ESettingsSectionGroup oSectionGroup, String strKey, int iValue)
        {
            string sSectionGroup = "applicationSettings";
            //Default Namespace
            string sSection = System.Convert.ToString(oSettings.GetType().Namespace);
            if (sSection.ToLower().EndsWith("Settings") == false) { sSection += ".Settings"; }

            switch (oSectionGroup)
            {
                case ESettingsSectionGroup.ApplicationSettings:
                    sSectionGroup = "applicationSettings";
                    return (setConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iValue));
                case ESettingsSectionGroup.UserSettings:
                    sSectionGroup = "userSettings";
                    return (setConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iValue));
                // Writes to the user group only when writing to the application group returned
                // false.
                case ESettingsSectionGroup.Both:
                    sSectionGroup = "applicationSettings";
                    bool bReturn = setConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iValue);
                    if (!bReturn)
                    {
                        sSectionGroup = "userSettings";
                        bReturn = setConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iValue);
                    }

                    return bReturn;
                default:
                    sSectionGroup = "applicationSettings";
                    return (setConfigInteger(sConfigFile, sSectionGroup, sSection, strKey, iValue));
            }
        }

        /// <summary>
        /// Updates one existing integer setting in a file, storing its decimal text, and saves only
        /// modified sections. A key not in the section returns false and changes nothing.
        /// </summary>
        public static bool setConfigInteger(string sConfigFile,string sSectionGroup, string sSection, String strKey, int iValue)
        {
            bool bReturn = false;

            try
            {
                var map = new ConfigurationFileMap(sConfigFile);
                Configuration config = ConfigurationManager.OpenMappedMachineConfiguration(map);
                ConfigurationSectionGroup csg = config.GetSectionGroup(sSectionGroup);

                ClientSettingsSection csgSection = (ClientSettingsSection)csg.Sections.Get(sSection);

                foreach (SettingElement setting in csgSection.Settings)
                {
                    if (setting.Name.Equals(strKey))
                    {
                        csgSection.Settings.Get(strKey).Value.ValueXml.InnerText = iValue.ToString();
                        config.Save(ConfigurationSaveMode.Modified);
                        bReturn = true;
                        break;
                    }
                }
            }
            catch (System.Exception) { return false; }

            return bReturn;           
        }

        #endregion 
    }
}
