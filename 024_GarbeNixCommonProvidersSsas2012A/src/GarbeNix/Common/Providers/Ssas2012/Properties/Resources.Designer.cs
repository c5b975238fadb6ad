namespace GarbeNix.Common.Providers.Ssas2012.Properties {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
		[global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("GarbeNix.Common.Providers.Ssas2012.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string AmoAssembly_Reading_assembly___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoAssembly_Reading_assembly___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string AmoCube_PostProcessCarbonObject_Cube___0_____has_not_been_processed__Calculated_measures_will_not_be_extracted_ {
            get {
                return ResourceManager.GetString("AmoCube_PostProcessCarbonObject_Cube___0_____has_not_been_processed__Calculated_measures_will_not_be_extracted_", resourceCulture);
            }
        }
        
        public static string AmoCube_Reading_cube___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoCube_Reading_cube___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string AmoDatabase_Complete_ {
            get {
                return ResourceManager.GetString("AmoDatabase_Complete_", resourceCulture);
            }
        }
        
        public static string AmoDatabase_Reading_database___0_____ {
            get {
                return ResourceManager.GetString("AmoDatabase_Reading_database___0_____", resourceCulture);
            }
        }
        
        public static string AmoDataSource_Reading_data_source___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoDataSource_Reading_data_source___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string AmoDataSourceView_Reading_data_source_view___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoDataSourceView_Reading_data_source_view___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string AmoDimension_Reading_dimension___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoDimension_Reading_dimension___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string AmoMiningStructure_Reading_mining_structure___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoMiningStructure_Reading_mining_structure___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string AmoRole_Reading_role___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("AmoRole_Reading_role___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string PropertyErrorMessage {
            get {
                return ResourceManager.GetString("PropertyErrorMessage", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_Could_not_find_the_option__Server__ {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_Could_not_find_the_option__Server__", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_Ssas_Server_2012_provider_ {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_Ssas_Server_2012_provider_", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_Server_name {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_Server_name", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_Source {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_Source", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_SSAS_Server {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_SSAS_Server", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_The_name_of_the_analysis_services_server_to_connect_to {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_The_name_of_the_analysis_services_server_to_connect" +
                        "_to", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_The_server_name_specified_is_not_valid_ {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_The_server_name_specified_is_not_valid_", resourceCulture);
            }
        }
        
        public static string Ssas2012CarbonProviderEntry_The_server_name_specified_is_not_valid__Please_configure_the_server_name_before_configuring_filtering_ {
            get {
                return ResourceManager.GetString("Ssas2012CarbonProviderEntry_The_server_name_specified_is_not_valid__Please_confi" +
                        "gure_the_server_name_before_configuring_filtering_", resourceCulture);
            }
        }
        
        public static string SsasEditorControl_AnalysisServices {
            get {
                return ResourceManager.GetString("SsasEditorControl_AnalysisServices", resourceCulture);
            }
        }
        
        public static string SsasEditorControl_EditFilter {
            get {
                return ResourceManager.GetString("SsasEditorControl_EditFilter", resourceCulture);
            }
        }
        
        public static string SsasEditorControl_FilteringOptions {
            get {
                return ResourceManager.GetString("SsasEditorControl_FilteringOptions", resourceCulture);
            }
        }
        
        public static string SsasEditorControl_Please_set_the_server_name_before_editing_the_filter {
            get {
                return ResourceManager.GetString("SsasEditorControl_Please_set_the_server_name_before_editing_the_filter", resourceCulture);
            }
        }
        
        public static string SsasEditorControl_Server_name_not_set {
            get {
                return ResourceManager.GetString("SsasEditorControl_Server_name_not_set", resourceCulture);
            }
        }
        
        public static string SsasEditorControl_ServerName {
            get {
                return ResourceManager.GetString("SsasEditorControl_ServerName", resourceCulture);
            }
        }
        
        public static string XmlaMeasuresQuery {
            get {
                return ResourceManager.GetString("XmlaMeasuresQuery", resourceCulture);
            }
        }
    }
}
