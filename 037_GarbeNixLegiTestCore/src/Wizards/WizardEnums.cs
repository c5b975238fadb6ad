/*
 * Step and source enumerations for the grid-validation and historical-results wizards.
 */
namespace GarbeNix.LegiTest.Core.Wizards
{
    public enum GridValidationTestSuiteWizardStep
    {
        QueryDetails = 0,
        Configuration = 1,
    }

    public enum ReadHistoricalResultsSource
    {
        Local = 0,
        Server = 1,
    }

    /// <summary>
    /// Step order runs from choosing an assertion to setting a default value.
    /// </summary>
    public enum ReadHistoricalResultsTestWizardStep
    {
        SelectAssertion = 0,
        SelectRetrievalMode = 1,
        SelectComparableResource = 2,
        SelectDefaultValue = 3,
    }
}
