namespace GarroVik.HSTouchTool.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public global::System.Collections.Specialized.StringCollection UserSettings_MRUList {
            get {
                return ((global::System.Collections.Specialized.StringCollection)(this["UserSettings_MRUList"]));
            }
            set {
                this["UserSettings_MRUList"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public global::System.Collections.Specialized.StringCollection UserSettings_MRUListFlash {
            get {
                return ((global::System.Collections.Specialized.StringCollection)(this["UserSettings_MRUListFlash"]));
            }
            set {
                this["UserSettings_MRUListFlash"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("COM1")]
        public string UserSettings_PreferredCOMPort {
            get {
                return ((string)(this["UserSettings_PreferredCOMPort"]));
            }
            set {
                this["UserSettings_PreferredCOMPort"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool AppSettinga_DisablePortAvailabilityCheck {
            get {
                return ((bool)(this["AppSettinga_DisablePortAvailabilityCheck"]));
            }
        }
    }
}
