namespace GarbeNix.LegiTest.Ssrs
{
    /// <summary>
    /// The steps of the SSRS test suite wizard, in the order the wizard shows them.
    /// </summary>
    public enum SsrsTestSuiteWizardStep
    {
        ConnectToServer,
        ChooseReport,
        EnterParameters,
        SelectTests
    }
}
