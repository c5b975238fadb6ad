namespace GarbeNix.LegiTest.Core.Properties {
    public partial class Strings {
        
        public static string ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_within_fixed_tolerance___2___of__1_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_within_fixed_tolerance___2___of__1_", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_within_percentage_tolerance___2___of__1_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_wi" +
                        "thin_percentage_tolerance___2___of__1_", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_CreateStatements_Within_Fixed_Tolerance {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Within_Fixed_Tolerance", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_CreateStatements_Within_Percentage_Tolerance {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Within_Percentage_Tolerance", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_DefaultName_Scalar_Comparison {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_DefaultName_Scalar_Comparison", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_EmittedAssertValues_Scalar_value {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_EmittedAssertValues_Scalar_value", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_Cannot_use_an_equality_type_of___0___with_a_comparison_type_of___1__ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_Cannot_use_an_equality_type_of___0___with_a_" +
                        "comparison_type_of___1__", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_ty" +
                        "pe___1__", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1_____2_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_ty" +
                        "pe___1_____2_", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_c" +
                        "ompare", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare_against {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_c" +
                        "ompare_against", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_Resource_for_the_value_to_compare_against_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_Resource_for_the_value_to_compare_against_no" +
                        "t_created_by_any_previous_test_actions", resourceCulture);
            }
        }
        
        public static string ScalarComparisonAssertion_ValidateParameters_Resource_for_the_value_to_compare_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_ValidateParameters_Resource_for_the_value_to_compare_not_create" +
                        "d_by_any_previous_test_actions", resourceCulture);
            }
        }
        
        public static string SelectedColumnsHeader {
            get {
                return ResourceManager.GetString("SelectedColumnsHeader", resourceCulture);
            }
        }
        
        public static string SelectedElement {
            get {
                return ResourceManager.GetString("SelectedElement", resourceCulture);
            }
        }
        
        public static string SelectLeftGrid {
            get {
                return ResourceManager.GetString("SelectLeftGrid", resourceCulture);
            }
        }
        
        public static string SelectRightGrid {
            get {
                return ResourceManager.GetString("SelectRightGrid", resourceCulture);
            }
        }
        
        public static string ServerPublishTarget_ToString_LegiTest_Server___0_ {
            get {
                return ResourceManager.GetString("ServerPublishTarget_ToString_LegiTest_Server___0_", resourceCulture);
            }
        }
        
        public static string SqlColumnMappingPair_GetColumnName_Column__0_ {
            get {
                return ResourceManager.GetString("SqlColumnMappingPair_GetColumnName_Column__0_", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_LoadPages_Left_Data_Set {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_LoadPages_Left_Data_Set", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_LoadPages_Mappings_and_Keys {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_LoadPages_Mappings_and_Keys", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_LoadPages_Right_Data_Set {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_LoadPages_Right_Data_Set", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_left_data_set {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_left_data_s" +
                        "et", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_right_data_set {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_right_data_" +
                        "set", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_LoadPages_Specify_the_mapping_style_for_columns_as_well_as_the_key_columns {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_LoadPages_Specify_the_mapping_style_for_columns_as_well_as_the_" +
                        "key_columns", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControl_SqlTestSuiteWizardControl_SQL_Test_Wizard {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControl_SqlTestSuiteWizardControl_SQL_Test_Wizard", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Connection_string_not_valid {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Connection_string_not_valid", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_loading_columns {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_loading_columns", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_No_existing_connection_selected {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_No_existing_connection_selected", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_No_key_columns_selected {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_No_key_columns_selected", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_connection_string {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_connection_string", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_provider_name {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_provider_name", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_query {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Please_enter_a_valid_query", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Please_select_an_existing_connection {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Please_select_an_existing_connection", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Please_select_at_least_one_key_column_in_order_to_be_able_to_match_the_left_and_right_side_rows {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Please_select_at_least_one_key_column_in_order" +
                        "_to_be_able_to_match_the_left_and_right_side_rows", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Provider_not_valid {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Provider_not_valid", resourceCulture);
            }
        }
        
        public static string SqlTestSuiteWizardControlViewModel_Commit_Query_not_valid {
            get {
                return ResourceManager.GetString("SqlTestSuiteWizardControlViewModel_Commit_Query_not_valid", resourceCulture);
            }
        }
        
        public static string StoreGridFromQueryAction_Expected_a_result_set_collection_with_at_least__0__result_sets_ {
            get {
                return ResourceManager.GetString("StoreGridFromQueryAction_Expected_a_result_set_collection_with_at_least__0__result_sets_" +
                        "", resourceCulture);
            }
        }
        
        public static string TableRowCountActionEditorViewModel_SelectConnectionAsset_No_assets_available_ {
            get {
                return ResourceManager.GetString("TableRowCountActionEditorViewModel_SelectConnectionAsset_No_assets_available_", resourceCulture);
            }
        }
        
        public static string TableRowCountActionEditorViewModel_SelectConnectionAsset_the_connection {
            get {
                return ResourceManager.GetString("TableRowCountActionEditorViewModel_SelectConnectionAsset_the_connection", resourceCulture);
            }
        }
        
        public static string TableRowCountActionEditorViewModel_SelectConnectionAsset_There_are_no_connection_assets_available_for_selection_ {
            get {
                return ResourceManager.GetString("TableRowCountActionEditorViewModel_SelectConnectionAsset_There_are_no_connection_assets_a" +
                        "vailable_for_selection_", resourceCulture);
            }
        }
        
        public static string Test_ComponentTypeName_Test {
            get {
                return ResourceManager.GetString("Test_ComponentTypeName_Test", resourceCulture);
            }
        }
        
        public static string Test_GetFriendlyTypeName_Type_unavailable {
            get {
                return ResourceManager.GetString("Test_GetFriendlyTypeName_Type_unavailable", resourceCulture);
            }
        }
        
        public static string Test_Revalidate_Data_driven_testing_is_enabled_but_no_column_metadata_is_available {
            get {
                return ResourceManager.GetString("Test_Revalidate_Data_driven_testing_is_enabled_but_no_column_metadata_is_available", resourceCulture);
            }
        }
        
        public static string Test_Revalidate_Data_driven_testing_is_enabled_but_the_query_has_changed_and_needs_be_executed_to_update_metadata_ {
            get {
                return ResourceManager.GetString("Test_Revalidate_Data_driven_testing_is_enabled_but_the_query_has_changed_and_needs_be_exec" +
                        "uted_to_update_metadata_", resourceCulture);
            }
        }
        
        public static string Test_Revalidate_Some_child_elements_are_not_valid {
            get {
                return ResourceManager.GetString("Test_Revalidate_Some_child_elements_are_not_valid", resourceCulture);
            }
        }
        
        public static string Test_Revalidate_Test_name___0___is_not_valid {
            get {
                return ResourceManager.GetString("Test_Revalidate_Test_name___0___is_not_valid", resourceCulture);
            }
        }
        
        public static string TestAssertion_ComponentTypeName_Assertion {
            get {
                return ResourceManager.GetString("TestAssertion_ComponentTypeName_Assertion", resourceCulture);
            }
        }
        
        public static string TestAsset_ComponentTypeName_Asset {
            get {
                return ResourceManager.GetString("TestAsset_ComponentTypeName_Asset", resourceCulture);
            }
        }
        
        public static string TestAsset_Read_asset__0_ {
            get {
                return ResourceManager.GetString("TestAsset_Read_asset__0_", resourceCulture);
            }
        }
        
        public static string TestAsset_TestResource__0___1_ {
            get {
                return ResourceManager.GetString("TestAsset_TestResource__0___1_", resourceCulture);
            }
        }
        
        public static string TestExecutionTrack_ComponentTypeName_Execution_track {
            get {
                return ResourceManager.GetString("TestExecutionTrack_ComponentTypeName_Execution_track", resourceCulture);
            }
        }
        
        public static string TestExecutionTrack_OwningTest_Track__0_ {
            get {
                return ResourceManager.GetString("TestExecutionTrack_OwningTest_Track__0_", resourceCulture);
            }
        }
        
        public static string TestExecutionTrack_TestExecutionTrack_New_Track {
            get {
                return ResourceManager.GetString("TestExecutionTrack_TestExecutionTrack_New_Track", resourceCulture);
            }
        }
        
        public static string TestGroup_ComponentTypeName_Test_group {
            get {
                return ResourceManager.GetString("TestGroup_ComponentTypeName_Test_group", resourceCulture);
            }
        }
        
        public static string TestResourceExtensions_GetDescriptivePath_Data_driven_test_value {
            get {
                return ResourceManager.GetString("TestResourceExtensions_GetDescriptivePath_Data_driven_test_value", resourceCulture);
            }
        }
        
        public static string TestResourceOptionEditor_ShowEditor_Select_test_resource {
            get {
                return ResourceManager.GetString("TestResourceOptionEditor_ShowEditor_Select_test_resource", resourceCulture);
            }
        }
        
        public static string TestResources_FieldDeclaration_Test_resources_used_for_passing_resources_between_steps {
            get {
                return ResourceManager.GetString("TestResources_FieldDeclaration_Test_resources_used_for_passing_resources_between_steps", resourceCulture);
            }
        }
        
        public static string TestStateTracker_TestStateTracker_Could_not_connect_to_the_server__0__ {
            get {
                return ResourceManager.GetString("TestStateTracker_TestStateTracker_Could_not_connect_to_the_server__0__", resourceCulture);
            }
        }
        
        public static string TestStepAction_ComponentTypeName_Action {
            get {
                return ResourceManager.GetString("TestStepAction_ComponentTypeName_Action", resourceCulture);
            }
        }
        
        public static string TestStepAction_FromXElement_Could_not_parse__0__attribute_from__1__element {
            get {
                return ResourceManager.GetString("TestStepAction_FromXElement_Could_not_parse__0__attribute_from__1__element", resourceCulture);
            }
        }
        
        public static string TestStepAction_ValidateEnteredParameters_ResourceAlreadyCreated {
            get {
                return ResourceManager.GetString("TestStepAction_ValidateEnteredParameters_ResourceAlreadyCreated", resourceCulture);
            }
        }
        
        public static string TestSuite_ComponentTypeName_Test_suite {
            get {
                return ResourceManager.GetString("TestSuite_ComponentTypeName_Test_suite", resourceCulture);
            }
        }
        
        public static string TestSuite_CreateAssetQuickFix_Asset_is_only_used_by__1____0__ {
            get {
                return ResourceManager.GetString("TestSuite_CreateAssetQuickFix_Asset_is_only_used_by__1____0__", resourceCulture);
            }
        }
        
        public static string TestSuite_CreateAssetQuickFix_Move_asset_definition_to__1____0__ {
            get {
                return ResourceManager.GetString("TestSuite_CreateAssetQuickFix_Move_asset_definition_to__1____0__", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__159_02 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__159_02", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__305 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__305", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__42 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__42", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__7 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__7", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_05_03_PM {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_05_03_PM", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_07_42_PM {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__7_15_2015_5_07_42_PM", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys__null {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys__null", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_Assembly {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_Assembly", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_BLumbergh {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_BLumbergh", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_d91ad7a2_738d_4b64_896a_e48b6a279afc {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_d91ad7a2_738d_4b64_896a_e48b6a279afc", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_Demo_Data_Testing_Assembly {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_Demo_Data_Testing_Assembly", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_Failed {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_Failed", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_http___wigitechcorp_workbenchserver_ {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_http___wigitechcorp_workbenchserver_", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_LegiTest_Failed {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_LegiTest_Failed", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_Microsoft_Windows_10 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_Microsoft_Windows_10", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_None {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_None", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_WC_DEV_BILL_002 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_WC_DEV_BILL_002", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedCustomKeys_WigitechCorp {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedCustomKeys_WigitechCorp", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_ReservedKeys__1_0_104_20214 {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_ReservedKeys__1_0_104_20214", resourceCulture);
            }
        }
        
        public static string TestSuiteCustomKey_Validate_Key_conflicts_with_reserved_filter_key___0__ {
            get {
                return ResourceManager.GetString("TestSuiteCustomKey_Validate_Key_conflicts_with_reserved_filter_key___0__", resourceCulture);
            }
        }
        
        public static string TestSuiteDesignerViewModel_ValidateServer_ {
            get {
                return ResourceManager.GetString("TestSuiteDesignerViewModel_ValidateServer_", resourceCulture);
            }
        }
        
        public static string TestSuiteDesignerViewModel_ValidateServer_Invalid_server_URL_entered_ {
            get {
                return ResourceManager.GetString("TestSuiteDesignerViewModel_ValidateServer_Invalid_server_URL_entered_", resourceCulture);
            }
        }
        
        public static string TestSuiteDesignerViewModel_ValidateServer_ValueCouldNotBeParsed {
            get {
                return ResourceManager.GetString("TestSuiteDesignerViewModel_ValidateServer_ValueCouldNotBeParsed", resourceCulture);
            }
        }
        
        public static string TestSuiteDesignerViewModel_ValidateServerTask_The_URL_entered_could_not_be_verified_as_a_LegiTest_server_instance_ {
            get {
                return ResourceManager.GetString("TestSuiteDesignerViewModel_ValidateServerTask_The_URL_entered_could_not_be_verified_as_a" +
                        "_LegiTest_server_instance_", resourceCulture);
            }
        }
        
        public static string TestSuiteParameter_Revalidate_Cannot_interpret_the_value___0___as_type___1__ {
            get {
                return ResourceManager.GetString("TestSuiteParameter_Revalidate_Cannot_interpret_the_value___0___as_type___1__", resourceCulture);
            }
        }
        
        public static string TestSuiteParameter_Revalidate_The_name___0___is_not_unique_in_the_set_of_parameters_ {
            get {
                return ResourceManager.GetString("TestSuiteParameter_Revalidate_The_name___0___is_not_unique_in_the_set_of_parameters_", resourceCulture);
            }
        }
        
        public static string TestSuiteParameterMapping_Revalidate_Could_not_find_the_parameter___0__ {
            get {
                return ResourceManager.GetString("TestSuiteParameterMapping_Revalidate_Could_not_find_the_parameter___0__", resourceCulture);
            }
        }
        
        public static string TestSuiteParameterMapping_Revalidate_Could_not_find_the_target_element_in_the_test_suite {
            get {
                return ResourceManager.GetString("TestSuiteParameterMapping_Revalidate_Could_not_find_the_target_element_in_the_test_suite", resourceCulture);
            }
        }
        
        public static string TestSuiteParameterMapping_Revalidate_More_than_one_mapping_exists_for_this_target_property {
            get {
                return ResourceManager.GetString("TestSuiteParameterMapping_Revalidate_More_than_one_mapping_exists_for_this_target_propert" +
                        "y", resourceCulture);
            }
        }
        
        public static string TestSuiteSupplementalNode_GetDescription_Viewing__1__for___0__ {
            get {
                return ResourceManager.GetString("TestSuiteSupplementalNode_GetDescription_Viewing__1__for___0__", resourceCulture);
            }
        }
        
        public static string TestSuiteVersioning {
            get {
                return ResourceManager.GetString("TestSuiteVersioning", resourceCulture);
            }
        }
        
        public static string TestSuiteVersioningDescription {
            get {
                return ResourceManager.GetString("TestSuiteVersioningDescription", resourceCulture);
            }
        }
        
        public static string TheParameterIsInvalid {
            get {
                return ResourceManager.GetString("TheParameterIsInvalid", resourceCulture);
            }
        }
        
        public static string TimingStartAction_InfoPrompt {
            get {
                return ResourceManager.GetString("TimingStartAction_InfoPrompt", resourceCulture);
            }
        }
        
        public static string TreatEmptyAsNull {
            get {
                return ResourceManager.GetString("TreatEmptyAsNull", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Assertions {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Assertions", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Assets {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Assets", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Execution {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Execution", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Group_level_test_setup {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Group_level_test_setup", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Group_level_test_teardown {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Group_level_test_teardown", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Group_setup {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Group_setup", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Group_teardown {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Group_teardown", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Setup {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Setup", resourceCulture);
            }
        }
        
        public static string TreeItem_TreeItem_Teardown {
            get {
                return ResourceManager.GetString("TreeItem_TreeItem_Teardown", resourceCulture);
            }
        }
        
        public static string TypeItem_GetDescription_TypeItemDescriptionFormat {
            get {
                return ResourceManager.GetString("TypeItem_GetDescription_TypeItemDescriptionFormat", resourceCulture);
            }
        }
        
        public static string UseSameTypeForAll {
            get {
                return ResourceManager.GetString("UseSameTypeForAll", resourceCulture);
            }
        }
        
        public static string ValidationColumnItemWrapper_ValidationColumnItemWrapper_Unnamed_Column {
            get {
                return ResourceManager.GetString("ValidationColumnItemWrapper_ValidationColumnItemWrapper_Unnamed_Column", resourceCulture);
            }
        }
        
        public static string ValidationManifestAsset_Validate_Manifest_not_defined {
            get {
                return ResourceManager.GetString("ValidationManifestAsset_Validate_Manifest_not_defined", resourceCulture);
            }
        }
        
        public static string ValidationManifestAsset_Validate_No_validation_columns_defined {
            get {
                return ResourceManager.GetString("ValidationManifestAsset_Validate_No_validation_columns_defined", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Aggregated {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Aggregated", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Aggregation_Type {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Aggregation_Type", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Column {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Column", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Comparer_Data {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Comparer_Data", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Comparison_Type {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Comparison_Type", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Comparison_Value {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Comparison_Value", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Grid_Asset {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Grid_Asset", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Is_Aggregated {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Is_Aggregated", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_New {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_New", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Remove {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Remove", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Select_Grid {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Select_Grid", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_SetTypedAsset_Validation_Manifest_Asset_Editor {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_SetTypedAsset_Validation_Manifest_Asset_Editor", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Tolerance {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Tolerance", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditor_Validation_Columns {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditor_Validation_Columns", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Invalid_comparison_value {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Invalid_comparison_value", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Invalid_tolerance_value {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Invalid_tolerance_value", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_a_comparison_type {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_a_comparison_" +
                        "type", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_a_grid_column {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_a_grid_column", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_an_aggregation_type {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditorViewModel_AddNewValidationColumn_Please_select_an_aggregatio" +
                        "n_type", resourceCulture);
            }
        }
        
        public static string ValidationManifestAssetEditorViewModel_SelectGridProviderElement_Select_a_grid_asset {
            get {
                return ResourceManager.GetString("ValidationManifestAssetEditorViewModel_SelectGridProviderElement_Select_a_grid_asset", resourceCulture);
            }
        }
        
        public static string ValueEnteredNotValid {
            get {
                return ResourceManager.GetString("ValueEnteredNotValid", resourceCulture);
            }
        }
        
        public static string WildcardHeader {
            get {
                return ResourceManager.GetString("WildcardHeader", resourceCulture);
            }
        }
    }
}
