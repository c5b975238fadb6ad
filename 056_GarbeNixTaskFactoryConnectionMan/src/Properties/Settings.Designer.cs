#pragma warning disable 1591

namespace GarbeNix.TaskFactory.ConnectionManagers.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0" +
            ".0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("https://intranet.example/_vti_bin/lists.asmx")]
        public string GarbeNix_TaskFactory_ConnectionManagers110_ListsService_Lists {
            get {
                return ((string)(this["GarbeNix_TaskFactory_ConnectionManagers110_ListsService_Lists"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("https://intranet.example/_vti_bin/views.asmx")]
        public string GarbeNix_TaskFactory_ConnectionManagers110_ViewsService_Views {
            get {
                return ((string)(this["GarbeNix_TaskFactory_ConnectionManagers110_ViewsService_Views"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("https://intranet.example/_vti_bin/copy.asmx")]
        public string GarbeNix_TaskFactory_ConnectionManagers110_CopyService_Copy {
            get {
                return ((string)(this["GarbeNix_TaskFactory_ConnectionManagers110_CopyService_Copy"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://sp-server.example:8001/_vti_bin/authentication.asmx")]
        public string GarbeNix_TaskFactory_ConnectionManagers110_AuthenticationService_Authentication {
            get {
                return ((string)(this["GarbeNix_TaskFactory_ConnectionManagers110_AuthenticationService_Authentication"]));
            }
        }
    }
}
