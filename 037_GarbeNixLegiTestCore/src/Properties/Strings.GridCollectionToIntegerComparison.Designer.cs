namespace GarbeNix.LegiTest.Core.Properties
{
    public partial class Strings {
        public static string GridCollectionAssetEditor_SetTypedAsset_Grid_Collection_Asset_Editor {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_SetTypedAsset_Grid_Collection_Asset_Editor", resourceCulture);
            }
        }
        public static string GridCollectionAssetEditorViewModel_LastRefreshed_N_A {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditorViewModel_LastRefreshed_N_A", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Compare_two_grids {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Compare_two_grids", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Comparison_manifest_asset {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Comparison_manifest_asset", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Difference_log_maximum_size {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Difference_log_maximum_size", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Grid_comparison {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Grid_comparison", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Ignore_aggregates {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Ignore_aggregates", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Ignore_different_rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Ignore_different_rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Ignore_left_only_rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Ignore_left_only_rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Ignore_right_only_rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Ignore_right_only_rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Include_equal_rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Include_equal_rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Left_grid {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Left_grid", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Right_grid {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Right_grid", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_Test_output_message_row_limit {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_Test_output_message_row_limit", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_The_comparison_manifest_specifying_how_to_compare_the_grids {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_The_comparison_manifest_specifying_how_to_compare" +
                        "_the_grids", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_The_left_grid_for_comparison_by_the_assertion {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_The_left_grid_for_comparison_by_the_assertion", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_The_maximum_number_of_differences_to_send_to_LegiTest_server {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_The_maximum_number_of_differences_to_send_to_Legi" +
                        "Test_server", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_The_number_of_rows_which_were_different_that_will_included_in_the_test_runner_message_on_failure_ {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_The_number_of_rows_which_were_different_that_will" +
                        "_included_in_the_test_runner_message_on_failure_", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_The_right_grid_for_comparison_by_the_assertion {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_The_right_grid_for_comparison_by_the_assertion", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_True_if_equal_rows_should_be_included_in_the_difference_log_sent_to_the_server {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_True_if_equal_rows_should_be_included_in_the_diffe" +
                        "rence_log_sent_to_the_server", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_True_if_the_aggregated_comparisons_should_be_ignored {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_True_if_the_aggregated_comparisons_should_be_ignor" +
                        "ed", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_True_if_the_rows_only_appearing_in_the_left_grid_should_be_ignored {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_True_if_the_rows_only_appearing_in_the_left_grid_s" +
                        "hould_be_ignored", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_True_if_the_rows_only_appearing_in_the_right_grid_should_be_ignored {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_True_if_the_rows_only_appearing_in_the_right_grid_" +
                        "should_be_ignored", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateOptions_True_if_the_rows_that_differ_should_be_ignored {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateOptions_True_if_the_rows_that_differ_should_be_ignored", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateStatements_Cannot_create_grid_comparison_assertion_for_asset_not_contained_in_the_test_suite_____0___ {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateStatements_Cannot_create_grid_comparison_assertion_for_ass" +
                        "et_not_contained_in_the_test_suite_____0___", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateStatements_Create_the_comparer {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateStatements_Create_the_comparer", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_CreateStatements_Run_the_comparison {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_CreateStatements_Run_the_comparison", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_DefaultName_Grid_Comparison {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_DefaultName_Grid_Comparison", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_EmittedAssertValues_Grid {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_EmittedAssertValues_Grid", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_Expected_to_find_0_aggregations_whose_values_were_out_of_tolerance {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_Expected_to_find_0_aggregations_whose_values_were_out_of_tolera" +
                        "nce", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_Expected_to_find_0_rows_that_exist_in_both_result_sets_with_different_values {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_Expected_to_find_0_rows_that_exist_in_both_result_sets_with_diff" +
                        "erent_values", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_Expected_to_find_0_rows_that_exist_only_in_the_left_result_set {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_Expected_to_find_0_rows_that_exist_only_in_the_left_result_set", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_Expected_to_find_0_rows_that_exist_only_in_the_right_result_set {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_Expected_to_find_0_rows_that_exist_only_in_the_right_result_set", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Actual_Only_Rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Actual_Only_Rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Aggregates_Out_Of_Tolerance {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Aggregates_Out_Of_Tolerance", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Different_Rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Different_Rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Expected_no_differences_between_result_sets {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Expected_no_differences_between_result_sets", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Expected_Only_Rows {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Expected_Only_Rows", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Get_the_difference_log_and_send_to_the_server {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Get_the_difference_log_and_send_to_the_server", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_Result_Grid {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_Result_Grid", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GetAssertions_RowDifferencesFormat {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GetAssertions_RowDifferencesFormat", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_GridComparisonAssertion_Edit_this_comparison_in_the_interactive_editor {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_GridComparisonAssertion_Edit_this_comparison_in_the_interactive_" +
                        "editor", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_Comparison_manifest_asset_selected_could_not_be_found {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_Comparison_manifest_asset_selected_could_not" +
                        "_be_found", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_Large_values_for_the_difference_log_row_limit_may_cause_performance_issues_when_sending_or_viewing_results {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_Large_values_for_the_difference_log_row_limit" +
                        "_may_cause_performance_issues_when_sending_or_viewing_results", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_Left_grid_resource_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_Left_grid_resource_not_created_by_any_previou" +
                        "s_test_actions", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_Left_grid_resource_not_of_the_correct_type {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_Left_grid_resource_not_of_the_correct_type", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_No_comparison_manifest_asset_selected {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_No_comparison_manifest_asset_selected", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_Right_grid_resource_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_Right_grid_resource_not_created_by_any_previo" +
                        "us_test_actions", resourceCulture);
            }
        }
        public static string GridComparisonAssertion_ValidateParameters_Right_grid_resource_not_of_the_correct_type {
            get {
                return ResourceManager.GetString("GridComparisonAssertion_ValidateParameters_Right_grid_resource_not_of_the_correct_type", resourceCulture);
            }
        }
        public static string GridFilterAction_CreateOptions_Configure_the_parameters_to_filter_a_grid {
            get {
                return ResourceManager.GetString("GridFilterAction_CreateOptions_Configure_the_parameters_to_filter_a_grid", resourceCulture);
            }
        }
        public static string GridFilterAction_CreateOptions_Filter_Grid {
            get {
                return ResourceManager.GetString("GridFilterAction_CreateOptions_Filter_Grid", resourceCulture);
            }
        }
        public static string GridFilterAction_CreateOptions_Filter_text {
            get {
                return ResourceManager.GetString("GridFilterAction_CreateOptions_Filter_text", resourceCulture);
            }
        }
        public static string GridFilterAction_CreateOptions_Grid {
            get {
                return ResourceManager.GetString("GridFilterAction_CreateOptions_Grid", resourceCulture);
            }
        }
        public static string GridFilterAction_CreateOptions_The_filter_specification_used_to_filter_the_grid {
            get {
                return ResourceManager.GetString("GridFilterAction_CreateOptions_The_filter_specification_used_to_filter_the_grid", resourceCulture);
            }
        }
        public static string GridFilterAction_CreateOptions_The_grid_resource_that_the_filter_should_apply_to {
            get {
                return ResourceManager.GetString("GridFilterAction_CreateOptions_The_grid_resource_that_the_filter_should_apply_to", resourceCulture);
            }
        }
        public static string GridFilterAction_DefaultName_Filter_Grid {
            get {
                return ResourceManager.GetString("GridFilterAction_DefaultName_Filter_Grid", resourceCulture);
            }
        }
        public static string GridFilterAction_ValidateParameters_Grid_resource_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("GridFilterAction_ValidateParameters_Grid_resource_not_created_by_any_previous_test_acti" +
                        "ons", resourceCulture);
            }
        }
        public static string GridFilterAction_ValidateParameters_Grid_resource_not_of_the_correct_type {
            get {
                return ResourceManager.GetString("GridFilterAction_ValidateParameters_Grid_resource_not_of_the_correct_type", resourceCulture);
            }
        }
        public static string GridFilterActionEditorViewModel_EditFilter_Select_the_grid_to_filter {
            get {
                return ResourceManager.GetString("GridFilterActionEditorViewModel_EditFilter_Select_the_grid_to_filter", resourceCulture);
            }
        }
        public static string GridFilterEditorWindow_GridFilterEditorWindow_Edit_Filter {
            get {
                return ResourceManager.GetString("GridFilterEditorWindow_GridFilterEditorWindow_Edit_Filter", resourceCulture);
            }
        }
        public static string GridFilterEditorWindowViewModel_Add_No_column_selected {
            get {
                return ResourceManager.GetString("GridFilterEditorWindowViewModel_Add_No_column_selected", resourceCulture);
            }
        }
        public static string GridFilterEditorWindowViewModel_Add_No_operator_selected {
            get {
                return ResourceManager.GetString("GridFilterEditorWindowViewModel_Add_No_operator_selected", resourceCulture);
            }
        }
        public static string GridFilterEditorWindowViewModel_Add_Select_a_column__operator_and_enter_a_comparison_value_before_adding_a_comparison {
            get {
                return ResourceManager.GetString("GridFilterEditorWindowViewModel_Add_Select_a_column__operator_and_enter_a_comparison_val" +
                        "ue_before_adding_a_comparison", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_Asserts_that_the_contents_of_a_grid_meet_a_set_of_requirements {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_Asserts_that_the_contents_of_a_grid_meet_a_set_" +
                        "of_requirements", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_Defines_the_grid_validation_rules {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_Defines_the_grid_validation_rules", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_Failure_Row_Limit {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_Failure_Row_Limit", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_Grid {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_Grid", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_Grid_Validation_Manifest {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_Grid_Validation_Manifest", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_Limits_the_number_of_failure_rows_sent_to_LegiTest_Server_when_server_integration_is_enabled_ {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_Limits_the_number_of_failure_rows_sent_to_Legi" +
                        "Test_Server_when_server_integration_is_enabled_", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateParameters_The_grid_resource_to_be_validated {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateParameters_The_grid_resource_to_be_validated", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Aggregation_Equal_Or_Within_Tolerance {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Aggregation_Equal_Or_Within_Tolerance", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Assert_aggregation_results {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Assert_aggregation_results", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Assert_validation_results {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Assert_validation_results", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Expected__0__aggregation_on_column_with_index__1__to_be__2__or__3___but_was__4__ {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Expected__0__aggregation_on_column_with_index__" +
                        "1__to_be__2__or__3___but_was__4__", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Expected__0__validation_failures__but_was__1_ {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Expected__0__validation_failures__but_was__1_", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Get_grid_resource {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Get_grid_resource", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Get_results {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Get_results", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Perform_grid_validation {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Perform_grid_validation", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Validation_Failure_Row_Count {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Validation_Failure_Row_Count", resourceCulture);
            }
        }
        public static string GridValidationAssertion_CreateStatements_Validation_Failure_Rows {
            get {
                return ResourceManager.GetString("GridValidationAssertion_CreateStatements_Validation_Failure_Rows", resourceCulture);
            }
        }
        public static string GridValidationAssertion_GridValidationAssertionName_Grid_Validation_Assertion {
            get {
                return ResourceManager.GetString("GridValidationAssertion_GridValidationAssertionName_Grid_Validation_Assertion", resourceCulture);
            }
        }
        public static string GridValidationAssertion_ValidateParameters_Failure_row_limit_must_be_greater_than_0_ {
            get {
                return ResourceManager.GetString("GridValidationAssertion_ValidateParameters_Failure_row_limit_must_be_greater_than_0_", resourceCulture);
            }
        }
        public static string GridValidationAssertion_ValidateParameters_Grid_resource_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("GridValidationAssertion_ValidateParameters_Grid_resource_not_created_by_any_previous_test" +
                        "_actions", resourceCulture);
            }
        }
        public static string GridValidationAssertion_ValidateParameters_Grid_resource_not_of_the_correct_type {
            get {
                return ResourceManager.GetString("GridValidationAssertion_ValidateParameters_Grid_resource_not_of_the_correct_type", resourceCulture);
            }
        }
        public static string GridValidationAssertion_ValidateParameters_No_grid_resource_selected {
            get {
                return ResourceManager.GetString("GridValidationAssertion_ValidateParameters_No_grid_resource_selected", resourceCulture);
            }
        }
        public static string GridValidationAssertion_ValidateParameters_No_validation_manifest_selected {
            get {
                return ResourceManager.GetString("GridValidationAssertion_ValidateParameters_No_validation_manifest_selected", resourceCulture);
            }
        }
        public static string GridValidationAssertion_ValidateParameters_Selected_validation_manifest_not_found_ {
            get {
                return ResourceManager.GetString("GridValidationAssertion_ValidateParameters_Selected_validation_manifest_not_found_", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_CreateConnection_Connection {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_CreateConnection_Connection", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_CreateFactory_Data_validation {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_CreateFactory_Data_validation", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_CreateManifest_Validate_Grid {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_CreateManifest_Validate_Grid", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_CreateManifest_Validation_Manifest {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_CreateManifest_Validation_Manifest", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_ModifyTest_Execute_Query {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_ModifyTest_Execute_Query", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_ModifyTest_Query {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_ModifyTest_Query", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizard_ModifyTestSuite_Validation_Test {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizard_ModifyTestSuite_Validation_Test", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControl_GridValidationTestSuiteWizardControl_Grid_Validation_Test_Wizard {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControl_GridValidationTestSuiteWizardControl_Grid_Validation" +
                        "_Test_Wizard", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControl_LoadPages_Configuration {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControl_LoadPages_Configuration", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControl_LoadPages_Data_Set {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControl_LoadPages_Data_Set", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControl_LoadPages_Specify_the_columns_and_aggregates_to_validate {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControl_LoadPages_Specify_the_columns_and_aggregates_to_val" +
                        "idate", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_data_set_to_validate {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControl_LoadPages_Specify_the_connection_and_query_for_the_" +
                        "data_set_to_validate", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControlViewModel_ValidateConfiguration_No_validations_specified {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControlViewModel_ValidateConfiguration_No_validations_specif" +
                        "ied", resourceCulture);
            }
        }
        public static string GridValidationTestSuiteWizardControlViewModel_ValidateConfiguration_Please_specify_at_least_one_column_or_aggregate_to_validate {
            get {
                return ResourceManager.GetString("GridValidationTestSuiteWizardControlViewModel_ValidateConfiguration_Please_specify_at_lea" +
                        "st_one_column_or_aggregate_to_validate", resourceCulture);
            }
        }
        public static string GroupTestResources_FieldDeclaration_Test_resources_set_up_by_group_initialization__used_to_initialize_the_test_resources_before_each_test {
            get {
                return ResourceManager.GetString("GroupTestResources_FieldDeclaration_Test_resources_set_up_by_group_initialization__used" +
                        "_to_initialize_the_test_resources_before_each_test", resourceCulture);
            }
        }
        public static string HasHeaderRow {
            get {
                return ResourceManager.GetString("HasHeaderRow", resourceCulture);
            }
        }
        public static string ImportHandler_GetImportableItems_Choose_the_groups_to_import_from___0__ {
            get {
                return ResourceManager.GetString("ImportHandler_GetImportableItems_Choose_the_groups_to_import_from___0__", resourceCulture);
            }
        }
        public static string ImportHandler_GetImportableItems_Choose_the_items_to_import {
            get {
                return ResourceManager.GetString("ImportHandler_GetImportableItems_Choose_the_items_to_import", resourceCulture);
            }
        }
        public static string ImportHandler_GetImportableItems_Choose_the_tests_to_import_from___0__ {
            get {
                return ResourceManager.GetString("ImportHandler_GetImportableItems_Choose_the_tests_to_import_from___0__", resourceCulture);
            }
        }
        public static string ImportHandler_Import_Elements_can_only_be_pasted_into_areas_that_accept_the_same_type_of_element_ {
            get {
                return ResourceManager.GetString("ImportHandler_Import_Elements_can_only_be_pasted_into_areas_that_accept_the_same_type_o" +
                        "f_element_", resourceCulture);
            }
        }
        public static string ImportHandler_Import_Invalid_element_type {
            get {
                return ResourceManager.GetString("ImportHandler_Import_Invalid_element_type", resourceCulture);
            }
        }
        public static string ImportHandler_ImportTo_Choose_the_source_to_import_from {
            get {
                return ResourceManager.GetString("ImportHandler_ImportTo_Choose_the_source_to_import_from", resourceCulture);
            }
        }
        public static string ImportHandler_ImportTo_Could_not_find_target_for_import {
            get {
                return ResourceManager.GetString("ImportHandler_ImportTo_Could_not_find_target_for_import", resourceCulture);
            }
        }
        public static string ImportHandler_ImportTo_Could_not_find_the_target_to_import_to__Please_right_click_on_a_test_suite_or_group_to_import_groups___tests_ {
            get {
                return ResourceManager.GetString("ImportHandler_ImportTo_Could_not_find_the_target_to_import_to__Please_right_click_on_a" +
                        "_test_suite_or_group_to_import_groups___tests_", resourceCulture);
            }
        }
        public static string ImportHandler_ImportTo_legiTest {
            get {
                return ResourceManager.GetString("ImportHandler_ImportTo_legiTest", resourceCulture);
            }
        }
        public static string ImportHandler_ImportTo_LegiTest_Suites____legitest____legitest {
            get {
                return ResourceManager.GetString("ImportHandler_ImportTo_LegiTest_Suites____legitest____legitest", resourceCulture);
            }
        }
        public static string ImportHandler_ImportTo_loading_test_suite {
            get {
                return ResourceManager.GetString("ImportHandler_ImportTo_loading_test_suite", resourceCulture);
            }
        }
        public static string IncludeFilesInSubDirectories {
            get {
                return ResourceManager.GetString("IncludeFilesInSubDirectories", resourceCulture);
            }
        }
        public static string InconclusiveAssertion_CreateOptions_Indicates_an_assertion_is_inconclusive_without_checking_any_conditions {
            get {
                return ResourceManager.GetString("InconclusiveAssertion_CreateOptions_Indicates_an_assertion_is_inconclusive_without_check" +
                        "ing_any_conditions", resourceCulture);
            }
        }
        public static string InconclusiveAssertion_CreateStatements_Test_was_inconclusive_ {
            get {
                return ResourceManager.GetString("InconclusiveAssertion_CreateStatements_Test_was_inconclusive_", resourceCulture);
            }
        }
        public static string InconclusiveAssertion_DefaultName_Inconclusive_Assert {
            get {
                return ResourceManager.GetString("InconclusiveAssertion_DefaultName_Inconclusive_Assert", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Comparable_resource_key {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Comparable_resource_key", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Comparable_value_source {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Comparable_value_source", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Compare_two_integers {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Compare_two_integers", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Comparison_mode {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Comparison_mode", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Comparison_value {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Comparison_value", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Integer_comparison {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Integer_comparison", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_Resource_key {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Resource_key", resourceCulture);
            }
        }
        public static string IntegerComparisonAssertion_CreateOptions_The_mode_in_which_comparison_should_be_made_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_The_mode_in_which_comparison_should_be_made_", resourceCulture);
            }
        }
    }
}
