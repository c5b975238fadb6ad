namespace GarbeNix.LegiTest.Ssas.Enums
{
    /// <summary>
    /// Represents the existing steps of the SSAS test suite wizard.
    /// </summary>
    public enum SsasTestSuiteWizardStep
    {
        /// <summary>
        /// Values follow the wizard's step order.
        /// </summary>
        SpecifyServerAndDatabase,
        SelectItems,
        SpecifyOptions,
    }
}
