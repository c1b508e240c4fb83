/*
 * Holds the app's per-user settings as typed properties over ApplicationSettingsBase: each
 * property reads and writes an indexer entry by its name. Default is the one shared instance used
 * by App and the GUID control. Values stay in memory until Save is called, which App does on exit.
 */
namespace GuidGeneratorWPF.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Synchronized wraps the instance so that access from several threads is serialized.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        /// <summary>
        /// Defaults to false; GenerateGuid passes it to GuidGenerator as the letter-case choice.
        /// </summary>
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool UpperCase {
            get {
                return ((bool)(this["UpperCase"]));
            }
            set {
                this["UpperCase"] = value;
            }
        }
        
        /// <summary>
        /// The default text "CurlyBraces" is converted to the GuidFormats member of that name; the
        /// radio buttons in GuidGeneratorControl overwrite it by parsing their Tag.
        /// </summary>
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")]
        [global::System.Configuration.DefaultSettingValueAttribute("CurlyBraces")]
        public global::Guids.GuidFormats GuidFormat {
            get {
                return ((global::Guids.GuidFormats)(this["GuidFormat"]));
            }
            set {
                this["GuidFormat"] = value;
            }
        }
        
        /// <summary>
        /// Starts true in any new settings store, which makes App call Upgrade once and then set it
        /// to false.
        /// </summary>
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsNeedUpgraded {
            get {
                return ((bool)(this["SettingsNeedUpgraded"]));
            }
            set {
                this["SettingsNeedUpgraded"] = value;
            }
        }
    }
}
