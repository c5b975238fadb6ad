namespace ZENMEFEN.Common
{
    /// <summary>
    /// The package manager of one SSIS version, found by name in the ZENMEFEN.SSISCommonNNN
    /// assembly of that version (see SsisPackageManagerFrameworkAndToolsLocator).
    /// </summary>
    public interface IPackageManagerFrameworkBase
    {
        /// <summary>
        /// The SSIS tools of the same version.
        /// </summary>
        ISsisToolsBase SsisToolsBase { get; set; }

        /// <summary>
        /// Prepares the package manager once its tools are set.
        /// </summary>
        void Initialize();
    }
}
