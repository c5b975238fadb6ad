namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Individual steps within the SSIS test suite wizard
    /// </summary>
    public enum SsisTestSuiteWizardStep
    {
        /// <summary>
        /// Represents the 'SelectSource' step.
        /// </summary>
        SelectSource,
        /// <summary>
        /// Represents the 'SelectPackages' step.
        /// </summary>
        SelectPackages,
        /// <summary>
        /// Represents the 'EnterPasswords' step.
        /// </summary>
        EnterPasswords,
        /// <summary>
        /// Represents the 'SpecifyOptions' step.
        /// </summary>
        SpecifyOptions
    }
}
