namespace GarbeNix.LegiTest.Contracts.Generation
{
    /// <summary>
    /// Enumeration of the supported testing frameworks
    /// </summary>
    public enum TestFrameworkType
    {
        /// <summary>
        /// First member, value 0, so an unassigned field defaults to NUnit.
        /// </summary>
        NUnit,
        MSTest
    }
}
