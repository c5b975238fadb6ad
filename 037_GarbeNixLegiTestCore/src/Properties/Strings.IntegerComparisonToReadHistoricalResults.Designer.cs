namespace GarbeNix.LegiTest.Core.Properties {
    public partial class Strings {
        
        public static string IntegerComparisonAssertion_CreateOptions_The_resource_key_to_compare {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_The_resource_key_to_compare", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateOptions_The_resource_key_to_compare_against__will_be_used_in_preference_to_comparison_value_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_The_resource_key_to_compare_against__will_be_used_i" +
                        "n_preference_to_comparison_value_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateOptions_The_tolerance_to_use_in_fixed_or_percentage_comparisons {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_The_tolerance_to_use_in_fixed_or_percentage_compa" +
                        "risons", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateOptions_The_value_to_compare {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_The_value_to_compare", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateOptions_Tolerance {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Tolerance", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateOptions_Whether_to_use_a_static_value_or_resource_to_compare_against_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateOptions_Whether_to_use_a_static_value_or_resource_to_comp" +
                        "are_against_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Equality {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Equality", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Greater_Than {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Greater_Than", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Inequality {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Inequality", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Less_Than {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Less_Than", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_not_to_be_equal_to__1_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_not_to" +
                        "_be_equal_to__1_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_equal_to__1_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_e" +
                        "qual_to__1_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_greater_than__1_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_g" +
                        "reater_than__1_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_less_than__1_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_l" +
                        "ess_than__1_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_within_fixed_tolerance___2___of__1_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_within_" +
                        "fixed_tolerance___2___of__1_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_within_percentage_tolerance___2___of__1_ {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_within" +
                        "_percentage_tolerance___2___of__1_", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Within_Fixed_Tolerance {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Within_Fixed_Tolerance", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_CreateStatements_Within_Percentage_Tolerance {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_CreateStatements_Within_Percentage_Tolerance", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_DefaultName_Integer_Comparison {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_DefaultName_Integer_Comparison", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_EmittedAssertValues_Integer_value {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_EmittedAssertValues_Integer_value", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_c" +
                        "ompare", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare_against {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_c" +
                        "ompare_against", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_ValidateParameters_Resource_to_compare_against_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_ValidateParameters_Resource_to_compare_against_not_created_by_an" +
                        "y_previous_test_actions", resourceCulture);
            }
        }
        
        public static string IntegerComparisonAssertion_ValidateParameters_Resource_to_compare_not_created_by_any_previous_test_actions {
            get {
                return ResourceManager.GetString("IntegerComparisonAssertion_ValidateParameters_Resource_to_compare_not_created_by_any_previo" +
                        "us_test_actions", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_AddColumnToComparison_Cannot_add_column_to_comparison {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_AddColumnToComparison_Cannot_add_column_to_comparison", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_AddColumnToComparison_The_column_index_selected_is_not_available_on_both_sides_of_the_comparison__Please_use_the_comparisons_tab_below_to_enter_custom_mappings_between_different_indexes_on_each_side_of_the_comparison_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_AddColumnToComparison_The_column_index_selected_is_n" +
                        "ot_available_on_both_sides_of_the_comparison__Please_use_the_comparisons_tab_below_to" +
                        "_enter_custom_mappings_between_different_indexes_on_each_side_of_the_comparison_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_AddColumnToKeys_Cannot_add_column_to_keys {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_AddColumnToKeys_Cannot_add_column_to_keys", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_AddColumnToKeys_The_column_index_selected_is_not_available_on_both_sides_of_the_comparison__Please_use_the_keys_tab_below_to_enter_custom_mappings_between_different_indexes_on_each_side_of_the_comparison_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_AddColumnToKeys_The_column_index_selected_is_not_ava" +
                        "ilable_on_both_sides_of_the_comparison__Please_use_the_keys_tab_below_to_enter_cust" +
                        "om_mappings_between_different_indexes_on_each_side_of_the_comparison_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CheckForComparisonErrors_aggregate_mapping {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CheckForComparisonErrors_aggregate_mapping", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CheckForComparisonErrors_comparison_mapping {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CheckForComparisonErrors_comparison_mapping", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CheckForComparisonErrors_Comparison_no_longer_exists_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CheckForComparisonErrors_Comparison_no_longer_exists" +
                        "_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CheckForComparisonErrors_key_mapping {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CheckForComparisonErrors_key_mapping", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CreateView_Aggregates_out_of_tolerance {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CreateView_Aggregates_out_of_tolerance", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CreateView_Rows_in_actual_set_only {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CreateView_Rows_in_actual_set_only", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CreateView_Rows_in_expected_set_only {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CreateView_Rows_in_expected_set_only", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_CreateView_Rows_that_differ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_CreateView_Rows_that_differ", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_FormatResultLine__0____1_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_FormatResultLine__0____1_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_FormatResultLine__0____1___Ignored_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_FormatResultLine__0____1___Ignored_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_GetColumnReadableName_Unnamed_Column {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_GetColumnReadableName_Unnamed_Column", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_No_actual_connection_selected {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_No_actual_connection_selected", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_No_actual_query_entered {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_No_actual_query_entered", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_No_expected_connection_selected {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_No_expected_connection_selected", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_No_expected_query_entered {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_No_expected_query_entered", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_Please_enter_a_query_to_use_for_the_actual_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_Please_enter_a_query_to_use_for_the_actu" +
                        "al_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_Please_enter_a_query_to_use_for_the_expected_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_Please_enter_a_query_to_use_for_the_expe" +
                        "cted_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_Please_select_a_connection_to_use_for_the_actual_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_Please_select_a_connection_to_use_for_th" +
                        "e_actual_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_PreValidate_Please_select_a_connection_to_use_for_the_expected_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_PreValidate_Please_select_a_connection_to_use_for_th" +
                        "e_expected_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_ReloadGridsIfRequired_actual {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_ReloadGridsIfRequired_actual", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_ReloadGridsIfRequired_expected {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_ReloadGridsIfRequired_expected", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_RunComparisonCore_comparing_grids {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_RunComparisonCore_comparing_grids", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_RunComparisonCore_Comparison_not_valid {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_RunComparisonCore_Comparison_not_valid", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_Configuration_is_incomplete {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_Configuration_is_incomplete", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_No_actual_connection_selected___Please_select_a_connection_to_use_for_the_actual_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_No_actual_connection_selected___Please_selec" +
                        "t_a_connection_to_use_for_the_actual_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_No_actual_query_entered___Please_enter_a_query_to_use_for_the_actual_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_No_actual_query_entered___Please_enter_a_que" +
                        "ry_to_use_for_the_actual_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_No_comparisons_configured___Please_configure_at_least_one_key__comparison_or_aggregate_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_No_comparisons_configured___Please_configur" +
                        "e_at_least_one_key__comparison_or_aggregate_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_No_expected_connection_selected___Please_select_a_connection_to_use_for_the_expected_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_No_expected_connection_selected___Please_se" +
                        "lect_a_connection_to_use_for_the_expected_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonControlViewModel_Validate_No_expected_query_entered___Please_enter_a_query_to_use_for_the_expected_data_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonControlViewModel_Validate_No_expected_query_entered___Please_enter_a_q" +
                        "uery_to_use_for_the_expected_data_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_CreateFactory_Interactive_Comparison {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_CreateFactory_Interactive_Comparison", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_Modify_Comparison_manifest {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_Modify_Comparison_manifest", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_Modify_Manifest_unused {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_Modify_Manifest_unused", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_Modify_Multiple_uses_detected {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_Modify_Multiple_uses_detected", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_Modify_This_comparison_manifest_is_not_used_by_any_grid_comparison__Please_use_the_interactive_comparison_editor_to_create_a_new_test_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_Modify_This_comparison_manifest_is_not_used_by_any_gr" +
                        "id_comparison__Please_use_the_interactive_comparison_editor_to_create_a_new_test_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_Modify_This_comparison_manifest_is_used_in_more_than_one_grid_comparison__Please_navigate_to_the_assertion_you_want_to_edit__and_use_the_quick_action_there_ {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_Modify_This_comparison_manifest_is_used_in_more_than" +
                        "_one_grid_comparison__Please_navigate_to_the_assertion_you_want_to_edit__and_use_th" +
                        "e_quick_action_there_", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_ModifyTest_Actual_Query {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_ModifyTest_Actual_Query", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_ModifyTest_Compare_Grids {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_ModifyTest_Compare_Grids", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_ModifyTest_Comparison_Manifest {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_ModifyTest_Comparison_Manifest", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_ModifyTest_Execute_Actual_Query {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_ModifyTest_Execute_Actual_Query", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_ModifyTest_Execute_Expected_Query {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_ModifyTest_Execute_Expected_Query", resourceCulture);
            }
        }
        
        public static string InteractiveComparisonTestSuiteWizard_ModifyTest_Expected_Query {
            get {
                return ResourceManager.GetString("InteractiveComparisonTestSuiteWizard_ModifyTest_Expected_Query", resourceCulture);
            }
        }
        
        public static string IsDiskBased {
            get {
                return ResourceManager.GetString("IsDiskBased", resourceCulture);
            }
        }
        
        public static string IsStaticGrid {
            get {
                return ResourceManager.GetString("IsStaticGrid", resourceCulture);
            }
        }
        
        public static string IsStaticGridTip {
            get {
                return ResourceManager.GetString("IsStaticGridTip", resourceCulture);
            }
        }
        
        public static string LeftConnection {
            get {
                return ResourceManager.GetString("LeftConnection", resourceCulture);
            }
        }
        
        public static string LinesToScan {
            get {
                return ResourceManager.GetString("LinesToScan", resourceCulture);
            }
        }
        
        public static string LinesToSkip {
            get {
                return ResourceManager.GetString("LinesToSkip", resourceCulture);
            }
        }
        
        public static string LoadTabularFile_Browse {
            get {
                return ResourceManager.GetString("LoadTabularFile_Browse", resourceCulture);
            }
        }
        
        public static string LoadTabularFile_DataFormatUrl {
            get {
                return ResourceManager.GetString("LoadTabularFile_DataFormatUrl", resourceCulture);
            }
        }
        
        public static string LoadTabularFile_DataPackageFile {
            get {
                return ResourceManager.GetString("LoadTabularFile_DataPackageFile", resourceCulture);
            }
        }
        
        public static string LoadTabularFile_ResourcePath {
            get {
                return ResourceManager.GetString("LoadTabularFile_ResourcePath", resourceCulture);
            }
        }
        
        public static string LoadTabularFile_TargetResourceKey {
            get {
                return ResourceManager.GetString("LoadTabularFile_TargetResourceKey", resourceCulture);
            }
        }
        
        public static string LowMemoryModeHeader {
            get {
                return ResourceManager.GetString("LowMemoryModeHeader", resourceCulture);
            }
        }
        
        public static string MapColumnsByName {
            get {
                return ResourceManager.GetString("MapColumnsByName", resourceCulture);
            }
        }
        
        public static string MapColumnsByOrdinal {
            get {
                return ResourceManager.GetString("MapColumnsByOrdinal", resourceCulture);
            }
        }
        
        public static string NewConnection {
            get {
                return ResourceManager.GetString("NewConnection", resourceCulture);
            }
        }
        
        public static string Note {
            get {
                return ResourceManager.GetString("Note", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_MigratePackageReference_Cannot_migrate_catalog_references_to_2008 {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_MigratePackageReference_Cannot_migrate_catalog_references_to_2008", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_MigratePackageReference_Unable_to_create_package_reference_asset_with_id___0__ {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_MigratePackageReference_Unable_to_create_package_reference_asset_wi" +
                        "th_id___0__", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_MigratePackageReference_Unable_to_locate_asset_container {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_MigratePackageReference_Unable_to_locate_asset_container", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Downgrade_to_SSIS_2008_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Downgrade_to_SSIS_2008_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Downgrade_to_SSIS_2012_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Downgrade_to_SSIS_2012_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Downgrade_to_SSIS_2014_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Downgrade_to_SSIS_2014_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Downgrade_to_SSIS_2016_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Downgrade_to_SSIS_2016_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Downgrade_to_SSIS_2017_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Downgrade_to_SSIS_2017_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_No_package_selected {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_No_package_selected", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Other_package_reference_versions_are_available {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Other_package_reference_versions_are_available", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_The_selected_package_is_not_from_the_correct_version_of_SQL_Server_ {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_The_selected_package_is_not_from_the_correct_version_of_SQL" +
                        "_Server_", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Upgrade_to_SSIS_2012_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Upgrade_to_SSIS_2012_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Upgrade_to_SSIS_2014_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Upgrade_to_SSIS_2014_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Upgrade_to_SSIS_2016_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Upgrade_to_SSIS_2016_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackageReferenceAsset_Validate_Upgrade_to_SSIS_2017_Package_Reference_Asset {
            get {
                return ResourceManager.GetString("PackageReferenceAsset_Validate_Upgrade_to_SSIS_2017_Package_Reference_Asset", resourceCulture);
            }
        }
        
        public static string PackagesRequirePasswords {
            get {
                return ResourceManager.GetString("PackagesRequirePasswords", resourceCulture);
            }
        }
        
        public static string Parameter {
            get {
                return ResourceManager.GetString("Parameter", resourceCulture);
            }
        }
        
        public static string ParameterizationDialog_ParameterizationDialog_Parameterization {
            get {
                return ResourceManager.GetString("ParameterizationDialog_ParameterizationDialog_Parameterization", resourceCulture);
            }
        }
        
        public static string ParameterizationDialogPrompt {
            get {
                return ResourceManager.GetString("ParameterizationDialogPrompt", resourceCulture);
            }
        }
        
        public static string ParameterizationDialogTitle {
            get {
                return ResourceManager.GetString("ParameterizationDialogTitle", resourceCulture);
            }
        }
        
        public static string ParameterNameClash {
            get {
                return ResourceManager.GetString("ParameterNameClash", resourceCulture);
            }
        }
        
        public static string ParameterNamePrompt {
            get {
                return ResourceManager.GetString("ParameterNamePrompt", resourceCulture);
            }
        }
        
        public static string ParameterProvider_FieldDeclaration_Parameter_provider_used_to_find_parameters_for_individual_elements {
            get {
                return ResourceManager.GetString("ParameterProvider_FieldDeclaration_Parameter_provider_used_to_find_parameters_for_individu" +
                        "al_elements", resourceCulture);
            }
        }
        
        public static string ParameterTypePrompt {
            get {
                return ResourceManager.GetString("ParameterTypePrompt", resourceCulture);
            }
        }
        
        public static string ParameterValuePrompt {
            get {
                return ResourceManager.GetString("ParameterValuePrompt", resourceCulture);
            }
        }
        
        public static string PreviewData {
            get {
                return ResourceManager.GetString("PreviewData", resourceCulture);
            }
        }
        
        public static string PropertyAccessEditorViewModel_LoadPackagesAccessItemsAndStructure_The_following_items_are_invalid_and_will_be_removed_from_the_properties_list___0_ {
            get {
                return ResourceManager.GetString("PropertyAccessEditorViewModel_LoadPackagesAccessItemsAndStructure_The_following_items_are_" +
                        "invalid_and_will_be_removed_from_the_properties_list___0_", resourceCulture);
            }
        }
        
        public static string PropertyAccessEditorViewModel_RefreshMetadata_Invalid_Item_s_ {
            get {
                return ResourceManager.GetString("PropertyAccessEditorViewModel_RefreshMetadata_Invalid_Item_s_", resourceCulture);
            }
        }
        
        public static string PropertyAccessEditorViewModel_RefreshMetadata_Some_items_are_no_longer_valid_due_to_package_changes_and_should_be_removed__Would_you_like_to_remove_invalid_items_now_ {
            get {
                return ResourceManager.GetString("PropertyAccessEditorViewModel_RefreshMetadata_Some_items_are_no_longer_valid_due_to_packag" +
                        "e_changes_and_should_be_removed__Would_you_like_to_remove_invalid_items_now_", resourceCulture);
            }
        }
        
        public static string Provider {
            get {
                return ResourceManager.GetString("Provider", resourceCulture);
            }
        }
        
        public static string PushedAssertSelectorDialogViewModel_VerifyApiConnectivity_LegiTest_Server_url_is_empty_ {
            get {
                return ResourceManager.GetString("PushedAssertSelectorDialogViewModel_VerifyApiConnectivity_LegiTest_Server_url_is_empty_", resourceCulture);
            }
        }
        
        public static string PushedAssertSelectorDialogViewModel_VerifyApiConnectivity_Unable_to_connect_to_LegiTest_Server_ {
            get {
                return ResourceManager.GetString("PushedAssertSelectorDialogViewModel_VerifyApiConnectivity_Unable_to_connect_to_LegiTest_Ser" +
                        "ver_", resourceCulture);
            }
        }
        
        public static string PushRevisionNumber {
            get {
                return ResourceManager.GetString("PushRevisionNumber", resourceCulture);
            }
        }
        
        public static string Query {
            get {
                return ResourceManager.GetString("Query", resourceCulture);
            }
        }
        
        public static string Quote {
            get {
                return ResourceManager.GetString("Quote", resourceCulture);
            }
        }
        
        public static string ReadHistoricalResultsAction_CreateOptions_Assert_unique_ID {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_Assert_unique_ID", resourceCulture);
            }
        }
        
        public static string ReadHistoricalResultsAction_CreateOptions_Assert_value_type_name {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_Assert_value_type_name", resourceCulture);
            }
        }
        
        public static string ReadHistoricalResultsAction_CreateOptions_Load_a_result_from_a_previous_execution {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_Load_a_result_from_a_previous_execution", resourceCulture);
            }
        }
        
        public static string ReadHistoricalResultsAction_CreateOptions_Read_historical_results {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_Read_historical_results", resourceCulture);
            }
        }
        
        public static string ReadHistoricalResultsAction_CreateOptions_Resource_key {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_Resource_key", resourceCulture);
            }
        }
    }
}
