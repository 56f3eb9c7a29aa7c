namespace SyneNia.UKFSSTDriver.Properties {
    /// <summary>
    ///   The user settings of the driver: where the filter programs are. Empty until a runner
    ///   sets them, so that the runners fill in their defaults.
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string UKFSSTExeFile {
            get {
                return ((string)(this["UKFSSTExeFile"]));
            }
            set {
                this["UKFSSTExeFile"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string KFTrackExeFile {
            get {
                return ((string)(this["KFTrackExeFile"]));
            }
            set {
                this["KFTrackExeFile"] = value;
            }
        }
    }
}
