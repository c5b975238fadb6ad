// Resource accessor for the texts of the SSRS wizard (StringResources.resx); the callers use it and no part
// declares it.
namespace GarbeNix.LegiTest.Ssrs
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Texts of the SSRS test suite wizard, looked up from StringResources.resx.
    /// </summary>
    internal static class StringResources
    {
        private static readonly ResourceManager Manager = new ResourceManager("AssemblyAttributes.StringResources", typeof(StringResources).Assembly);

        internal static CultureInfo Culture { get; set; }

        internal static string SsrsTestSuiteWizardControlViewModel_OnConnectToServer_No_server_address_entered => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnConnectToServer_No_server_address_entered", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnConnectToServer_Please_enter_the_address_for_a_report_server => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnConnectToServer_Please_enter_the_address_for_a_report_server", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnReportChosen_Item_selected_is_not_a_report => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnReportChosen_Item_selected_is_not_a_report", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnReportChosen_No_item_selected => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnReportChosen_No_item_selected", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnReportChosen_Please_select_a_report_to_execute => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnReportChosen_Please_select_a_report_to_execute", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnTestsSelected_In_order_to_validate_a_report_value__you_must_enter_a_valid_XPath_expression_that_extracts_the_value_to_test_from_the_report_XML => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnTestsSelected_In_order_to_validate_a_report_value__you_must_enter_a_valid_XPath_expression_that_extracts_the_value_to_test_from_the_report_XML", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnTestsSelected_No_path_specified => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnTestsSelected_No_path_specified", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnTestsSelected_No_test_specified => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnTestsSelected_No_test_specified", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnTestsSelected_The_specified_path_is_not_valid => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnTestsSelected_The_specified_path_is_not_valid", Culture);

        internal static string SsrsTestSuiteWizardControlViewModel_OnTestsSelected_You_need_to_specify_at_least_one_test_to_perform => Manager.GetString("SsrsTestSuiteWizardControlViewModel_OnTestsSelected_You_need_to_specify_at_least_one_test_to_perform", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Enter_parameters => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Enter_parameters", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Enter_the_parameters_for_the_report => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Enter_the_parameters_for_the_report", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Select_report => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Select_report", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Select_the_report_to_execute => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Select_the_report_to_execute", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Select_the_tests_to_run => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Select_the_tests_to_run", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Specify_server => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Specify_server", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Specify_tests => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Specify_tests", Culture);

        internal static string SsrsTestSuiteWizardControl_LoadPages_Specify_the_SSRS_server_to_connect_to => Manager.GetString("SsrsTestSuiteWizardControl_LoadPages_Specify_the_SSRS_server_to_connect_to", Culture);

        internal static string SsrsTestSuiteWizardControl_SsrsTestSuiteWizardControl_SSRS_Test_Wizard => Manager.GetString("SsrsTestSuiteWizardControl_SsrsTestSuiteWizardControl_SSRS_Test_Wizard", Culture);

        internal static string SsrsTestSuiteWizard_CreateFactory_Report_execution => Manager.GetString("SsrsTestSuiteWizard_CreateFactory_Report_execution", Culture);

        internal static string SsrsTestSuiteWizard_ModifyTestSuite_Extract_Report_Value => Manager.GetString("SsrsTestSuiteWizard_ModifyTestSuite_Extract_Report_Value", Culture);

        internal static string SsrsTestSuiteWizard_ModifyTestSuite_Ssrs_Test => Manager.GetString("SsrsTestSuiteWizard_ModifyTestSuite_Ssrs_Test", Culture);

        internal static string SsrsTestSuiteWizard_ModifyTestSuite_Validate_Extracted_Value => Manager.GetString("SsrsTestSuiteWizard_ModifyTestSuite_Validate_Extracted_Value", Culture);

        internal static string SsrsTestSuiteWizard_ModifyTestSuite_Validate_Report_Execution_Time => Manager.GetString("SsrsTestSuiteWizard_ModifyTestSuite_Validate_Report_Execution_Time", Culture);
    }
}
