#pragma warning disable 1591

namespace GarbeNix.UI.Sql.Properties {
    
    
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("GarbeNix.UI.Sql.Properties.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string AddFileSystemLocation {
            get {
                return ResourceManager.GetString("AddFileSystemLocation", resourceCulture);
            }
        }
        
        public static string AddFolderLocation {
            get {
                return ResourceManager.GetString("AddFolderLocation", resourceCulture);
            }
        }
        
        public static string AddSsisItemsFromFolderHeader {
            get {
                return ResourceManager.GetString("AddSsisItemsFromFolderHeader", resourceCulture);
            }
        }
        
        public static string AddSsrsItemFromFileSystemHeader {
            get {
                return ResourceManager.GetString("AddSsrsItemFromFileSystemHeader", resourceCulture);
            }
        }
        
        public static string AddSsrsItems {
            get {
                return ResourceManager.GetString("AddSsrsItems", resourceCulture);
            }
        }
        
        public static string AddSsrsItemsFromWebServiceHeader {
            get {
                return ResourceManager.GetString("AddSsrsItemsFromWebServiceHeader", resourceCulture);
            }
        }
        
        public static string AddSsrsItemsViaWebService {
            get {
                return ResourceManager.GetString("AddSsrsItemsViaWebService", resourceCulture);
            }
        }
        
        public static string AddWebServiceLocation {
            get {
                return ResourceManager.GetString("AddWebServiceLocation", resourceCulture);
            }
        }
        
        public static string AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInterface__0__Connection_String {
            get {
                return ResourceManager.GetString("AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInter" +
                        "face__0__Connection_String", resourceCulture);
            }
        }
        
        public static string AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInterface_A_connection_string_builder_could_not_be_created_from_the_ADO_NET_provider_ {
            get {
                return ResourceManager.GetString("AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInter" +
                        "face_A_connection_string_builder_could_not_be_created_from_the_ADO_NET_provider" +
                        "_", resourceCulture);
            }
        }
        
        public static string AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInterface_Connection_String_Builder_Error {
            get {
                return ResourceManager.GetString("AdoNetProviderConnectionStringUiHelper_ShowProviderConnectionStringBuilderUserInter" +
                        "face_Connection_String_Builder_Error", resourceCulture);
            }
        }
        
        public static string AllValuesMustBeBoolean {
            get {
                return ResourceManager.GetString("AllValuesMustBeBoolean", resourceCulture);
            }
        }
        
        public static string Back {
            get {
                return ResourceManager.GetString("Back", resourceCulture);
            }
        }
        
        public static string BIxPressDatabase {
            get {
                return ResourceManager.GetString("BIxPressDatabase", resourceCulture);
            }
        }
        
        public static string Browse {
            get {
                return ResourceManager.GetString("Browse", resourceCulture);
            }
        }
        
        public static string BrowseExistingDatabase {
            get {
                return ResourceManager.GetString("BrowseExistingDatabase", resourceCulture);
            }
        }
        
        public static string BrowseForDocxPressMetabase {
            get {
                return ResourceManager.GetString("BrowseForDocxPressMetabase", resourceCulture);
            }
        }
        
        public static string BrowseForSqlServer {
            get {
                return ResourceManager.GetString("BrowseForSqlServer", resourceCulture);
            }
        }
        
        public static string BrowseForSsisCompiledProject {
            get {
                return ResourceManager.GetString("BrowseForSsisCompiledProject", resourceCulture);
            }
        }
        
        public static string BrowseForSsisPackageCatalog {
            get {
                return ResourceManager.GetString("BrowseForSsisPackageCatalog", resourceCulture);
            }
        }
        
        public static string BrowseForSsisPackageStore {
            get {
                return ResourceManager.GetString("BrowseForSsisPackageStore", resourceCulture);
            }
        }
        
        public static string BrowseForSsisProject {
            get {
                return ResourceManager.GetString("BrowseForSsisProject", resourceCulture);
            }
        }
        
        public static string BrowseForSsisSolution {
            get {
                return ResourceManager.GetString("BrowseForSsisSolution", resourceCulture);
            }
        }
        
        public static string BulkLogged {
            get {
                return ResourceManager.GetString("BulkLogged", resourceCulture);
            }
        }
        
        public static string Cancel {
            get {
                return ResourceManager.GetString("Cancel", resourceCulture);
            }
        }
        
        public static string Close {
            get {
                return ResourceManager.GetString("Close", resourceCulture);
            }
        }
        
        public static string CompiledProject {
            get {
                return ResourceManager.GetString("CompiledProject", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_CouldNotConnect {
            get {
                return ResourceManager.GetString("ConnectToDatabase_CouldNotConnect", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_CouldNotConnectToServer {
            get {
                return ResourceManager.GetString("ConnectToDatabase_CouldNotConnectToServer", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_MustSpecifyDatabase {
            get {
                return ResourceManager.GetString("ConnectToDatabase_MustSpecifyDatabase", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_MustSpecifyServer {
            get {
                return ResourceManager.GetString("ConnectToDatabase_MustSpecifyServer", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_No_Username_Configured {
            get {
                return ResourceManager.GetString("ConnectToDatabase_No_Username_Configured", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_NoDatabaseConfigured {
            get {
                return ResourceManager.GetString("ConnectToDatabase_NoDatabaseConfigured", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_NoServerConfigured {
            get {
                return ResourceManager.GetString("ConnectToDatabase_NoServerConfigured", resourceCulture);
            }
        }
        
        public static string ConnectToDatabase_You_must_specify_a_username_before_continuing_ {
            get {
                return ResourceManager.GetString("ConnectToDatabase_You_must_specify_a_username_before_continuing_", resourceCulture);
            }
        }
        
        public static string CreateBIxPressDatabase {
            get {
                return ResourceManager.GetString("CreateBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string CreatingBIxPressDatabase {
            get {
                return ResourceManager.GetString("CreatingBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string Database {
            get {
                return ResourceManager.GetString("Database", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_CannotConnectToServer {
            get {
                return ResourceManager.GetString("DatabaseConnector_CannotConnectToServer", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_CannotConnectToServerError {
            get {
                return ResourceManager.GetString("DatabaseConnector_CannotConnectToServerError", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_FindingSQLServers {
            get {
                return ResourceManager.GetString("DatabaseConnector_FindingSQLServers", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_NoServerSelected {
            get {
                return ResourceManager.GetString("DatabaseConnector_NoServerSelected", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_PleaseSelectASQLServer {
            get {
                return ResourceManager.GetString("DatabaseConnector_PleaseSelectASQLServer", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_SearchCompletePlural {
            get {
                return ResourceManager.GetString("DatabaseConnector_SearchCompletePlural", resourceCulture);
            }
        }
        
        public static string DatabaseConnector_SearchCompleteSingular {
            get {
                return ResourceManager.GetString("DatabaseConnector_SearchCompleteSingular", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_EnteredPasswordsDoNotMatch {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_EnteredPasswordsDoNotMatch", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_NewPassword {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_NewPassword", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_PasswordChangeFailed {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_PasswordChangeFailed", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_PasswordChangeRequired {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_PasswordChangeRequired", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_PasswordCouldNotBeChanged {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_PasswordCouldNotBeChanged", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_PasswordMustBeChangedCurrentUser {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_PasswordMustBeChangedCurrentUser", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_PasswordMustBeChangedSpecificUser {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_PasswordMustBeChangedSpecificUser", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_PasswordsDoNotMatch {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_PasswordsDoNotMatch", resourceCulture);
            }
        }
        
        public static string DatabaseConnectorChangePassword_ReTypeNewPassword {
            get {
                return ResourceManager.GetString("DatabaseConnectorChangePassword_ReTypeNewPassword", resourceCulture);
            }
        }
        
        public static string DatabaseLogPath {
            get {
                return ResourceManager.GetString("DatabaseLogPath", resourceCulture);
            }
        }
        
        public static string DatabasePath {
            get {
                return ResourceManager.GetString("DatabasePath", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Add_Database_Registration {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Add_Database_Registration", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Back {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Back", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Cancel {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Cancel", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Could_Not_Connect_To_Server {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Could_Not_Connect_To_Server", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_CouldNotConnect {
            get {
                return ResourceManager.GetString("DatabaseRegistration_CouldNotConnect", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Database {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Database", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Finish {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Finish", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Next {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Next", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_No_Server_Configured {
            get {
                return ResourceManager.GetString("DatabaseRegistration_No_Server_Configured", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_No_Username_Configured {
            get {
                return ResourceManager.GetString("DatabaseRegistration_No_Username_Configured", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Select_All {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Select_All", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Specify_Database_s_ {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Specify_Database_s_", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Specify_database_s__to_register {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Specify_database_s__to_register", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Specify_Server {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Specify_Server", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_Specify_server_to_register_database_s__from {
            get {
                return ResourceManager.GetString("DatabaseRegistration_Specify_server_to_register_database_s__from", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_You_must_specify_a_server_before_continuing_ {
            get {
                return ResourceManager.GetString("DatabaseRegistration_You_must_specify_a_server_before_continuing_", resourceCulture);
            }
        }
        
        public static string DatabaseRegistration_You_must_specify_a_username_before_continuing_ {
            get {
                return ResourceManager.GetString("DatabaseRegistration_You_must_specify_a_username_before_continuing_", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_Cancel {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_Cancel", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_Could_Not_Connect_To_Database {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_Could_Not_Connect_To_Database", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_CouldNotConnect {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_CouldNotConnect", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_Edit_Database_Registration {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_Edit_Database_Registration", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_No_Database_Configured {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_No_Database_Configured", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_No_Server_Configured {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_No_Server_Configured", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_No_Username_Configured {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_No_Username_Configured", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_OK {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_OK", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_You_must_specify_a_database_before_continuing_ {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_You_must_specify_a_database_before_continuing_", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_You_must_specify_a_server_before_continuing_ {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_You_must_specify_a_server_before_continuing_", resourceCulture);
            }
        }
        
        public static string DatabaseRegistrationEdit_You_must_specify_a_username_before_continuing_ {
            get {
                return ResourceManager.GetString("DatabaseRegistrationEdit_You_must_specify_a_username_before_continuing_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Add_Group___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Add_Group___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Add_Registration___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Add_Registration___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Browse_Objects___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Browse_Objects___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Connect_To__0_ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Connect_To__0_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Connect_To_This_Server {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Connect_To_This_Server", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Execute_On_This_Server {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Execute_On_This_Server", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Hide_This_List {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Hide_This_List", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Remove_Registration {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Remove_Registration", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Remove_This_Server {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Remove_This_Server", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Rename_Group___0__ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Rename_Group___0__", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Rename_This_Group {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Rename_This_Group", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Selective_Execute_On_Group___0__ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Selective_Execute_On_Group___0__", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Selective_Execute_On_This_Group {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Selective_Execute_On_This_Group", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Selective_Execute_On_This_Group___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Selective_Execute_On_This_Group___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Selective_Execute_On_This_Server {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Selective_Execute_On_This_Server", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView__Update_Connectivity_Status {
            get {
                return ResourceManager.GetString("DatabasesTreeView__Update_Connectivity_Status", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_A_dd_Registration___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_A_dd_Registration___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Are_you_sure_you_want_to_delete_the_registration_for__0__in_group__1__ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Are_you_sure_you_want_to_delete_the_registration_for__0__in_group__1__", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Cannot_edit_a_registration_to_be_pointing_to_the_same_database_as_another_registration_in_the_same_group_ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Cannot_edit_a_registration_to_be_pointing_to_the_same_database_as" +
                        "_another_registration_in_the_same_group_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Connect_To__Server___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Connect_To__Server___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Database__Information___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Database__Information___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Database_s__Already_Registered {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Database_s__Already_Registered", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Delete_Registration {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Delete_Registration", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_E_xecute_Here {
            get {
                return ResourceManager.GetString("DatabasesTreeView_E_xecute_Here", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Edi_t_Credential___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Edi_t_Credential___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Edit_Re_gistration___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Edit_Re_gistration___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Execute__On_Group___0__ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Execute__On_Group___0__", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Execute__On_This_Group {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Execute__On_This_Group", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Group_Not_Empty {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Group_Not_Empty", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_New_Group {
            get {
                return ResourceManager.GetString("DatabasesTreeView_New_Group", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_New_Group__0_ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_New_Group__0_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_One_or_more_selected_databases_were_already_registered_in_the_selected_group__These_have_not_been_added_again_ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_One_or_more_selected_databases_were_already_registered_in_the_sel" +
                        "ected_group__These_have_not_been_added_again_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Open__New_Editor___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Open__New_Editor___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_R_emove_Group___0__ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_R_emove_Group___0__", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_R_emove_This_Group {
            get {
                return ResourceManager.GetString("DatabasesTreeView_R_emove_This_Group", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Registration_Edit_Failed {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Registration_Edit_Failed", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Set_as__Default_Editor_Context {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Set_as__Default_Editor_Context", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Set_as_Editor__Context {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Set_as_Editor__Context", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_Take_Sna_pshot___ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_Take_Sna_pshot___", resourceCulture);
            }
        }
        
        public static string DatabasesTreeView_The_group__0__is_not_empty___are_you_sure_you_want_to_remove_it_ {
            get {
                return ResourceManager.GetString("DatabasesTreeView_The_group__0__is_not_empty___are_you_sure_you_want_to_remove_it_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_Cancel {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_Cancel", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_Choose_Credential {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_Choose_Credential", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_Credential_Not_Chosen {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_Credential_Not_Chosen", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_MultipleCredentialsForDatabase {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_MultipleCredentialsForDatabase", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_MultipleCredentialsForServer {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_MultipleCredentialsForServer", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_OK {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_OK", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_Please_choose_the_credential_to_use_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_Please_choose_the_credential_to_use_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_The_chosen_credential_will_be_used_for_all_access_to_this_server_during_this_session_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_The_chosen_credential_will_be_used_for_all_access" +
                        "_to_this_server_during_this_session_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialChooser_You_must_select_a_credential_to_use_for_the_registration_before_continuing_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialChooser_You_must_select_a_credential_to_use_for_the_regis" +
                        "tration_before_continuing_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_Cancel {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_Cancel", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_Edit_Credential {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_Edit_Credential", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_Integrated_Security {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_Integrated_Security", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_OK {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_OK", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_Password_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_Password_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_SQL_Server_Security {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_SQL_Server_Security", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewCredentialEditor_User_name_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewCredentialEditor_User_name_", resourceCulture);
            }
        }
        
        public static string DatabasesTreeViewSynchroniser__0___1_ {
            get {
                return ResourceManager.GetString("DatabasesTreeViewSynchroniser__0___1_", resourceCulture);
            }
        }
        
        public static string DateModified {
            get {
                return ResourceManager.GetString("DateModified", resourceCulture);
            }
        }
        
        public static string DocxPressMetabase {
            get {
                return ResourceManager.GetString("DocxPressMetabase", resourceCulture);
            }
        }
        
        public static string DontSaveSensitive {
            get {
                return ResourceManager.GetString("DontSaveSensitive", resourceCulture);
            }
        }
        
        public static string DotDotDot {
            get {
                return ResourceManager.GetString("DotDotDot", resourceCulture);
            }
        }
        
        public static string Drive {
            get {
                return ResourceManager.GetString("Drive", resourceCulture);
            }
        }
        
        public static string Editor_None_Selected {
            get {
                return ResourceManager.GetString("Editor_None_Selected", resourceCulture);
            }
        }
        
        public static string EncryptAllWithPassword {
            get {
                return ResourceManager.GetString("EncryptAllWithPassword", resourceCulture);
            }
        }
        
        public static string EncryptAllWithUserKey {
            get {
                return ResourceManager.GetString("EncryptAllWithUserKey", resourceCulture);
            }
        }
        
        public static string EncryptSensitiveWithPassword {
            get {
                return ResourceManager.GetString("EncryptSensitiveWithPassword", resourceCulture);
            }
        }
        
        public static string EncryptSensitiveWithUserKey {
            get {
                return ResourceManager.GetString("EncryptSensitiveWithUserKey", resourceCulture);
            }
        }
        
        public static string EnterThePassword {
            get {
                return ResourceManager.GetString("EnterThePassword", resourceCulture);
            }
        }
        
        public static string EnterThePath {
            get {
                return ResourceManager.GetString("EnterThePath", resourceCulture);
            }
        }
        
        public static string EnterTheUrlForTheWebService {
            get {
                return ResourceManager.GetString("EnterTheUrlForTheWebService", resourceCulture);
            }
        }
        
        public static string EnterTheUserName {
            get {
                return ResourceManager.GetString("EnterTheUserName", resourceCulture);
            }
        }
        
        public static string Error {
            get {
                return ResourceManager.GetString("Error", resourceCulture);
            }
        }
        
        public static string File {
            get {
                return ResourceManager.GetString("File", resourceCulture);
            }
        }
        
        public static string FileSystem {
            get {
                return ResourceManager.GetString("FileSystem", resourceCulture);
            }
        }
        
        public static string Folder {
            get {
                return ResourceManager.GetString("Folder", resourceCulture);
            }
        }
        
        public static string FolderInlineHeader {
            get {
                return ResourceManager.GetString("FolderInlineHeader", resourceCulture);
            }
        }
        
        public static string Full {
            get {
                return ResourceManager.GetString("Full", resourceCulture);
            }
        }
        
        public static string Global_Cancel {
            get {
                return ResourceManager.GetString("Global_Cancel", resourceCulture);
            }
        }
        
        public static string Global_Connect {
            get {
                return ResourceManager.GetString("Global_Connect", resourceCulture);
            }
        }
        
        public static string Global_ConnectToDatabase {
            get {
                return ResourceManager.GetString("Global_ConnectToDatabase", resourceCulture);
            }
        }
        
        public static string Global_Database {
            get {
                return ResourceManager.GetString("Global_Database", resourceCulture);
            }
        }
        
        public static string Global_FindLocalServers {
            get {
                return ResourceManager.GetString("Global_FindLocalServers", resourceCulture);
            }
        }
        
        public static string Global_IntegratedSecurity {
            get {
                return ResourceManager.GetString("Global_IntegratedSecurity", resourceCulture);
            }
        }
        
        public static string Global_OK {
            get {
                return ResourceManager.GetString("Global_OK", resourceCulture);
            }
        }
        
        public static string Global_Password {
            get {
                return ResourceManager.GetString("Global_Password", resourceCulture);
            }
        }
        
        public static string Global_SqlServer {
            get {
                return ResourceManager.GetString("Global_SqlServer", resourceCulture);
            }
        }
        
        public static string Global_SqlServerSecurity {
            get {
                return ResourceManager.GetString("Global_SqlServerSecurity", resourceCulture);
            }
        }
        
        public static string Global_UserName {
            get {
                return ResourceManager.GetString("Global_UserName", resourceCulture);
            }
        }
        
        public static string GridViewerControl_ColumnX {
            get {
                return ResourceManager.GetString("GridViewerControl_ColumnX", resourceCulture);
            }
        }
        
        public static string GridViewerControl_MatchNotFound {
            get {
                return ResourceManager.GetString("GridViewerControl_MatchNotFound", resourceCulture);
            }
        }
        
        public static string GridViewerControl_NETType {
            get {
                return ResourceManager.GetString("GridViewerControl_NETType", resourceCulture);
            }
        }
        
        public static string GridViewerControl_SQLType {
            get {
                return ResourceManager.GetString("GridViewerControl_SQLType", resourceCulture);
            }
        }
        
        public static string GridViewerControl_TheMatchWasNotFound {
            get {
                return ResourceManager.GetString("GridViewerControl_TheMatchWasNotFound", resourceCulture);
            }
        }
        
        public static string GridViewerControl_TypeNotFound {
            get {
                return ResourceManager.GetString("GridViewerControl_TypeNotFound", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Find {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Find", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Find_ {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Find_", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Find_In_Results {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Find_In_Results", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Match_Case {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Match_Case", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Match_Options {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Match_Options", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Normal {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Normal", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Regular_Expression {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Regular_Expression", resourceCulture);
            }
        }
        
        public static string GridViewerFindWindow_Search_Type {
            get {
                return ResourceManager.GetString("GridViewerFindWindow_Search_Type", resourceCulture);
            }
        }
        
        public static string GroupsNode_Groups {
            get {
                return ResourceManager.GetString("GroupsNode_Groups", resourceCulture);
            }
        }
        
        public static string GrowthSize {
            get {
                return ResourceManager.GetString("GrowthSize", resourceCulture);
            }
        }
        
        public static string ListOfFileSystemObjectEditor__0__package_s__ {
            get {
                return ResourceManager.GetString("ListOfFileSystemObjectEditor__0__package_s__", resourceCulture);
            }
        }
        
        public static string ListOfFileSystemObjectEditor_All_selected_packages_must_be_for_the_correct_server_version_ {
            get {
                return ResourceManager.GetString("ListOfFileSystemObjectEditor_All_selected_packages_must_be_for_the_correct_server_v" +
                        "ersion_", resourceCulture);
            }
        }
        
        public static string ListOfFileSystemObjectEditor_At_least_one_package_must_be_selected_ {
            get {
                return ResourceManager.GetString("ListOfFileSystemObjectEditor_At_least_one_package_must_be_selected_", resourceCulture);
            }
        }
        
        public static string LoadingDotDotDot {
            get {
                return ResourceManager.GetString("LoadingDotDotDot", resourceCulture);
            }
        }
        
        public static string Megabytes {
            get {
                return ResourceManager.GetString("Megabytes", resourceCulture);
            }
        }
        
        public static string Next {
            get {
                return ResourceManager.GetString("Next", resourceCulture);
            }
        }
        
        public static string No {
            get {
                return ResourceManager.GetString("No", resourceCulture);
            }
        }
        
        public static string NumberOfItemsSelected {
            get {
                return ResourceManager.GetString("NumberOfItemsSelected", resourceCulture);
            }
        }
        
        public static string Ok {
            get {
                return ResourceManager.GetString("Ok", resourceCulture);
            }
        }
        
        public static string Package {
            get {
                return ResourceManager.GetString("Package", resourceCulture);
            }
        }
        
        public static string PackageFileConfiguration {
            get {
                return ResourceManager.GetString("PackageFileConfiguration", resourceCulture);
            }
        }
        
        public static string PackageLocation {
            get {
                return ResourceManager.GetString("PackageLocation", resourceCulture);
            }
        }
        
        public static string PackageParameters {
            get {
                return ResourceManager.GetString("PackageParameters", resourceCulture);
            }
        }
        
        public static string PackagePasswordAndVersionValidationMessage {
            get {
                return ResourceManager.GetString("PackagePasswordAndVersionValidationMessage", resourceCulture);
            }
        }
        
        public static string PackagePasswords {
            get {
                return ResourceManager.GetString("PackagePasswords", resourceCulture);
            }
        }
        
        public static string PackageVersion {
            get {
                return ResourceManager.GetString("PackageVersion", resourceCulture);
            }
        }
        
        public static string ParameterSelector_Parameter {
            get {
                return ResourceManager.GetString("ParameterSelector_Parameter", resourceCulture);
            }
        }
        
        public static string ParameterSelectorViewModel_Load_Loading___ {
            get {
                return ResourceManager.GetString("ParameterSelectorViewModel_Load_Loading___", resourceCulture);
            }
        }
        
        public static string ParameterSelectorViewModel_ParameterSelectorViewModel_There_are_no_parameters_defined__You_must_define_some_parameters_before_you_can_select_one_ {
            get {
                return ResourceManager.GetString("ParameterSelectorViewModel_ParameterSelectorViewModel_There_are_no_parameters_define" +
                        "d__You_must_define_some_parameters_before_you_can_select_one_", resourceCulture);
            }
        }
        
        public static string ParameterSelectorViewModel_ValidateSelection_Validating_selection___ {
            get {
                return ResourceManager.GetString("ParameterSelectorViewModel_ValidateSelection_Validating_selection___", resourceCulture);
            }
        }
        
        public static string ParameterSelectorViewModel_ValidateSelectionTask_Invalid_selection_ {
            get {
                return ResourceManager.GetString("ParameterSelectorViewModel_ValidateSelectionTask_Invalid_selection_", resourceCulture);
            }
        }
        
        public static string Password {
            get {
                return ResourceManager.GetString("Password", resourceCulture);
            }
        }
        
        public static string PasswordInlineHeader {
            get {
                return ResourceManager.GetString("PasswordInlineHeader", resourceCulture);
            }
        }
        
        public static string PleaseProvidePackagePasswords {
            get {
                return ResourceManager.GetString("PleaseProvidePackagePasswords", resourceCulture);
            }
        }
        
        public static string PleaseProvideTheFollowingOptionsToCreateTheBIxPressDatabase {
            get {
                return ResourceManager.GetString("PleaseProvideTheFollowingOptionsToCreateTheBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string ProjectParameters {
            get {
                return ResourceManager.GetString("ProjectParameters", resourceCulture);
            }
        }
        
        public static string ProtectionLevel {
            get {
                return ResourceManager.GetString("ProtectionLevel", resourceCulture);
            }
        }
        
        public static string RecoveryModel {
            get {
                return ResourceManager.GetString("RecoveryModel", resourceCulture);
            }
        }
        
        public static string SelectAFolderOfSsrsItems {
            get {
                return ResourceManager.GetString("SelectAFolderOfSsrsItems", resourceCulture);
            }
        }
        
        public static string SelectBIxPressDatabaseLocation {
            get {
                return ResourceManager.GetString("SelectBIxPressDatabaseLocation", resourceCulture);
            }
        }
        
        public static string SelectPackages {
            get {
                return ResourceManager.GetString("SelectPackages", resourceCulture);
            }
        }
        
        public static string SelectPackageVersion {
            get {
                return ResourceManager.GetString("SelectPackageVersion", resourceCulture);
            }
        }
        
        public static string SelectSsisPackagesDialogWrapper_Invalid_package_version {
            get {
                return ResourceManager.GetString("SelectSsisPackagesDialogWrapper_Invalid_package_version", resourceCulture);
            }
        }
        
        public static string SelectSsisPackagesDialogWrapper_No_packages_selected_ {
            get {
                return ResourceManager.GetString("SelectSsisPackagesDialogWrapper_No_packages_selected_", resourceCulture);
            }
        }
        
        public static string SelectSsisPackagesDialogWrapper_Please_select_at_least_one_package_to_compare_ {
            get {
                return ResourceManager.GetString("SelectSsisPackagesDialogWrapper_Please_select_at_least_one_package_to_compare_", resourceCulture);
            }
        }
        
        public static string SelectSsisPackagesDialogWrapper_Please_select_only_packages_that_are_created_with_correct_version {
            get {
                return ResourceManager.GetString("SelectSsisPackagesDialogWrapper_Please_select_only_packages_that_are_created_with_co" +
                        "rrect_version", resourceCulture);
            }
        }
        
        public static string SelectSsisPackagesDialogWrapper_Select_packages {
            get {
                return ResourceManager.GetString("SelectSsisPackagesDialogWrapper_Select_packages", resourceCulture);
            }
        }
        
        public static string SelectSsisVersion {
            get {
                return ResourceManager.GetString("SelectSsisVersion", resourceCulture);
            }
        }
        
        public static string SelectSsrsItem {
            get {
                return ResourceManager.GetString("SelectSsrsItem", resourceCulture);
            }
        }
        
        public static string Server {
            get {
                return ResourceManager.GetString("Server", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_FindLocalSqlInstances {
            get {
                return ResourceManager.GetString("ServerLocationEditor_FindLocalSqlInstances", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_IntegratedSecurity {
            get {
                return ResourceManager.GetString("ServerLocationEditor_IntegratedSecurity", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_Password {
            get {
                return ResourceManager.GetString("ServerLocationEditor_Password", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_SecurityMode {
            get {
                return ResourceManager.GetString("ServerLocationEditor_SecurityMode", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_ServerName {
            get {
                return ResourceManager.GetString("ServerLocationEditor_ServerName", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_SqlServerSecurity {
            get {
                return ResourceManager.GetString("ServerLocationEditor_SqlServerSecurity", resourceCulture);
            }
        }
        
        public static string ServerLocationEditor_Username {
            get {
                return ResourceManager.GetString("ServerLocationEditor_Username", resourceCulture);
            }
        }
        
        public static string ServerLocationEditorViewModel_Could_not_connect_to_the_server___0_____1_ {
            get {
                return ResourceManager.GetString("ServerLocationEditorViewModel_Could_not_connect_to_the_server___0_____1_", resourceCulture);
            }
        }
        
        public static string ServerLocationEditorViewModel_No_server_was_selected__Please_select_or_enter_the_name_of_a_server_ {
            get {
                return ResourceManager.GetString("ServerLocationEditorViewModel_No_server_was_selected__Please_select_or_enter_the_na" +
                        "me_of_a_server_", resourceCulture);
            }
        }
        
        public static string ServerLocationEditorViewModel_No_user_name_was_entered__Please_either_connect_with_integrated_security_or_enter_a_user_name_ {
            get {
                return ResourceManager.GetString("ServerLocationEditorViewModel_No_user_name_was_entered__Please_either_connect_with_i" +
                        "ntegrated_security_or_enter_a_user_name_", resourceCulture);
            }
        }
        
        public static string ServersNode_Servers {
            get {
                return ResourceManager.GetString("ServersNode_Servers", resourceCulture);
            }
        }
        
        public static string ServerStorage {
            get {
                return ResourceManager.GetString("ServerStorage", resourceCulture);
            }
        }
        
        public static string Simple {
            get {
                return ResourceManager.GetString("Simple", resourceCulture);
            }
        }
        
        public static string Size {
            get {
                return ResourceManager.GetString("Size", resourceCulture);
            }
        }
        
        public static string Sql2000 {
            get {
                return ResourceManager.GetString("Sql2000", resourceCulture);
            }
        }
        
        public static string Sql2005 {
            get {
                return ResourceManager.GetString("Sql2005", resourceCulture);
            }
        }
        
        public static string Sql2008 {
            get {
                return ResourceManager.GetString("Sql2008", resourceCulture);
            }
        }
        
        public static string Sql2012 {
            get {
                return ResourceManager.GetString("Sql2012", resourceCulture);
            }
        }
        
        public static string Sql2014 {
            get {
                return ResourceManager.GetString("Sql2014", resourceCulture);
            }
        }
        
        public static string Sql2016 {
            get {
                return ResourceManager.GetString("Sql2016", resourceCulture);
            }
        }
        
        public static string SqlHighlighterDialog_Ok {
            get {
                return ResourceManager.GetString("SqlHighlighterDialog_Ok", resourceCulture);
            }
        }
        
        public static string SqlPackageCatalog {
            get {
                return ResourceManager.GetString("SqlPackageCatalog", resourceCulture);
            }
        }
        
        public static string SqlPackageStore {
            get {
                return ResourceManager.GetString("SqlPackageStore", resourceCulture);
            }
        }
        
        public static string SqlServer {
            get {
                return ResourceManager.GetString("SqlServer", resourceCulture);
            }
        }
        
        public static string SqlServerInstance {
            get {
                return ResourceManager.GetString("SqlServerInstance", resourceCulture);
            }
        }
        
        public static string SqlServerLocationEditor_SQL_Server_source {
            get {
                return ResourceManager.GetString("SqlServerLocationEditor_SQL_Server_source", resourceCulture);
            }
        }
        
        public static string SqlServerLocationEditorViewModel_Could_not_load_items {
            get {
                return ResourceManager.GetString("SqlServerLocationEditorViewModel_Could_not_load_items", resourceCulture);
            }
        }
        
        public static string SqlServerLocationEditorViewModel_No__0__was_selected__Please_choose_a__0__ {
            get {
                return ResourceManager.GetString("SqlServerLocationEditorViewModel_No__0__was_selected__Please_choose_a__0__", resourceCulture);
            }
        }
        
        public static string SqlServerLocationEditorViewModel_No_server_selected {
            get {
                return ResourceManager.GetString("SqlServerLocationEditorViewModel_No_server_selected", resourceCulture);
            }
        }
        
        public static string SqlServerLocationEditorViewModel_Please_select_a_server_before_selecting_a__0__ {
            get {
                return ResourceManager.GetString("SqlServerLocationEditorViewModel_Please_select_a_server_before_selecting_a__0__", resourceCulture);
            }
        }
        
        public static string Ssis2000 {
            get {
                return ResourceManager.GetString("Ssis2000", resourceCulture);
            }
        }
        
        public static string Ssis2005 {
            get {
                return ResourceManager.GetString("Ssis2005", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_Could_not_find_the_option__Packages__ {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_Could_not_find_the_option__Packages__", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_No_packages_were_selected_to_compare_ {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_No_packages_were_selected_to_compare_", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2005_provider_ {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2005_prov" +
                        "ider_", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_Packages {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_Packages", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configuring_filtering_ {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configurin" +
                        "g_filtering_", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_Source {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_Source", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_SSIS_2005 {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_SSIS_2005", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_The_package_s__to_compare_ {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_The_package_s__to_compare_", resourceCulture);
            }
        }
        
        public static string SSIS2005CarbonProviderEntry_The_package_s__to_load_ {
            get {
                return ResourceManager.GetString("SSIS2005CarbonProviderEntry_The_package_s__to_load_", resourceCulture);
            }
        }
        
        public static string Ssis2008 {
            get {
                return ResourceManager.GetString("Ssis2008", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_Could_not_find_the_option__Packages__ {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_Could_not_find_the_option__Packages__", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_No_packages_were_selected_to_compare_ {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_No_packages_were_selected_to_compare_", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2008_provider_ {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2008_prov" +
                        "ider_", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_Packages {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_Packages", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configuring_filtering_ {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configurin" +
                        "g_filtering_", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_Source {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_Source", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_SSIS_2008 {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_SSIS_2008", resourceCulture);
            }
        }
        
        public static string SSIS2008CarbonProviderEntry_The_package_s__to_load_ {
            get {
                return ResourceManager.GetString("SSIS2008CarbonProviderEntry_The_package_s__to_load_", resourceCulture);
            }
        }
        
        public static string Ssis2012 {
            get {
                return ResourceManager.GetString("Ssis2012", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_Could_not_find_the_option__Packages__ {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_Could_not_find_the_option__Packages__", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_No_packages_were_selected_to_compare_ {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_No_packages_were_selected_to_compare_", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2012_provider_ {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2012_prov" +
                        "ider_", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_Packages {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_Packages", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configuring_filtering_ {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configurin" +
                        "g_filtering_", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_Source {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_Source", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_SSIS_2012 {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_SSIS_2012", resourceCulture);
            }
        }
        
        public static string SSIS2012CarbonProviderEntry_The_package_s__to_load_ {
            get {
                return ResourceManager.GetString("SSIS2012CarbonProviderEntry_The_package_s__to_load_", resourceCulture);
            }
        }
        
        public static string Ssis2012SourceProvider_The_connection_string_was_not_valid_ {
            get {
                return ResourceManager.GetString("Ssis2012SourceProvider_The_connection_string_was_not_valid_", resourceCulture);
            }
        }
        
        public static string Ssis2014 {
            get {
                return ResourceManager.GetString("Ssis2014", resourceCulture);
            }
        }
        
        public static string Ssis2016 {
            get {
                return ResourceManager.GetString("Ssis2016", resourceCulture);
            }
        }
        
        public static string Ssis2017 {
            get {
                return ResourceManager.GetString("Ssis2017", resourceCulture);
            }
        }
        
        public static string SsisCatalog {
            get {
                return ResourceManager.GetString("SsisCatalog", resourceCulture);
            }
        }
        
        public static string SsisCatalogFile {
            get {
                return ResourceManager.GetString("SsisCatalogFile", resourceCulture);
            }
        }
        
        public static string SsisCatalogFolder {
            get {
                return ResourceManager.GetString("SsisCatalogFolder", resourceCulture);
            }
        }
        
        public static string SsisCatalogProject {
            get {
                return ResourceManager.GetString("SsisCatalogProject", resourceCulture);
            }
        }
        
        public static string SsisCatalogWrapper_The_folder___0___was_not_found_for_catalog___1___ {
            get {
                return ResourceManager.GetString("SsisCatalogWrapper_The_folder___0___was_not_found_for_catalog___1___", resourceCulture);
            }
        }
        
        public static string SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folder___2____server___3___ {
            get {
                return ResourceManager.GetString("SsisCatalogWrapper_The_package___0___could_not_be_found_within_project___1____folde" +
                        "r___2____server___3___", resourceCulture);
            }
        }
        
        public static string SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server___2___ {
            get {
                return ResourceManager.GetString("SsisCatalogWrapper_The_project___0___could_not_be_found_in_folder___1___on_server__" +
                        "_2___", resourceCulture);
            }
        }
        
        public static string SsisCatalogWrapper_There_weren_t_any_SSIS_Catalogs_found_for_the_server___0__ {
            get {
                return ResourceManager.GetString("SsisCatalogWrapper_There_weren_t_any_SSIS_Catalogs_found_for_the_server___0__", resourceCulture);
            }
        }
        
        public static string SsisProject {
            get {
                return ResourceManager.GetString("SsisProject", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_catalog___0_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_catalog___0_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_folder___0_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_folder___0_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_package___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_package___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_package_store___0_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_package_store___0_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_project___0_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_project___0_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_solution___0_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_solution___0_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_sources___ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_sources___", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_SQL_Server___0_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_SQL_Server___0_____", resourceCulture);
            }
        }
        
        public static string SsisReader_Reading_template___0_____1__of__2_____ {
            get {
                return ResourceManager.GetString("SsisReader_Reading_template___0_____1__of__2_____", resourceCulture);
            }
        }
        
        public static string SsisReader_The_package_could_not_be_loaded_because_the_package_password_was_incorrect_ {
            get {
                return ResourceManager.GetString("SsisReader_The_package_could_not_be_loaded_because_the_package_password_was_incorrect" +
                        "_", resourceCulture);
            }
        }
        
        public static string SsisReader_VariableFormat {
            get {
                return ResourceManager.GetString("SsisReader_VariableFormat", resourceCulture);
            }
        }
        
        public static string SsisSolution {
            get {
                return ResourceManager.GetString("SsisSolution", resourceCulture);
            }
        }
        
        public static string StoreDatabaseLogInDifferentDirectory {
            get {
                return ResourceManager.GetString("StoreDatabaseLogInDifferentDirectory", resourceCulture);
            }
        }
        
        public static string The_provider_invariant_name_must_be_specified__e_g__System_Data_SqlClient {
            get {
                return ResourceManager.GetString("The_provider_invariant_name_must_be_specified__e_g__System_Data_SqlClient", resourceCulture);
            }
        }
        
        public static string TheBIxPressDatabaseHasSuccessfullyBeenCreated {
            get {
                return ResourceManager.GetString("TheBIxPressDatabaseHasSuccessfullyBeenCreated", resourceCulture);
            }
        }
        
        public static string TheBIxPressDatabaseHasSuccessfullyBeenUpdated {
            get {
                return ResourceManager.GetString("TheBIxPressDatabaseHasSuccessfullyBeenUpdated", resourceCulture);
            }
        }
        
        public static string TheFollowingObjectsAreMissingFromBIxPressDatabase {
            get {
                return ResourceManager.GetString("TheFollowingObjectsAreMissingFromBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string TheFollowingStatementsWillBeUsedToCreateBIxPressDatabaseXXX {
            get {
                return ResourceManager.GetString("TheFollowingStatementsWillBeUsedToCreateBIxPressDatabaseXXX", resourceCulture);
            }
        }
        
        public static string TheFollowingUpdatesWillBeMadeToBIxPressDatabase {
            get {
                return ResourceManager.GetString("TheFollowingUpdatesWillBeMadeToBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string ThereWasAnErrorEncounteredWhileUpdatingBIxPressDatabase {
            get {
                return ResourceManager.GetString("ThereWasAnErrorEncounteredWhileUpdatingBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string TheWebServiceCouldNotBeValidated {
            get {
                return ResourceManager.GetString("TheWebServiceCouldNotBeValidated", resourceCulture);
            }
        }
        
        public static string TheWebServiceIsValid {
            get {
                return ResourceManager.GetString("TheWebServiceIsValid", resourceCulture);
            }
        }
        
        public static string TheWebServiceValidationWasSuccessful {
            get {
                return ResourceManager.GetString("TheWebServiceValidationWasSuccessful", resourceCulture);
            }
        }
        
        public static string Type {
            get {
                return ResourceManager.GetString("Type", resourceCulture);
            }
        }
        
        public static string Unknown {
            get {
                return ResourceManager.GetString("Unknown", resourceCulture);
            }
        }
        
        public static string UnknownDueToPasswordEncryption {
            get {
                return ResourceManager.GetString("UnknownDueToPasswordEncryption", resourceCulture);
            }
        }
        
        public static string UpdateBIxPressDatabase {
            get {
                return ResourceManager.GetString("UpdateBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string UpdatingBIxPressDatabase {
            get {
                return ResourceManager.GetString("UpdatingBIxPressDatabase", resourceCulture);
            }
        }
        
        public static string UserName {
            get {
                return ResourceManager.GetString("UserName", resourceCulture);
            }
        }
        
        public static string UserNameInlineHeader {
            get {
                return ResourceManager.GetString("UserNameInlineHeader", resourceCulture);
            }
        }
        
        public static string UseSamePasswordForAllPackages {
            get {
                return ResourceManager.GetString("UseSamePasswordForAllPackages", resourceCulture);
            }
        }
        
        public static string ValidateWebService {
            get {
                return ResourceManager.GetString("ValidateWebService", resourceCulture);
            }
        }
        
        public static string ValidatingWebServiceDotDotDot {
            get {
                return ResourceManager.GetString("ValidatingWebServiceDotDotDot", resourceCulture);
            }
        }
        
        public static string WebServiceInlineHeader {
            get {
                return ResourceManager.GetString("WebServiceInlineHeader", resourceCulture);
            }
        }
        
        public static string WindowsAuthentication {
            get {
                return ResourceManager.GetString("WindowsAuthentication", resourceCulture);
            }
        }
        
        public static string Yes {
            get {
                return ResourceManager.GetString("Yes", resourceCulture);
            }
        }
        
        public static string SsisSourceSelector_SSIS_Source_Selector {
            get {
                return ResourceManager.GetString("SsisSourceSelector_SSIS_Source_Selector", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_AllItemsFilter {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_AllItemsFilter", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Catalog {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Catalog", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Connection_not_specified {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Connection_not_specified", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_No_catalog_selected {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_No_catalog_selected", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_No_item_specified {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_No_item_specified", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Please_choose_a_location_ {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Please_choose_a_location_", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Please_select_a_catalog_ {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Please_select_a_catalog_", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Please_specify_a_server_connection_ {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Please_specify_a_server_connection_", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Select_SSIS_File {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Select_SSIS_File", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Select_SSIS_Folder {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Select_SSIS_Folder", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_Validation_failed {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_Validation_failed", resourceCulture);
            }
        }
        
        public static string SsisSourceSelectorViewModel_While_checking_package___0_____1_ {
            get {
                return ResourceManager.GetString("SsisSourceSelectorViewModel_While_checking_package___0_____1_", resourceCulture);
            }
        }
    }
}

#pragma warning restore 1591
