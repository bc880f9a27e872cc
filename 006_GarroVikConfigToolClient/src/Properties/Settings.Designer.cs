namespace GarroVik.ConfigToolClient.Properties {

    /// <summary>
    /// Application settings of the ConfigTool client (Settings.settings beside this file): the pipe
    /// name and the timeouts in ms. ClsClientHandler reads them from the library's own
    /// GarroVik.ConfigToolClient.dll.config.
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {

        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default {
            get {
                return defaultInstance;
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("LDConfigToolPipe")]
        public string AppSettings_PipeName {
            get {
                return ((string)(this["AppSettings_PipeName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("30000")]
        public int AppSettings_ServerStart_Timeout {
            get {
                return ((int)(this["AppSettings_ServerStart_Timeout"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("3000")]
        public int AppSettings_ServerCMD_Timeout {
            get {
                return ((int)(this["AppSettings_ServerCMD_Timeout"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("90000")]
        public int AppSettings_ServerTask_Timeout {
            get {
                return ((int)(this["AppSettings_ServerTask_Timeout"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("2500")]
        public int AppSettings_ServerReStart_Timeout {
            get {
                return ((int)(this["AppSettings_ServerReStart_Timeout"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("10000")]
        public int AppSettings_ServerExitCMD_Timeout {
            get {
                return ((int)(this["AppSettings_ServerExitCMD_Timeout"]));
            }
        }
    }
}
