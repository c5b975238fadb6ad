// The code generator's string table (Properties\GenerationResources.resx), in the form the designer writes.
namespace GarbeNix.LegiTest.CodeGeneration {
    using System.Globalization;
    using System.Resources;

    internal static class GenerationResources {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager {
            get {
                if (resourceMan == null) {
                    resourceMan = new ResourceManager("GarbeNix.LegiTest.CodeGeneration.Properties.GenerationResources", typeof(GenerationResources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static string AssertEmitter_GetAssertName__0_____1_ => ResourceManager.GetString("AssertEmitter_GetAssertName__0_____1_", Culture);
        internal static string GenerationTarget_Collecting_referenced_assemblies___ => ResourceManager.GetString("GenerationTarget_Collecting_referenced_assemblies___", Culture);
        internal static string GenerationTarget_Modifications_to_this_class_will_be_over_written_if_the_test_suite_is_regenerated_ => ResourceManager.GetString("GenerationTarget_Modifications_to_this_class_will_be_over_written_if_the_test_suite_is_regenerated_", Culture);
        internal static string GenerationTarget_Post_processing_resources___ => ResourceManager.GetString("GenerationTarget_Post_processing_resources___", Culture);
        internal static string GenerationTarget_The_content_of_this_file_is_preserved_when_the_test_suite_is_regenerated_ => ResourceManager.GetString("GenerationTarget_The_content_of_this_file_is_preserved_when_the_test_suite_is_regenerated_", Culture);
        internal static string GenerationTarget_This_class_was_auto_generated_by_LegiTest => ResourceManager.GetString("GenerationTarget_This_class_was_auto_generated_by_LegiTest", Culture);
        internal static string GenerationTarget_This_file_provides_a_point_at_which_partial_methods_can_be_implemented_to_augment_tests_ => ResourceManager.GetString("GenerationTarget_This_file_provides_a_point_at_which_partial_methods_can_be_implemented_to_augment_tests_", Culture);
        internal static string GenerationTarget_Writing_output___ => ResourceManager.GetString("GenerationTarget_Writing_output___", Culture);
        internal static string GenerationTarget_Writing_resource_content_for_asset___0_____ => ResourceManager.GetString("GenerationTarget_Writing_resource_content_for_asset___0_____", Culture);
        internal static string GenerationTarget_Writing_resources___ => ResourceManager.GetString("GenerationTarget_Writing_resources___", Culture);
        internal static string MSTestTestDecorator_PrepareDataDrivenTestMethod_Clean_up_the_data_source_file => ResourceManager.GetString("MSTestTestDecorator_PrepareDataDrivenTestMethod_Clean_up_the_data_source_file", Culture);
        internal static string NUnitTestDecorator_PrepareDataDrivenTestMethod_Declare_the_dictionary_of_test_case_parameters_to_record_this_test_case_on_the_server => ResourceManager.GetString("NUnitTestDecorator_PrepareDataDrivenTestMethod_Declare_the_dictionary_of_test_case_parameters_to_record_this_test_case_on_the_server", Culture);
        internal static string NUnitTestDecorator_PrepareDataDrivenTestMethod_Record_the_test_context_for_the_server_to_differentiate_test_cases => ResourceManager.GetString("NUnitTestDecorator_PrepareDataDrivenTestMethod_Record_the_test_context_for_the_server_to_differentiate_test_cases", Culture);
        internal static string NUnitTestDecorator_PrepareDataDrivenTestMethod_Store_the_test_case_parameters_in_the_resources => ResourceManager.GetString("NUnitTestDecorator_PrepareDataDrivenTestMethod_Store_the_test_case_parameters_in_the_resources", Culture);
        internal static string NUnitTestDecorator_ProcessDataEmitterMethod_Transform_method_to_transform_the_loaded_grid_for_the_NUnit_TestCaseSource_attribute => ResourceManager.GetString("NUnitTestDecorator_ProcessDataEmitterMethod_Transform_method_to_transform_the_loaded_grid_for_the_NUnit_TestCaseSource_attribute", Culture);
        internal static string ProjectGenerationTarget_Emitting_output_for_class___0_____ => ResourceManager.GetString("ProjectGenerationTarget_Emitting_output_for_class___0_____", Culture);
        internal static string ProjectGenerationTarget_Emitting_output_for_namespace___0_____ => ResourceManager.GetString("ProjectGenerationTarget_Emitting_output_for_namespace___0_____", Culture);
        internal static string TestContainer_AddParallelTestCore_Control_the_maximum_number_of_concurrent_threads_that_execute_at_one_time => ResourceManager.GetString("TestContainer_AddParallelTestCore_Control_the_maximum_number_of_concurrent_threads_that_execute_at_one_time", Culture);
        internal static string TestContainer_Implementation_for_execution_track__0__of_test__1_ => ResourceManager.GetString("TestContainer_Implementation_for_execution_track__0__of_test__1_", Culture);
        internal static string TestContainer_PrepareSuite_Inform_the_server_that_the_test_has_ended_ => ResourceManager.GetString("TestContainer_PrepareSuite_Inform_the_server_that_the_test_has_ended_", Culture);
        internal static string TestContainer_PrepareSuite_Inform_the_server_that_the_test_has_started_ => ResourceManager.GetString("TestContainer_PrepareSuite_Inform_the_server_that_the_test_has_started_", Culture);
        internal static string TestContainer_Wait_for_execution_track_tasks_to_finish => ResourceManager.GetString("TestContainer_Wait_for_execution_track_tasks_to_finish", Culture);
        internal static string TestContainer__0__ExecutionTrack_1_ => ResourceManager.GetString("TestContainer__0__ExecutionTrack_1_", Culture);
        internal static string TestDecorator_AddDataSourceResourceAssignments_Display_the_test_context_in_the_output_to_aid_debugging => ResourceManager.GetString("TestDecorator_AddDataSourceResourceAssignments_Display_the_test_context_in_the_output_to_aid_debugging", Culture);
        internal static string TestDecorator_AddDataSourceResourceAssignments_The_test_case_parameters_for_this_test_are_ => ResourceManager.GetString("TestDecorator_AddDataSourceResourceAssignments_The_test_case_parameters_for_this_test_are_", Culture);
        internal static string TestGroupContainer_CreateDataEmitterMethod_Implementation_for_data_driven_data_emitter_for_test__0_ => ResourceManager.GetString("TestGroupContainer_CreateDataEmitterMethod_Implementation_for_data_driven_data_emitter_for_test__0_", Culture);
        internal static string TestGroupContainer_CreateGroupSetupMethod_Create_the_parameter_provider_used_to_find_parameters_for_individual_elements_ => ResourceManager.GetString("TestGroupContainer_CreateGroupSetupMethod_Create_the_parameter_provider_used_to_find_parameters_for_individual_elements_", Culture);
        internal static string TestGroupContainer_CreateGroupSetupMethod_Create_the_resources_for_the_group_setup_steps_to_fill => ResourceManager.GetString("TestGroupContainer_CreateGroupSetupMethod_Create_the_resources_for_the_group_setup_steps_to_fill", Culture);
        internal static string TestGroupContainer_CreateGroupSetupMethod_Create_the_test_state_tracker_to_track_the_group_s_run_state_against_LegiTest_server_ => ResourceManager.GetString("TestGroupContainer_CreateGroupSetupMethod_Create_the_test_state_tracker_to_track_the_group_s_run_state_against_LegiTest_server_", Culture);
        internal static string TestGroupContainer_CreateGroupSetupMethod_Inform_the_server_that_the_test_group_has_started_ => ResourceManager.GetString("TestGroupContainer_CreateGroupSetupMethod_Inform_the_server_that_the_test_group_has_started_", Culture);
        internal static string TestGroupContainer_CreateGroupSetupMethod_Make_the_group_resources_available_to_the_parameter_provider => ResourceManager.GetString("TestGroupContainer_CreateGroupSetupMethod_Make_the_group_resources_available_to_the_parameter_provider", Culture);
        internal static string TestGroupContainer_CreateGroupTeardownMethod_Inform_the_server_that_the_test_group_has_ended_ => ResourceManager.GetString("TestGroupContainer_CreateGroupTeardownMethod_Inform_the_server_that_the_test_group_has_ended_", Culture);
        internal static string TestGroupContainer_CreateResourcesClearStatements_Clear_the_group_resources => ResourceManager.GetString("TestGroupContainer_CreateResourcesClearStatements_Clear_the_group_resources", Culture);
        internal static string TestGroupContainer_Generating_code_graph_for_test___0_____ => ResourceManager.GetString("TestGroupContainer_Generating_code_graph_for_test___0_____", Culture);
        internal static string TestGroupContainer_Implementation_for_step__0__for__1_ => ResourceManager.GetString("TestGroupContainer_Implementation_for_step__0__for__1_", Culture);
        internal static string TestGroupContainer_Implementation_for_test__0_ => ResourceManager.GetString("TestGroupContainer_Implementation_for_test__0_", Culture);
        internal static string TestGroupContainer_Run_the_group_setup_steps => ResourceManager.GetString("TestGroupContainer_Run_the_group_setup_steps", Culture);
        internal static string TestGroupContainer_TestGroupContainer_Create_the_test_resources => ResourceManager.GetString("TestGroupContainer_TestGroupContainer_Create_the_test_resources", Culture);
        internal static string TestGroupContainer_TestGroupContainer_Create_the_test_resources_from_the_content_of_the_group_level_test_resources => ResourceManager.GetString("TestGroupContainer_TestGroupContainer_Create_the_test_resources_from_the_content_of_the_group_level_test_resources", Culture);
        internal static string TestGroupContainer_TestGroupContainer_Make_the_test_resources_available_to_the_parameter_provider => ResourceManager.GetString("TestGroupContainer_TestGroupContainer_Make_the_test_resources_available_to_the_parameter_provider", Culture);
        internal static string TestGroupContainer_Test___0___has_some_validation_warnings__Generated_output_may_not_be_usable_ => ResourceManager.GetString("TestGroupContainer_Test___0___has_some_validation_warnings__Generated_output_may_not_be_usable_", Culture);
        internal static string TestGroupContainer_initialization_steps_for_test_group => ResourceManager.GetString("TestGroupContainer_initialization_steps_for_test_group", Culture);
        internal static string TestGroupContainer_teardown_steps_for_test_group => ResourceManager.GetString("TestGroupContainer_teardown_steps_for_test_group", Culture);
        internal static string TestGroupContainer_test_level_setup_steps_for_test_group => ResourceManager.GetString("TestGroupContainer_test_level_setup_steps_for_test_group", Culture);
        internal static string TestGroupContainer_test_level_teardown_steps_for_test_group => ResourceManager.GetString("TestGroupContainer_test_level_teardown_steps_for_test_group", Culture);
    }
}
