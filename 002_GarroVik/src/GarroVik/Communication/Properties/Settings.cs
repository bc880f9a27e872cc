/*
 * Exposes the library's read-only configuration values as typed properties on one shared instance.
 * When the host's configuration has no entry for a property, ApplicationSettingsBase converts its
 * DefaultSettingValue text to the property's type, so the bool properties yield true or false and
 * the strings yield the literal text.
 */
using System.Configuration;

namespace GarroVik.Communication.Properties
{
    /// <summary>
    /// Application settings of GarroVik.Communication (read by clsSettings.getConfig*; the host program's
    /// .config may set each under applicationSettings/GarroVik.Communication.Properties.Settings).
    /// Same names and defaults as the VB side's My.Settings.
    /// </summary>
    internal sealed partial class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the instance so that reads from several threads go through one
        /// synchronized object, and Default only ever hands out this wrapper.
        /// </summary>
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default => defaultInstance;

        /// <summary>
        /// Application-scoped settings have no setter and are not saved back at runtime, so
        /// changing one means editing the configuration file before the process loads it.
        /// </summary>
        [ApplicationScopedSetting, DefaultSettingValue("True")]
        public bool IGNORE_LL_FLASH_NORESPONSE_ERROR => (bool)this["IGNORE_LL_FLASH_NORESPONSE_ERROR"];

        [ApplicationScopedSetting, DefaultSettingValue("169.254.0.9:2048")]
        public string Port_Net_Address => (string)this["Port_Net_Address"];

        [ApplicationScopedSetting, DefaultSettingValue("True")]
        public bool Allow_BlockMode => (bool)this["Allow_BlockMode"];

        [ApplicationScopedSetting, DefaultSettingValue("False")]
        public bool Disable_LL => (bool)this["Disable_LL"];

        [ApplicationScopedSetting, DefaultSettingValue("False")]
        public bool Dbg_TraceLog => (bool)this["Dbg_TraceLog"];

        [ApplicationScopedSetting, DefaultSettingValue("False")]
        public bool Dbg_TracePrint => (bool)this["Dbg_TracePrint"];

        [ApplicationScopedSetting, DefaultSettingValue("False")]
        public bool Dbg_Verbose => (bool)this["Dbg_Verbose"];

        [ApplicationScopedSetting, DefaultSettingValue("")]
        public string Dbg_TraceLogFilePath => (string)this["Dbg_TraceLogFilePath"];

        [ApplicationScopedSetting, DefaultSettingValue("RAW_COM")]
        public string Dbg_TraceLog_Level => (string)this["Dbg_TraceLog_Level"];
    }
}
