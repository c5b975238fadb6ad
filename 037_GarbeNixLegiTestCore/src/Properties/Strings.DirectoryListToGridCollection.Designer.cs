namespace GarbeNix.LegiTest.Core.Properties {
    using System;
    
    
    /// <summary>
    ///   Strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    public partial class Strings {

        /// <summary>
        ///   Looks up a localized string similar to Include sub-directories.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_Include_sub_directories {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_Include_sub_directories", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Load Directory Content.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_Load_Directory_Content {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_Load_Directory_Content", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The asset containing the reference to the directory to load.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_The_asset_containing_the_reference_to_the_directory_to_load {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_The_asset_containing_the_reference_to_the_directo" +
                        "ry_to_load", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The DOS style wildcard to use to select retrieved file names. Or empty to retrieve all files.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_The_DOS_style_wildcard_to_use_to_select_retrieved_file_names__or_empty_to_retrieve_all_files {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_The_DOS_style_wildcard_to_use_to_select_retrieved" +
                        "_file_names__or_empty_to_retrieve_all_files", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The regular expression used to filter file names. Or empty to match all retrieved file names.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_The_regular_expression_used_to_filter_file_names__or_empty_to_match_all_retrieved_file_names {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_The_regular_expression_used_to_filter_file_names__" +
                        "or_empty_to_match_all_retrieved_file_names", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to True if the content of sub-directories should be included in the list.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_True_if_the_content_of_sub_directories_should_be_included_in_the_list_ {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_True_if_the_content_of_sub_directories_should_be_i" +
                        "ncluded_in_the_list_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Wildcard.
        /// </summary>
        public static string DirectoryListAction_CreateOptions_Wildcard {
            get {
                return ResourceManager.GetString("DirectoryListAction_CreateOptions_Wildcard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The directory reference asset selected could not be found..
        /// </summary>
        public static string DirectoryListAction_ValidateParameters_Directory_reference_asset_selected_could_not_be_found {
            get {
                return ResourceManager.GetString("DirectoryListAction_ValidateParameters_Directory_reference_asset_selected_could_not_b" +
                        "e_found", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No directory reference asset selected..
        /// </summary>
        public static string DirectoryListAction_ValidateParameters_No_directory_reference_asset_selected {
            get {
                return ResourceManager.GetString("DirectoryListAction_ValidateParameters_No_directory_reference_asset_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No target resource key selected..
        /// </summary>
        public static string DirectoryListAction_ValidateParameters_No_target_resource_key_selected {
            get {
                return ResourceManager.GetString("DirectoryListAction_ValidateParameters_No_target_resource_key_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The file match regular expression entered is invalid..
        /// </summary>
        public static string DirectoryListAction_ValidateParameters_The_file_match_regular_expression_entered_is_invalid {
            get {
                return ResourceManager.GetString("DirectoryListAction_ValidateParameters_The_file_match_regular_expression_entered_is_" +
                        "invalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The wildcard entered is invalid..
        /// </summary>
        public static string DirectoryListAction_ValidateParameters_The_wildcard_entered_is_invalid {
            get {
                return ResourceManager.GetString("DirectoryListAction_ValidateParameters_The_wildcard_entered_is_invalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Directory List Action.
        /// </summary>
        public static string DirectoryListActionEditor_DirectoryListActionEditor_Directory_List_Action {
            get {
                return ResourceManager.GetString("DirectoryListActionEditor_DirectoryListActionEditor_Directory_List_Action", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose directory reference asset.
        /// </summary>
        public static string DirectoryListActionEditorViewModel_ChooseConnection_Choose_Directory_Reference_Asset {
            get {
                return ResourceManager.GetString("DirectoryListActionEditorViewModel_ChooseConnection_Choose_Directory_Reference_Asset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Could not find the field named &apos;{0}&apos;.
        /// </summary>
        public static string DirectoryListEnumerator_IDataRecord_this_Could_not_find_the_field_named___0__ {
            get {
                return ResourceManager.GetString("DirectoryListEnumerator_IDataRecord.this_Could_not_find_the_field_named___0__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Directory reference:.
        /// </summary>
        public static string DirectoryReferenceHeader {
            get {
                return ResourceManager.GetString("DirectoryReferenceHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to _Edit asset:.
        /// </summary>
        public static string EditAsset {
            get {
                return ResourceManager.GetString("EditAsset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit columns..
        /// </summary>
        public static string EditColumns {
            get {
                return ResourceManager.GetString("EditColumns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit filter.
        /// </summary>
        public static string EditFilter {
            get {
                return ResourceManager.GetString("EditFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Edit filter.
        /// </summary>
        public static string EditFilterTitle {
            get {
                return ResourceManager.GetString("EditFilterTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The following configuration errors must be resolved before continuing..
        /// </summary>
        public static string ElementEditorControlViewModel_The_following_configuration_errors_must_be_resolved_before_continuing {
            get {
                return ResourceManager.GetString("ElementEditorControlViewModel_The_following_configuration_errors_must_be_resolved_be" +
                        "fore_continuing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Validation error.
        /// </summary>
        public static string ElementEditorControlViewModel_Validation_error {
            get {
                return ResourceManager.GetString("ElementEditorControlViewModel_Validation_error", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select an element to configure..
        /// </summary>
        public static string ElementEditorDefaultContentControl_Please_select_an_element_to_configure {
            get {
                return ResourceManager.GetString("ElementEditorDefaultContentControl_Please_select_an_element_to_configure", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to not available.
        /// </summary>
        public static string ElementManager_Not_available {
            get {
                return ResourceManager.GetString("ElementManager_Not_available", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Enable data driven testing for this test.
        /// </summary>
        public static string EnableDataDrivenTestingForThisTest {
            get {
                return ResourceManager.GetString("EnableDataDrivenTestingForThisTest", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Encoding:.
        /// </summary>
        public static string EncodingHeader {
            get {
                return ResourceManager.GetString("EncodingHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The entered regular expression is not valid..
        /// </summary>
        public static string EnteredRegularExpressionNotValid {
            get {
                return ResourceManager.GetString("EnteredRegularExpressionNotValid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The entered wildcard contains invalid characters: &lt;, &gt;, &quot;, ?, or *.
        /// </summary>
        public static string EnteredWildcardContainsInvalidCharacters {
            get {
                return ResourceManager.GetString("EnteredWildcardContainsInvalidCharacters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Include derived types.
        /// </summary>
        public static string ExceptionSelectorDialog_Include_derived_types {
            get {
                return ResourceManager.GetString("ExceptionSelectorDialog_Include_derived_types", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to {0} =&gt; {1}.
        /// </summary>
        public static string ExceptionSelectorDialogViewModel_BuildTreeItem_ItemSubTextFormat {
            get {
                return ResourceManager.GetString("ExceptionSelectorDialogViewModel_BuildTreeItem_ItemSubTextFormat", resourceCulture);
            }
        }
        
        public static string ExecuteQueryGridAction_CreateOptions_Configure_the_parameters_to_load_a_grid_from_a_data_source_into_the_test_resources {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Configure_the_parameters_to_load_a_grid_from_a_data" +
                        "_source_into_the_test_resources", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Connection asset.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Connection_asset {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Connection_asset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Execute Query (Grid).
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Execute_Query__Grid_ {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Execute_Query__Grid_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Low memory mode.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Low_memory_mode {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Low_memory_mode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Query asset.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Query_asset {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Query_asset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Resource key.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Resource_key {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Resource_key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Result set index.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Result_set_index {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Result_set_index", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The asset containing the query to run against the specified connection.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_The_asset_containing_the_query_to_run_against_the_specified_connection {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_The_asset_containing_the_query_to_run_against_th" +
                        "e_specified_connection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The connection against which to run the query.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_The_connection_against_which_to_run_the_query {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_The_connection_against_which_to_run_the_query", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The key to give to the grid placed in the test resources.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_The_key_to_give_to_the_grid_placed_in_the_test_resources {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_The_key_to_give_to_the_grid_placed_in_the_test_r" +
                        "esources", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The timeout to use with the query.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_The_timeout_to_use_with_the_query {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_The_timeout_to_use_with_the_query", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The zero based index of the result set to save.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_The_zero_based_index_of_the_result_set_to_save {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_The_zero_based_index_of_the_result_set_to_save", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Timeout.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_Timeout {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_Timeout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to True if the grid should be a disk based grid, rather than in memory, for larger grids..
        /// </summary>
        public static string ExecuteQueryGridAction_CreateOptions_True_if_the_grid_should_be_a_disk_based_grid__rather_than_in_memory__for_larger_grids_ {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateOptions_True_if_the_grid_should_be_a_disk_based_grid__ra" +
                        "ther_than_in_memory__for_larger_grids_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ExecuteQueryGridAction.CreateStatements.{0}.Grid.Count.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateStatements__0____Grid_Count {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateStatements__0____Grid_Count", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Grid Count.
        /// </summary>
        public static string ExecuteQueryGridAction_CreateStatements_Grid_Count {
            get {
                return ResourceManager.GetString("ExecuteQueryGridAction_CreateStatements_Grid_Count", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to ExecuteQueryScalarAction.CreateStatements.{0}.Expected.Type.
        /// </summary>
        public static string ExecuteQueryScalarAction_CreateStatements__0____Expected_Type {
            get {
                return ResourceManager.GetString("ExecuteQueryScalarAction_CreateStatements__0____Expected_Type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected Type.
        /// </summary>
        public static string ExecuteQueryScalarAction_CreateStatements_Expected_Type {
            get {
                return ResourceManager.GetString("ExecuteQueryScalarAction_CreateStatements_Expected_Type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The scalar result was expected to be of type &apos;{0}&apos;..
        /// </summary>
        public static string ExecuteQueryScalarAction_CreateStatements_The_scalar_result_was_expected_to_be_of_type___0__ {
            get {
                return ResourceManager.GetString("ExecuteQueryScalarAction_CreateStatements_The_scalar_result_was_expected_to_be_of_typ" +
                        "e___0__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Missing Task.
        /// </summary>
        public static string ExecuteTaskEditorViewModel_RefreshMetaData_Missing_Task {
            get {
                return ResourceManager.GetString("ExecuteTaskEditorViewModel_RefreshMetaData_Missing_Task", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The selected task is no longer present in this package..
        /// </summary>
        public static string ExecuteTaskEditorViewModel_RefreshMetaData_The_selected_task_is_no_longer_present_in_this_package_ {
            get {
                return ResourceManager.GetString("ExecuteTaskEditorViewModel_RefreshMetaData_The_selected_task_is_no_longer_present_in_" +
                        "this_package_", resourceCulture);
            }
        }
        public static string ExistingConnectionAsset {
            get {
                return ResourceManager.GetString("ExistingConnectionAsset", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Expected:.
        /// </summary>
        public static string ExpectedPrompt {
            get {
                return ResourceManager.GetString("ExpectedPrompt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Calculate a checksum for an existing grid.
        /// </summary>
        public static string ExtractGridChecksumAction_CreateOptions_Calculate_a_checksum_for_an_existing_grid {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_CreateOptions_Calculate_a_checksum_for_an_existing_grid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Extract Grid Checksum.
        /// </summary>
        public static string ExtractGridChecksumAction_CreateOptions_Extract_Grid_Checksum {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_CreateOptions_Extract_Grid_Checksum", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Grid resource.
        /// </summary>
        public static string ExtractGridChecksumAction_CreateOptions_Grid_Resource {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_CreateOptions_Grid_Resource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Target resource key.
        /// </summary>
        public static string ExtractGridChecksumAction_CreateOptions_Target_Resource_Key {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_CreateOptions_Target_Resource_Key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The grid resource from which to extract a checksum.
        /// </summary>
        public static string ExtractGridChecksumAction_CreateOptions_The_grid_resource_from_which_to_extract_a_checksum {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_CreateOptions_The_grid_resource_from_which_to_extract_a_che" +
                        "cksum", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The key to give to the extracted checksum value.
        /// </summary>
        public static string ExtractGridChecksumAction_CreateOptions_The_key_to_give_to_the_extracted_checksum_value {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_CreateOptions_The_key_to_give_to_the_extracted_checksum_val" +
                        "ue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No target grid resource selected..
        /// </summary>
        public static string ExtractGridChecksumAction_ValidateParameters_No_target_grid_resource_selected {
            get {
                return ResourceManager.GetString("ExtractGridChecksumAction_ValidateParameters_No_target_grid_resource_selected", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Fail test if results cannot be published.
        /// </summary>
        public static string FailIfResultsCannotBePublished {
            get {
                return ResourceManager.GetString("FailIfResultsCannotBePublished", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparable file source.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Comparable_file_source {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Comparable_file_source", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Compare file content.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Compare_file_content {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Compare_file_content", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Compare the contents of a file against an expected result.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Compare_the_contents_of_a_file_against_an_expected_result {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Compare_the_contents_of_a_file_against_an_expecte" +
                        "d_result", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparison file.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Comparison_file {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Comparison_file", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File content asset.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_File_content_asset {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_File_content_asset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore case.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Ignore_case {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Ignore_case", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ignore line endings.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Ignore_line_endings {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Ignore_line_endings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Target.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Target {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Target", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The asset containing the content of the expected result. Only used if using a test asset source..
        /// </summary>
        public static string FileContentAssertion_CreateOptions_The_asset_containing_the_content_of_the_expected_result__if_using_a_test_asset_source_ {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_The_asset_containing_the_content_of_the_expected_r" +
                        "esult__if_using_a_test_asset_source_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The name of the file to check.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_The_name_of_the_file_to_check {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_The_name_of_the_file_to_check", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The name of the file to compare with. Only used if using a file source..
        /// </summary>
        public static string FileContentAssertion_CreateOptions_The_name_of_the_file_to_compare_with__if_using_a_file_source_ {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_The_name_of_the_file_to_compare_with__if_using_a_f" +
                        "ile_source_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Trim spaces.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Trim_spaces {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Trim_spaces", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to True if a case insensitive comparison should be used.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_True_if_a_case_insensitive_comparison_should_be_used {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_True_if_a_case_insensitive_comparison_should_be_us" +
                        "ed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to True if line ending style (CR + LF, CR, LF) should be ignored.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_True_if_line_ending_style__CR_LF__CR__LF__should_be_ignored {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_True_if_line_ending_style__CR_LF__CR__LF__should_b" +
                        "e_ignored", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to True if spaces on the end of the file should be ignored.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_True_if_spaces_on_the_end_of_the_file_should_be_ignored {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_True_if_spaces_on_the_end_of_the_file_should_be_ig" +
                        "nored", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Whether to use a file on disk or a test asset to compare against.
        /// </summary>
        public static string FileContentAssertion_CreateOptions_Whether_to_use_a_file_on_disk_or_a_test_asset_to_compare_against_ {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateOptions_Whether_to_use_a_file_on_disk_or_a_test_asset_to_c" +
                        "ompare_against_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cannot create file create action for file content asset not contained in the test suite: &apos;{0}&apos;..
        /// </summary>
        public static string FileContentAssertion_CreateStatements_Cannot_create_file_create_action_for_file_content_asset_not_contained_in_the_test_suite______0___ {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateStatements_Cannot_create_file_create_action_for_file_cont" +
                        "ent_asset_not_contained_in_the_test_suite______0___", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected file content from asset &apos;{0}&apos; did not match actual content of file &apos;{1}&apos;..
        /// </summary>
        public static string FileContentAssertion_CreateStatements_Expected_file_content_from_asset___0___did_not_match_actual_content_of_file___1__ {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateStatements_Expected_file_content_from_asset___0___did_not_" +
                        "match_actual_content_of_file___1__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected file content from file &apos;{0}&apos; did not match actual content of file &apos;{1}&apos;..
        /// </summary>
        public static string FileContentAssertion_CreateStatements_Expected_file_content_from_file___0___did_not_match_actual_content_of_file___1__ {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateStatements_Expected_file_content_from_file___0___did_not_ma" +
                        "tch_actual_content_of_file___1__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File Content.
        /// </summary>
        public static string FileContentAssertion_CreateStatements_File_Content {
            get {
                return ResourceManager.GetString("FileContentAssertion_CreateStatements_File_Content", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File Content Comparison.
        /// </summary>
        public static string FileContentAssertion_DefaultName_File_Content_Comparison {
            get {
                return ResourceManager.GetString("FileContentAssertion_DefaultName_File_Content_Comparison", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File content.
        /// </summary>
        public static string FileContentAssertion_EmittedAssertValues_File_content {
            get {
                return ResourceManager.GetString("FileContentAssertion_EmittedAssertValues_File_content", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No comparison file selected..
        /// </summary>
        public static string FileContentAssertion_ValidateParameters_No_comparison_file_selected {
            get {
                return ResourceManager.GetString("FileContentAssertion_ValidateParameters_No_comparison_file_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No target selected..
        /// </summary>
        public static string FileContentAssertion_ValidateParameters_No_target_selected {
            get {
                return ResourceManager.GetString("FileContentAssertion_ValidateParameters_No_target_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No text file asset selected..
        /// </summary>
        public static string FileContentAssertion_ValidateParameters_No_text_file_asset_selected {
            get {
                return ResourceManager.GetString("FileContentAssertion_ValidateParameters_No_text_file_asset_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Text file asset selected could not be found..
        /// </summary>
        public static string FileContentAssertion_ValidateParameters_Text_file_asset_selected_could_not_be_found {
            get {
                return ResourceManager.GetString("FileContentAssertion_ValidateParameters_Text_file_asset_selected_could_not_be_found", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Content:.
        /// </summary>
        public static string FileContentHeader {
            get {
                return ResourceManager.GetString("FileContentHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cannot create file, as target file &apos;{0}&apos; already existed and overwrite option not specified..
        /// </summary>
        public static string FileCreateAction_Cannot_create_file_as_target_file___0___already_existed_and_overwrite_option_not_specified {
            get {
                return ResourceManager.GetString("FileCreateAction_Cannot_create_file_as_target_file___0___already_existed_and_overwrit" +
                        "e_option_not_specified", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File Exists.
        /// </summary>
        public static string FileCreateAction_CreateStatements_File_Exists {
            get {
                return ResourceManager.GetString("FileCreateAction_CreateStatements_File_Exists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File Exists.
        /// </summary>
        public static string FileDeleteAction_CreateStatements_File_Exists {
            get {
                return ResourceManager.GetString("FileDeleteAction_CreateStatements_File_Exists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File &apos;{0}&apos; did not exist.
        /// </summary>
        public static string FileDeleteAction_File___0___did_not_exist {
            get {
                return ResourceManager.GetString("FileDeleteAction_File___0___did_not_exist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Asserts whether or not a file exists.
        /// </summary>
        public static string FileExistenceAssertion_CreateParameters_Asserts_whether_or_not_a_file_exists {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateParameters_Asserts_whether_or_not_a_file_exists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Exists.
        /// </summary>
        public static string FileExistenceAssertion_CreateParameters_Exists {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateParameters_Exists", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Target File Location.
        /// </summary>
        public static string FileExistenceAssertion_CreateParameters_Target_File_Location {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateParameters_Target_File_Location", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Target File Path.
        /// </summary>
        public static string FileExistenceAssertion_CreateParameters_Target_File_Path {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateParameters_Target_File_Path", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The location of the file in question.
        /// </summary>
        public static string FileExistenceAssertion_CreateParameters_The_location_of_the_file_in_question {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateParameters_The_location_of_the_file_in_question", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Whether the file is expected to exist or not.
        /// </summary>
        public static string FileExistenceAssertion_CreateParameters_Whether_the_file_is_expected_to_exist_or_not {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateParameters_Whether_the_file_is_expected_to_exist_or_not", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected file at path &apos;{0}&apos; not to exist.
        /// </summary>
        public static string FileExistenceAssertion_CreateStatements_Expected_file_at_path___0___not_to_exist {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateStatements_Expected_file_at_path___0___not_to_exist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected file at path &apos;{0}&apos; to exist.
        /// </summary>
        public static string FileExistenceAssertion_CreateStatements_Expected_file_at_path___0___to_exist {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateStatements_Expected_file_at_path___0___to_exist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File Exists.
        /// </summary>
        public static string FileExistenceAssertion_CreateStatements_File_Exists {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_CreateStatements_File_Exists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File Existence Assertion.
        /// </summary>
        public static string FileExistenceAssertion_FileExistenceAssertionName_File_Existence_Assertion {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_FileExistenceAssertionName_File_Existence_Assertion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No target file path provided..
        /// </summary>
        public static string FileExistenceAssertion_ValidateParameters_No_target_file_path_provided {
            get {
                return ResourceManager.GetString("FileExistenceAssertion_ValidateParameters_No_target_file_path_provided", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File match regex:.
        /// </summary>
        public static string FileMatchRegexHeader {
            get {
                return ResourceManager.GetString("FileMatchRegexHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File name:.
        /// </summary>
        public static string FileNameHeader {
            get {
                return ResourceManager.GetString("FileNameHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File reference:.
        /// </summary>
        public static string FileReferenceHeader {
            get {
                return ResourceManager.GetString("FileReferenceHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to File type:.
        /// </summary>
        public static string FileType {
            get {
                return ResourceManager.GetString("FileType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Option Name.
        /// </summary>
        public static string FindSourcesControl_Option_Name {
            get {
                return ResourceManager.GetString("FindSourcesControl_Option_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Resource Name.
        /// </summary>
        public static string FindSourcesControl_Resource_Name {
            get {
                return ResourceManager.GetString("FindSourcesControl_Resource_Name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Source.
        /// </summary>
        public static string FindSourcesControl_Source {
            get {
                return ResourceManager.GetString("FindSourcesControl_Source", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Source Path.
        /// </summary>
        public static string FindSourcesControl_Source_Path {
            get {
                return ResourceManager.GetString("FindSourcesControl_Source_Path", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column {0}.
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditor_NumericUpDownOnKeyDown_Column__0_ {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditor_NumericUpDownOnKeyDown_Column__0_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No file name entered..
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_No_file_name_entered {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_No_file_name_entered", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please enter a file name in order to begin format detection..
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_a_file_name_in_order_to_begin_format_detection_ {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_a_file_name_in_" +
                        "order_to_begin_format_detection_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please enter some content in a fixed width format in order to begin format detection..
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_some_content_in_a_fixed_width_format_in_order_to_begin_format_detection_ {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_DetectFormats_Please_enter_some_content_in" +
                        "_a_fixed_width_format_in_order_to_begin_format_detection_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Fixed width with line breaks.
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Fixed_width_with_line_breaks {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Fixed_width_with_line_breaks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Fixed width without line breaks.
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Fixed_width_without_line_breaks {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Fixed_width_without_line_breaks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Ragged right.
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Ragged_right {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_FileTypes_Ragged_right", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Column 1.
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_FixedWidthFileReferenceAssetEditorViewModel_Column_1 {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_FixedWidthFileReferenceAssetEditorViewMod" +
                        "el_Column_1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cannot apply type to all columns.
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_UseSameType_Cannot_apply_type_to_all_columns {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_UseSameType_Cannot_apply_type_to_all_colu" +
                        "mns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The type selected for the first column was not available for all columns. Columns where the selected type is not available have not been changed..
        /// </summary>
        public static string FixedWidthFileReferenceAssetEditorViewModel_UseSameType_The_type_selected_for_the_first_column_was_not_available_for_all_columns__Columns_where_the_selected_type_is_not_available_have_not_been_changed_ {
            get {
                return ResourceManager.GetString("FixedWidthFileReferenceAssetEditorViewModel_UseSameType_The_type_selected_for_the_firs" +
                        "t_column_was_not_available_for_all_columns__Columns_where_the_selected_type_is_" +
                        "not_available_have_not_been_changed_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Excluded columns.
        /// </summary>
        public static string FlatFileLoadAction_CreateOptions_Excluded_columns {
            get {
                return ResourceManager.GetString("FlatFileLoadAction_CreateOptions_Excluded_columns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The columns to exclude.
        /// </summary>
        public static string FlatFileLoadAction_CreateOptions_The_columns_to_exclude {
            get {
                return ResourceManager.GetString("FlatFileLoadAction_CreateOptions_The_columns_to_exclude", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Format:.
        /// </summary>
        public static string FormatHeader {
            get {
                return ResourceManager.GetString("FormatHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Gather _columns.
        /// </summary>
        public static string GatherColumns {
            get {
                return ResourceManager.GetString("GatherColumns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Columns.
        /// </summary>
        public static string GatherColumnsHeader {
            get {
                return ResourceManager.GetString("GatherColumnsHeader", resourceCulture);
            }
        }

        public static string Generate_Error_while_generating__0____1_____2_ {
            get {
                return ResourceManager.GetString("Generate_Error_while_generating__0____1_____2_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to the connection.
        /// </summary>
        public static string GridCollectionAssetEditor_ChooseConnectionAsset_the_connection {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_ChooseConnectionAsset_the_connection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to the query.
        /// </summary>
        public static string GridCollectionAssetEditor_ChooseQueryAsset_the_query {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_ChooseQueryAsset_the_query", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Connection:.
        /// </summary>
        public static string GridCollectionAssetEditor_Connection {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_Connection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Connection string:.
        /// </summary>
        public static string GridCollectionAssetEditor_ConnectionString {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_ConnectionString", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to _Copy from asset:.
        /// </summary>
        public static string GridCollectionAssetEditor_CopyFromAsset {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_CopyFromAsset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Is disk based:.
        /// </summary>
        public static string GridCollectionAssetEditor_IsDiskBased {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_IsDiskBased", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Last refreshed:.
        /// </summary>
        public static string GridCollectionAssetEditor_LastRefreshed {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_LastRefreshed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Provider:.
        /// </summary>
        public static string GridCollectionAssetEditor_Provider {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_Provider", resourceCulture);
            }
        }
        
        public static string GridCollectionAssetEditor_Refresh {
            get {
                return ResourceManager.GetString("GridCollectionAssetEditor_Refresh", resourceCulture);
            }
        }
    }
}
