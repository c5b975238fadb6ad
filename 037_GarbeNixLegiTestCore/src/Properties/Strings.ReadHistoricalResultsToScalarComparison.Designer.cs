namespace GarbeNix.LegiTest.Core.Properties {
    
    
    public partial class Strings {
        
        /// <summary>
        ///   Looks up a localized string similar to The ID of the assert from which to load the value.
        /// </summary>
        public static string ReadHistoricalResultsAction_CreateOptions_The_ID_of_the_assert_from_which_to_load_the_value {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_The_ID_of_the_assert_from_which_to_load_the_value", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The key to give to the loaded value in the test resources.
        /// </summary>
        public static string ReadHistoricalResultsAction_CreateOptions_The_key_to_give_to_the_loaded_value_in_the_test_resources {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_The_key_to_give_to_the_loaded_value_in_the" +
                        "_test_resources", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The type name of the assert value to load.
        /// </summary>
        public static string ReadHistoricalResultsAction_CreateOptions_The_type_name_of_the_assert_value_to_load {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateOptions_The_type_name_of_the_assert_value_to_load", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Unable to establish connection with LegiTest Server.
        /// </summary>
        public static string ReadHistoricalResultsAction_CreateStatements_Unable_to_establish_connection_with_LegiTest_Server {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_CreateStatements_Unable_to_establish_connection_with_Leg" +
                        "iTest_Server", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Read Historical Results.
        /// </summary>
        public static string ReadHistoricalResultsAction_DefaultName_Read_Historical_Results {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_DefaultName_Read_Historical_Results", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Loaded result.
        /// </summary>
        public static string ReadHistoricalResultsAction_GeneratedTestResources_Loaded_result {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_GeneratedTestResources_Loaded_result", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Cannot load a historical result for a test suite where results are not published.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Cannot_load_a_historical_result_for_a_test_suite_where_results_are_not_published {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Cannot_load_a_historical_result_for_a" +
                        "_test_suite_where_results_are_not_published", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Could not interpret source value &apos;{0}&apos; as type &apos;{1}&apos;.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0_" +
                        "__as_type___1__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Could not interpret source value &apos;{0}&apos; as type &apos;{1}&apos;
        ///    {2}.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_type___1_____2_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Could_not_interpret_source_value___0___as_t" +
                        "ype___1_____2_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Missing LegiTest Server url. Check server integration configuration..
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Missing_LegiTest_Server_url__Check_server_integration_configuration_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Missing_LegiTest_Server_url__Check_serv" +
                        "er_integration_configuration_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No assert selected.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_No_assert_selected {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_No_assert_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No target resource key selected.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_No_target_resource_key_selected {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_No_target_resource_key_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Number Of Runs must be greater than zero.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Number_Of_Runs_must_be_greater_than_zero {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Number_Of_Runs_must_be_greater_than_zer" +
                        "o", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Publishing of test results to server is not enabled. .
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Publishing_of_test_results_to_server_is_not_enabled_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Publishing_of_test_results_to_server_is_" +
                        "not_enabled_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Start Date must be before End Date.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Start_Date_must_be_before_End_Date {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Start_Date_must_be_before_End_Date", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Target Resource Key is not defined.
        /// </summary>
        public static string ReadHistoricalResultsAction_ValidateParameters_Target_Resource_Key_is_not_defined {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsAction_ValidateParameters_Target_Resource_Key_is_not_defined", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select resource.
        /// </summary>
        public static string ReadHistoricalResultsEditor_DefaultResourceSource_Text {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_DefaultResourceSource_Text", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Default Value.
        /// </summary>
        public static string ReadHistoricalResultsEditor_DefaultValue {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_DefaultValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to End:.
        /// </summary>
        public static string ReadHistoricalResultsEditor_End {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_End", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Number of Runs:.
        /// </summary>
        public static string ReadHistoricalResultsEditor_NumberOfRuns {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_NumberOfRuns", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Read Historical Results.
        /// </summary>
        public static string ReadHistoricalResultsEditor_ReadHistoricalResultsEditor_Read_Historical_Results {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_ReadHistoricalResultsEditor_Read_Historical_Results", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieval Mode.
        /// </summary>
        public static string ReadHistoricalResultsEditor_RetrievalMode {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_RetrievalMode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select how you would like the historical result to be retrieved..
        /// </summary>
        public static string ReadHistoricalResultsEditor_RetrievalMode_Text {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_RetrievalMode_Text", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select default result source.
        /// </summary>
        public static string ReadHistoricalResultsEditor_SelectDefaultResultSource {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_SelectDefaultResultSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select From Server.
        /// </summary>
        public static string ReadHistoricalResultsEditor_SelectFromServer {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_SelectFromServer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select Local.
        /// </summary>
        public static string ReadHistoricalResultsEditor_SelectLocal {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_SelectLocal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select value to read.
        /// </summary>
        public static string ReadHistoricalResultsEditor_SelectSourceElement {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_SelectSourceElement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Source Element.
        /// </summary>
        public static string ReadHistoricalResultsEditor_SourceElement {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_SourceElement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to A historical result will be identified by selecting the element in a previous test run..
        /// </summary>
        public static string ReadHistoricalResultsEditor_SourceElementText {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_SourceElementText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Start:.
        /// </summary>
        public static string ReadHistoricalResultsEditor_Start {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_Start", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Target Resource Key.
        /// </summary>
        public static string ReadHistoricalResultsEditor_TargetResourceKey {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_TargetResourceKey", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The resource where the loaded result will be stored..
        /// </summary>
        public static string ReadHistoricalResultsEditor_TargetResourceKey_Text {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditor_TargetResourceKey_Text", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Assert not found.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_ReadHistoricalResultsEditorViewModel_Assert_not_found {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_ReadHistoricalResultsEditorViewModel_Assert_not_f" +
                        "ound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Assert value not found.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_ReadHistoricalResultsEditorViewModel_Assert_value_not_found {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_ReadHistoricalResultsEditorViewModel_Assert_value" +
                        "_not_found", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to (none selected).
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_ReadHistoricalResultsEditorViewModel_None_selected {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_ReadHistoricalResultsEditorViewModel_None_selected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieves the result from a previous test run.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_RetrievalModes_PreviousRun_Description {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_RetrievalModes_PreviousRun_Description", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieve result from a previous test run.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_result_from_a_previous_test_run {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_result_from_a_previous_te" +
                        "st_run", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieve result from the most recent test run.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_result_from_the_most_recent_test_run {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_result_from_the_most_rece" +
                        "nt_test_run", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieve the result from a test run between two dates and times.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_the_result_from_a_test_run_between_two_dates_times {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieve_the_result_from_a_test_ru" +
                        "n_between_two_dates_times", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieves the result from the last test run between the selected start and end dates and times..
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieves_the_result_from_the_last_test_run_between_the_selected_start_and_end_dates_times {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieves_the_result_from_the_last" +
                        "_test_run_between_the_selected_start_and_end_dates_times", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieves the result from the most recent test run.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieves_the_result_from_the_most_recent_test_run {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_RetrievalModes_Retrieves_the_result_from_the_most" +
                        "_recent_test_run", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select a test resource.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_SelectDefaultResultSource_Select_a_test_resource {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_SelectDefaultResultSource_Select_a_test_resource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose source assert value.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_source_assert_value {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_source_assert_value", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose the assertion value for which to load historic values.
        /// </summary>
        public static string ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_the_assertion_value_for_which_to_load_historic_values {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsEditorViewModel_SelectSourceElement_Choose_the_assertion_value_fo" +
                        "r_which_to_load_historic_values", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Read Historical Results Wizard.
        /// </summary>
        public static string ReadHistoricalResultsTestWizard_CreateFactory_Read_Historical_Results_Wizard {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizard_CreateFactory_Read_Historical_Results_Wizard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Read Historical Results Test.
        /// </summary>
        public static string ReadHistoricalResultsTestWizard_ModifyTestSuite_Read_Historical_Results_Test {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizard_ModifyTestSuite_Read_Historical_Results_Test", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose a resource to compare your historical result against.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Choose_a_resource_to_compare_your_historical_result_against {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Choose_a_resource_to_compare_your_his" +
                        "torical_result_against", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparable Resource.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Comparable_Resource {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Comparable_Resource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Default Value.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Default_Value {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Default_Value", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Identify the test run from which you would like to retrieve a result.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Identify_the_test_run_from_which_you_would_like_to_retrieve_a_result {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Identify_the_test_run_from_which_you_" +
                        "would_like_to_retrieve_a_result", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Provide a value or select a resource to be used as the default value when no result can be retrieved.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Provide_a_value_or_select_a_resource_to_be_used_as_the_default_value_when_no_result_can_be_retrieved {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Provide_a_value_or_select_a_resource_" +
                        "to_be_used_as_the_default_value_when_no_result_can_be_retrieved", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Retrieval Mode.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Retrieval_Mode {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Retrieval_Mode", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Select an assertion for which you would like to retrieve a result.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Select_an_assertion_for_which_you_would_like_to_retrieve_a_result {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Select_an_assertion_for_which_you_wou" +
                        "ld_like_to_retrieve_a_result", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Source Assertion.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_LoadPages_Source_Assertion {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_LoadPages_Source_Assertion", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Read Historical Results Wizard.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControl_ReadHistoricalResultsTestWizardControl_Read_Historical_Results_Wizard {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControl_ReadHistoricalResultsTestWizardControl_Read_Hist" +
                        "orical_Results_Wizard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Publish to server not enabled. In order to use an element from the current suite as a source, you must enable publishing of test results to LegiTest Server.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_BuildLocalAssertionTree_Publish_to_server_not_enabled__In_order_to_use_an_element_from_the_current_suite_as_a_source__you_must_enable_publishing_of_test_results_to_LegiTest_Server_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_BuildLocalAssertionTree_Publish_to_ser" +
                        "ver_not_enabled__In_order_to_use_an_element_from_the_current_suite_as_a_source_" +
                        "_you_must_enable_publishing_of_test_results_to_LegiTest_Server_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No assertions available in test suite.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_BuildLocalAssetionTree_No_assertions_available_in_test_suite_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_BuildLocalAssetionTree_No_assertions_av" +
                        "ailable_in_test_suite_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No compatible resources available..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_BuildResourceList_No_compatible_resources_available_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_BuildResourceList_No_compatible_resourc" +
                        "es_available_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Unknown Assert.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_BuildTreeItem_Unknown_Assert {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_BuildTreeItem_Unknown_Assert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to An error occurred while fetching assertions... {0}.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_FetchAssertionTreeFromServerTask_An_error_occurred_while_fetching_assertions___0_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_FetchAssertionTreeFromServerTask_An_err" +
                        "or_occurred_while_fetching_assertions___0_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No assertions available in LegiTest Server..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_FetchAssertionTreeFromServerTask_No_assertions_available_in_LegiTest_Server_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_FetchAssertionTreeFromServerTask_No_ass" +
                        "ertions_available_in_LegiTest_Server_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to An error occurred while fetching assertions... {0}.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_An_error_occurred_while_fetching_assertions___0_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_An_erro" +
                        "r_occurred_while_fetching_assertions___0_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No assertions available from LegiTest Server..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_No_assertions_available_from_LegiTest_Server_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_FetchRootObjectsFromServerTask_No_asser" +
                        "tions_available_from_LegiTest_Server_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No assertion selected..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectAssertionPage_No_assertion_selected_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectAssertionPage_No_asserti" +
                        "on_selected_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select an assertion..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectAssertionPage_Please_select_an_assertion_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectAssertionPage_Please_sel" +
                        "ect_an_assertion_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to No comparable resource selected..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectComparisonResourcePage_No_comparable_resource_selected_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectComparisonResourcePage_No" +
                        "_comparable_resource_selected_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select a comparable resource. If there are none available, please create one and try again..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectComparisonResourcePage_Please_select_a_comparable_resource__If_there_are_none_available__please_create_one_and_try_again_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectComparisonResourcePage_Pl" +
                        "ease_select_a_comparable_resource__If_there_are_none_available__please_create_o" +
                        "ne_and_try_aga" +
                        "in_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Default value is invalid.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Default_value_is_invalid {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Default_" +
                        "value_is_invalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select another assertion..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Please_select_another_assertion_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Please_" +
                        "select_another_assertion_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Unable to determine type for selected assertion..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Unable_to_determine_type_for_selected_assertion_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectDefaultValuePage_Unable_to" +
                        "_determine_type_for_selected_assertion_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Date range is invalid.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Date_range_is_invalid {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Date_ra" +
                        "nge_is_invalid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Date range is invalid..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Date_range_is_invalid_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Date_ra" +
                        "nge_is_invalid_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Number of runs is invalid..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Number_of_runs_is_invalid_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Number_" +
                        "of_runs_is_invalid_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Please select a value greater than or equal to 1..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Please_select_a_value_greater_than_or_equal_to_1_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Please_" +
                        "select_a_value_greater_than_or_equal_to_1_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Start date must be in the past.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Start_date_must_be_in_the_past {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Start_d" +
                        "ate_must_be_in_the_past", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Start date must come before end date..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Start_date_must_come_before_end_date_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateSelectRetrievalModePage_Start_d" +
                        "ate_must_come_before_end_date_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to &apos;{0}&apos; is not a valid server url..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateServer___0___is_not_a_valid_server_url_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateServer___0___is_not_a_valid_se" +
                        "rver_url_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to LegiTest Server url is empty. Please provide a server url in your test suite configuration..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateServer_LegiTest_Server_url_is_empty__Please_provide_a_server_url_in_your_test_suite_configuration_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateServer_LegiTest_Server_url_is_e" +
                        "mpty__Please_provide_a_server_url_in_your_test_suite_configuration_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Unable to verify connectivity to LegiTest Server... {0}.
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateServerTask_Unable_to_verify_connectivity_to_LegiTest_Server___0_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateServerTask_Unable_to_verify_con" +
                        "nectivity_to_LegiTest_Server___0_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Unable to verify connectivity to LegiTest Server. Please check your test suite configuration and ensure that LegiTest Server is running..
        /// </summary>
        public static string ReadHistoricalResultsTestWizardControlViewModel_ValidateServerTask_Unable_to_verify_connectivity_to_LegiTest_Server__Please_check_your_test_suite_configuration_and_ensure_that_LegiTest_Server_is_running_ {
            get {
                return ResourceManager.GetString("ReadHistoricalResultsTestWizardControlViewModel_ValidateServerTask_Unable_to_verify_con" +
                        "nectivity_to_LegiTest_Server__Please_check_your_test_suite_configuration_and_en" +
                        "sure_that_LegiTest_Se" +
                        "rver_is_running_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to KEY.
        /// </summary>
        public static string ResourceKeyHeader {
            get {
                return ResourceManager.GetString("ResourceKeyHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Execute Query (to grid).
        /// </summary>
        public static string RestExecuteQueryGridAction {
            get {
                return ResourceManager.GetString("RestExecuteQueryGridAction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose Post Data Asset.
        /// </summary>
        public static string RestExecuteQueryGridAction_ShowAssetPicker_Choose_Post_Data_Asset {
            get {
                return ResourceManager.GetString("RestExecuteQueryGridAction_ShowAssetPicker_Choose_Post_Data_Asset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Choose Rest Connection.
        /// </summary>
        public static string RestExecuteQueryGridAction_ShowAssetPicker_Choose_Rest_Connection {
            get {
                return ResourceManager.GetString("RestExecuteQueryGridAction_ShowAssetPicker_Choose_Rest_Connection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Expected Type.
        /// </summary>
        public static string RestExecuteQueryScalarAction_CreateStatements_Expected_Type {
            get {
                return ResourceManager.GetString("RestExecuteQueryScalarAction_CreateStatements_Expected_Type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The scalar result was expected to be of type &apos;{0}&apos;.
        /// </summary>
        public static string RestExecuteQueryScalarAction_CreateStatements_The_scalar_result_was_expected_to_be_of_type___0__ {
            get {
                return ResourceManager.GetString("RestExecuteQueryScalarAction_CreateStatements_The_scalar_result_was_expected_to_be_of_t" +
                        "ype___0__", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Rest Header Editor.
        /// </summary>
        public static string RestHeaderEditor {
            get {
                return ResourceManager.GetString("RestHeaderEditor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Results will appear here..
        /// </summary>
        public static string ResultsAppearHere {
            get {
                return ResourceManager.GetString("ResultsAppearHere", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to These results are for preview purposes only..
        /// </summary>
        public static string ResultsForPreviewOnly1 {
            get {
                return ResourceManager.GetString("ResultsForPreviewOnly1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Provide test data to see the results!.
        /// </summary>
        public static string ResultsForPreviewOnly2 {
            get {
                return ResourceManager.GetString("ResultsForPreviewOnly2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Right Connection.
        /// </summary>
        public static string RightConnection {
            get {
                return ResourceManager.GetString("RightConnection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Same Connection.
        /// </summary>
        public static string SameConnection {
            get {
                return ResourceManager.GetString("SameConnection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparable resource key.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Comparable_resource_key {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Comparable_resource_key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparable value source.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Comparable_value_source {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Comparable_value_source", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Compare scalar values.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Compare_scalar_values {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Compare_scalar_values", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparison type.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Comparison_type {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Comparison_type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Comparison value.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Comparison_value {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Comparison_value", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Equality type.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Equality_type {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Equality_type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Resource key.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Resource_key {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Resource_key", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Scalar comparison.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Scalar_comparison {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Scalar_comparison", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The data type in which the comparison should be made..
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_The_data_type_in_which_the_comparison_should_be_made_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_The_data_type_in_which_the_comparison_should_b" +
                        "e_made_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The resource key to compare.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_The_resource_key_to_compare {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_The_resource_key_to_compare", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The resource key to compare against ( if using a resource for the comparable value ).
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_The_resource_key_to_compare_against__if_using_a_resource_for_the_comparable_value_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_The_resource_key_to_compare_against__if_using_" +
                        "a_resource_for_the_comparable_value_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The tolerance to use in fixed or percentage comparisons..
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_The_tolerance_to_use_in_fixed_or_percentage_comparisons {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_The_tolerance_to_use_in_fixed_or_percentage_com" +
                        "parisons", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The type of equality to satisfy the comparison..
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_The_type_of_equality_to_satisfy_the_comparison_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_The_type_of_equality_to_satisfy_the_comparison" +
                        "_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to The value to compare ( if using a static value for the comparable value ).
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_The_value_to_compare__if_using_a_static_value_for_the_comparable_value_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_The_value_to_compare__if_using_a_static_value_f" +
                        "or_the_comparable_value_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Tolerance.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Tolerance {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Tolerance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Whether to use a static value or resource to compare against?.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateOptions_Whether_to_use_a_static_value_or_resource_to_compare_against_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateOptions_Whether_to_use_a_static_value_or_resource_to_co" +
                        "mpare_against_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Equality.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateStatements_Equality {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Equality", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Inequality.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateStatements_Inequality {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Inequality", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Test resource value &apos;{0}&apos; was expected to be equal to &apos;{1}&apos;.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_equal_to__1_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be" +
                        "_equal_to__1_", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up a localized string similar to Test resource value &apos;{0}&apos; was expected to be not equal to &apos;{1}&apos;.
        /// </summary>
        public static string ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_not_equal_to__1_ {
            get {
                return ResourceManager.GetString("ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be" +
                        "_not_equal_to__1_", resourceCulture);
            }
        }
    }
}
